' Holds the coil calculation's public input setters and result getters, plus two checks that add
' warnings to a shared error text. Every setter shown, except Elevation, FluidFoulingFactor,
' DesiredLWT, DesiredGPM, DesiredPD, bolConnectSizingMethodChanged and validCircuitCount, stores
' its value and raises bolChangedFlag. The result functions from GetQT to GetLeavingLiquidVelocity
' test that flag and, when it is set, run SetSCFM (and, except in GetSCFM, then GetCapacity)
' before returning a stored field, so results are recalculated on the next read. The Out
' properties and notices only return fields filled elsewhere and trigger no calculation.
' CheckTubeWallSurfaceTemp and CheckFHFL both add to intErrorNum and strARIError, which
' GetARIErrorMessage returns. Option Compare Text makes every string comparison here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class PRINOVIO_CWCoil

#Region "   Global variables"

    'Var. type definitions

    'String Variables

    'Serpentine variables

    ''Serpentine Pressure Drop variables

    'FFI variables
#End Region

    ''' <summary>
    ''' Chooses a freezing-limit temperature in °F for the selected glycol from 10-percent bands of
    ''' glycol percentage. Each band passes GlycolProp.LI the percentage and that band's two
    ''' endpoint temperatures. It then flags the coil when tubeWallSurfaceTemp falls below that
    ''' limit, using whatever wall temperature was last stored in that field.
    ''' </summary>
    Private Sub CheckTubeWallSurfaceTemp()

        'Description: Checks the Tube wall temperature to make sure that it doesn't go below the Dewpoint of the Fluid
        'used.  If it does, the Engine sends off a warning that icing my occur.  the temperature level was determined
        'as discussed in the engineering document found in the ARI certification folder or in the source folder

        'Input: Liquid type, Glycol Percentage, Tube Wall Surface Temperature
        'Output: Error message if the temperature of the fluid reaches the wall of the fluid going below its specified 
        'dewpoint temperature
        'date: 9/29/98

        Dim dewTemp As Single

        ' Under Option Compare Text this matches any casing, and the GlycolType setter has already
        ' upper-cased the name.
        If (strGlycolType = "PROPYLENE") Then
            ' Percentages 0 through 60 are covered. Any other value matches no Case, so dewTemp
            ' keeps the Single default of 0 and the check below compares against 0°F.
            Select Case intGlycolPercentage
                Case 0 To 9
                    dewTemp = GlycolProp.LI(intGlycolPercentage, 32, 26)
                Case 10 To 19
                    dewTemp = GlycolProp.LI(intGlycolPercentage, 26, 18)
                Case 20 To 29
                    dewTemp = GlycolProp.LI(intGlycolPercentage, 18, 7)
                Case 30 To 39
                    dewTemp = GlycolProp.LI(intGlycolPercentage, 7, -8)
                Case 40 To 49
                    dewTemp = GlycolProp.LI(intGlycolPercentage, -8, -29)
                Case 50 To 59
                    dewTemp = GlycolProp.LI(intGlycolPercentage, -29, -55)
                ' At exactly 60 percent the limit is fixed at -55°F, the upper endpoint of the
                ' 50-59 band, instead of going through GlycolProp.LI.
                Case 60
                    dewTemp = -55
            End Select
        ElseIf (strGlycolType = "ETHYLENE") Then
            ' Ethylene uses the same band layout with its own endpoints and ends at -70°F for 60
            ' percent.
            Select Case intGlycolPercentage
                Case 0 To 9
                    dewTemp = GlycolProp.LI(intGlycolPercentage, 32, 23)
                Case 10 To 19
                    dewTemp = GlycolProp.LI(intGlycolPercentage, 23, 14)
                Case 20 To 29
                    dewTemp = GlycolProp.LI(intGlycolPercentage, 14, 2)
                Case 30 To 39
                    dewTemp = GlycolProp.LI(intGlycolPercentage, 2, -13)
                Case 40 To 49
                    dewTemp = GlycolProp.LI(intGlycolPercentage, -13, -36)
                Case 50 To 59
                    dewTemp = GlycolProp.LI(intGlycolPercentage, -36, -70)
                Case 60
                    dewTemp = -70
            End Select
        Else
            ' Any other fluid type string, including an empty one, leaves before the comparison,
            ' so no tube-temperature warning is ever added for it.
            Exit Sub
        End If

        ' The comparison is strict. With 60 percent propylene the limit is -55, so a wall at -56
        ' is flagged and a wall at exactly -55 is not.
        If (tubeWallSurfaceTemp < dewTemp) Then
            intErrorNum = intErrorNum + 1
            ' Warnings accumulate as comma-terminated fragments, for example "Tube Temp < -55°F,
            ' ". Each failing call appends another fragment and adds one to the count.
            strARIError = strARIError & String.Format("Tube Temp < {0}°F, ", dewTemp)
        End If
    End Sub

    ''' <summary>
    ''' Adds an error fragment in the same way as the tube check when the fin height exceeds the fin
    ''' length. Equal values pass.
    ''' </summary>
    Private Sub CheckFHFL()
        'Flags a Fin Height that is greater than the Fin Length as an error.

        If (sngFinHeight > sngFinLength) Then
            ' This is the same counter the tube check uses, so intErrorNum totals both kinds of
            ' warning.
            intErrorNum = intErrorNum + 1
            strARIError = strARIError & "FH > FL, "
        End If
    End Sub

    ''' <summary>
    ''' Delegates entirely to ValidARIRange and does not test bolChangedFlag first, unlike the
    ''' result getters below.
    ''' </summary>
    Public Function GetARICert() As AhriCertificationLevel

        Return ValidARIRange()

    End Function

    ''' <summary>
    ''' Returns the accumulated fragments exactly as stored, including the trailing ", " after the
    ''' last one.
    ''' </summary>
    Public Function GetARIErrorMessage() As String

        ' Returns the Error message
        GetARIErrorMessage = strARIError

    End Function

    ''' <summary>
    ''' Returns the field as last stored, with no recalculation.
    ''' </summary>
    Public Function GetARICertMessage() As String

        ' Returns the ARI certification Level of the Coil
        GetARICertMessage = strARICertMessage

    End Function

    ''' <summary>
    ''' Reads total capacity lazily. When bolChangedFlag is set, SetSCFM runs before GetCapacity,
    ''' the same order every recalculating getter here uses.
    ''' </summary>
    Public Function GetQT() As Single

        If (bolChangedFlag = True) Then
            Call SetSCFM()
            GetCapacity()
        End If
        GetQT = sngCalcTotalQt

    End Function

    Public Function GetQs() As Single

        If (bolChangedFlag = True) Then
            Call SetSCFM()
            GetCapacity()
        End If
        GetQs = sngCalcTotalQs

    End Function

    ''' <summary>
    ''' Unlike the other result getters, this runs only SetSCFM on a change and not GetCapacity.
    ''' </summary>
    Public Function GetSCFM() As Single

        If bolChangedFlag = True Then
            SetSCFM()
        End If
        ' The value is scaled by the CoilQty count. A stored 2000 with CoilQty 3 returns 6000, and
        ' CoilQty 0 returns 0.
        GetSCFM = sngSCFM * intNumberOfBanks

    End Function

    ''' <summary>
    ''' Face velocity follows the same lazy-recalculation pattern as GetQT.
    ''' </summary>
    Public Function GetFV() As Single

        If bolChangedFlag = True Then
            SetSCFM()
            GetCapacity()
        End If
        GetFV = sngActFaceVelocity

    End Function

    ''' <summary>
    ''' Returns the Leaving Dry Bulb Temperature
    ''' </summary>
    ''' <returns>Single</returns>
    Public Function GetLDB() As Single

        If bolChangedFlag = True Then
            SetSCFM()
            GetCapacity()
        End If
        GetLDB = sngCalcLDB

    End Function

    ''' <summary>
    ''' Returns the Airside Pressure Drop
    ''' </summary>
    ''' <returns>Single</returns>
    Public Function GetAirPD() As Single

        If bolChangedFlag = True Then
            SetSCFM()
            GetCapacity()
        End If
        GetAirPD = sngAirsidePD

    End Function

    Public Function GetFluidPD() As Single

        If bolChangedFlag = True Then
            SetSCFM()
            GetCapacity()
        End If
        GetFluidPD = sngTubesidePD

    End Function

    Public Function GetLWB() As Single

        If bolChangedFlag = True Then
            SetSCFM()
            GetCapacity()
        End If
        GetLWB = sngCalcLWB

    End Function

    Public Function GetLeavingLiquidTemp() As Single

        If bolChangedFlag = True Then
            SetSCFM()
            GetCapacity()
        End If
        ' Returns sngLWT. The DesiredLWT setter writes a different field, sngDesiredLWT, which
        ' this getter never reads.
        GetLeavingLiquidTemp = sngLWT

    End Function

    Public Function GetGPM() As Single


        If bolChangedFlag = True Then
            SetSCFM()
            GetCapacity()
        End If
        ' sngGPM is shared: both the GPM and DesiredGPM setters write it. This returns the field's
        ' value as it stands after any recalculation.
        GetGPM = sngGPM

    End Function

    Public Function GetLeavingLiquidVelocity() As Single

        If bolChangedFlag = True Then
            SetSCFM()
            GetCapacity()
        End If
        GetLeavingLiquidVelocity = sngGlycolVelocity

    End Function

    ''' <summary>
    ''' This setter and the ones after it store the value and raise bolChangedFlag so the next
    ''' result getter recalculates. They do no validation or range checking.
    ''' </summary>
    Public WriteOnly Property EnableDebug() As Boolean
        Set(ByVal Value As Boolean)
            bolEnableDebug = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property ProgramLimits() As Boolean
        Set(ByVal Value As Boolean)
            bolProgramLimits = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property RatingMode() As Boolean
        Set(ByVal Value As Boolean)
            bolRatingMode = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property CoilType() As String
        Set(ByVal Value As String)
            ' Upper-cased on entry so the stored code has a uniform case, like most of the text
            ' inputs here.
            strCoilType = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property

    Public Property NumRows() As Short
        Get
            NumRows = intRows
        End Get
        Set(ByVal Value As Short)
            intRows = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property CoilQty() As Short
        Set(ByVal Value As Short)
            ' This count is the multiplier that GetSCFM applies.
            intNumberOfBanks = Value
            bolChangedFlag = True
        End Set
    End Property

    ''' <summary>
    ''' Sets the Fin Height of the Coil
    ''' </summary>
    ''' <value>Double</value>
    Public WriteOnly Property FinH() As Double
        Set(ByVal Value As Double)
            sngFinHeight = Value
            bolChangedFlag = True
        End Set
    End Property
    ''' <summary>
    ''' Sets the Fin Length of the coil
    ''' </summary>
    ''' <value>Double</value>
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
            ' Converts inches of mercury to psi, taking one atmosphere as 29.921 inHg = 14.696
            ' psi. For example, 29.921 gives 14.696 and 25 gives about 12.279. Both the given
            ' value and the converted value are kept.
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

    ''' <summary>
    ''' Sets and Gets the Entering Wet Bulb (EWB) of Air
    ''' </summary>
    ''' <value>Single (Ewb)</value>
    Public Property EWB() As Single
        Get
            EWB = sngEWB
        End Get
        Set(ByVal Value As Single)
            sngEWB = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property EWT() As Single
        Set(ByVal Value As Single)
            sngEWT = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property WaterDT() As Single
        Set(ByVal Value As Single)
            sngWaterDT = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property GPM() As Single
        Set(ByVal Value As Single)
            ' Writes the same field as DesiredGPM, but only this setter raises the change flag.
            sngGPM = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property GlycolType() As String
        Set(ByVal Value As String)
            strGlycolType = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property GlycolPerc() As Short
        Set(ByVal Value As Short)
            intGlycolPercentage = Value
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property CalcGPM() As Boolean
        Set(ByVal Value As Boolean)
            bolCalcGPM = Value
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

    Public WriteOnly Property DesiredMaxPD() As Single
        Set(ByVal Value As Single)
            sngDesiredMaxPD = Value
            bolChangedFlag = True
        End Set
    End Property
    Public WriteOnly Property FinMaterial() As String
        Set(ByVal Value As String)
            ' Stored without upper-casing, unlike the other text codes, so the text appears in
            ' ModelNumber exactly as given.
            strFinMaterial = Value
            bolChangedFlag = True
        End Set
    End Property

    Public Property FPI() As Short
        Get
            FPI = intFPI
        End Get
        Set(ByVal Value As Short)
            intFPI = Value
            bolChangedFlag = True
        End Set
    End Property

    ''' <summary>
    ''' Sets the Fin Thickness
    ''' </summary>
    ''' <value>Double (Thickness)</value>
    Public WriteOnly Property FinThickness() As Double
        Set(ByVal Value As Double)
            sngFinThickness = Value
            bolChangedFlag = True
        End Set
    End Property

    Public Property FinType() As String
        Get
            Return strFinType
        End Get
        Set(ByVal Value As String)
            strFinType = UCase(Value)
            bolChangedFlag = True
        End Set
    End Property

    Public WriteOnly Property TubeDiam() As String
        Set(ByVal Value As String)
            ' Stored as given, and FinConfiguration, TubeConstruction and ModelNumber compare it
            ' against exact fraction spellings such as "1/2" and "1-1/8".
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
            ' Unlike most setters, this does not raise bolChangedFlag, so changing only the
            ' elevation leaves the current results in place until some flagged input changes.
            intElevation = Value
        End Set
    End Property

    Public WriteOnly Property TubeWallThick() As Single
        Set(ByVal Value As Single)
            sngTubeWallThickness = Value
            bolChangedFlag = True
        End Set
    End Property

    Public ReadOnly Property TubeWallSurfaceTemperature() As Single
        Get
            ' Returns the same field the tube-wall check compares against. Reading it triggers no
            ' calculation.
            Return tubeWallSurfaceTemp
        End Get
    End Property

    Public ReadOnly Property FinSurfaceTemperature() As Single
        Get
            Return (finSurfaceTemp)
        End Get
    End Property

    Public Property CircuitRatio() As Single
        Get
            CircuitRatio = sngCircuitRatio
        End Get
        Set(ByVal Value As Single)
            sngCircuitRatio = Value
            bolChangedFlag = True
        End Set
    End Property

    Public Property DesiredCircuitRatio() As Single
        Get
            DesiredCircuitRatio = sngDesiredCircuitRatio
        End Get
        Set(ByVal Value As Single)
            sngDesiredCircuitRatio = Value
            bolChangedFlag = True
        End Set
    End Property

    Public Property ConnectSizingMethod() As String
        Get
            Return strConnectSizingMethod
        End Get
        Set(ByVal Value As String)
            strConnectSizingMethod = Value
            bolChangedFlag = True
        End Set
    End Property

    Public Property ConnectSize() As Single
        Get
            ConnectSize = sngConnectSize
        End Get
        Set(ByVal Value As Single)
            ' The setter writes sngGivenConnectSize while the getter reads sngConnectSize. Reading
            ' right after setting therefore returns whatever sngConnectSize last held, not the
            ' value just given.
            sngGivenConnectSize = Value
            bolChangedFlag = True
        End Set
    End Property

    ''' <summary>
    ''' Sets and Gets the Number of Connections
    ''' </summary>
    ''' <value>Short (NumConnect)</value>
    Public Property ConnectNum() As Short
        Get
            ' Same split as ConnectSize: setting writes intGivenNumConnections, while reading
            ' returns intNumConnections.
            ConnectNum = intNumConnections
        End Get
        Set(ByVal Value As Short)
            intGivenNumConnections = Value
            bolChangedFlag = True
        End Set
    End Property

    Public Property ConnMaterialType() As String
        Get
            Return strConnMaterialType
        End Get
        Set(ByVal Value As String)
            strConnMaterialType = Value
            bolChangedFlag = True
        End Set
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
            GoodCircuits = intGoodCircuits
        End Get
    End Property

    Public ReadOnly Property TubesLeft() As Short
        Get
            TubesLeft = intTubesLeft
        End Get
    End Property

    Public ReadOnly Property CircuitingInfo() As Single(,)
        Get
            ' Clone hands the caller a separate copy of the sngSerp array, so editing the returned
            ' Single(,) does not change the stored circuiting table.
            CircuitingInfo = CType(sngSerp.Clone, Single(,))
        End Get
    End Property

    Public ReadOnly Property SelectionError() As Boolean
        Get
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

    Public ReadOnly Property ConfigurationErrorDescription() As String
        Get
            Return strConfigurationErrorDescription
        End Get
    End Property

    ''' <summary>
    ''' Public wrapper over bConnectSizingMethodChanged. Setting it does not raise bolChangedFlag,
    ''' and ConnectSizingMethodChanged below reads the same value.
    ''' </summary>
    Public Property bolConnectSizingMethodChanged As Boolean
        Get
            Return bConnectSizingMethodChanged
        End Get
        Set(ByVal Value As Boolean)
            bConnectSizingMethodChanged = Value
        End Set
    End Property

    Public ReadOnly Property ConnectSizingMethodChanged As Boolean
        Get
            Return bolConnectSizingMethodChanged
        End Get
    End Property

    Public ReadOnly Property ValidCircuitNotice() As String
        Get
            ValidCircuitNotice = strValidCircuitNotice
        End Get
    End Property

    Public ReadOnly Property GlycolNotice() As String
        Get
            GlycolNotice = strGlycolNotice
        End Get
    End Property

    Public ReadOnly Property FluidVelocityNotice() As String
        Get
            FluidVelocityNotice = strFluidVelocityNotice
        End Get
    End Property

    Public ReadOnly Property SelectionNotice() As String
        Get
            SelectionNotice = strSelectionNotice
        End Get
    End Property

    Public ReadOnly Property FinConfiguration() As String
        Get
            ' Matches only these spellings of the diameter text. "5/8" and "1-1/8" both give the
            ' waffle description, while "3/8" or any other text gives "NA".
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
            ' Only the 1/2 and 5/8 diameters report Smooth; 3/8, 1-1/8 and anything else report
            ' NA.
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

    Public WriteOnly Property FluidFoulingFactor() As Single
        Set(ByVal Value As Single)
            ' This setter and the three after it store their value without raising bolChangedFlag,
            ' so they do not by themselves cause the result getters to recalculate.
            ffi = Value
        End Set
    End Property

    Public WriteOnly Property DesiredLWT() As Single
        Set(ByVal Value As Single)
            sngDesiredLWT = Value
        End Set
    End Property

    Public WriteOnly Property DesiredGPM() As Single
        Set(ByVal Value As Single)
            ' Writes sngGPM, the same field used by the GPM setter and GetGPM, but leaves
            ' bolChangedFlag untouched.
            sngGPM = Value
        End Set
    End Property

    Public WriteOnly Property DesiredPD() As Single
        Set(ByVal Value As Single)
            sngDesiredPD = Value
        End Set
    End Property

    Public ReadOnly Property OutACFM() As Double
        Get
            ' Each Out property only returns a field filled elsewhere; reading it triggers no
            ' calculation.
            OutACFM = dblOutACFM
        End Get
    End Property

    Public ReadOnly Property OutAPD() As Double
        Get
            OutAPD = dblOutAPD
        End Get
    End Property

    Public ReadOnly Property OutTCollar() As Double
        Get
            OutTCollar = dblOutTCollar
        End Get
    End Property

    Public ReadOnly Property OutFaceVelocity() As Double
        Get
            OutFaceVelocity = dblOutFaceVelocity
        End Get
    End Property

    Public ReadOnly Property OutFluidPD() As Double
        Get
            OutFluidPD = dblOutFluidPD
        End Get
    End Property

    Public ReadOnly Property OutFluidVelocity() As Double
        Get
            OutFluidVelocity = dblOutFluidVelocity
        End Get
    End Property

    Public ReadOnly Property OutFluidVol() As Double
        Get
            OutFluidVol = dblOutFluidVol
        End Get
    End Property

    Public ReadOnly Property OutFPI() As Integer
        Get
            OutFPI = intOutFPI
        End Get
    End Property

    Public ReadOnly Property OutGPM() As Double
        Get
            OutGPM = dblOutGPM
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

    Public ReadOnly Property OutLWT() As Double
        Get
            OutLWT = dblOutLWT
        End Get
    End Property

    Public ReadOnly Property OutQS() As Double
        Get
            OutQS = dblOutQS
        End Get
    End Property

    Public ReadOnly Property OutQT() As Double
        Get
            OutQT = dblOutQT
        End Get
    End Property

    Public ReadOnly Property OutReturnConn() As String
        Get
            OutReturnConn = strOutReturnConn
        End Get
    End Property

    Public ReadOnly Property OutRows() As Integer
        Get
            OutRows = intOutRows
        End Get
    End Property

    Public ReadOnly Property OutSCFM() As Double
        Get
            OutSCFM = dblOutSCFM
        End Get
    End Property

    Public ReadOnly Property OutSupplyConn() As String
        Get
            OutSupplyConn = strOutSupplyConn
        End Get
    End Property

    Public Property validCircuitCount() As Integer
        Get
            Return _validCircuitCount
        End Get
        Set(ByVal value As Integer)
            ' Stored and returned exactly as given, and setting it does not raise bolChangedFlag.
            _validCircuitCount = value
        End Set
    End Property

    Public ReadOnly Property ModelNumber() As String
        Get
            ' The tube code stays "5" for any diameter not listed below.
            Dim tubeCode As String = "5"

            ' Maps the diameter text to the leading model digit: 5/8 to 5, 1/2 to 4, 3/8 to 3 and
            ' 1-1/8 to 9. Any other text keeps the default 5.
            Select Case strTubeDia
                Case "5/8"
                    tubeCode = "5"
                Case "1/2"
                    tubeCode = "4"
                Case "3/8"
                    tubeCode = "3"
                Case "1-1/8"
                    tubeCode = "9"
            End Select
            ' For 1/2 tube, 4 rows, CircuitRatio 0.5, 24 by 48 fins, 12 FPI and material
            ' "Aluminum", this builds "4WC - 8 - 24 x 48 x 4 - 12 Aluminum". The second field is
            ' CInt(rows / CircuitRatio). It rounds half to even, so 5 / 2 = 2.5 gives 2, and it
            ' throws OverflowException when CircuitRatio is 0. Str puts a leading space before
            ' positive numbers, which Trim removes. Trim on the Single sizes converts them to text
            ' implicitly under Option Strict Off.
            ModelNumber = Trim(tubeCode) + "WC - " + CStr(CInt(NumRows / sngCircuitRatio)) + " - " + Trim(sngFinHeight) + " x " + Trim(sngFinLength) + " x " + Trim(Str(intRows)) + " - " + Trim(Str(intFPI)) + " " + strFinMaterial

        End Get
    End Property

End Class
