Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' The coil's tube sheet: tube size and spacing, external and internal surface, and the
''' circuitings the tube sheet allows. Lengths are in inches, areas in ft².
''' </summary>
Public Class PhysicalConfig

    Public Property ProgramLimits As Boolean
    Public Property CoilType As String
    Public Property NumRows As Short
    ''' <summary>Fin height, in.</summary>
    Public Property FH As Single
    ''' <summary>"AL" or "CU".</summary>
    Public Property FinMaterial As String
    Public Property FPI As Short
    ''' <summary>Fin thickness, in.</summary>
    Public Property FinThickness As Single
    Public Property Hand As String
    Public Property Manufacturer As String
    ''' <summary>"3/8", "1/2" or "5/8".</summary>
    Public Property TubeDiam As String
    ''' <summary>Tube wall thickness, in.</summary>
    Public Property TubeWallThick As Single
    Public Property TubeSurface As String

    ' tube outside diameter, face (along the fin height) and row (along the air flow) spacing, in
    Private sngTubeOD, sngFaceSpacing, sngRowSpacing As Single
    ' fin share of the external surface
    Private dblFinAreaRatio As Double
    ' circuitings: column 1 circuit ratio, 2 tubes per circuit, 3 circuits, 4 tubes left
    Private sngCircuits(20, 4) As Single

    ''' <summary>Tube inside diameter, in.</summary>
    Public ReadOnly Property TubeID As Single
    ''' <summary>Whole tubes in one row of the face.</summary>
    Public ReadOnly Property TubesInRow As Short
    ''' <summary>External surface (fins and bare tube) per ft² of face per row, ft².</summary>
    Public ReadOnly Property A0OverAfNr As Double
    ''' <summary>External surface over internal (bore) surface.</summary>
    Public ReadOnly Property SurfaceRatio As Double
    ''' <summary>How many circuitings CalcPhysicalCircuits found (at most 20).</summary>
    Public ReadOnly Property GoodPhysicalCircuits As Short

    ''' <summary>
    ''' Row i (1 to GoodPhysicalCircuits, fewest tubes per circuit first) of the circuitings:
    ''' column 1 circuit ratio (rows / tubes per circuit), 2 tubes per circuit, 3 circuits, 4 tubes
    ''' left over.
    ''' </summary>
    Public ReadOnly Property PhysicalCircuit(ByVal i As Short, ByVal column As Short) As Single
        Get
            Return sngCircuits(i, column)
        End Get
    End Property

    ''' <summary>
    ''' Tube OD and the face × row spacing of a tube size, in inches; False for an unknown size.
    ''' </summary>
    Public Shared Function GetTubeSpacing(ByVal tubeDia As String, ByRef tubeOD As Single, ByRef faceSpacing As Single, ByRef rowSpacing As Single) As Boolean
        Select Case Trim(tubeDia)
            Case "3/8"
                tubeOD = 0.375 : faceSpacing = 1.0 : rowSpacing = 0.866
            Case "1/2"
                tubeOD = 0.5 : faceSpacing = 1.25 : rowSpacing = 1.083
            Case "5/8"
                tubeOD = 0.625 : faceSpacing = 1.5 : rowSpacing = 1.299
            Case Else
                Return False
        End Select
        Return True
    End Function

    Public Sub SetPhysicalProperties()
        If Not GetTubeSpacing(TubeDiam, sngTubeOD, sngFaceSpacing, sngRowSpacing) Then Exit Sub

        _TubeID = sngTubeOD - 2 * TubeWallThick
        _TubesInRow = CShort(Int(FH / sngFaceSpacing))

        ' Per ft² of face and one row: 12 / face spacing tubes cross the face, and 12 × FPI fins
        ' run along each foot. Each fin has two faces of height × row depth less the tube holes;
        ' the bare tube shows between the fins. Areas in in², then divided by 144.
        Dim tubesPerFoot As Double = 12 / sngFaceSpacing
        Dim finArea As Double = 12 * FPI * 2 * (12 * sngRowSpacing - tubesPerFoot * Math.PI / 4 * sngTubeOD ^ 2)
        Dim tubeArea As Double = tubesPerFoot * Math.PI * sngTubeOD * (12 - 12 * FPI * FinThickness)
        Dim boreArea As Double = tubesPerFoot * Math.PI * _TubeID * 12

        _A0OverAfNr = (finArea + tubeArea) / 144
        dblFinAreaRatio = finArea / (finArea + tubeArea)
        _SurfaceRatio = (finArea + tubeArea) / boreArea
    End Sub

    Public Sub CalcPhysicalCircuits()
        Dim totalTubes As Integer = CInt(TubesInRow) * NumRows
        Dim tubesPerCircuit As Integer
        Dim passes As Integer = 0

        ReDim sngCircuits(20, 4)
        _GoodPhysicalCircuits = 0
        ' Whole passes through the coil depth: half the rows (even rows only), the rows, then 2, 3,
        ' … times the rows, up to all the tubes; the 20 with the fewest tubes per circuit are kept.
        If NumRows Mod 2 = 0 Then passes = -1
        Do
            tubesPerCircuit = If(passes = -1, NumRows \ 2, NumRows * passes)
            If tubesPerCircuit > totalTubes Or _GoodPhysicalCircuits = 20 Then Exit Do
            If tubesPerCircuit > 0 Then
                _GoodPhysicalCircuits += 1
                sngCircuits(_GoodPhysicalCircuits, 1) = CSng(NumRows / tubesPerCircuit)
                sngCircuits(_GoodPhysicalCircuits, 2) = tubesPerCircuit
                sngCircuits(_GoodPhysicalCircuits, 3) = totalTubes \ tubesPerCircuit
                sngCircuits(_GoodPhysicalCircuits, 4) = totalTubes Mod tubesPerCircuit
            End If
            passes = If(passes = -1, 1, passes + 1)
        Loop
    End Sub

    ''' <summary>
    ''' Fin (metal) resistance referred to the external surface, h·ft²·°F/Btu, for an air-side
    ''' conductance in Btu/(h·ft²·°F): plate-fin efficiency through Schmidt's equivalent circular
    ''' fin, then the surface efficiency, (1 − ηs) / (ηs × h).
    ''' </summary>
    Public Function GetRm(ByVal airConductance As Double) As Double
        Dim finConductivity As Double = If(Trim(FinMaterial) = "CU", 223, 118)
        Dim tubeRadius As Double = sngTubeOD / 2 + FinThickness
        ' circular fin of the same area as the tube's share of the sheet
        Dim finRadius As Double = Math.Sqrt(sngFaceSpacing * sngRowSpacing / Math.PI)
        Dim radiusRatio As Double = finRadius / tubeRadius
        Dim finParameter As Double = Math.Sqrt(2 * airConductance / (finConductivity * FinThickness / 12))
        Dim phi As Double = (radiusRatio - 1) * (1 + 0.35 * Math.Log(radiusRatio))
        Dim mrPhi As Double = finParameter * tubeRadius / 12 * phi
        Dim finEfficiency As Double = Math.Tanh(mrPhi) / mrPhi
        Dim surfaceEfficiency As Double = 1 - dblFinAreaRatio * (1 - finEfficiency)

        GetRm = (1 - surfaceEfficiency) / (surfaceEfficiency * airConductance)
    End Function

End Class
