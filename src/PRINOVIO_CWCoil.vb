Option Compare Text
Imports System.Math
Partial Public Class PRINOVIO_CWCoil

#Region "CLASS MEMBER VARIABLES"
    ' required leaving water temperature
    Private sngDesiredLWT As Single
    ' desired pressure drop
    Private sngDesiredPD As Single
    ' returned value for number of rows
    Private intOutRows As Integer
    ' returned value for number of fins per inch
    Private intOutFPI As Integer
    ' returned value for standard cubic feet per minute
    Private dblOutSCFM As Double
    ' returned value for actual cubic feet per minute
    Private dblOutACFM As Double
    ' returned value for coil rows
    Private dblOutRows As Double
    ' returned value for number of fins per inch
    Private dblOutFPI As Double
    ' returned value for fluid velocity in tubes in feet per second (or Meters per second)
    Private dblOutFluidVelocity As Double
    ' returned value for total capacity output in MBH
    Private dblOutQT As Double
    ' returned value for sensible capacity output in MBH
    Private dblOutQS As Double
    ' returned value for leaving air DBT in F or C
    Private dblOutLDB As Double
    ' returned value for leaving air WBT in F or C
    Private dblOutLWB As Double
    ' returned value for GPM
    Private dblOutGPM As Double
    ' returned value for LWT in deg F or C
    Private dblOutLWT As Double
    ' returned value for face velocity (fpm)
    Private dblOutFaceVelocity As Double
    ' returned value for waterside pressure drop
    Private dblOutFluidPD As Double
    ' returned value for airside pressure drop
    Private dblOutAPD As Double
    ' returned value for coil collar temperature
    Private dblOutTCollar As Double
    ' returned value for water volume
    Private dblOutFluidVol As Double
    ' returned value for supply connection size
    Private strOutSupplyConn As String
    ' returned value for return connection size
    Private strOutReturnConn As String
    ' returned value tube spacing
    Private strOutTubeSpacing As String
    ' construct Glycol Properties module
    Private GlyP As New GlycolProp
    ' construct airside pressure drop module
    Private AirPDrop As New AirPD
    ' construct fluidside pressure drop module
    Private FluidPDrop As New FluidPD
    ' construct Radius object
    Private clsRadRaw As New RaDRaW
    ' coil physical configuration object
    Private clsPhysConfig As New PhysicalConfig
    ' flag to indicate if input properties changed
    Private bolChangedFlag As Boolean
    ' flag for collar temp calculation mode
    Private bolRatingMode As Boolean
    ' if true "bolProgramLimits" - the response is within the program limitations
    Private bolProgramLimits As Boolean
    ' class error flags
    '################################################3
    Private bolSelectionError As Boolean ' selection error flag
    '################################################3
    ' flag to base the air mass flow on the actual air volume
    Private bolCalcSCFM As Boolean
    '################
    Private bolCalcGPM As Boolean
    ' to see if connection sizing method has just changed
    Private bConnectSizingMethodChanged As Boolean
    ' flag for configuration error
    Private bolConfigurationError As Boolean

    Private bolEnableDebug As Boolean
#End Region

#Region "CLASS STATE VARIABLES"
    ' FLAGS:
    ' flag to see if coil is doin it's duty
    Private bolCoilDoesDuty As Boolean
    ' flag to see if wpd is too much
    Private bolTooMuchWPD As Boolean
    ' flag to see if water velocity is too much
    Private bolTooMuchWV As Boolean
    ' flag to see if coil is fully wet
    Private bolFullyWet As Boolean
    ' flag to see if performance is greater than theoretical maximum (ESHP > EAH)
    Private bolCapTooHigh As Boolean
    ' flag to see if coil is fully dry
    Private bolFullyDry As Boolean
    '
    Private bolProblemInReduceCap As Boolean

    ' INTEGERS:
    ' number of good physical circuits
    Private intGoodCircuits As Short

    ' number of tube left out
    Private intTubesLeft As Short
    ' number of circuits (1 more than desired in some odd direction cases
    Private intNumberOfCircuits As Short
    ' number of electronic circuits when physical circuits are electronically combined
    Private intGoodPhysicalCircuits As Short
    ' number of rows
    Private intRows As Short
    ' number of banks of coil
    Private intNumberOfBanks As Short
    ' number of fins per inch
    Private intFPI As Short
    ' number of required water connections
    Private intNumConnections As Short
    ' circuit percentage of Glycol
    Private intGlycolPercentage As Short
    ' given, or user requested water connections number
    Private intGivenNumConnections As Short
    ' fin  fins per inch - minimum
    Private intFPImin As Short
    ' fin per inch - maximum
    Private intMaxFPI As Short
    ' altitude of units location
    Private intElevation As Short
    ' error number
    Private intErrorNum As Short

    '
    ' DOUBLES:
    ' mean glycol temperature (glycol specific heat val.
    Private dblMeanGT As Double
    ' entering air enthalpy (Btu/lb)
    Private dblEnteringAirEnth As Double
    ' leaving air enthalpy (Btu/lb)
    Private dblLeavingAirEnth As Double
    ' saturation enthalpy (Btu/lb) at the air dew point
    Private dblSatEnthAtDewPoint As Double
    ' air enthalpy at the boundary for dry/wet coil analysis (Btu/lb)
    Private dblAirEnthalpyBoun As Double
    ' dry coil area (sq. ft)
    Private dblDryCoilArea As Double
    'area across the flow (along X and Y axis)
    Private dblTotalCrossSectionalArea As Double
    ' Wet portion of coil area
    Private dblWetCoilArea As Double
    ' the dry coil heat transfer condutance for water to air
    Private dblRmD As Double
    ' heat transfer thermal resistance for dry coil
    Private dblRaD As Double
    ' heat transfer thermal resistance for wet coil (WATER SIDE)
    Private dblRaW As Double
    ' heat transfer condutance for wet coil
    Private dblRmW As Double
    ' coil Reynolds number
    Private dblReynoldsNum As Double

    ' SINGLES:
    ' barometric pressure in HG
    Private sngBPHG As Single
    ' barometric pressure in Pascals
    Private sngBP As Single
    ' customer requested CFM
    Private sngCFMProvided As Single
    ' calculated temporary CFM
    Private sngCFM As Single
    ' customer requested SCFM
    Private sngSCFM As Single
    ' air mass flow rate in pounds per hour
    Private sngAirMassFlow As Single
    ' EWB - entering air wet bulb temperature in Deg F or Deg C
    Private sngEWB As Single
    ' EDB - entering air dry bulb temperature in Deg F or Deg C
    Private sngEDB As Single
    ' EWT - entering water temperature in Deg F or Deg C
    Private sngEWT As Single
    ' LWT - leaving water temperature in Deg F or Deg C
    Private sngLWT As Single
    ' GPM - given or calculated water flow rate in gal/min or L/min
    Private sngGPM As Single
    ' WaterDT - fluid Delta T
    Private sngWaterDT As Single
    ' Finned Tube fin height (in or mm.)
    Private sngFinHeight As Single
    ' Finned Tube fin length (in or mm.) - coil length (direction of air flow)
    Private sngFinLength As Single
    ' standard face velocity (fpm)
    Private sngStdFaceVelocity As Single
    ' coil face area (sq. ft.)
    Private sngFaceArea As Single
    ' actual face velocity (fpm)
    Private sngActFaceVelocity As Single
    ' fin thickness in inches or millimeters
    Private sngFinThickness As Single
    ' tube wall thickness in inches or millimeters
    Private sngTubeWallThickness As Single
    ' water connection size in inches
    Private sngConnectSize As Single
    ' circuit ratio (GPM / the number of electronic circuits)
    Private sngCircuitRatio As Single
    Private sngDesiredCircuitRatio As Single
    ' water connection size customerc input
    Private sngGivenConnectSize As Single
    ' water connection material type
    Private strConnMaterialType As String
    Private cHDPsyTechDLL As Object

    ' matrix of serpentine, serpsPerBank must be / 2 for single row
    Private sngSerp(,) As Single
    ' water side calculated Qs
    Private sngCalcQs As Single
    ' water side calculated total Qs (both banks of coil)
    Private sngCalcTotalQs As Single
    ' water-side required Qs (requested capacity)
    Private sngDesiredQs As Single
    ' water side calculated Qt
    Private sngCalcQt As Single
    ' water side calculated total Qt (both banks of coil)
    Private sngCalcTotalQt As Single
    ' water side required Qt (requested capacity)
    Private sngDesiredQt As Single
    ' starting guess for CalcQT
    Private sngCalcInitialTotalHeatGuess As Single
    ' required LVT - leaving air wet bulb temp (F)
    Private sngDesiredLWB As Single, sngDesiredLDB As Single
    ' calculated leaving air WB (F)
    Private sngCalcLDB As Single, sngCalcLWB As Single
    ' minimum leaving air WB
    Private sngMinLWB As Single
    ' dew point of entering air
    Private sngEnteringAirDewPoint As Single
    ' the water velocity in tubes in feet per second (or Meters per second)
    Private sngGlycolVelocity As Single
    ' GlycolFlowRate
    Private sngTotalGlycolFlowRate As Single
    ' wet portion of coil
    Private sngWetPortion As Single
    ' total coil external area - combination of dry and wet units external area
    Private sngTotalExternalArea As Single
    ' waterside pressure drop
    Private sngTubesidePD As Single
    ' airside pressure drop
    Private sngAirsidePD As Single

    ' desired PD limit
    Private sngDesiredMaxPD As Single

    ' STRINGS:
    ' type of Glycol
    Private strGlycolType As String
    ' type of coil (cooling or heating)
    Private strCoilType As String
    ' fin material
    Private strFinMaterial As String
    ' finned tube diameter
    Private strTubeDia As String
    ' fin type
    Private strFinType As String
    ' tube enhancement
    Private strTubeEnhancement As String
    ' hand
    Private strHand As String
    ' manufacturer
    Private strManufacturer As String
    ' Company
    Private strCompany As String

    ' glycol notice
    Private strGlycolNotice As String
    ' fluid velocity notice
    Private strFluidVelocityNotice As String
    ' valid circuit notice
    Private strValidCircuitNotice As String
    ' selection notice
    Private strSelectionNotice As String
    ' connection sizing method
    Private strConnectSizingMethod As String
    ' AHRI error
    Private strARIError As String
    ' AHRI certification message
    Private strARICertMessage As String
    ' configuration error description
    Private strConfigurationErrorDescription As String

    ''' <summary>
    ''' This is added to the inverse tube-side coefficient when forming RmW.
    ''' </summary>
    Private ffi As Single
    Private tubeWallSurfaceTemp As Single
    ''' <summary>
    ''' This holds the last surface temperature from GetTotalExternalArea. It is first the mean
    ''' surface value, then replaced by the leaving-air surface value when a wet section is
    ''' computed.
    ''' </summary>
    Private finSurfaceTemp As Object
    Private IsSensible As Boolean
#End Region

#Region "ARI CONSTANTS AND VARIABLES"
    '*****************************************************************************************
    ' NOTE: THESE CONSTANTS ARE FOR CLASSIFYING A COIL AS BEING WITHIN THE ARI-410 SCOPE

#Region "COOLING COIL BOUNDARIES"
    '*****************************************************************************************
    ' COOLING COIL BOUNDARIES
    '*****************************************************************************************

    ' HUMIDITY RATIO
    ' specific humidity - lb water/lb air
    Private Const humidityRatio As Double = 3.85
    '*****************************************************************************************

    ' FLOW VELOCITY
    ' minimum fluid velocity in feet per second (or Meters per second)
    Private Const cstMinFldVel As Double = 2.5
    ' minimum face velocity in ARI range of conditions -fpm
    Private Const cstCoolARIminFV As Short = 100
    ' maximum face velocity in ARI range of conditions -fpm
    Private Const cstCoolARImaxFV As Short = 800

    Private Const cstSensibleCoolARImaxFV As Short = 1500
    '*****************************************************************************************

    ' TEMPERATURE OF SURROUNDING AIR
    ' minimum entering air dry bulb temperature in Deg F
    Private Const cstCoolARIminEDB As Short = 65
    ' maximum entering air dry bulb temperature in Deg F
    Private Const cstCoolARImaxEDB As Short = 120
    ' minimum entering air wet bulb temperature in Deg F
    Private Const cstCoolARIminEWB As Short = 60
    ' maximum entering air wet bulb temperature in Deg F
    Private Const cstCoolARImaxEWB As Short = 85
    ' maximum entering air wet bulb temperature in Deg F with glycol
    Private Const cstCoolARImaxEWBG As Short = 85
    '*****************************************************************************************

    ' FLUID VELOCITY
    ' minimum water velocity in feet per second
    Private Const cstCoolARIminWV As Short = 0
    ' maximum water velocity in feet per second
    Private Const cstCoolARImaxWV As Short = 6
    ' maximum glycol velocity in feet per second
    Private Const cstCoolARImaxGV As Short = 6
    '*****************************************************************************************

    ' TEMPERATURE OF ENTERING FLUID
    ' minimum entering water temperature in Deg F
    Private Const cstCoolARIminEWT As Short = 35
    ' maximum entering water temperature in Deg F
    Private Const cstCoolARImaxEWT As Short = 90
    ' minimum entering glycol temperature in Deg F
    Private Const cstCoolARIminEGT As Short = 0
    ' maximum entering glycol temperature in Deg F
    Private Const cstCoolARImaxEGT As Short = 90
    '*****************************************************************************************

    ' REYNOLDS NUMBER LIMITS
    ' minimum Glycol Reynolds number to be used with ARI 410
    Private Const cstCoolARIminReynoldsG As Short = 700
    ' minimum water Reynolds number to be used with ARI 410
    Private Const cstCoolARIminReynolds As Short = 3100

    'the next one came from ARI 410 2009
    Private Const AriMinFinSurfaceTemp As Single = 32
    Private Const AriFrostFinSurfaceTemp As Single = 35
#End Region

#End Region

#Region "COOLING COIL CONSTANTS"
    '*****************************************************************************************
    ' COOLING COIL BOUNDARIES

    ' TEMPERATURE OF SURROUNDING AIR
    ' minimum entering wet bulb temperature in Deg F
    Private Const cstCoolminEWB As Short = 45
    ' maximum entering wet bulb temperature in Deg F
    Private Const cstCoolmaxEWB As Short = 100

    'FLOW VELOCITY
    ' minimum fluid velocity in feet per second (or Meters per second)
    Private Const cstCoolminWV As Double = 0.5
    ' maximum fluid velocity in feet per second (or Meters per second)
    Private Const cstCoolmaxWV As Short = 6
    ' maximum glycol velocity in feet per second (or Meters per second)
    Private Const cstCoolmaxGV As Short = 6
    '*****************************************************************************************

    ' MINIMUM FIN PER INCH BOUNDARIES
    Private Const cstMin38FPI As Short = 8
    Private Const cstMin12FPI As Short = 8
    ' Min FPI for 5/8 OD tubing
    Private Const cstMin58FPI As Short = 6
    Private Const cstMin118FPI As Short = 6
    '*****************************************************************************************

    ' MAX ROW CONFIGURATIONS BOUNDARIES
    Private Const cstMax4CH As Double = 72.5
    Private Const cstMax5CH As Short = 72

    '*****************************************************************************************
    ' COOLING COIL BOUNDARIES
    '*****************************************************************************************
#End Region

    ' debug logging file writer
    Private debugFileStream As IO.FileStream
#Region "SATURATION PRESSURE CONSTANTS"
    '******************************************************************************************
    '   SATURATION PRESSURE CONSTANTS
    '******************************************************************************************
    '   SATURATION PRESSURE CONSTANTS FOR TEMPERATURE RANGE -100 to 32 DEG. F
    Private Const SaturationPressure_C1 As Double = -10214.16462
    Private Const SaturationPressure_C2 As Double = -4.89350301
    Private Const SaturationPressure_C3 As Double = -0.00537657944
    Private Const SaturationPressure_C4 As Double = 1.92023769E-07
    Private Const SaturationPressure_C5 As Double = 3.55758316E-10
    Private Const SaturationPressure_C6 As Double = -9.03446883E-14
    Private Const SaturationPressure_C7 As Double = 4.1635019
    ' SATURATION PRESSURE CONSTANTS FOR TEMPERATURE RANGE 32 to 392 DEG. F
    Private Const SaturationPressure_C8 As Double = -10440.39708
    Private Const SaturationPressure_C9 As Double = -11.2946496
    Private Const SaturationPressure_C10 As Double = -0.027022355
    Private Const SaturationPressure_C11 As Double = 1.289036E-05
    Private Const SaturationPressure_C12 As Double = -2.478068E-09
    Private Const SaturationPressure_C13 As Double = 6.5459673

#End Region

#Region "ARI-410 CLASSIFICATION CONSTANTS"
    '*****************************************************************************************
    ' ARI-410 CLASSIFICATION CONSTANTS
    Private Const ARICertified As String = "Certified in accordance with the AHRI Forced-Circulation Air-Cooling and Air-Heating Coils Certification Program which is based on AHRI Standard 410 within the Range of Standard Rating Conditions listed in Table 1 of the Standard.  Certified units may be found in the AHRI Directory at www.ahridirectory.org."
    Private Const ARICompliance As String = "Coil is outside the scope of AHRI Standard 410."
    Private Const ARINotCertified As String = "Coil is NOT certified by AHRI"
    Private Const NASNotCertified As String = "Coil is outside the scope of AHRI Standard 410. The calculations used to predict coil performance are the same as those used for coils within the scope of AHRI Standard 410."
    '*****************************************************************************************

    Public isAHRI410Certified As Boolean
    Public isAHRICertified As Boolean
#End Region

#Region "PRIVATE VARIABLES (NOT USED BY EXTERNAL CALLERS)"
    Private _validCircuitCount As Integer
#End Region

#Region "FINISHED PRIVATE PROCEDURES & FUNCTIONS"
    ''' <summary>
    ''' CalculateConstantStuff replaces clsPhysConfig with a new object and sets only part of these
    ''' properties. Values assigned here are lost if it runs afterwards, including ProgramLimits,
    ''' CoilType and Hand.
    ''' </summary>
    Private Sub AssignToPhyClass()
        '************************************************
        WriteToDebugLog("AssignToPhyClass() - Start assigning coil properties to CoilEngine.", False)

        With clsPhysConfig
            .ProgramLimits = bolProgramLimits

            .CoilType = strCoilType

            .NumRows = intRows

            .FH = sngFinHeight

            .FinMaterial = strFinMaterial

            .FPI = intFPI

            .FinThickness = sngFinThickness

            .Hand = strHand

            .Manufacturer = strManufacturer

            .TubeDiam = strTubeDia

            .TubeWallThick = sngTubeWallThickness

            WriteToDebugLog(".ProgramLimits = " & bolProgramLimits, False)
            WriteToDebugLog(".CoilType = " & strCoilType, False)
            WriteToDebugLog(".NumRows = " & intRows, False)
            WriteToDebugLog(".FH = " & sngFinHeight, False)
            WriteToDebugLog(".FinMaterial = " & strFinMaterial, False)
            WriteToDebugLog(".FPI = " & intFPI, False)
            WriteToDebugLog(".FinThickness = " & sngFinThickness, False)
            WriteToDebugLog(".Hand = " & strHand, False)
            WriteToDebugLog(".Manufacturer = " & strManufacturer, False)
            WriteToDebugLog(".TubeDiam = " & strTubeDia, False)
            WriteToDebugLog(".TubeWallThick = " & sngTubeWallThickness, False)

        End With

        WriteToDebugLog("AssignToPhyClass() - Finished assigning coil properties to CoilEngine.", False)

    End Sub


    ''' <summary>
    ''' Every type other than PROPYLENE, including water, uses the ethylene properties at
    ''' intGlycolPercentage. Each call first sets the shared GlyP percent and temperature. The three
    ''' property functions below follow the same pattern.
    ''' </summary>
    Private Function GlycolSpecificHeat(ByRef GlycolTemperature As Double) As Double
        '***********************************************
        '***********************************************
        GlyP.PercentGlycol = intGlycolPercentage
        GlyP.GlycolTemperature = GlycolTemperature

        Select Case strGlycolType
            Case "PROPYLENE"
                GlycolSpecificHeat = GlyP.GetPropSpecificHeat
            Case Else
                GlycolSpecificHeat = GlyP.GetEthSpecificHeat
        End Select
    End Function
    ''' <summary>
    ''' GetTotalExternalArea divides this result by 62.4, treating it as a density in lb/ft³.
    ''' </summary>
    Private Function GlycolSpecificGravity(ByRef GlycolTemperature As Double) As Double
        '***********************************************
        '***********************************************
        GlyP.PercentGlycol = intGlycolPercentage
        GlyP.GlycolTemperature = GlycolTemperature
        Select Case strGlycolType
            Case "PROPYLENE"
                GlycolSpecificGravity = GlyP.GetPropSpecificGravity
            Case Else
                GlycolSpecificGravity = GlyP.GetEthSpecificGravity
        End Select
    End Function
    Private Function GlycolThermalConductivity(ByRef GlycolTemperature As Double) As Double
        '***********************************************
        '***********************************************
        GlyP.PercentGlycol = intGlycolPercentage
        GlyP.GlycolTemperature = GlycolTemperature

        Select Case strGlycolType
            Case "PROPYLENE"
                GlycolThermalConductivity = GlyP.GetPropThermalConductivity
            Case Else
                GlycolThermalConductivity = GlyP.GetEthThermalConductivity
        End Select
    End Function

    Private Function GlycolViscosity(ByRef GlycolTemperature As Double) As Double
        '***********************************************
        '***********************************************
        GlyP.PercentGlycol = intGlycolPercentage
        GlyP.GlycolTemperature = GlycolTemperature
        Select Case strGlycolType
            Case "PROPYLENE"
                GlycolViscosity = GlyP.GetPropViscosity
            Case Else
                GlycolViscosity = GlyP.GetEthViscosity
        End Select
    End Function

    Private Sub SetMeanGlycolTemp(ByRef qtValue As Double)
        '*************************************************
        '*************************************************
        Dim newSpecificHeat As Double
        Dim currentSpecificHeat As Double
        Dim dict As Dictionary(Of Double, Double) = New Dictionary(Of Double, Double)
        Dim countLoopLimit As Integer = 0

        ' This is the starting specific heat guess. sngTotalGlycolFlowRate must already be set,
        ' because the loop divides by it.
        newSpecificHeat = 1

        ' This loop alternates between specific heat and mean fluid temperature until the specific
        ' heat changes by less than 0.005. It stops early, without an error, on NaN, on a rounded
        ' value already seen (a cycle) or after 100 passes. dblMeanGT then keeps its last computed
        ' value.
        Do
            countLoopLimit += 1
            Dim specificHeatKey As Double = Math.Round(newSpecificHeat, 2)
            If Double.IsNaN(newSpecificHeat) OrElse dict.ContainsKey(specificHeatKey) OrElse countLoopLimit > 100 Then
                Exit Sub
            End If
            dict.Add(specificHeatKey, specificHeatKey)

            currentSpecificHeat = newSpecificHeat
            ' The mean fluid temperature is EWT plus half the fluid rise at the current specific
            ' heat. For example, EWT 45, qtValue 100000 Btu/h, flow 50000 lb/h and a specific heat
            ' of 1 give 46.
            dblMeanGT = sngEWT + qtValue / (2 * sngTotalGlycolFlowRate * currentSpecificHeat)
            newSpecificHeat = GlycolSpecificHeat(dblMeanGT)
        Loop Until Math.Abs(currentSpecificHeat - newSpecificHeat) < 0.005

    End Sub

    ''' <summary>
    ''' This returns "-" when no notice is needed. Below 32 F, a cooling coil is checked against EWT
    ''' and a heating coil against EDB, the air it would freeze from if flow stops. Option Compare
    ''' Text makes the type comparisons ignore case.
    ''' </summary>
    Private Function CheckGlycolPercent() As String
        '***********************************************************
        '***********************************************************
        Dim minPerc As Single
        CheckGlycolPercent = "-"

        If strCoilType = "CW" And sngEWT < AriMinFinSurfaceTemp Then
            Select Case Trim(strGlycolType)
                Case "PROPYLENE"
                    minPerc = 35.882 - 0.74411 * sngEWT - 0.0083052 * sngEWT ^ 2 - 0.000035542 * sngEWT ^ 3
                Case "ETHYLENE"
                    ' This is a cubic fit of minimum glycol percent against temperature. For
                    ' example, ethylene at 20 F needs about 13.6%, shown as "13.6%".
                    minPerc = 31.124 - 0.75084 * sngEWT - 0.0059516 * sngEWT ^ 2 - 0.000013168 * sngEWT ^ 3
                ' Any other type gives a minimum of 0, so no notice is produced.
                Case Else
                    minPerc = 0
            End Select
            If intGlycolPercentage < minPerc Then
                CheckGlycolPercent = "Current entering fluid temperature requires a " & _
                    String.Format("{0:##.#}%", minPerc) & " glycol mixture to prevent freezing."
            End If
        ElseIf strCoilType = "HW" And sngEDB < AriMinFinSurfaceTemp Then
            Select Case Trim(strGlycolType)
                Case "PROPYLENE"
                    minPerc = 35.882 - 0.74411 * sngEDB - 0.0083052 * sngEDB ^ 2 - 0.000035542 * sngEDB ^ 3
                Case "ETHYLENE"
                    minPerc = 31.124 - 0.75084 * sngEDB - 0.0059516 * sngEDB ^ 2 - 0.000013168 * sngEDB ^ 3
                Case Else
                    minPerc = 0
            End Select
            ' For a heating coil, plain water always gets a notice, whatever minPerc is.
            If Trim(strGlycolType) = "WATER" Then
                CheckGlycolPercent = "A water - glycol mixture is required to protect coil if fluid flow is interrupted at the specified EDB."
            ElseIf intGlycolPercentage < minPerc Then
                CheckGlycolPercent = "A " & _
                    String.Format("{0:##.#}%", minPerc) & " glycol mixture is required to protect coil if fluid flow is interrupted at the specified EDB."
            End If
        End If

    End Function


    ''' <summary>
    ''' Glycol and water give the same result. Between the limits nothing is assigned, so the
    ''' function returns 0.
    ''' </summary>
    Private Function FluidVelocityStatus() As Short
        '***********************************************************
        '   FUNCTION WILL RETURN A NUMBER FOR MESSAGE INDICATOR TO SYSTEM
        '   2 = FLUID VELOCITY TOO LOW sngGlycolVelocity < .5
        '   4 = FLUID VELOCITY TOO HIGH sngGlycolVelocity > 6.
        '***********************************************************
        If intGlycolPercentage > 0 Then
            If sngGlycolVelocity < cstCoolminWV Then
                FluidVelocityStatus = 2
            ElseIf sngGlycolVelocity > cstCoolmaxGV Then
                FluidVelocityStatus = 4
            ElseIf sngGlycolVelocity < 0 Or sngGlycolVelocity > cstCoolmaxGV Then
                FluidVelocityStatus = 1
            End If
        Else
            If sngGlycolVelocity < cstCoolminWV Then
                FluidVelocityStatus = 2
            ElseIf sngGlycolVelocity > cstCoolmaxWV Then
                FluidVelocityStatus = 4
            ElseIf sngGlycolVelocity < 0 Or sngGlycolVelocity > cstCoolmaxWV Then
                FluidVelocityStatus = 1
            End If
        End If
    End Function

    Private Function GetRatingCapFirstGuess() As Double
        '**********************************************************************
        '**********************************************************************
        Dim guessCapacity As Double

        ' Calc guess for Qt value
        guessCapacity = (3.09 * intRows + 0.3042 * sngEDB + 0.01928 * sngStdFaceVelocity - _
                          0.7413 * sngEWT + 0.6844 * sngEWB - 43) * sngFaceArea
        ' The regression gives MBH per sq. ft of face area. Results of 15 MBH or less are replaced
        ' by 15.25.
        If guessCapacity > 15 Then
            GetRatingCapFirstGuess = guessCapacity
        Else
            GetRatingCapFirstGuess = 15.25
        End If
        ' limit the guess to improve convergence behavior
        dblLeavingAirEnth = dblEnteringAirEnth - GetRatingCapFirstGuess * 1000 / sngAirMassFlow
        If dblLeavingAirEnth < 10 Then
            dblLeavingAirEnth = 10
            GetRatingCapFirstGuess = sngAirMassFlow * (dblEnteringAirEnth - dblLeavingAirEnth) / 1000
        End If

    End Function

    ''' <summary>
    ''' This must run before GetTotalExternalArea. It sets face area, face velocities, tube bore
    ''' area, entering enthalpy and dew point, RaD, RaW, dblRmD and sngAirMassFlow. Geometry in
    ''' inches, intNumberOfCircuits, sngSCFM, sngCFM and sngBP must be set first. Face area is
    ''' length × height / 144; for example, 48 in × 24 in gives 8 sq. ft. On a RaDRaW configuration
    ''' error the procedure stops early, and dblRmD and sngAirMassFlow keep their previous values.
    ''' </summary>
    Private Sub CalculateConstantStuff()
        '*********************************************************
        '*********************************************************
        Dim volSCFM As Single
        Dim volACFM As Single
        'reset radius object
        clsRadRaw = New RaDRaW()

        'reset physical configuration object
        clsPhysConfig = New PhysicalConfig()

        ' Calculate some constants
        sngFaceArea = sngFinLength * sngFinHeight / 144

        ' assign entering params to the physical configuration object
        With clsPhysConfig
            .FH = sngFinHeight
            .NumRows = intRows
            .TubeDiam = strTubeDia
            .TubeWallThick = sngTubeWallThickness
            .FinMaterial = strFinMaterial
            .FinThickness = sngFinThickness
            .FPI = intFPI
            .Manufacturer = strManufacturer
        End With

        ' calculate the physical properties
        clsPhysConfig.SetPhysicalProperties()

        ' 0.00545 is about π/4/144, the bore area in sq. ft of a tube whose ID is in inches, here
        ' multiplied by the circuit count. For example, a 0.5 in ID with 10 circuits gives 0.0136
        ' sq. ft. TubeID is valid only after SetPhysicalProperties.
        dblTotalCrossSectionalArea = 0.00545 * (clsPhysConfig.TubeID * clsPhysConfig.TubeID * intNumberOfCircuits)

        ' These face velocities are in fpm. RaDRaW reads sngStdFaceVelocity, so they must be
        ' computed before the With block below.
        sngStdFaceVelocity = sngSCFM / sngFaceArea
        sngActFaceVelocity = sngCFM / sngFaceArea

        '*****************************************************************
        ' entering air enthalpy (Btu/lb)
        dblEnteringAirEnth = Enthalpy(sngBP, sngEDB, sngEWB)

        ' dew point of entering air
        sngEnteringAirDewPoint = DewPoint(sngBP, sngEDB, sngEWB)

        ' saturation enthalpy (Btu/lb) at the air dew point
        dblSatEnthAtDewPoint = Enthalpy(sngBP, sngEnteringAirDewPoint, sngEnteringAirDewPoint)

        '***************************************************
        '**********************************************************
        ' set variables for the rad and raw constants
        With clsRadRaw
            .CoilType = strCoilType
            .FinType = strFinType
            .TubeDia = strTubeDia
            .FPI = intFPI
            .Rows = intRows
            .FaceVelocity = sngStdFaceVelocity
        End With

        ' dry air resistance
        dblRaD = clsRadRaw.RaD

        ' wet air resistance
        dblRaW = clsRadRaw.RaW

        ' transfer configuration error from radius object to coil object
        If clsRadRaw.ConfigurationError Then
            strConfigurationErrorDescription = clsRadRaw.ConfigurationErrorDescription
            bolConfigurationError = clsRadRaw.ConfigurationError
            Exit Sub
        End If

        ' GetRm takes the dry air-side conductance 1/RaD, so RaD must be nonzero.
        dblRmD = clsPhysConfig.GetRm(1 / dblRaD)

        ' volume data
        volACFM = Volume(sngBP, sngEDB, sngEWB)
        ' assumes 70F (21.11111111111111111 C) db air and sea level operating condition
        volSCFM = 13.353531
        ' Mass flow in lb/h is CFM × 60 / specific volume. With bolCalcSCFM the actual specific
        ' volume at sngBP, EDB and EWB is used; otherwise the fixed standard value is used. For
        ' example, 2000 CFM × 60 / 13.3535 gives about 8986 lb/h.
        If bolCalcSCFM Then
            sngAirMassFlow = sngCFM * 60 / volACFM
        Else
            sngAirMassFlow = sngCFM * 60 / volSCFM
        End If

    End Sub

    Private Function GetTotalExternalArea(ByRef qtValue As Single) As Double
        '***********************************************************************
        Dim gVelocity As Double
        Dim gKinematicViscosity As Double
        Dim Kf As Double
        Dim viscosityf As Double
        Dim Cf As Double
        Dim gdensity As Double 'gravity also
        Dim HeatCapacityRatio As Double
        Dim DryResistanceRatio As Double
        Dim AirEnthalpyBoun As Double
        Dim SurfaceTemp2 As Double
        Dim MeanGlycolTemp As Single
        Dim AirMeanEnthalpy As Double
        Dim RaW_AT As Double
        Dim WetResistanceRatio As Double
        Dim DrySectionHeat As Double
        Dim Temp_AEB_Counter As Single
        Dim Temp_AEB_Pass As Double
        Dim LogMeanTempDiff As Double
        Dim hc As Double
        Dim EnteringAirSurfaceTemp As Single
        Dim LeavingAirSurfaceTemp As Single
        Dim EnteringAirSurfaceEnth As Double
        Dim LeavingAirSurfaceEnth As Double
        Dim ETD_Counter As Double
        Dim AREA As Double
        Dim gNusseltNumber As Double
        Dim WaterNusseltFactor As Double
        Dim LeavingWaterTemp As Double
        Dim RmW As Double
        Dim SpecificHeatCP As Double
        Dim SurfaceTemp As Single
        Dim LengthToTubeIDRatio As Single
        Dim HTFactor As Single
        Dim gHeatTFunction As Single
        Dim R1_In25Range As Single
        Dim R2_In25Range As Single
        Dim gReynoldsNumber As Double

        Try
            ' calculate leaving air enthalpy
            bolCapTooHigh = False

            ' qtValue is in Btu/h and sngAirMassFlow in lb/h, so the quotient is the enthalpy drop
            ' in Btu/lb. A capacity that would bring the leaving enthalpy to zero or below is
            ' rejected with bolCapTooHigh, and the function returns 0.
            dblLeavingAirEnth = dblEnteringAirEnth - qtValue / sngAirMassFlow
            If dblLeavingAirEnth <= 0 Then
                bolCapTooHigh = True
                Exit Function 'reject the capacity and get out
            End If

            ' recalculate glycol/water mass flow Based Upon EWT - SAME IN BOTH HEATING & COOLING
            sngTotalGlycolFlowRate = sngGPM / intNumberOfBanks * 500

            ' glycol properties must be updated for new values from above mean glycol temperature
            SetMeanGlycolTemp(qtValue)

            'SpecificHeat of fluid
            Cf = GlycolSpecificHeat(dblMeanGT)

            ' density of the mixture divided by the density of water
            gdensity = GlycolSpecificGravity(dblMeanGT) / 62.4

            ' Thermal conductivity
            Kf = GlycolThermalConductivity(dblMeanGT)

            ' Viscosity
            viscosityf = GlycolViscosity(dblMeanGT)

            ' converts lbm/(ft*hr to lbm/(ft*s)
            gKinematicViscosity = viscosityf / (224500 * gdensity)

            ' FOR cooling coil water -> gdensity is also a gravity term
            sngTotalGlycolFlowRate = sngGPM / intNumberOfBanks * gdensity * 500

            ' sngTotalGlycolFlowRate is computed twice above. The first pass has no density ratio,
            ' so that SetMeanGlycolTemp has a flow to divide by. The second pass uses gdensity
            ' once the properties at the mean temperature are known. GPM × 500 gives lb/h per
            ' bank, and dividing by the total bore area gives a mass flux.
            gVelocity = sngTotalGlycolFlowRate / dblTotalCrossSectionalArea
            ' 224500 is close to 62.4 lb/ft³ × 3600 s/h, which turns mass flux into velocity in
            ' ft/s. For example, 50000 lb/h over 0.05 sq. ft with gdensity 1 gives about 4.45
            ' ft/s.
            sngGlycolVelocity = gVelocity / (224500 * gdensity)

            ' TubeID is in inches, so dividing by 12 gives feet: Re = V·D/ν.
            dblReynoldsNum = sngGlycolVelocity * clsPhysConfig.TubeID / (12 * gKinematicViscosity)
            HTFactor = 1

            ' This is the ratio of fin length to tube ID. It selects the correction band below.
            LengthToTubeIDRatio = sngFinLength / clsPhysConfig.TubeID

            ' Leaving here does not set bolCapTooHigh, so the result is 0 with no flag raised.
            If Double.IsNaN(dblReynoldsNum) Then
                Exit Function
            End If

            ' Below Re 10000 the tube-side coefficient gets a correction gHeatTFunction, picked by
            ' the ratio of fin length to tube ID; above 10000 the factor is 1. The curves are
            ' evaluated with Re floored at 2100, and the unfloored value is put back afterwards,
            ' so HTFactorG and later code see the real Reynolds number.
            If dblReynoldsNum <= 10000 Then
                ' keep the Reynolds number
                gReynoldsNumber = dblReynoldsNum

                If dblReynoldsNum <= 2100 Then
                    dblReynoldsNum = 2100
                End If

                ' Between band edges (25, 50, 75, 100, 150, 250, 500) the factor is blended
                ' linearly from the curve at the lower edge to the curve at the upper edge. For
                ' example, a ratio of 60 takes 60% of the curve at 50 (value 1) and 40% of the
                ' curve at 75. Below 25, and at 500 or more, a single curve is used.
                If LengthToTubeIDRatio < 25 Then 'tubelengthfactor for Length <25 in.
                    gHeatTFunction = _
                              1.712401 - 0.0003312894 * dblReynoldsNum + _
                              6.281569E-08 * dblReynoldsNum ^ 2 - _
                              5.414633E-12 * dblReynoldsNum ^ 3 + _
                              1.733872E-16 * dblReynoldsNum ^ 4
                ElseIf LengthToTubeIDRatio >= 25 And LengthToTubeIDRatio < 50 Then
                    R1_In25Range = _
                              1.712401 - 0.0003312894 * dblReynoldsNum + _
                              6.281569E-08 * dblReynoldsNum ^ 2 - _
                              5.414633E-12 * dblReynoldsNum ^ 3 + _
                              1.733872E-16 * dblReynoldsNum ^ 4
                    R2_In25Range = 1
                    gHeatTFunction = R2_In25Range - (R2_In25Range - R1_In25Range) * ((50 - LengthToTubeIDRatio) / 25)
                ElseIf LengthToTubeIDRatio >= 50 And LengthToTubeIDRatio < 75 Then
                    R1_In25Range = 1
                    R2_In25Range = _
                        0.5748875 + 0.0002241561 * dblReynoldsNum - _
                        4.794713E-08 * dblReynoldsNum ^ 2 + _
                        4.641851E-12 * dblReynoldsNum ^ 3 - _
                        1.664469E-16 * dblReynoldsNum ^ 4
                    gHeatTFunction = R2_In25Range - (R2_In25Range - R1_In25Range) * ((75 - LengthToTubeIDRatio) / 25)
                ElseIf LengthToTubeIDRatio >= 75 And LengthToTubeIDRatio < 100 Then
                    R1_In25Range = _
                        0.5748875 + 0.0002241561 * dblReynoldsNum - _
                        4.794713E-08 * dblReynoldsNum ^ 2 + _
                        4.641851E-12 * dblReynoldsNum ^ 3 - _
                        1.664469E-16 * dblReynoldsNum ^ 4
                    R2_In25Range = _
                        0.492085 + 0.000197677 * dblReynoldsNum - _
                        2.947252E-08 * dblReynoldsNum ^ 2 + _
                        1.931469E-12 * dblReynoldsNum ^ 3 - _
                        4.52728E-17 * dblReynoldsNum ^ 4
                    gHeatTFunction = R2_In25Range - (R2_In25Range - R1_In25Range) * ((100 - LengthToTubeIDRatio) / 25)
                ElseIf LengthToTubeIDRatio >= 100 And LengthToTubeIDRatio < 150 Then
                    R1_In25Range = _
                        0.492085 + 0.000197677 * dblReynoldsNum - _
                        2.947252E-08 * dblReynoldsNum ^ 2 + _
                        1.931469E-12 * dblReynoldsNum ^ 3 - _
                        4.52728E-17 * dblReynoldsNum ^ 4
                    R2_In25Range = _
                        0.05583115 + 0.0004399479 * dblReynoldsNum - _
                        8.15469E-08 * dblReynoldsNum ^ 2 + _
                        6.889958E-12 * dblReynoldsNum ^ 3 - _
                        2.191246E-16 * dblReynoldsNum ^ 4
                    gHeatTFunction = R2_In25Range - (R2_In25Range - R1_In25Range) * ((150 - LengthToTubeIDRatio) / 50)
                ElseIf LengthToTubeIDRatio >= 150 And LengthToTubeIDRatio < 250 Then
                    R1_In25Range = _
                        0.05583115 + 0.0004399479 * dblReynoldsNum - _
                        8.15469E-08 * dblReynoldsNum ^ 2 + _
                        6.889958E-12 * dblReynoldsNum ^ 3 - _
                        2.191246E-16 * dblReynoldsNum ^ 4
                    R2_In25Range = _
                        -0.08048907 + 0.0004853104 * dblReynoldsNum - _
                        8.979356E-08 * dblReynoldsNum ^ 2 + _
                        7.715178E-12 * dblReynoldsNum ^ 3 - _
                        2.509077E-16 * dblReynoldsNum ^ 4
                    gHeatTFunction = R2_In25Range - (R2_In25Range - R1_In25Range) * ((250 - LengthToTubeIDRatio) / 100)
                ElseIf LengthToTubeIDRatio >= 250 And LengthToTubeIDRatio < 500 Then
                    R1_In25Range = _
                        -0.08048907 + 0.0004853104 * dblReynoldsNum - _
                        8.979356E-08 * dblReynoldsNum ^ 2 + _
                        7.715178E-12 * dblReynoldsNum ^ 3 - _
                        2.509077E-16 * dblReynoldsNum ^ 4
                    R2_In25Range = _
                        -0.1054744 + 0.0004096119 * dblReynoldsNum - _
                        6.064335E-08 * dblReynoldsNum ^ 2 + _
                        4.094915E-12 * dblReynoldsNum ^ 3 - _
                        1.020834E-16 * dblReynoldsNum ^ 4
                    gHeatTFunction = R2_In25Range - (R2_In25Range - R1_In25Range) * ((500 - LengthToTubeIDRatio) / 250)
                Else
                    gHeatTFunction = _
                        -0.1054744 + 0.0004096119 * dblReynoldsNum - _
                        6.064335E-08 * dblReynoldsNum ^ 2 + _
                        4.094915E-12 * dblReynoldsNum ^ 3 - _
                        1.020834E-16 * dblReynoldsNum ^ 4
                End If
                dblReynoldsNum = gReynoldsNumber
            ElseIf dblReynoldsNum > 10000 Then
                gHeatTFunction = 1
            End If

            gNusseltNumber = HTFactorG(dblReynoldsNum)

            ' calc leaving fluid temperature
            sngLWT = sngEWT + qtValue / (sngTotalGlycolFlowRate * Cf)

            ' leaving fluid warmer than the entering air is not possible
            If sngLWT > sngEDB Then
                bolCapTooHigh = True
                Exit Function 'reject the capacity and get out
            End If

            ' calculate heat capacity ratio
            HeatCapacityRatio = (sngLWT - sngEWT) / (dblEnteringAirEnth - dblLeavingAirEnth)
            ' Nusselt number (laminar and transition flow)
            ' Use heat and flow variables calculated earlier in the procedure
            If intGlycolPercentage = 0 Then
                ' water
                WaterNusseltFactor = 150 * (1 + 0.011 * ((sngEWT + sngLWT) / 2)) * Exp(Log(sngGlycolVelocity) * 0.8) / Exp(Log(clsPhysConfig.TubeID) * 0.2)
            Else
                ' Exp(Log(x) * (1 / 3)) is a cube root, and Log needs a positive argument, so Cf,
                ' viscosityf and Kf must all be positive.
                WaterNusseltFactor = 16.1 * gNusseltNumber * HTFactor * gHeatTFunction * _
                                    (Kf / clsPhysConfig.TubeID) * Exp(Log(Cf * viscosityf / 2.42 / Kf) * (1 / 3))
            End If
            ' calc resist at OD of the tubes
            RmW = clsPhysConfig.SurfaceRatio * (1 / WaterNusseltFactor + ffi)

            ' air enthalpy at the boundary for dry/wet coil analysis (Btu/lb)
            DryResistanceRatio = (RmW + dblRmD) / (0.243 * dblRaW)
            ' This solves for the air enthalpy at which the surface reaches the entering dew
            ' point. HeatCapacityRatio is the fluid rise per Btu/lb of air drop; for example, 10 F
            ' over 10 Btu/lb gives 1. This first estimate uses the dry metal resistance. It only
            ' decides the initial wet/dry state and the mean temperatures passed to
            ' GetSurfaceTemp.
            AirEnthalpyBoun = (sngEnteringAirDewPoint - sngLWT + HeatCapacityRatio * dblEnteringAirEnth + _
                               DryResistanceRatio * dblSatEnthAtDewPoint) / _
                               (DryResistanceRatio + HeatCapacityRatio)

            ' A boundary above the entering enthalpy means the surface is already below the dew
            ' point at the air inlet, so the whole coil is wet.
            If AirEnthalpyBoun > dblEnteringAirEnth Then
                ' If coil is fully wet, then AirEnthalpyBoun cannot be > entering air enthalpy
                AirEnthalpyBoun = dblEnteringAirEnth
                bolFullyWet = True
                dblDryCoilArea = 0
            Else
                ' coil is not fully wet
                bolFullyWet = False
            End If

            ' Estimate the Coil Surface  & Temperature based on the entering water
            SurfaceTemp2 = sngLWT - HeatCapacityRatio * (dblEnteringAirEnth - AirEnthalpyBoun)
            ' When there is a dry section, the fluid mean runs from EWT to the fluid temperature
            ' at the wet/dry boundary (SurfaceTemp2) instead of to LWT.
            If bolFullyWet = True Then
                MeanGlycolTemp = 0.5 * (sngEWT + sngLWT)
            Else
                MeanGlycolTemp = 0.5 * (sngEWT + SurfaceTemp2)
            End If

            ' Base the mean air properties on the boundary conditions when the coil is fully dry and on the entering air dew point temperature and the leaving air enthalpy when the coil is fully wet or contains wet and dry portion.
            ' The temperature and specific heat of the air is based on the average temperature of the entering air dry bulb and the
            ' approach or leaving enthalpy for the dry and wet portion of the coil, 
            ' but when the coil is fully wet the entering air dew point temperature must be considered.

            If bolFullyWet = True Then
                AirMeanEnthalpy = 0.5 * (dblEnteringAirEnth + dblLeavingAirEnth)
            Else
                AirMeanEnthalpy = 0.5 * (AirEnthalpyBoun + dblLeavingAirEnth)
            End If

            ' Get the surface temperature
            SurfaceTemp = GetSurfaceTemp(DryResistanceRatio, MeanGlycolTemp, AirMeanEnthalpy)

            finSurfaceTemp = SurfaceTemp

            ' specific heat of saturated air at the surface temperature
            SpecificHeatCP = (Enthalpy(sngBP, SurfaceTemp + 1, SurfaceTemp + 1) - Enthalpy(sngBP, SurfaceTemp, SurfaceTemp)) / SpecHeat(sngBP, SurfaceTemp, SurfaceTemp)
            ' SpecificHeatCP is the 1-degree slope of saturated-air enthalpy at the surface,
            ' divided by SpecHeat. RaW_AT scales the wet air resistance by it before GetRm.
            RaW_AT = SpecificHeatCP / dblRaW

            ' metal resistance for the wet coil
            dblRmW = clsPhysConfig.GetRm(RaW_AT)

            ' air enthalpy at the boundary for dry/wet coil
            WetResistanceRatio = (RmW + dblRmW) / (0.243 * dblRaW)
            ' This repeats the boundary solve with the wet metal resistance at the mean surface
            ' temperature. This value, not AirEnthalpyBoun, decides the final wet/dry split and
            ' feeds every area below.
            dblAirEnthalpyBoun = (sngEnteringAirDewPoint - sngLWT + HeatCapacityRatio * dblEnteringAirEnth + _
                WetResistanceRatio * dblSatEnthAtDewPoint) / _
                (WetResistanceRatio + HeatCapacityRatio)

            ' Make sure you handle the seperate conditions of either a dry or wet coil and partially wet coil
            If dblAirEnthalpyBoun < dblEnteringAirEnth Then
                ' coil is no longer considered fully wet
                bolFullyWet = False

                ' The branch below reads bolFullyDry as this call leaves it.
                CheckIfFullyDry()

                ' In the partly wet case, the dry-section heat in Btu/h is the air mass flow times
                ' the enthalpy drop down to the boundary. 0.243 is the
                ' moist-air specific heat that turns this heat into a dry-bulb drop. The dry area
                ' is this heat times the sum of tube, air and metal resistances, divided by the
                ' log-mean difference.
                If bolFullyDry = False Then
                    ' a check must be done in order that the leaving air dry bulb temperature
                    ' is higher than the entering water temperature
                    DrySectionHeat = sngAirMassFlow * (dblEnteringAirEnth - dblAirEnthalpyBoun)

                    ' compute the leaving air dry bulb temperature
                    Temp_AEB_Pass = sngEDB - DrySectionHeat / (0.243 * sngAirMassFlow)

                    ' estimate the leaving water temperature based upon dry and wet portions of the coil
                    LeavingWaterTemp = sngLWT - HeatCapacityRatio * (dblEnteringAirEnth - dblAirEnthalpyBoun)

                    ' At the boundary the fluid must stay colder than the air. Otherwise the log
                    ' mean below would take the log of a zero or negative ratio.
                    If LeavingWaterTemp >= Temp_AEB_Pass Then
                        bolCapTooHigh = True
                        Exit Function 'reject the capacity and get out
                    End If

                    ' compute the mean temp. difference between entering air and leaving water
                    ' then compute the log mean temp. difference between the dry and wet portions
                    ' of the coil
                    LogMeanTempDiff = (sngEDB - sngLWT - (Temp_AEB_Pass - LeavingWaterTemp)) / Log((sngEDB - sngLWT) / (Temp_AEB_Pass - LeavingWaterTemp))
                Else
                    ' the coil is considered to be dry
                    bolFullyWet = False

                    ' no wet portion capacity
                    hc = 0

                    DrySectionHeat = sngAirMassFlow * (dblEnteringAirEnth - dblLeavingAirEnth)
                    Temp_AEB_Counter = sngEDB - DrySectionHeat / (0.243 * sngAirMassFlow)

                    ' For a fully dry coil the whole capacity is sensible. Leaving air meets
                    ' entering fluid, so the leaving air must stay warmer than EWT for the log
                    ' mean to exist.
                    If sngEWT >= Temp_AEB_Counter Then
                        ' entering water temperature is too high for coil
                        bolCapTooHigh = True
                        Exit Function 'reject the capacity and get out
                    End If

                    ' compute the mean temp. difference between entering air and water
                    LogMeanTempDiff = (sngEDB - sngLWT - (Temp_AEB_Counter - sngEWT)) / Log((sngEDB - sngLWT) / (Temp_AEB_Counter - sngEWT))
                End If

                ' compute the area of the dry portion
                dblDryCoilArea = DrySectionHeat * (RmW + dblRaD + dblRmD) / LogMeanTempDiff

                ' Is coil considered fully dry?
                If bolFullyDry = True Then
                    ' set external area to computed dry portion and leave
                    GetTotalExternalArea = dblDryCoilArea
                    Exit Function
                End If
            Else
                ' reset the flag - this is the fully wet condition
                bolFullyWet = True
                bolFullyDry = False

                ' no need to calculate dry portion - area remains zero
                dblDryCoilArea = 0
                DrySectionHeat = 0
            End If

            ' remove the dry portion of the coil capacity - for a wet/dry condition
            If bolFullyWet = True Then
                ' fully wet condition, wet portion is the whole capacity
                hc = qtValue
            Else
                ' The wet section carries whatever capacity the dry section did not. A zero or
                ' negative remainder means the coil is dry.
                hc = qtValue - DrySectionHeat
            End If

            ' check the whether the capacity has been totally removed by the dry portion of the coil
            If hc <= 0 Then
                ' ensure that wet portion is totally removed
                hc = 0
                ' bolFullyDry is also set here, so a dry result is flagged even when
                ' CheckIfFullyDry left it False.
                bolFullyDry = True
                ' set external area to computed dry portion and leave
                GetTotalExternalArea = dblDryCoilArea
                Exit Function
            End If

            ' estimate coil surface temperature for the entering and leaving conditions
            If bolFullyWet = True Then
                ' A fully wet coil meets the entering air with the leaving fluid, hence sngLWT. In
                ' a partly wet coil the wet section starts where the surface reaches the entering
                ' dew point, so that is its entering surface temperature.
                EnteringAirSurfaceTemp = GetSurfaceTemp(WetResistanceRatio, sngLWT, dblEnteringAirEnth)
            Else
                EnteringAirSurfaceTemp = sngEnteringAirDewPoint
            End If
            ' Leaving air meets entering fluid, so sngEWT sets the leaving-end surface.
            ' finSurfaceTemp is overwritten with this value, replacing the mean surface
            ' temperature stored earlier.
            LeavingAirSurfaceTemp = GetSurfaceTemp(WetResistanceRatio, sngEWT, dblLeavingAirEnth)
            finSurfaceTemp = LeavingAirSurfaceTemp

            ' get the surface enthalpies - SATURATED
            If bolFullyWet = True Then
                EnteringAirSurfaceEnth = Enthalpy(sngBP, EnteringAirSurfaceTemp, EnteringAirSurfaceTemp)
            Else
                EnteringAirSurfaceEnth = dblSatEnthAtDewPoint
            End If
            LeavingAirSurfaceEnth = Enthalpy(sngBP, LeavingAirSurfaceTemp, LeavingAirSurfaceTemp)

            ' compute the mean enthalpy difference for the wet portion of the existing coil
            If dblLeavingAirEnth <= LeavingAirSurfaceEnth Then
                ' Both enthalpy differences must be positive for the log mean below. Otherwise the
                ' capacity is rejected and 0 is returned.
                bolCapTooHigh = True
                Exit Function
            End If
            If dblAirEnthalpyBoun <= EnteringAirSurfaceEnth Then
                bolCapTooHigh = True
                Exit Function
            End If

            ' see which boundary condition to use depend upon partially or entirely wet condition

            If bolFullyWet = True Then
                ETD_Counter = (dblEnteringAirEnth - EnteringAirSurfaceEnth - (dblLeavingAirEnth - LeavingAirSurfaceEnth)) / Log((dblEnteringAirEnth - EnteringAirSurfaceEnth) / (dblLeavingAirEnth - LeavingAirSurfaceEnth))
            Else
                ETD_Counter = (dblAirEnthalpyBoun - EnteringAirSurfaceEnth - (dblLeavingAirEnth - LeavingAirSurfaceEnth)) / Log((dblAirEnthalpyBoun - EnteringAirSurfaceEnth) / (dblLeavingAirEnth - LeavingAirSurfaceEnth))
            End If
            ' This follows the same heat-times-resistance over mean-difference form as the dry
            ' area, on an enthalpy basis.
            dblWetCoilArea = 0.243 * dblRaW * hc / ETD_Counter

            If Not bolFullyWet Then
                ' compute external area
                AREA = dblDryCoilArea + dblWetCoilArea

                ' calculations for wet portion of coil
                sngWetPortion = dblWetCoilArea / AREA
            Else
                ' the coil is considered fully wet
                AREA = dblWetCoilArea
                sngWetPortion = 1
            End If
            GetTotalExternalArea = AREA

        Catch ex As Exception
            ' Any exception is caught and dropped. The function then returns whatever was
            ' assigned so far, normally 0, with no flag set.
        End Try

    End Function

#End Region

End Class
