' Copies this coil's design and operating values onto a late-bound calculation object, logging
' each value as it is set so the debug log shows exactly what was handed over. The data path and
' air-side conditions are set first. A branch on rating versus selection mode then sets the
' execution mode, flow or leaving temperature, airflow and velocity limit. Fluid, tube, fin and
' connection properties follow. Flow and airflow are divided by intNumberOfBanks, while a
' selection target capacity is multiplied by it. Option Compare Text makes the string Select Case
' and = tests below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class PRINOVIO_CWCoil

    ''' <summary>
    ''' Because coilPRINOVIO is typed Object under Option Strict Off, every property name is
    ''' resolved at run time, so a misspelled one fails only when that line runs. The class fields
    ''' read here must be filled before the call, and FinType may be written back.
    ''' </summary>
    Public Sub SetupPRINOVIO(ByRef coilPRINOVIO As Object, ByVal isRatingMode As Boolean, Optional ByVal prinovioDataPath As String = "", Optional ByVal isDataPathRelative As Boolean = False, Optional ByVal doExcludeRefprop As Boolean = False)

        ' An empty or relative path is taken from the application base directory.
        If Not String.IsNullOrEmpty(prinovioDataPath) AndAlso Not isDataPathRelative Then
            coilPRINOVIO.DataFilePath = prinovioDataPath
        Else
            ' The path is joined by plain concatenation, so no separator is inserted between
            ' BaseDirectory and the relative part.
            coilPRINOVIO.DataFilePath = System.AppDomain.CurrentDomain.BaseDirectory & prinovioDataPath
        End If

        WriteToDebugLog("DataFilePath = " & coilPRINOVIO.DataFilePath, False)
        ' The bank count is logged here because later the flow and airflow are divided by it, and
        ' the selection capacity is multiplied by it.
        WriteToDebugLog("Quantity = " & intNumberOfBanks, False)

        coilPRINOVIO.FPI = FPI
        WriteToDebugLog("FPI = " & coilPRINOVIO.FPI, False)
        '---------------------------------------------------------------------------------------------------------------------
        'Set Row/Circuit Info, etc.
        coilPRINOVIO.Rows = NumRows
        WriteToDebugLog("Rows = " & coilPRINOVIO.Rows, False)

        coilPRINOVIO.EDB = sngEDB
        WriteToDebugLog("EDB = " & coilPRINOVIO.EDB, False)

        coilPRINOVIO.EWB = sngEWB
        WriteToDebugLog("EWB = " & coilPRINOVIO.EWB, False)

        coilPRINOVIO.EFT = sngEWT
        WriteToDebugLog("EFT = " & coilPRINOVIO.EFT, False)

        coilPRINOVIO.ALTD = intElevation   'Altitude for brazed coils, altitude difference for unbrazed, elevation for water coils
        WriteToDebugLog("ALTD = " & coilPRINOVIO.ALTD, False)

        ' FlowType starts at 1. Only rating mode with 1 or 2 rows changes it to 0, and its final
        ' value is logged after the mode branch.
        coilPRINOVIO.FlowType = 1
        WriteToDebugLog("Input CFM = " & sngCFMProvided, False)

        If isRatingMode Then
            coilPRINOVIO.ExecutionMode = "R"                 'Run in rating mode
            WriteToDebugLog("ExecutionMode = " & coilPRINOVIO.ExecutionMode, False)

            coilPRINOVIO.Tubes = 0               'Use 0 for circuit constraint
            WriteToDebugLog("Tubes = " & coilPRINOVIO.Tubes, False)

            If NumRows > 0 AndAlso NumRows < 3 Then
                coilPRINOVIO.FlowType = 0
            End If


            ' A flow and a leaving fluid temperature are never both sent. A positive sngGPM sets
            ' GPM and zeroes LFT; otherwise GPM is 0 and LFT carries sngDesiredLWT. For example,
            ' 120 GPM over 2 banks sends 60.
            If sngGPM > 0 Then
                coilPRINOVIO.GPM = sngGPM / intNumberOfBanks
                WriteToDebugLog("GPM = " & coilPRINOVIO.GPM, False)
                coilPRINOVIO.LFT = 0
                WriteToDebugLog("LFT = " & coilPRINOVIO.LFT, False)
            Else
                coilPRINOVIO.GPM = 0
                WriteToDebugLog("GPM = " & coilPRINOVIO.GPM, False)
                coilPRINOVIO.LFT = sngDesiredLWT
                WriteToDebugLog("LFT = " & coilPRINOVIO.LFT, False)
            End If

            ' The airflow is split per bank the same way, so 8000 CFM over 2 banks gives 4000.
            coilPRINOVIO.CFM = sngCFMProvided / intNumberOfBanks
            WriteToDebugLog("Adjusted CFM = " & coilPRINOVIO.CFM, False)

            ' The rating run allows a velocity of 10, while the selection branch below uses 6.
            coilPRINOVIO.MaxFluidVelocity = 10
            WriteToDebugLog("MaxFluidVelocity = " & coilPRINOVIO.MaxFluidVelocity, False)
        Else
            coilPRINOVIO.ExecutionMode = "S"
            WriteToDebugLog("ExecutionMode = " & coilPRINOVIO.ExecutionMode, False)

            ' Total capacity is used when positive, otherwise sensible. For example, sngDesiredQt
            ' 0 and sngDesiredQs 200000 with 2 banks gives a target of 400000.
            coilPRINOVIO.TargetCapacity = If(sngDesiredQt > 0, sngDesiredQt, sngDesiredQs) * intNumberOfBanks
            WriteToDebugLog("TargetCapacity = " & coilPRINOVIO.TargetCapacity, False)

            coilPRINOVIO.TargetLDB = sngDesiredLDB
            WriteToDebugLog("TargetLDB = " & coilPRINOVIO.TargetLDB, False)

            ' sngMinLWB is recalculated only when the psychrometric object exists; otherwise it
            ' keeps whatever value it already held.
            If cHDPsyTechDLL IsNot Nothing Then
                Me.sngMinLWB = cHDPsyTechDLL.HDWetBulb(sngDesiredLDB, intElevation, humidityRatio)
            End If

            ' The minimum is formatted to one decimal and parsed back with Val, so the comparison
            ' uses one-decimal precision. For example, a minimum of 57.26 becomes 57.3, and a
            ' desired 57.0 falls at or below it, so the target leaving wet bulb is set to the
            ' leaving dry bulb instead. A negative sngDesiredLWB is passed through unchanged.
            If sngDesiredLWB >= 0 AndAlso sngDesiredLWB <= Val(String.Format("{0:#.0}", sngMinLWB)) Then
                coilPRINOVIO.TargetLWB = sngDesiredLDB
            Else
                coilPRINOVIO.TargetLWB = sngDesiredLWB
            End If

            WriteToDebugLog("TargetLWB = " & coilPRINOVIO.TargetLWB, False)

            If sngGPM > 0 Then
                coilPRINOVIO.GPM = sngGPM / intNumberOfBanks
                WriteToDebugLog("GPM = " & coilPRINOVIO.GPM, False)
                coilPRINOVIO.LFT = 0
                WriteToDebugLog("LFT = " & coilPRINOVIO.LFT, False)
            Else
                coilPRINOVIO.GPM = 0
                WriteToDebugLog("GPM = " & coilPRINOVIO.GPM, False)
                coilPRINOVIO.LFT = sngDesiredLWT
                WriteToDebugLog("LFT = " & coilPRINOVIO.LFT, False)
            End If

            coilPRINOVIO.CFM = sngCFMProvided / intNumberOfBanks
            WriteToDebugLog("Adjusted CFM = " & coilPRINOVIO.CFM, False)

            coilPRINOVIO.MaxFluidVelocity = 6
            WriteToDebugLog("MaxFluidVelocity = " & coilPRINOVIO.MaxFluidVelocity, False)

        End If

        WriteToDebugLog("FlowType = " & coilPRINOVIO.FlowType, False)

        ' Zero means no limit was given, so 60 is used as the default.
        If sngDesiredMaxPD = 0 Then
            coilPRINOVIO.MaxFluidPD = 60
        Else
            coilPRINOVIO.MaxFluidPD = sngDesiredMaxPD
        End If

        WriteToDebugLog("MaxFluidPD = " & coilPRINOVIO.MaxFluidPD, False)

        coilPRINOVIO.FFOutside = 0
        WriteToDebugLog("FFOutside = " & coilPRINOVIO.FFOutside, False)

        ' Any glycol type other than these three leaves FluidType and FFInside as they were. Only
        ' water uses the ffi fouling factor, and doExcludeRefprop switches the water code from 0
        ' to -1.
        Select Case strGlycolType
            Case "Water"
                If doExcludeRefprop = True Then
                    coilPRINOVIO.FluidType = -1
                Else
                    coilPRINOVIO.FluidType = 0
                End If

                coilPRINOVIO.FFInside = ffi
            Case "Ethylene"
                coilPRINOVIO.FluidType = 1
                coilPRINOVIO.FFInside = 0
            Case "Propylene"
                coilPRINOVIO.FluidType = 2
                coilPRINOVIO.FFInside = 0
        End Select

        WriteToDebugLog("FluidType = " & coilPRINOVIO.FluidType, False)
        WriteToDebugLog("FFInside = " & coilPRINOVIO.FFInside, False)
        coilPRINOVIO.PctGlycol = intGlycolPercentage

        WriteToDebugLog("PctGlycol = " & coilPRINOVIO.PctGlycol, False)

        ' These multipliers and the zeroed liquid properties are written on every call, whatever
        ' the fluid.
        coilPRINOVIO.GlycolJfzMultiplier = 1
        WriteToDebugLog("GlycolJfzMultiplier = " & coilPRINOVIO.GlycolJfzMultiplier, False)

        coilPRINOVIO.GlycolFFactMultiplier = 1
        WriteToDebugLog("GlycolFFactMultiplier = " & coilPRINOVIO.GlycolFFactMultiplier, False)

        coilPRINOVIO.LiquidConductivity = 0
        WriteToDebugLog("LiquidConductivity = " & coilPRINOVIO.LiquidConductivity, False)

        coilPRINOVIO.LiquidViscosity = 0
        WriteToDebugLog("LiquidViscosity = " & coilPRINOVIO.LiquidViscosity, False)

        coilPRINOVIO.LiquidDensity = 0
        WriteToDebugLog("LiquidDensity = " & coilPRINOVIO.LiquidDensity, False)

        coilPRINOVIO.LiquidSpecificHeat = 0
        WriteToDebugLog("LiquidSpecificHeat = " & coilPRINOVIO.LiquidSpecificHeat, False)

        coilPRINOVIO.LiquidFreezingPoint = 0
        WriteToDebugLog("LiquidFreezingPoint = " & coilPRINOVIO.LiquidFreezingPoint, False)

        coilPRINOVIO.UseOldARIMethod = False
        WriteToDebugLog("UseOldARIMethod = " & coilPRINOVIO.UseOldARIMethod, False)

        ' bolCalcSCFM selects "A" and otherwise "S".
        If bolCalcSCFM Then
            coilPRINOVIO.CFMT = "A"
        Else
            coilPRINOVIO.CFMT = "S"
        End If
        WriteToDebugLog("CFMT = " & coilPRINOVIO.CFMT, False)

        ' The tube diameter text maps to a numeric code. A 5/8 tube always gets fin type W,
        ' whatever strFinType holds. A 1/2 tube takes its fin type from strFinType. Any other
        ' diameter, or a 1/2 tube with a fin type other than standard or enhanced, sets no
        ' FIN_TYPE here.
        Select Case strTubeDia
            Case "5/8"
                coilPRINOVIO.TubeOD = 5
                coilPRINOVIO.FIN_TYPE = "W"  'Single Welded
            Case "1/2"
                coilPRINOVIO.TubeOD = 4
                Select Case strFinType.ToUpper
                    Case "STANDARD"
                        coilPRINOVIO.FIN_TYPE = "S"
                    Case "ENHANCED"
                        ' When enhanced fins are asked for with fewer than 4 rows, the request is
                        ' downgraded, and Me.FinType is written back so the class's own setting
                        ' matches what was sent.
                        If intRows >= 4 Then
                            coilPRINOVIO.FIN_TYPE = "B"  'DX Bonded
                        Else
                            Me.FinType = "STANDARD"
                            coilPRINOVIO.FIN_TYPE = "S"
                        End If
                End Select
            Case Else
                coilPRINOVIO.TubeOD = 3
        End Select

        WriteToDebugLog("TubeOD = " & coilPRINOVIO.TubeOD, False)
        WriteToDebugLog("FIN_TYPE = " & coilPRINOVIO.FIN_TYPE, False)

        coilPRINOVIO.FinHeight = sngFinHeight
        WriteToDebugLog("FinHeight = " & coilPRINOVIO.FinHeight, False)

        coilPRINOVIO.FinLength = sngFinLength
        WriteToDebugLog("FinLength = " & coilPRINOVIO.FinLength, False)

        coilPRINOVIO.Conn_Tube = "L"
        WriteToDebugLog("Conn_Tube = " & coilPRINOVIO.Conn_Tube, False)

        ' String.Contains compares ordinally and is not affected by Option Compare Text, so only
        ' an uppercase SAME in strHand sets SameEnd.
        If strHand.Contains("SAME") Then
            coilPRINOVIO.SameEnd = True
        Else
            coilPRINOVIO.SameEnd = False
        End If

        WriteToDebugLog("SameEnd = " & coilPRINOVIO.SameEnd, False)


        coilPRINOVIO.TubeThickness = Math.Round(sngTubeWallThickness, 5)
        WriteToDebugLog("TubeThickness = " & coilPRINOVIO.TubeThickness, False)

        coilPRINOVIO.TubeMatl = "CU"
        WriteToDebugLog("TubeMatl = " & coilPRINOVIO.TubeMatl, False)

        ' Fin thickness is matched as text at four decimals, so 0.006 formats to "0.0060" and
        ' matches. Each listed thickness sends a slightly smaller fixed figure, and any other
        ' thickness sends 0.0097.
        Select Case sngFinThickness.ToString("0.0000")
            Case "0.0060"
                coilPRINOVIO.FinThickness = 0.0057
            Case "0.0080"
                coilPRINOVIO.FinThickness = 0.0077
            Case Else
                coilPRINOVIO.FinThickness = 0.0097
        End Select
        WriteToDebugLog("FinThickness = " & coilPRINOVIO.FinThickness, False)
        coilPRINOVIO.FinMatl = strFinMaterial
        WriteToDebugLog("FinMatl = " & coilPRINOVIO.FinMatl, False)

        coilPRINOVIO.TubeSurface = "S"
        WriteToDebugLog("TubeSurface = " & coilPRINOVIO.TubeSurface, False)

        ' The given count is set first, and only the Automatic branch below may overwrite it.
        coilPRINOVIO.ConnectionNumber = intGivenNumConnections
        WriteToDebugLog("ConnectionNumber = " & coilPRINOVIO.ConnectionNumber, False)

        If strConnectSizingMethod = "Automatic" Then
            ' coilPRINOVIO.GPM is the per-bank flow. For example, 500 GPM over 2 banks gives 250, which
            ' gets two 3 1/8 connections. The sngGPM test matters because GPM is 0 when a leaving
            ' fluid temperature is targeted. If neither flow falls between 170 and 340, the size
            ' is left empty and the count is 0.
            If sngGPM > 0 AndAlso coilPRINOVIO.GPM >= 170 AndAlso coilPRINOVIO.GPM <= 340 Then
                coilPRINOVIO.ConnectionSize = "3 1/8"
                coilPRINOVIO.ConnectionNumber = 2
            ElseIf OutGPM > 0 AndAlso OutGPM >= 170 AndAlso OutGPM <= 340 Then
                coilPRINOVIO.ConnectionSize = "3 1/8"
                coilPRINOVIO.ConnectionNumber = 2
            Else
                coilPRINOVIO.ConnectionSize = ""
                coilPRINOVIO.ConnectionNumber = 0
            End If
        Else
            ' Each size string is the given size plus 1/8 written as a fraction; for example, 1.25
            ' gives "1 3/8". An unlisted size sends an empty string but keeps
            ' intGivenNumConnections as the count.
            Select Case sngGivenConnectSize
                Case 1
                    coilPRINOVIO.ConnectionSize = "1 1/8"
                Case 1.25
                    coilPRINOVIO.ConnectionSize = "1 3/8"
                Case 1.5
                    coilPRINOVIO.ConnectionSize = "1 5/8"
                Case 2
                    coilPRINOVIO.ConnectionSize = "2 1/8"
                Case 2.5
                    coilPRINOVIO.ConnectionSize = "2 5/8"
                Case 3
                    coilPRINOVIO.ConnectionSize = "3 1/8"
                Case 4
                    coilPRINOVIO.ConnectionSize = "4 1/8"
                Case Else
                    coilPRINOVIO.ConnectionSize = ""
            End Select
        End If
        WriteToDebugLog("ConnectionSize = " & coilPRINOVIO.ConnectionSize, False)
        WriteToDebugLog("ConnectionNumber = " & coilPRINOVIO.ConnectionNumber, False)
        ' Nothing is returned; all results reach the caller through the properties set on
        ' coilPRINOVIO and the possible FinType update.
        WriteToDebugLog("SetupPRINOVIO() - Finished setting PRINOVIO properties.", False)
    End Sub
End Class
