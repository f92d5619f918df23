' Rates a DX coil for one bank of coil, air and refrigerant inputs held in private fields. SetSCFM
' splits the supplied airflow per bank and converts it to standard airflow. CalculateConstantStuff
' then builds fresh PhysicalConfig, RaDRaW and Nist7 objects and derives face area, face
' velocities, air mass flow, entering enthalpy and dew point, refrigerant states and the air-side
' and metal resistances. GetBuzzRatingCapFirstGuess and GetTubesideThermalRes read those results,
' so both need SetSCFM and CalculateConstantStuff to have run first. The psychrometric helpers
' take barometric pressure, dry bulb and wet bulb in °F. Failures are reported through
' bolConfigurationError and strConfigurationErrorDescription rather than by raising.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class PRINOVIO_DXCoilBuzz

	''' <summary>
	''' Held as Single despite its prefix, so it can carry a fractional value.
	''' </summary>
	Private intOutNCirc As Single 'Number of Circuits Output to file.
	Private sngDesiredPD As Single 'desired refrigerant PD
	Private intOutRows As Integer 'rows output
	Private intOutFPI As Integer 'output FPI
	Private dblOutSCFM As Double 'output SCFM
	Private dblOutACFM As Double 'actual cfm entering the circuit
	Private dblOutRows As Double 'circuit performance rows (complete and partial)
	Private dblOutQT As Double 'circuit performance QT
	Private dblOutQS As Double
	Private dblOutLDB As Double 'circuit performance lvg db
	Private dblOutLWB As Double 'circuit performance lvg wb
	Private dblOutGPM As Double 'circuit performance gpm
	Private dblOutLWT As Double 'circuit performance lvg liq temp.
	Private dblOutFaceVelocity As Double 'circuit performance face velocity
	Private dblOutFluidPD As Double 'circuit performance fluid pd
	Private dblOutAPD As Double 'circuit performance air pd
	Private dblOutRefrigerantVelocity As Double 'circuit performance refrigerant velocity
	Private strOutTubeSpacing As String 'circuit performance tube spacing
	Private AirPDrop As New AirPD
	Private FluidPDrop As New FluidPD
	Private clsRadRaw As New RaDRaW
	Private clsPhysConfig As New PhysicalConfig
	Private clsNistRefProp As New Nist7

	Private bolChangedFlag As Boolean
	Private bolProgramLimits As Boolean
	Private bolSelectionError As Boolean
	Private bolCalcSCFM As Boolean
	Private bolFullyWet As Boolean
	Private bolCapTooHigh As Boolean
	Private bolFullyDry As Boolean
	Private bolProblemInReduceCap As Boolean
	Private bolCoilDoesDuty As Boolean
	Private bolTooMuchRPD As Boolean
	Private bolConfigurationError As Boolean
	Private bolForcedCircuiting As Boolean
	Private bolEnableDebug As Boolean
	Private bolReturnAllGoodCircuits As Boolean
	Private intGoodCircuits As Integer
	Private intNumberOfCircuits As Short
	Private intGoodPhysicalCircuits As Short
	Private intRows As Short
	Private intNumberOfBanks As Short
	Private intFPI As Short
	Private intNumFeed As Short
	Private intNozzleNo As Short
	Private intFPImin As Short
	Private intMaxFPI As Short
	Private intElevation As Short
	Private intSuperHeat As Short
	Private intErrorNum As Short
	Private intPRINOVIOErrorCode As Short
	Private intDebugFileNum As Short
	Private dblEnteringAirEnth As Double
	Private dblLeavingAirEnth As Double
	Private dblSatEnthAtDewPoint As Double
	Private dblAirEnthalpyBoun As Double
	Private dblDryCoilArea As Double
	Private dblTotalCrossSectionalArea As Double
	Private dblWetCoilArea As Double

	Private dblRmD As Double 'material layer resistances
	Private dblRaD As Double 'air-side resistances
	Private dblRaW As Double
	Private dblRmW As Double
	Private dblReynoldsNum As Double
	Private dblReduceCapArea As Double
	Private dblLiquidEnthalpy As Double
	Private dblSuctionEnthalpy As Double
	Private dblSuctionEnthalpySH As Double
	Private dblSatPressEntering As Double
	Private dblSatPressLvg As Double
	''' <summary>
	''' Selects the point on each quadratic curve in GetTubesideThermalRes, which divides it by 100
	''' before use.
	''' </summary>
	Private dblRefrate As Double 'refrigerant flow rate of one circuit (lb/h)
	Private sngEnteringRefTemp As Single
	Private sngBPHG As Single
	Private sngBP As Single
	Private sngSatSuctionTemp As Single
	Private sngLiquidTemp As Single
	Private sngCFMProvided As Single 'scfm entered when in SCFM Mode
	Private sngCFM As Single 'scfm per circuit
	Private sngSCFM As Single
	Private sngAirMassFlow As Single
	Private sngEDB As Single
	Private sngEWB As Single
	Private sngFinHeight As Single
	Private sngFinLength As Single 'tube length
	Private sngStdFaceVelocity As Single
	Private sngFaceArea As Single 'sq. ft.
	Private sngActFaceVelocity As Single
	Private sngFinThickness As Single 'fin thickness
	Private sngTubeWallThickness As Single
	Private sngCircuitRatio As Single
	Private sngDesiredCircuitRatio As Single
	''' <summary>
	''' VB arrays here are zero-based and their declared bound is the last index, so
	''' sngCircuitTable(4, 3) holds 5 by 4 values and each (4) array holds 5.
	''' </summary>
	Private sngSerp(,) As Single 'current serpentine being added
	Private sngPhySerp(,) As Single 'current physicalserpentine being used
	Private sngCircuitTable(4, 3) As Single
	Private sngDXCircuitPercent(4) As Single
	Private sngDXRefCharge(4) As Single 'refrigerant charge table
	Private sngSpecificVolume As Single
	Private sngCalcQs As Single
	Private sngCalcTotalQs As Single
	Private sngDesiredQs As Single
	Private sngCalcQt As Single
	Private sngCalcTotalQt As Single
	Private sngDesiredQt As Single
	Private sngDesiredLWB As Single
	Private sngDesiredLDB As Single
	Private sngCalcLDB As Single
	Private sngCalcLWB As Single
	Private sngMinLWB As Single
	Private sngEnteringAirDewPointTemp As Single
	Private sngWetPortion As Single 'dry, wet, or combo sensible and latent
	Private sngTotalExternalArea As Single
	Private sngAirsidePD As Single
	Private sngTubesidePD As Single
	Private sngCIRLoad As Single
	Private sngTotalCIRLoad As Single
	Private sngConnectSize As Single
	Private sngSuctionConn As Single
	Private strSuctionSize As String
	Private strRefrigType As String
	Private strCoilType As String
	Private strFinMaterial As String
	Private strTubeDia As String
	Private strTubeSurface As String
	Private strFinType As String
	Private strTubeEnhancement As String
	Private strHand As String
	Private strManufacturer As String

	Private strCompany As String
	Private strCircuitingType As String
	Private strCircuitSplitError As String
	Private strSelectionNotice As String
	Private strValidCircuitNotice As String
	Private strRefrigPDNotice As String
	Private strRefrigTypeNotice As String
	Private strARIError As String
	Private strARICertMessage As String
	Private strConfigurationErrorDescription As String

	Private finSurfaceTemp As Single
	Private sngTotalCoilRefCharge As Single 'total refrigerant charge
	Private sngCoilRefCharge As Single
	Private IsSensible As Boolean
	Public bolValidSuctionSize As Boolean = True 'Flag to return error if suction connection and coil expansion nozzle differs 1.5 sizes
	Public intDXCalcCount As Short
	''' <summary>
	''' Typed Object, so any member call on it binds late, which Option Strict Off allows.
	''' </summary>
	Private cHDPsyTechDLL As Object
	Private strDXCircuitSplit(4) As String
	Private Const humidityRatio As Double = 3.85

	''' <summary>
	''' Lower and upper limits in pairs. The ARI-named pairs lie inside the wider cstDX pairs where
	''' both exist, for example entering wet bulb 60 to 85 inside 45 to 100.
	''' </summary>
	Private Const cstDXARIminFV As Short = 100
	Private Const cstDXARImaxFV As Short = 800
	Private Const cstSensibleDXARImaxFV As Short = 1500
	Private Const cstDXARIminEDB As Short = 65
	Private Const cstDXARImaxEDB As Short = 100
	Private Const cstDXARIminEWB As Short = 60
	Private Const cstDXARImaxEWB As Short = 85
	Private Const cstDXminEWB As Short = 45
	Private Const cstDXmaxEWB As Short = 100
	Private Const cstDXminST As Short = 30
	Private Const cstDXmaxST As Short = 55
	Private Const cstDXminLIQT As Short = 80
	Private Const cstDXmaxLIQT As Short = 135
	Private Const cstDXminSH As Short = 6
	Private Const cstDXmaxSH As Short = 15
	Private Const cstDXmaxRPD As Short = 15 'rpd > = 15 AFPD error
	Private Const cstDXminRPD As Short = 2 '2 and < 8 RPD warning
	Private Const cstDXmaxWarningRPD As Short = 8 'rpd > = 8 and <15 refrig rpd warning
	Private Const cstDXmaxRefrigPD As Short = 10 'PSI difference between suction pressure and refrigType PD
	Private Const cstMin38FPI As Short = 8
	Private Const cstMin12FPI As Short = 8
	Private Const cstMin58FPI As Short = 6
	''' <summary>
	''' Also the switch point in SaturationPressure and DewPoint, which use one curve below 32 °F
	''' and another at or above it.
	''' </summary>
	Private Const AriMinFinSurfaceTemp As Single = 32
	Private Const cstMax4CH As Short = 72
	Private Const cstMax5CH As Short = 72
	Private debugFileStream As System.IO.FileStream

	''' <summary>
	''' C1 to C7 feed the branch of SaturationPressure below 32 °F and C8 to C13 the branch at or
	''' above it. The result is in psia, because callers subtract it from PSia.
	''' </summary>
	Private Const SaturationPressure_C1 As Double = -10214.16462
	Private Const SaturationPressure_C2 As Double = -4.89350301
	Private Const SaturationPressure_C3 As Double = -0.00537657944
	Private Const SaturationPressure_C4 As Double = 0.000000192023769
	Private Const SaturationPressure_C5 As Double = 0.000000000355758316
	Private Const SaturationPressure_C6 As Double = -0.0000000000000903446883
	Private Const SaturationPressure_C7 As Double = 4.1635019
	Private Const SaturationPressure_C8 As Double = -10440.39708
	Private Const SaturationPressure_C9 As Double = -11.2946496
	Private Const SaturationPressure_C10 As Double = -0.027022355
	Private Const SaturationPressure_C11 As Double = 0.00001289036
	Private Const SaturationPressure_C12 As Double = -0.000000002478068
	Private Const SaturationPressure_C13 As Double = 6.5459673

	Private Const ARICertified As String = "Certified in accordance with the AHRI Forced-Circulation Air-Cooling and Air-Heating Coils Certification Program which is based on AHRI Standard 410 within the Range of Standard Rating Conditions listed in Table 1 of the Standard.  Certified units may be found in the AHRI Directory at www.ahridirectory.org."
	Private Const ARICompliance As String = "Coil is outside the scope of AHRI Standard 410."
	Private Const ARINotCertified As String = "Coil is NOT certified by AHRI"
	Private Const NASNotCertified As String = "Coil is outside the scope of AHRI Standard 410. The calculations used to predict coil performance are the same as those used for coils within the scope of AHRI Standard 410."

	Public isAHRI410Certified As Boolean
	Public isAHRICertified As Boolean

	Public isDAFactoryUser As Boolean = False
	Private bolWebApp As Boolean = False

	Private _validCircuitCount As Integer

	Public Sub New()
		MyBase.New()

	End Sub

	''' <summary>
	''' Copies the coil geometry fields into clsPhysConfig and logs each value.
	''' CalculateConstantStuff replaces clsPhysConfig with a new instance and sets fewer properties
	''' (not CoilType or Hand), so values set here last only until that call.
	''' </summary>
	Private Sub AssignToPhyClass()
		WriteToDebugLog("AssignToPhyClass() - Start assigning coil properties to CoilEngine.", False)
		With clsPhysConfig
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
			.TubeSurface = strTubeSurface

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
			WriteToDebugLog(".TubeSurface = " & strTubeSurface, False)
		End With
		WriteToDebugLog("AssignToPhyClass() - Finished assigning coil properties to CoilEngine.", False)
	End Sub

	Private Sub SetSCFM()
		' sngCFMProvided is a Single, so this is floating-point division: with zero banks it gives
		' infinity instead of raising an error.
		sngCFM = sngCFMProvided / intNumberOfBanks

		Dim sngVolMultiplier As Single ' Used to calculate SCFM to CFM when SCFM is used as input
		Dim sngVolume As Single = CSng(Me.Volume(sngBP, sngEDB, sngEWB))
		sngVolMultiplier = 13.353531 'constant from NIST database

		If bolCalcSCFM Then
			' Rescales to the fixed reference volume. At an entering volume of 13.61 ft³/lb, 1000
			' CFM gives 1000 × 13.353531 / 13.61 ≈ 981 SCFM; warmer or moister air gives fewer
			' standard CFM.
			sngSCFM = sngCFM * (sngVolMultiplier / sngVolume)
		Else
			sngSCFM = sngCFM
		End If

		' Clears the wet portion so each new rating starts with none carried from the previous
		' one.
		sngWetPortion = 0
	End Sub

	''' <summary>
	''' Ideal-gas specific volume of moist air in ft³ per lb of dry air: gas constant 1545.32 over
	''' dry-air molar mass 28.9645, with PSia × 144 converting psi to lbf/ft². Example: DB 80 °F, WB
	''' 0, 14.696 psia gives 1545.32 × 539.67 / (28.9645 × 14.696 × 144) ≈ 13.61.
	''' </summary>
	Private Function Volume(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single) As Double
		Dim dblHumRatio As Double

		' A wet bulb of 0 is read as dry air, which skips the psychrometric humidity formula.
		If WB = 0 Then
			dblHumRatio = 0
		Else
			dblHumRatio = HumRat(PSia, DB, WB, 0, 1)
		End If

		Volume = 1545.32 * (DB + 459.67) * (1 + 1.6078 * dblHumRatio) / (28.9645 * PSia * 144)
	End Function


	''' <summary>
	''' Humid specific heat, Btu/lb·°F: 0.24 for dry air plus 0.447 per lb of vapour. Unlike Volume,
	''' a wet bulb of 0 still goes through HumRat.
	''' </summary>
	Private Function SpecHeat(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single) As Double
		Dim dblHumRatio As Double
		dblHumRatio = HumRat(PSia, DB, WB, 0, 1)
		SpecHeat = 0.24 + dblHumRatio * 0.447
	End Function

	''' <summary>
	''' Moist-air enthalpy in Btu per lb of dry air. It first finds the humidity ratio from the wet
	''' bulb, by the same formula as HumRat with FunType 1. When DB equals WB the DB - WB terms
	''' vanish, so the result is the saturated enthalpy at that temperature, as GetSurfaceTemp and
	''' CalculateConstantStuff use it.
	''' </summary>
	Private Function Enthalpy(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single) As Double
		Dim dblSatHumRatio As Double
		Dim dblHumRatio As Double
		Dim dblSatPressure As Double

		dblSatPressure = SaturationPressure(WB)
		dblSatHumRatio = 0.62198 * dblSatPressure / (PSia - dblSatPressure)
		dblHumRatio = ((1093 - 0.556 * WB) * dblSatHumRatio - 0.24 * (DB - WB)) / (1093 + 0.444 * DB - WB)
		Enthalpy = 0.24 * DB + dblHumRatio * (1061 + 0.444 * DB)
	End Function

	''' <summary>
	''' Saturation vapour pressure from the temperature in Rankine. The branch depends only on
	''' whether the temperature is below 32 °F. Exp(Log(rank) * 4) is rank to the fourth power.
	''' </summary>
	Private Function SaturationPressure(ByRef temp As Single) As Double
		Dim rank As Double

		rank = temp + 459.67
		If temp < AriMinFinSurfaceTemp Then
			SaturationPressure = System.Math.Exp(SaturationPressure_C1 / rank + SaturationPressure_C2 + _
			 SaturationPressure_C3 * rank + SaturationPressure_C4 * (rank * rank) + _
			 SaturationPressure_C5 * (rank * rank * rank) + SaturationPressure_C6 * System.Math.Exp(System.Math.Log(rank) * 4) + _
			 SaturationPressure_C7 * System.Math.Log(rank))
		Else
			SaturationPressure = System.Math.Exp(SaturationPressure_C8 / rank + SaturationPressure_C9 + _
			 SaturationPressure_C10 * rank + SaturationPressure_C11 * (rank * rank) + _
			 SaturationPressure_C12 * (rank * rank * rank) + SaturationPressure_C13 * System.Math.Log(rank))
		End If
	End Function

	''' <summary>
	''' With FunType 1 the humidity ratio comes from dry and wet bulb, and RelHum is ignored. With
	''' any other FunType it comes from relative humidity at the dry bulb, and WB is ignored. Every
	''' caller shown passes RelHum 0 and FunType 1.
	''' </summary>
	Private Function HumRat(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single, ByRef RelHum As Double, ByRef FunType As Short) As Double
		Dim dblSatPressure As Double
		Dim dblHumRatio As Double
		Dim dblActVaporPres As Double

		If FunType = 1 Then
			dblSatPressure = SaturationPressure(WB)
			dblHumRatio = 0.62198 * dblSatPressure / (PSia - dblSatPressure)
			HumRat = ((1093 - 0.556 * WB) * dblHumRatio - 0.24 * (DB - WB)) / (1093 + 0.444 * DB - WB)
		Else
			dblSatPressure = SaturationPressure(DB)
			dblActVaporPres = RelHum * dblSatPressure
			HumRat = 0.62198 * dblActVaporPres / (PSia - dblActVaporPres)
		End If

	End Function

	''' <summary>
	''' Finds the humidity ratio from the wet bulb, converts it to vapour pressure pw = P·W/(0.62198
	''' + W), and fits the dew point to ln(pw). The curve is picked by the dry bulb, not by the
	''' resulting dew point.
	''' </summary>
	Private Function DewPoint(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single) As Double
		Dim dblSatPressure As Double
		Dim dblHumRatio As Double
		Dim dblActVaporPres As Double
		Dim dblLogPressure As Double
		dblSatPressure = SaturationPressure(WB)

		Dim dblSatHumRatio As Double
		dblSatHumRatio = 0.62198 * dblSatPressure / (PSia - dblSatPressure) 'saturation humidity ratio
		dblHumRatio = ((1093 - 0.556 * WB) * dblSatHumRatio - 0.24 * (DB - WB)) / (1093 + 0.444 * DB - WB)

		' Floors the humidity ratio so the vapour pressure stays positive and the logarithm below
		' is defined when dry and wet bulb imply a zero or negative humidity ratio.
		If dblHumRatio < 0.00001 Then
			dblHumRatio = 0.00001
		End If

		dblActVaporPres = PSia * dblHumRatio / (0.62198 + dblHumRatio)
		dblLogPressure = System.Math.Log(dblActVaporPres)

		If DB >= AriMinFinSurfaceTemp Then
			DewPoint = 100.45 + 33.193 * dblLogPressure + _
			 2.319 * System.Math.Pow(dblLogPressure, 2) + 0.17074 * System.Math.Pow(dblLogPressure, 3) + _
			 1.2063 * System.Math.Exp(System.Math.Log(dblActVaporPres) * 0.1984)
		Else
			DewPoint = 90.12 + 26.142 * dblLogPressure + 0.8927 * System.Math.Pow(dblLogPressure, 2)
		End If
	End Function

	''' <summary>
	''' Secant search for the surface temperature T at which H - (T - RefTemp)/dblCoilChar equals
	''' the saturated-air enthalpy at T. The two starting guesses sit 28 and 30 °F below the
	''' entering wet bulb, so EWB 67 starts at 39 and 37.
	''' </summary>
	Private Function GetSurfaceTemp(ByRef dblCoilChar As Double, ByRef RefTemp As Single, ByRef H As Double) As Double
		Dim dblF0, dblF0_last As Double
		Dim F_1, F_0 As Single
		Dim T_0 As Single

		F_1 = sngEWB - 28
		F_0 = F_1 - 2
		dblF0_last = H - (F_1 - RefTemp) / dblCoilChar - Enthalpy(sngBP, F_1, F_1)
		Do
			dblF0 = H - (F_0 - RefTemp) / dblCoilChar - Enthalpy(sngBP, F_0, F_0)
			T_0 = F_0
			F_0 = CSng(F_0 - dblF0 * ((F_0 - F_1) / (dblF0 - dblF0_last)))
			F_1 = T_0
			dblF0_last = dblF0
		Loop Until System.Math.Abs(dblF0) < 0.01
		GetSurfaceTemp = F_0
	End Function

	''' <summary>
	''' First capacity estimate by effectiveness-NTU. Example: mass flow 4500 lb/h, cp 0.244, EDB
	''' 80, suction 45 and NTU 1 give 1098 × 0.632 × 35 ≈ 24,300 Btu/h. Any error jumps to the
	''' handler and returns 0 with no flag set.
	''' </summary>
	Private Function GetBuzzRatingCapFirstGuess() As Single
		Dim sngCapacity As Single
		Dim sngThermRes As Single
		Dim culmFPI As Double
		On Error GoTo errHandler

		'find surface ratio for RPD determination
		culmFPI = 250
		Dim sngSurfaceTube As Single = clsPhysConfig.SurfaceRatio
		' A fixed tube-side term, SurfaceRatio over 250, of the same form GetTubesideThermalRes
		' builds from the real refrigerant coefficient.
		Dim dblUpSurf As Double = sngSurfaceTube / culmFPI

		sngThermRes = CSng(dblRaD + dblRmD + dblUpSurf)
		Dim dblAreaRatio As Double = clsPhysConfig.A0OverAfNr / sngThermRes

		' Uses dblRaD, dblRmD, sngAirMassFlow, sngFaceArea and clsPhysConfig, all set by
		' CalculateConstantStuff, so that method must run first.
		Dim dblNTU As Double = dblAreaRatio * intRows * sngFaceArea / (sngAirMassFlow * SpecHeat(sngBP, sngEDB, sngEWB))
		Dim dblExpFactor As Double = 1 - System.Math.Exp(-dblNTU)

		sngCapacity = CSng(sngAirMassFlow * SpecHeat(sngBP, sngEDB, sngEWB) * dblExpFactor * (sngEDB - sngSatSuctionTemp))

		If bolEnableDebug Then WriteLine(intDebugFileNum, "GetBuzzRatingCapFirstGuess", String.Format("{0:0}", sngCapacity))

		GetBuzzRatingCapFirstGuess = sngCapacity

		Exit Function

errHandler:

	End Function


	''' <summary>
	''' Returns SurfaceRatio divided by a tube-side coefficient. The coefficient is a quadratic in
	''' dblRefrate/100 chosen by refrigerant and tube size.
	''' </summary>
	Private Function GetTubesideThermalRes() As Double
		Dim dblTubesideCoef As Double

		' Each clamp value equals the curve at its bound, so the coefficient has no jump. For R-22
		' 3/8: 375*0.16 - 25*0.16^2 = 59.36 at 16 lb/h, and 375*2 - 25*4 = 650 at 200. Option
		' Compare Text makes these matches case-insensitive.
		Select Case strRefrigType

			' Only four refrigerants have curves here, fewer than the ten CalculateConstantStuff
			' maps.
			Case "R-22"
				Select Case strTubeDia
					Case "3/8"
						dblTubesideCoef = 375 * (dblRefrate / 100) - 25 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 16 Then dblTubesideCoef = 59.36
						If dblRefrate >= 200 Then dblTubesideCoef = 650

					Case "1/2"
						dblTubesideCoef = 225 * (dblRefrate / 100) - 15 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 30 Then dblTubesideCoef = 66.15
						If dblRefrate >= 450 Then dblTubesideCoef = 708.75

					Case "5/8"
						dblTubesideCoef = 150 * (dblRefrate / 100) - 10 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 50 Then dblTubesideCoef = 72.5
						If dblRefrate >= 750 Then dblTubesideCoef = 562.5
				End Select

			Case "R-410A"
				Select Case strTubeDia
					Case "3/8"
						dblTubesideCoef = 500 * (dblRefrate / 100) - 35 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 20 Then dblTubesideCoef = 98.6
						If dblRefrate >= 250 Then dblTubesideCoef = 1031.25

					Case "1/2"
						' At 100 lb/h this gives 300 × 1 - 20 × 1 = 280.
						dblTubesideCoef = 300 * (dblRefrate / 100) - 20 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 40 Then dblTubesideCoef = 116.8
						If dblRefrate >= 500 Then dblTubesideCoef = 1000

					Case "5/8"
						dblTubesideCoef = 200 * (dblRefrate / 100) - 12 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 60 Then dblTubesideCoef = 115.68
						If dblRefrate >= 800 Then dblTubesideCoef = 832
				End Select

			Case "R-407C"
				Select Case strTubeDia
					Case "3/8"
						dblTubesideCoef = 410 * (dblRefrate / 100) - 28 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 15 Then dblTubesideCoef = 60.87
						If dblRefrate >= 180 Then dblTubesideCoef = 647.28

					Case "1/2"
						dblTubesideCoef = 250 * (dblRefrate / 100) - 17 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 30 Then dblTubesideCoef = 73.47
						If dblRefrate >= 400 Then dblTubesideCoef = 728

					Case "5/8"
						dblTubesideCoef = 165 * (dblRefrate / 100) - 11 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 50 Then dblTubesideCoef = 79.75
						If dblRefrate >= 700 Then dblTubesideCoef = 616
				End Select

			Case "R-134A"
				Select Case strTubeDia
					Case "3/8"
						dblTubesideCoef = 260 * (dblRefrate / 100) - 17 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 15 Then dblTubesideCoef = 38.6175
						If dblRefrate >= 150 Then dblTubesideCoef = 351.75

					Case "1/2"
						dblTubesideCoef = 160 * (dblRefrate / 100) - 10 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 25 Then dblTubesideCoef = 39.375
						If dblRefrate >= 300 Then dblTubesideCoef = 390

					Case "5/8"
						dblTubesideCoef = 105 * (dblRefrate / 100) - 7 * (dblRefrate / 100) ^ 2
						If dblRefrate <= 40 Then dblTubesideCoef = 40.88
						If dblRefrate >= 500 Then dblTubesideCoef = 350
				End Select

		End Select

		' A refrigerant or tube with no curve here leaves no coefficient, so the coil cannot be rated.
		If dblTubesideCoef = 0 Then
			bolConfigurationError = True
			strConfigurationErrorDescription = "No tube-side coefficient for " & strRefrigType & " in " & strTubeDia & " tubes."
		End If

		' Applied after the zero check, so a missing coefficient stays zero. The division below
		' then yields infinity rather than an exception.
		If strTubeEnhancement = "RIFLED" Then
			dblTubesideCoef = dblTubesideCoef * 1.55
		End If

		GetTubesideThermalRes = clsPhysConfig.SurfaceRatio / dblTubesideCoef

	End Function

	''' <summary>
	''' Recreates the three helper objects, so nothing from an earlier rating leaks through them. It
	''' then fills in the derived fields that the rating methods read. It reads sngSCFM and sngCFM,
	''' so SetSCFM must run first.
	''' </summary>
	Private Sub CalculateConstantStuff()
		On Error GoTo errHandler
		Dim sngVolume, sngVolMultiplier As Single
		Dim strRefrigProp As String
		Dim dblTemperature As Double
		Dim dblPressure As Double
		Dim dblVaporDensity As Double

		strRefrigProp = ""
		clsRadRaw = New RaDRaW
		clsPhysConfig = New PhysicalConfig
		clsNistRefProp = New Nist7

		' A refrigerant not listed leaves strRefrigProp empty.
		Select Case strRefrigType
			Case "R-12"
				strRefrigProp = "R12"
			Case "R-22"
				strRefrigProp = "R22"
			Case "R-134A"
				strRefrigProp = "R134A"
			Case "R-407C"
				strRefrigProp = "R407C.MIX"
			Case "R-410A"
				strRefrigProp = "R410A.MIX"
			Case "R-32"
				strRefrigProp = "R32.FLD"
			Case "R-454B"
				strRefrigProp = "R454B.MIX"
			Case "R-513A"
				strRefrigProp = "R513A.MIX"
			Case "R-1234yf"
				strRefrigProp = "R1234YF.FLD"
			Case "R-1234ze"
				strRefrigProp = "R1234ZEE.FLD"
		End Select

		' Fin length and height are in inches, so 48 × 30 / 144 gives 10 ft².
		sngFaceArea = sngFinLength * sngFinHeight / 144

		With clsPhysConfig
			.FH = sngFinHeight
			.NumRows = intRows
			.TubeDiam = strTubeDia
			.TubeWallThick = sngTubeWallThickness
			.FinMaterial = strFinMaterial
			.FinThickness = sngFinThickness
			.FPI = intFPI
			.Manufacturer = strManufacturer
			.TubeSurface = strTubeSurface
		End With
		' Must follow the property assignments and precede any use of SurfaceRatio, A0OverAfNr or
		' GetRm.
		clsPhysConfig.SetPhysicalProperties()

		' Per-bank airflow over face area, in ft/min: 5000 SCFM on 10 ft² is 500.
		sngStdFaceVelocity = sngSCFM / sngFaceArea
		sngActFaceVelocity = sngCFM / sngFaceArea
		sngVolume = CSng(Volume(sngBP, sngEDB, sngEWB))
		sngVolMultiplier = 13.353531 'constant from NIST database

		' In SCFM-calculation mode sngCFM is actual airflow, so it is divided by the entering-air
		' volume. Otherwise it is treated as standard airflow and divided by the fixed multiplier.
		' Both give lb/h through the × 60.
		If bolCalcSCFM Then
			sngAirMassFlow = sngCFM * 60 / sngVolume
		Else
			sngAirMassFlow = sngCFM * 60 / sngVolMultiplier
		End If

		dblEnteringAirEnth = Enthalpy(sngBP, sngEDB, sngEWB)

		sngEnteringAirDewPointTemp = DewPoint(sngBP, sngEDB, sngEWB)

		' Saturated-air enthalpy at the entering dew point, the same DB = WB case as in Enthalpy.
		dblSatEnthAtDewPoint = Enthalpy(sngBP, sngEnteringAirDewPointTemp, sngEnteringAirDewPointTemp)
		dblTemperature = sngSatSuctionTemp
		' Suction-side pressure at the saturated suction temperature. The density and
		' superheated-enthalpy lookups below both reuse it.
		dblSatPressLvg = clsNistRefProp.Pressure(strRefrigProp, "T", "E", dblTemperature, 1)
		dblTemperature = sngLiquidTemp
		dblLiquidEnthalpy = clsNistRefProp.Enthalpy(strRefrigProp, "TQ", "E", dblTemperature, 0)

		dblPressure = dblSatPressLvg
		' Quality 1 takes the saturated-vapour density at suction pressure.
		dblVaporDensity = clsNistRefProp.Density(strRefrigProp, "PQ", "E", dblPressure, 1)
		sngSpecificVolume = CSng(1 / dblVaporDensity)

		'new: calculate suction enthalpy using DX superheat
		dblTemperature = sngSatSuctionTemp + intSuperHeat
		dblPressure = dblSatPressLvg
		dblSuctionEnthalpy = clsNistRefProp.Enthalpy(strRefrigProp, "TP", "E", dblTemperature, dblPressure)

		If bolEnableDebug Then WriteLine(intDebugFileNum, "CalculateConstantStuff- sngSatSuctionTemp", String.Format("{0:0.0}", sngSatSuctionTemp))
		If bolEnableDebug Then WriteLine(intDebugFileNum, "CalculateConstantStuff- dblSatPressLvg", String.Format("{0:0.0}", dblSatPressLvg))
		If bolEnableDebug Then WriteLine(intDebugFileNum, "CalculateConstantStuff- dblLiquidEnthalpy", String.Format("{0:0.00}", dblLiquidEnthalpy))
		If bolEnableDebug Then WriteLine(intDebugFileNum, "CalculateConstantStuff- sngSpecificVolume", String.Format("{0:0.000}", sngSpecificVolume))
		If bolEnableDebug Then WriteLine(intDebugFileNum, "CalculateConstantStuff- dblSuctionEnthalpy", String.Format("{0:0.00}", dblSuctionEnthalpy))

		With clsRadRaw
			.CoilType = strCoilType
			.FinType = strFinType
			.TubeDia = strTubeDia
			.FPI = intFPI
			.Rows = intRows
			' Standard face velocity, not actual, feeds the air-side resistance.
			.FaceVelocity = sngStdFaceVelocity
		End With

		dblRaD = clsRadRaw.RaD()
		' The wet air-side resistance starts equal to the dry value.
		dblRaW = dblRaD

		' On a RaDRaW configuration error the method exits before dblRmD is recomputed, so dblRmD
		' keeps whatever value it had before.
		If clsRadRaw.ConfigurationError Then
			strConfigurationErrorDescription = clsRadRaw.ConfigurationErrorDescription
			bolConfigurationError = clsRadRaw.ConfigurationError
			Exit Sub
		End If

		' The metal resistance is derived from the air-side coefficient, the reciprocal of dblRaD.
		dblRmD = clsPhysConfig.GetRm(1 / dblRaD)

		' Released only on this success path; the next call creates a new instance anyway.
		clsNistRefProp = Nothing
		Exit Sub


' On any error the method sets the configuration error with the error's description. Fields keep
' whatever this call or earlier calls set.
errHandler:
		bolConfigurationError = True
		strConfigurationErrorDescription = Err.Description

	End Sub
End Class
