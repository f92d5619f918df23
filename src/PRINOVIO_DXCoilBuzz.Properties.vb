' Holds the public input and output surface of a direct-expansion coil calculation, kept in fields
' shared with the rest of the partial class. Each input setter stores its value and, apart from
' Elevation, DXCircuitSplit and validCircuitCount, raises bolChangedFlag. GetFluidPD is the one
' member here that reads that flag: when it is set, it runs SetSCFM and then GetCapacity before
' returning sngTubesidePD. The read-only result, notice and error properties only return what
' their fields hold when read, and never start a calculation. FinConfiguration, TubeConstruction
' and ModelNumber build text from the tube diameter and the geometry fields, and under Option
' Compare Text their string matches ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class PRINOVIO_DXCoilBuzz
    ''' <summary>
    ''' These private accessors give the rest of the class read or write access to the temperature
    ''' fields without recalculating anything.
    ''' </summary>
    Private Function GetSuctionTemp() As Single


        GetSuctionTemp = sngSatSuctionTemp

    End Function

    Private Function GetEnteringRefTemp() As Single

        GetEnteringRefTemp = sngEnteringRefTemp

    End Function

    ''' <summary>
    ''' TheTemp is only read, so passing it ByRef has no effect on the caller's variable.
    ''' </summary>
    Private Sub SetEnteringRefTemp(ByRef TheTemp As Single)

        sngEnteringRefTemp = TheTemp

    End Sub

    Private Function GetLiquidTemp() As Single

        GetLiquidTemp = sngLiquidTemp

    End Function
    ''' <summary>
    ''' Returns the tubeside pressure drop, recalculating first only when an input changed since
    ''' bolChangedFlag was last cleared; otherwise the stored sngTubesidePD is returned as is.
    ''' </summary>
    Public Function GetFluidPD() As Single

        If bolEnableDebug Then
            ' The file number is kept in the shared field intDebugFileNum, so it stays available
            ' to the routines called while the file is open. OpenMode.Output replaces any earlier
            ' file of the same name, which for 12 circuits is EvapDebug_CIR12.txt in the
            ' application folder.
            intDebugFileNum = FreeFile()
            FileOpen(intDebugFileNum, My.Application.Info.DirectoryPath & "\EvapDebug_CIR" & Trim(CStr(intNumberOfCircuits)) & ".txt", OpenMode.Output)
        End If
        ' SetSCFM runs before GetCapacity, in that order, and only when some setter has raised
        ' bolChangedFlag.
        If bolChangedFlag Then
            ' Call changed values
            Call SetSCFM()
            Call GetCapacity()
        End If
        GetFluidPD = sngTubesidePD

        If bolEnableDebug Then
            ' Closed only when bolEnableDebug is still true here, the same test used to open it.
            FileClose(intDebugFileNum)
        End If

    End Function
    Public WriteOnly Property SuperHeat() As Short
        Set(ByVal Value As Short)

            ' No range check is made, so zero or negative values are stored as given.
            intSuperHeat = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property ProgramLimits() As Boolean
        Set(ByVal Value As Boolean)

            bolProgramLimits = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property WebApp() As Boolean
        Set(ByVal Value As Boolean)

            bolWebApp = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property EnableDebug() As Boolean
        Set(ByVal Value As Boolean)

            ' GetFluidPD tests this before the change flag, so while it is true every GetFluidPD
            ' call opens and closes the debug file, even when nothing is recalculated.
            bolEnableDebug = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property ReturnAllGoodCircuits() As Boolean
        Set(ByVal Value As Boolean)

            bolReturnAllGoodCircuits = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property CoilType() As String
        Set(ByVal Value As String)

            ' UCase makes the stored text upper case, so "abc" is kept as "ABC".
            strCoilType = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property RefrigType() As String
        Set(ByVal Value As String)

            strRefrigType = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property
    ''' <summary>
    ''' The setter raises the change flag, and the getter returns intRows unchanged; ModelNumber
    ''' also reads the value through this property.
    ''' </summary>
    Public Property NumRows() As Short
        Set(ByVal Value As Short)

            intRows = Value
            bolChangedFlag = True
        End Set
        Get

            NumRows = intRows
        End Get
    End Property
    Public WriteOnly Property CoilQty() As Short
        Set(ByVal Value As Short)

            ' The coil quantity is stored in intNumberOfBanks.
            intNumberOfBanks = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property FinH() As Double
        Set(ByVal Value As Double)

            ' The fin height is stored in sngFinHeight, and ModelNumber prints it as text.
            sngFinHeight = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property FinL() As Double
        Set(ByVal Value As Double)

            sngFinLength = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property CFM() As Single
        Set(ByVal Value As Single)

            sngCFMProvided = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property CalcSCFM() As Boolean
        Set(ByVal Value As Boolean)

            bolCalcSCFM = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property BP() As Single
        Set(ByVal Value As Single)

            sngBPHG = Value
            ' Converts barometric pressure from inches of mercury to psia by scaling 29.921 inHg
            ' to 14.696 psia. For example, 25.0 inHg gives 25 / 29.921 * 14.696, about 12.28 psia.
            ' The result is stored as Single. sngBP changes only here, so it follows sngBPHG only
            ' when the value is set through BP.
            sngBP = sngBPHG / 29.921 * 14.696
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property EDB() As Single
        Set(ByVal Value As Single)

            sngEDB = Value
            bolChangedFlag = True
        End Set
    End Property
#Disable Warning IDE0022 ' Use expression body for method
    ''' <summary>
    ''' Unlike EDB, this property can also be read back.
    ''' </summary>
    Public Property EWB() As Single
#Enable Warning IDE0022 ' Use expression body for method
        Set(ByVal Value As Single)

            sngEWB = Value
            bolChangedFlag = True
        End Set
        Get

            EWB = sngEWB
        End Get
    End Property

    Public WriteOnly Property SuctionTemp() As Single
        Set(ByVal Value As Single)

            ' GetSuctionTemp reads back the value stored here.
            sngSatSuctionTemp = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property LiquidTemp() As Single
        Set(ByVal Value As Single)

            sngLiquidTemp = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property DesiredLDB() As Single
        Set(ByVal Value As Single)

            sngDesiredLDB = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property DesiredLWB() As Single
        Set(ByVal Value As Single)

            sngDesiredLWB = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property DesiredQt() As Single
        Set(ByVal Value As Single)

            sngDesiredQt = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property DesiredQs() As Single
        Set(ByVal Value As Single)

            sngDesiredQs = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property FinMaterial() As String
        Set(ByVal Value As String)

            ' Unlike most text setters, this one does not change case, so ModelNumber shows the
            ' material exactly as it was passed in.
            strFinMaterial = Value
            bolChangedFlag = True
        End Set
    End Property

    Public Property FPI() As Short
        Set(ByVal Value As Short)

            intFPI = Value
            bolChangedFlag = True
        End Set
        Get

            FPI = intFPI
        End Get
    End Property

    Public WriteOnly Property FinThickness() As Double
        Set(ByVal Value As Double)

            sngFinThickness = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property FinType() As String
        Set(ByVal Value As String)

            strFinType = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property TubeDiam() As String
        Set(ByVal Value As String)

            ' Kept without case change. FinConfiguration, TubeConstruction and ModelNumber compare
            ' it with exact strings such as "5/8", so spaces or other spellings match none of
            ' them.
            strTubeDia = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property TubeEnhancement() As String
        Set(ByVal Value As String)

            strTubeEnhancement = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property Elevation() As Short
        Set(ByVal Value As Short)

            ' This setter does not raise bolChangedFlag, so changing only the elevation does not
            ' make GetFluidPD recalculate.
            intElevation = Value
        End Set
    End Property

    Public WriteOnly Property TubeWallThick() As Single
        Set(ByVal Value As Single)

            sngTubeWallThickness = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property TubeSurface() As String
        Set(ByVal Value As String)

            strTubeSurface = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property

    Public Property CircuitRatio() As Single
        Set(ByVal value As Single)
            ' This value is the divisor in the circuit count that ModelNumber prints.
            sngCircuitRatio = value
            bolChangedFlag = True
        End Set
        Get
            CircuitRatio = sngCircuitRatio
        End Get
    End Property

    Public Property DesiredCircuitRatio() As Single
        Set(ByVal value As Single)
            sngDesiredCircuitRatio = value
            bolChangedFlag = True
        End Set
        Get
            DesiredCircuitRatio = sngDesiredCircuitRatio
        End Get
    End Property

    Public Property ConnectSize() As Single
        Set(ByVal value As Single)
            sngConnectSize = value
            bolChangedFlag = True
        End Set
        Get
            ConnectSize = sngConnectSize
        End Get
    End Property

    Public Property SuctionSize() As String
        Set(ByVal value As String)
            strSuctionSize = value
            bolChangedFlag = True
        End Set
        Get
            SuctionSize = strSuctionSize
        End Get
    End Property

    Public Property SuctionConn() As Single
        Set(ByVal value As Single)
            sngSuctionConn = value
            bolChangedFlag = True
        End Set
        Get
            SuctionConn = sngSuctionConn
        End Get
    End Property

#Disable Warning IDE0022 ' Use expression body for method
    Public Property CircuitingType() As String
#Enable Warning IDE0022 ' Use expression body for method
        Set(ByVal value As String)
            strCircuitingType = value
            bolChangedFlag = True
        End Set
        Get
            CircuitingType = strCircuitingType
        End Get
    End Property

    ''' <summary>
    ''' As the default property, an index on the object itself, such as coil(2), reads or writes
    ''' this element. Because Option Strict is Off, the Object value is converted implicitly when it
    ''' is stored, and an index outside the array bounds throws IndexOutOfRangeException.
    ''' </summary>
    Default Public Property DXCircuitPercent(ByVal i As Short) As Object
        Set(ByVal Value As Object)
            sngDXCircuitPercent(i) = Value
            bolChangedFlag = True
        End Set
        Get
            DXCircuitPercent = sngDXCircuitPercent(i)
        End Get
    End Property
    Public Property DXRefCharge(ByVal i As Short) As Object
        Set(ByVal Value As Object)
            sngDXRefCharge(i) = Value
            bolChangedFlag = True
        End Set
        Get
            DXRefCharge = sngDXRefCharge(i)
        End Get
    End Property

    Public Property DXCircuitSplit(ByVal i As Short) As Object
        Set(ByVal Value As Object)
            ' Unlike the two indexed properties above it, this setter leaves bolChangedFlag
            ' unchanged.
            strDXCircuitSplit(i) = Value
        End Set
        Get
            DXCircuitSplit = strDXCircuitSplit(i)
        End Get
    End Property

    Public WriteOnly Property Manufacturer() As String
        Set(ByVal Value As String)

            strManufacturer = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property Company() As String
        Set(ByVal Value As String)

            strCompany = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property Hand() As String
        Set(ByVal Value As String)

            strHand = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property
    Public ReadOnly Property GoodCircuits() As Short
        Get

            ' CShort throws OverflowException if intGoodCircuits is above 32767 or below -32768.
            GoodCircuits = CShort(intGoodCircuits)
        End Get
    End Property
    Public ReadOnly Property NumberOfCircuits() As Single
        Get

            NumberOfCircuits = intNumberOfCircuits
        End Get
    End Property
    Public ReadOnly Property CircuitingInfo() As Single(,)
        Get
            ' Clone returns a new array of Single values, so the caller can change the result
            ' without touching sngSerp.
            CircuitingInfo = CType(sngSerp.Clone(), Single(,))
        End Get
    End Property
    Public ReadOnly Property CircuitTable() As Single(,)
        Get
            CircuitTable = CType(sngCircuitTable.Clone(), Single(,))
        End Get
    End Property

    Public ReadOnly Property SelectionError() As Boolean
        Get

            ' Like the notice and error properties that follow, this returns whatever the last
            ' calculation left in its field.
            SelectionError = bolSelectionError
        End Get
    End Property
    Public ReadOnly Property CoilDoesDuty() As Boolean
        Get

            CoilDoesDuty = bolCoilDoesDuty
        End Get
    End Property
    Public ReadOnly Property ConfigurationError() As Boolean
        Get

            ConfigurationError = bolConfigurationError
        End Get
    End Property
    Public ReadOnly Property ForcedCircuiting() As Boolean
        Get

            ForcedCircuiting = bolForcedCircuiting
        End Get
    End Property
    Public ReadOnly Property ConfigurationErrorDescription() As String
        Get

            ConfigurationErrorDescription = strConfigurationErrorDescription
        End Get
    End Property
    Public ReadOnly Property ValidCircuitNotice() As String
        Get

            ValidCircuitNotice = strValidCircuitNotice
        End Get
    End Property
    Public ReadOnly Property RefrigPDNotice() As String
        Get

            RefrigPDNotice = strRefrigPDNotice
        End Get
    End Property
    Public ReadOnly Property RefrigTypeNotice() As String
        Get

            RefrigTypeNotice = strRefrigTypeNotice
        End Get
    End Property
    Public ReadOnly Property SelectionNotice() As String
        Get

            SelectionNotice = strSelectionNotice
        End Get
    End Property
    Public ReadOnly Property CircuitSplitError() As String
        Get

            CircuitSplitError = strCircuitSplitError
        End Get
    End Property
    Public ReadOnly Property PRINOVIOErrCode() As Short
        Get

            PRINOVIOErrCode = intPRINOVIOErrorCode
        End Get
    End Property
#Disable Warning IDE0022 ' Use expression body for method
    Public ReadOnly Property FinConfiguration() As String
#Enable Warning IDE0022 ' Use expression body for method
        Get

            ' Both "5/8" and "1-1/8" give the same description, and any other diameter, including
            ' "3/8", gives "NA".
            If strTubeDia = "1/2" Then
                FinConfiguration = "Sine Wave with Rippled Edge"
            ElseIf strTubeDia = "5/8" Then
                FinConfiguration = "Corrugated, Waffle with Straight Edge"
            ElseIf strTubeDia = "1-1/8" Then
                FinConfiguration = "Corrugated, Waffle with Straight Edge"
            Else
                FinConfiguration = "NA"
            End If

        End Get
    End Property

    Public ReadOnly Property TubeConstruction() As String
        Get

            ' Only "1/2" and "5/8" are reported as smooth, and every other diameter gives "NA".
            If strTubeDia = "1/2" Or strTubeDia = "5/8" Then
                TubeConstruction = "Smooth"
            Else
                TubeConstruction = "NA"
            End If

        End Get
    End Property

    Public ReadOnly Property TubeSpacing() As String
        Get
            TubeSpacing = strOutTubeSpacing
        End Get
    End Property

    ''' <summary>
    ''' This is a plain backing-field property, and setting it does not raise bolChangedFlag.
    ''' </summary>
    Public Property validCircuitCount() As Integer
        Get
            Return _validCircuitCount
        End Get
        Set(ByVal value As Integer)
            _validCircuitCount = value
        End Set
    End Property

    Public ReadOnly Property OutFluidPD() As Double
        Get
            ' Reading this or any other Out property does not run the calculation; it returns the
            ' field as it is.
            OutFluidPD = dblOutFluidPD
        End Get
    End Property

    Public ReadOnly Property OutRefrigerantVelocity() As Double
        Get
            OutRefrigerantVelocity = dblOutRefrigerantVelocity
        End Get
    End Property

    Public ReadOnly Property OutQT() As Double
        Get
            OutQT = dblOutQT
        End Get
    End Property

    Public ReadOnly Property OutQS() As Double
        Get
            OutQS = dblOutQS
        End Get
    End Property

    Public ReadOnly Property OutNCirc() As Double
        Get
            ' The integer circuit count is widened to Double on return.
            OutNCirc = intOutNCirc
        End Get
    End Property

    Public ReadOnly Property OutSCFM() As Double
        Get
            OutSCFM = dblOutSCFM
        End Get
    End Property

    Public ReadOnly Property OutACFM() As Double
        Get
            OutACFM = dblOutACFM
        End Get
    End Property

    Public ReadOnly Property OutRows() As Integer
        Get
            OutRows = intOutRows
        End Get
    End Property

    Public ReadOnly Property OutFPI() As Integer
        Get
            OutFPI = intOutFPI
        End Get
    End Property

    Public ReadOnly Property OutLDB() As Double
        Get
            OutLDB = dblOutLDB
        End Get
    End Property

    Public ReadOnly Property OutLWB() As Double
        Get
            OutLWB = dblOutLWB
        End Get
    End Property

    Public ReadOnly Property OutFaceVelocity() As Double
        Get
            OutFaceVelocity = dblOutFaceVelocity
        End Get
    End Property

    Public ReadOnly Property OutAPD() As Double
        Get
            OutAPD = dblOutAPD
        End Get
    End Property

    Public ReadOnly Property OutCIRLoad() As Double
        Get
            OutCIRLoad = sngCIRLoad
        End Get
    End Property

    Public ReadOnly Property OutTotalCoilRefCharge() As Double
        Get
            OutTotalCoilRefCharge = sngTotalCoilRefCharge
        End Get
    End Property

    Public Property DAFactoryUser() As Boolean
        Set(ByVal value As Boolean)
            isDAFactoryUser = value
            bolChangedFlag = True
        End Set
        Get
            Return isDAFactoryUser
        End Get
    End Property

    ''' <summary>
    ''' The result is built from the tube code, the circuit count, the fin height and length, the
    ''' rows, the FPI and the fin material.
    ''' </summary>
    Public ReadOnly Property ModelNumber() As String

        Get
            ' An unmatched tube diameter keeps the tube code "5".
            Dim tubeCode As String = "5"

            Select Case strTubeDia
                Case "5/8"
                    ' "5/8" is matched explicitly, although it gives the same code as the
                    ' unmatched case.
                    tubeCode = "5"
                Case "1/2"
                    tubeCode = "4"
                Case "3/8"
                    tubeCode = "3"
                Case "1-1/8"
                    tubeCode = "9"
            End Select

            ' Str puts a leading space before positive numbers, so Trim removes it. NumRows /
            ' sngCircuitRatio is a floating division that CInt rounds half to even: 5 / 2 = 2.5
            ' becomes 2, while 6 / 4 = 1.5 also becomes 2. A zero ratio makes the quotient
            ' infinite, and CInt then throws OverflowException. Example: tube "1/2", 4 rows, ratio
            ' 1, fin 24 by 36, FPI 10 and material "ALUMINUM" give "4DX - 4 - 24 x 36 x 4 - 10
            ' ALUMINUM".
            Return Trim(tubeCode) & "DX - " & CInt(NumRows / sngCircuitRatio) & " - " & Trim(CStr(sngFinHeight)) & " x " & Trim(CStr(sngFinLength)) & " x " & Trim(Str(intRows)) & " - " & Trim(Str(intFPI)) & " " & strFinMaterial
        End Get
    End Property

End Class
