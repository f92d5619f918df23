Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' Air-side resistances of a plate-fin coil, h·ft²·°F/Btu, from the Gray and Webb (1986)
''' Colburn-factor correlation for plain plate fins on staggered round tubes, at standard air.
''' </summary>
Public Class RaDRaW

    Public Property CoilType As String
    ''' <summary>"STANDARD" (plain) or "ENHANCED" (louvered).</summary>
    Public Property FinType As String
    Public Property TubeDia As String
    Public Property FPI As Short
    Public Property Rows As Short
    ''' <summary>Standard face velocity, fpm.</summary>
    Public Property FaceVelocity As Single

    ' nominal fin thickness (in) for the free-flow area and collar diameter
    Private Const cstFinThickness As Double = 0.006
    ' standard air: density lb/ft³, viscosity lb/(ft·h), specific heat Btu/(lb·°F), Prandtl number
    Private Const cstAirDensity As Double = 0.075
    Private Const cstAirViscosity As Double = 0.0437
    Private Const cstAirSpecHeat As Double = 0.24
    Private Const cstAirPrandtl As Double = 0.71
    ' louvered fins carry about 1.5 times the plain-fin Colburn factor
    Private Const cstEnhancedFactor As Double = 1.5

    Private strConfigurationErrorDescription As String = ""

    ''' <summary>Dry air-side resistance, 1 / h.</summary>
    Public ReadOnly Property RaD As Double
        Get
            Return 1 / AirConductance()
        End Get
    End Property

    ''' <summary>
    ''' Wet air-side resistance in the same units. With a Lewis number of one the wet surface
    ''' keeps the dry sensible coefficient; the callers carry the moisture on an enthalpy basis.
    ''' </summary>
    Public ReadOnly Property RaW As Double
        Get
            Return RaD
        End Get
    End Property

    Public ReadOnly Property ConfigurationError As Boolean
        Get
            AirConductance()
            Return strConfigurationErrorDescription <> ""
        End Get
    End Property

    Public ReadOnly Property ConfigurationErrorDescription As String
        Get
            AirConductance()
            Return strConfigurationErrorDescription
        End Get
    End Property

    ''' <summary>
    ''' The air-side coefficient, Btu/(h·ft²·°F), or 0 with a description when the inputs fall
    ''' outside what the correlation covers.
    ''' </summary>
    Private Function AirConductance() As Double
        Dim tubeOD, faceSpacing, rowSpacing As Single
        Dim collarDiameter, finSpacing, freeFlowRatio, massVelocity, reynolds, colburn As Double

        strConfigurationErrorDescription = ""
        If Not PhysicalConfig.GetTubeSpacing(TubeDia, tubeOD, faceSpacing, rowSpacing) Then
            strConfigurationErrorDescription = "Tube diameter " & TubeDia & " is not supported."
        ElseIf Trim(FinType) <> "STANDARD" And Trim(FinType) <> "ENHANCED" Then
            strConfigurationErrorDescription = "Fin type " & FinType & " is not supported."
        ElseIf FPI < 4 Or FPI > 18 Then
            strConfigurationErrorDescription = "Fins per inch of " & FPI & " is outside the range of 4 to 18."
        ElseIf Rows < 1 Or Rows > 12 Then
            strConfigurationErrorDescription = "Rows of " & Rows & " is outside the range of 1 to 12."
        Else
            collarDiameter = tubeOD + 2 * cstFinThickness
            finSpacing = 1 / FPI - cstFinThickness
            freeFlowRatio = (1 - collarDiameter / faceSpacing) * (1 - cstFinThickness * FPI)
            ' fpm × 60 gives ft/h; the mass velocity at the minimum free-flow area is lb/(h·ft²)
            massVelocity = cstAirDensity * FaceVelocity * 60 / freeFlowRatio
            reynolds = massVelocity * collarDiameter / 12 / cstAirViscosity
            If reynolds < 500 Or reynolds > 24700 Then
                strConfigurationErrorDescription = "Face velocity of " & FaceVelocity & " fpm is outside the range of the air-side correlation."
                Return 0
            End If
            colburn = 0.14 * reynolds ^ -0.328 * (faceSpacing / rowSpacing) ^ -0.502 * (finSpacing / collarDiameter) ^ 0.0312
            ' fewer than four rows: Gray and Webb's row correction
            If Rows < 4 Then
                colburn *= 0.991 * (2.24 * reynolds ^ -0.092 * (Rows / 4) ^ -0.031) ^ (0.607 * (4 - Rows))
            End If
            If Trim(FinType) = "ENHANCED" Then colburn *= cstEnhancedFactor
            Return colburn * massVelocity * cstAirSpecHeat / cstAirPrandtl ^ (2 / 3)
        End If
        Return 0
    End Function

End Class
