' Rates a DX coil at each candidate circuit count using a coil library loaded at run time, and
' keeps one circuiting as the result. The method finds the library files and creates the coil
' object. On the first call (intDXCalcCount = 1) it clears the shared result arrays and asks the
' library for the valid circuit counts; later calls take the counts from CircuitingInfo instead.
' For each count it reruns SetupPRINOVIO and Execute, derives a circuit ratio and a per-circuit
' load, filters on pressure drop and load, and records the candidate in sngPhySerp and sngSerp. It
' then copies the chosen candidate's outputs into shared class fields. Option Compare Text makes
' the string = tests on strTubeDia and CFMT below ignore case.
Option Compare Text

Imports System
Imports System.IO
Imports System.Diagnostics
Imports System.Security.Principal
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Reflection

' ***********************************************************************************************************************************************************************************************************************
' ***********************************************************************************************************************************************************************************************************************
' *                                                                                                                                                                                                                 *
' *                                                                            PRINOVIO_DXCoilBuzz                                                                                                                       *
' *                                                                                                                                                                                                                 *
' *                                          This class is used for calculate DX coil ratings (tons, SCFM, circuit ratio, etc.) with the PRINOVIO coil object.                                                           *
' *                                                                                                                                                                                                                 *
' ***********************************************************************************************************************************************************************************************************************
' ***********************************************************************************************************************************************************************************************************************

Partial Public Class PRINOVIO_DXCoilBuzz
#Region "Methods - CalculateTKSDXCoilRating()"
    ''' <summary>
    ''' Returns nothing; every result goes into class fields. prinovioDataPath is used only when
    ''' isDataPathRelative is False, and doExcludeRefprop is only passed on to SetupPRINOVIO. The
    ''' caller must set intDXCalcCount, bolProgramLimits, bolReturnAllGoodCircuits,
    ''' DesiredCircuitRatio, strTubeDia and intNumberOfBanks first. A failure is reported through
    ''' bolConfigurationError and validCircuitCount, not by throwing.
    ''' </summary>
    Private Sub CalculateTKSDXCoilRating(Optional prinovioDataPath As String = "", Optional isDataPathRelative As Boolean = False, Optional doExcludeRefprop As Boolean = False)
        Try
            WriteToDebugLog("CalculateTKSDXCoilRating() - START PRINOVIO DX coil rating calculation.", True)

            ' Holds the status code from Execute. Zero means the candidate is rated; 15012 and
            ' 17019 end the search; any other value skips the candidate.
            Dim PRINOVIOExecute As Integer
            Dim circuitNum, numberTubes, rows As Integer
            ' Next row of sngPhySerp and sngSerp to write. It advances only for an accepted
            ' candidate whose numberTubes is at most 60, so a rejected candidate's row is
            ' overwritten by the next one.
            Dim serpentineCount As Integer = 0
            ' Total capacity per circuit in tons, tested below against a minimum for each tube
            ' diameter.
            Dim sngCircuitLoad As Single
            Dim prinovioDllPath As String
            Dim hdpsyTechDllPath As String
            Dim refpropDllPath As String

            '--------------------------------------------------------------------------------------------------------------------------
            '                                                  Create PRINOVIO object.
            '--------------------------------------------------------------------------------------------------------------------------
            Dim maxValidCircuit As Integer = -1
            Dim indx As Integer = 0
            ' Best total capacity so far. It starts at 0, so the first candidate with positive
            ' capacity always wins in the largest-capacity modes. The strict > test later keeps
            ' the earlier candidate on a tie.
            Dim maxTotalCapacity As Single = 0.0
            Dim serpLimCount As Short = 0
            ' +++++++ Load the DX library and a coil object. 
            If (isDataPathRelative) Then
                ' In relative mode prinovioDataPath is ignored, and all three files are looked up
                ' in the running application's base directory.
                prinovioDllPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PRINOVIO_Coil.dll")
                hdpsyTechDllPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HDPsyTechDLL.dll")
                refpropDllPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "refprop.dll")
            Else
                ' With the default empty prinovioDataPath these paths are bare file names.
                ' File.Exists then checks the current working directory, and Assembly.LoadFile
                ' rejects a non-absolute path, which ends in the handler.
                prinovioDllPath = System.IO.Path.Combine(prinovioDataPath, "PRINOVIO_Coil.dll")
                hdpsyTechDllPath = System.IO.Path.Combine(prinovioDataPath, "HDPsyTechDLL.dll")
                refpropDllPath = System.IO.Path.Combine(prinovioDataPath, "refprop.dll")
            End If

            ' The two libraries are required: a missing one throws here and goes straight to the
            ' handler, before any coil object exists.
            If Not System.IO.File.Exists(prinovioDllPath) Then
                Throw New Exception("Could Not locate PRINOVIO_Coil.dll at location " & prinovioDllPath)
            End If
            WriteToDebugLog("CalculateTKSDXCoilRating() - Path to PRINOVIO_Coil.dll = [" & prinovioDllPath & "].", False)

            If Not System.IO.File.Exists(hdpsyTechDllPath) Then
                Throw New Exception("Could Not locate HDPsyTechDLL.dll at location " & hdpsyTechDllPath)
            End If
            WriteToDebugLog("CalculateTKSDXCoilRating() - Path to HDPsyTechDLL.dll = [" & hdpsyTechDllPath & "].", False)

            ' refprop.dll is optional at this point: a missing file only logs a warning, and the
            ' run goes on.
            If Not System.IO.File.Exists(refpropDllPath) Then
                WriteToDebugLog("Warning: Could Not locate refprop.dll at location " & refpropDllPath, False)
            Else
                WriteToDebugLog("CalculateTKSDXCoilRating() - Path to refprop.dll = [" & refpropDllPath & "].", False)
            End If

            Dim prinovioAsmFile As Assembly
            WriteToDebugLog("CalculateTKSDXCoilRating() - Attempting to load PRINOVIO_Coil.dll.", False)
            ' Every later prinovioObj member is bound at run time. A misspelled or missing member fails
            ' only when reached, and it lands in the handler below.
            prinovioAsmFile = Assembly.LoadFile(prinovioDllPath)
            WriteToDebugLog("CalculateTKSDXCoilRating() - Creating PRINOVIO_Coil.clsEvap type.", False)
            ' GetType returns Nothing when the assembly has no type of that name. CreateInstance
            ' then throws ArgumentNullException, which the handler turns into a configuration
            ' error.
            Dim prinovioCoil As Type = prinovioAsmFile.GetType("PRINOVIO_Coil.clsEvap")
            WriteToDebugLog("CalculateTKSDXCoilRating() - Creating PRINOVIO_Coil.clsEvap instance.", False)
            Dim prinovioObj As Object = Activator.CreateInstance(prinovioCoil)
            WriteToDebugLog("CalculateTKSDXCoilRating() - PRINOVIO_Coil.dll instance created.", False)

            ' Every call stores its circuitings from row 0, so their count starts again at 0.
            intGoodCircuits = 0
            ' ReDim without Preserve clears both arrays, but only on the first call. Later calls
            ' therefore still see rows stored earlier, which the duplicate-rows scan below depends
            ' on. intPRINOVIOErrorCode is also reset only here.
            If (intDXCalcCount = 1) Then
                ReDim sngSerp(20, 12)
                ReDim sngPhySerp(20, 12)
                intPRINOVIOErrorCode = 0
            End If

            ' Limits are cleared once on this new object, before any setup, when program limits
            ' are off.
            If Not bolProgramLimits Then
                Call prinovioObj.ClearLimits()
            End If

            ' Copied once per call from DesiredCircuitRatio. The selection branches below may
            ' overwrite it with the ratio of the chosen candidate.
            sngDesiredCircuitRatio = DesiredCircuitRatio

            If intDXCalcCount = 1 Then
                WriteToDebugLog("CalculateTKSDXCoilRating() - Initial PRINOVIO setup to determine valid circuit count.", False)
                ' This first run only supplies validCircuitCount and a dump of the parameters. The
                ' loop rebuilds the setup for each circuit count.
                Call SetupPRINOVIO(prinovioObj, True, prinovioDataPath, isDataPathRelative, doExcludeRefprop)

                WriteToDebugLog("CalculateTKSDXCoilRating() - Run PRINOVIO.Execute to fetch valid circuit count.", False)
                PRINOVIOExecute = prinovioObj.Execute()
                validCircuitCount = prinovioObj.ValidCircuits_Count()
                WriteToDebugLog("CalculateTKSDXCoilRating() - Valid circuit count = " & validCircuitCount & ".", True)

                WriteToDebugLog("CalculateTKSDXCoilRating() - PRINOVIO property values.", True)
                WriteToDebugLog(prinovioObj.Parameters, True)
            End If

            Dim parameterValues As String = prinovioObj.Parameters
            Dim validCircuits As New List(Of Integer)
            Dim singleCircuit As Integer
            ' On later calls the candidates are column 3 of the first intDXCalcCount rows of
            ' CircuitingInfo. For example, intDXCalcCount = 3 tries CircuitingInfo(0,3), (1,3) and
            ' (2,3) in that order. On the first call the counts come from the library's
            ' ValidCircuits list.
            If intDXCalcCount >= 2 Then
                Dim i As Integer
                For i = 0 To intDXCalcCount - 1 Step 1
                    validCircuits.Add(CircuitingInfo(i, 3))
                Next
                WriteToDebugLog("CalculateTKSDXCoilRating() - Valid circuit count = " & intDXCalcCount & ".", True)
            Else
                For Each singleCircuit In prinovioObj.ValidCircuits()
                    validCircuits.Add(singleCircuit)
                Next
            End If

            '------------------------------------------------------------------------------------------------------------------------------------
            '                                                       ****START OF CIRCUITING LOOP****
            '------------------------------------------------------------------------------------------------------------------------------------
            For Each circuitNum In validCircuits

                ' Circuit ID
                WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - Setting PRINOVIO input parameters.", False)
                ' This is reassigned on every pass for the setup. After the loop it is set back to
                ' the chosen circuiting.
                intNumberOfCircuits = circuitNum

                ' Reinitialize the PRINOVIO object.
                Call SetupPRINOVIO(prinovioObj, True, prinovioDataPath, isDataPathRelative, doExcludeRefprop)

                ' Reset the number of circuits to allow proper setup of the coil object.
                prinovioObj.Circuits = circuitNum

                ' Logged after Circuits is set, so the dump shows the inputs actually used for
                ' this count.
                WriteToDebugLog("CalculateTKSDXCoilRating() - PRINOVIO property values.", True)
                WriteToDebugLog(prinovioObj.Parameters, True)

                WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - Run PRINOVIO.Execute().", False)
                PRINOVIOExecute = prinovioObj.Execute()
                WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - Execute results = " & PRINOVIOExecute & ".", False)

                ' Library messages are collected only while a debug log is open. OutErrors is
                ' indexed from 1, and the local buffer from 0 with 13 slots.
                If (debugFileStream IsNot Nothing) Then
                    Dim prinovioMsgVar(12) As String
                    Dim index As Integer
                    Dim totalPRINOVIOMsg As Integer = prinovioObj.OutErrors_Count()
                    For index = 1 To totalPRINOVIOMsg Step 1
                        prinovioMsgVar(index - 1) = prinovioObj.OutErrors(index)
                        WriteToDebugLog("CalculateTKSDXCoilRating() - PRINOVIO Message[" & index & "] - " & prinovioMsgVar(index - 1), False)
                    Next
                End If

                ' The log labels 15012 a convergence error and 17019 a header pressure drop limit.
                ' Either one ends the search and keeps any selection already made. Only 17019 is
                ' kept in intPRINOVIOErrorCode. Any other nonzero result just skips this circuiting.
                If (PRINOVIOExecute = 15012) Then
                    WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - CONVERGENCE ERROR - Contact Alex Morgan.", False)
                    Exit For
                ElseIf (PRINOVIOExecute = 17019) Then
                    intPRINOVIOErrorCode = PRINOVIOExecute
                    WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - Exceeded Maximum Refrigerant Header Pressure Drop.", False)
                    Exit For
                ElseIf (PRINOVIOExecute = 0) Then
                    ' The locals with = 0.0 are reset on every pass. That matters because a VB
                    ' local declared inside a loop otherwise keeps its value, and the multi-output
                    ' branch adds into outQCoil, outQS and outSCFM.
                    Dim serpLimitExceeded As Boolean = False
                    Dim sngVelocityMax As Single
                    Dim sngCircuitRating As Single
                    Dim outQCoil As Single = 0.0 ' Does not include the SFHT.
                    Dim outQT As Single
                    Dim outQS As Single = 0.0
                    Dim outSCFM As Single = 0.0
                    Dim outLDB As Single = 0.0
                    Dim outLWB As Single = 0.0
                    Dim outDelPrCoil As Single = 0.0

                    ' Tubes per circuit. The late-bound / gives a Double, and assigning it to
                    ' Integer rounds to nearest with ties to even. For example, 23 tubes over 3
                    ' circuits is 7.67, giving 8.
                    numberTubes = prinovioObj.NumberTubes / circuitNum
                    ' One-row table: totals from 23 to 77 in steps of 6 are paired with (total +
                    ' 1) / 3 tubes per circuit. A matching pair is lowered by 2, so 23 tubes at 3
                    ' circuits goes from 8 to 6. Any other combination is left as computed.
                    If prinovioObj.Rows = 1 Then
                        If prinovioObj.NumberTubes = 23 AndAlso numberTubes = 8 Then
                            numberTubes = 6
                        ElseIf prinovioObj.NumberTubes = 29 AndAlso numberTubes = 10 Then
                            numberTubes = 8
                        ElseIf prinovioObj.NumberTubes = 35 AndAlso numberTubes = 12 Then
                            numberTubes = 10
                        ElseIf prinovioObj.NumberTubes = 41 AndAlso numberTubes = 14 Then
                            numberTubes = 12
                        ElseIf prinovioObj.NumberTubes = 47 AndAlso numberTubes = 16 Then
                            numberTubes = 14
                        ElseIf prinovioObj.NumberTubes = 53 AndAlso numberTubes = 18 Then
                            numberTubes = 16
                        ElseIf prinovioObj.NumberTubes = 59 AndAlso numberTubes = 20 Then
                            numberTubes = 18
                        ElseIf prinovioObj.NumberTubes = 65 AndAlso numberTubes = 22 Then
                            numberTubes = 20
                        ElseIf prinovioObj.NumberTubes = 71 AndAlso numberTubes = 24 Then
                            numberTubes = 22
                        ElseIf prinovioObj.NumberTubes = 77 AndAlso numberTubes = 26 Then
                            numberTubes = 24
                        End If
                    ElseIf prinovioObj.Rows = 5 Then
                        ' Five-row table: NumberTubes / 5 is a Double, so only exact multiples of
                        ' 5 can match. For example, 35 tubes gives 7 per row; at 3 circuits, 35 /
                        ' 3 rounds to 12, which becomes 10. Each listed per-circuit count is
                        ' lowered by 2.
                        If prinovioObj.NumberTubes / 5 = 7 AndAlso numberTubes = 12 Then
                            numberTubes = 10
                        ElseIf prinovioObj.NumberTubes / 5 = 13 AndAlso numberTubes = 22 Then
                            numberTubes = 20
                        ElseIf prinovioObj.NumberTubes / 5 = 19 AndAlso numberTubes = 32 Then
                            numberTubes = 30
                        ElseIf prinovioObj.NumberTubes / 5 = 25 AndAlso numberTubes = 42 Then
                            numberTubes = 40
                        ElseIf prinovioObj.NumberTubes / 5 = 31 AndAlso numberTubes = 52 Then
                            numberTubes = 50
                        ElseIf prinovioObj.NumberTubes / 5 = 37 AndAlso numberTubes = 62 Then
                            numberTubes = 60
                        End If
                    End If

                    ' rows starts as tubes per circuit and then has its parity forced: even when
                    ' SameEnd is True, odd otherwise. So 7 becomes 6 with SameEnd, and 8 becomes 7
                    ' without. A value of 0 without SameEnd gives -1, which the ratio test below
                    ' rejects.
                    rows = numberTubes
                    If (prinovioObj.SameEnd = True AndAlso numberTubes Mod 2 = 1) Then
                        rows = rows - 1
                    End If

                    If (prinovioObj.SameEnd = False AndAlso numberTubes Mod 2 = 0) Then
                        rows = rows - 1
                    End If

                    ' Scans the stored sngSerp rows until the first row whose column 2 is 0. If
                    ' any stored row already has this rows value, the candidate is marked as a
                    ' duplicate. Stored rows come from this call and, because the arrays are
                    ' cleared only on the first call, from earlier ones too.
                    For serpLimCount = 0 To 20 Step 1
                        If (sngSerp(serpLimCount, 2) = 0) Then
                            Exit For
                        End If
                        If (sngSerp(serpLimCount, 2) = rows) Then
                            serpLimitExceeded = True
                            Exit For
                        End If
                    Next serpLimCount

                    ' On calls with intDXCalcCount >= 2 the duplicate mark is ignored, and every
                    ' candidate goes on to the ratio test.
                    If serpLimitExceeded = False OrElse intDXCalcCount >= 2 Then
                        ' Ratio of coil rows to the derived rows, rounded to 4 decimals away from
                        ' zero. For example, 4 coil rows over rows = 6 gives 0.6667. rows = 0
                        ' gives a Single infinity, which fails the <= 2 test; a negative rows
                        ' value fails the > 0 test.
                        sngCircuitRating = Math.Round(Convert.ToSingle(prinovioObj.Rows / Convert.ToSingle(rows)), 4, MidpointRounding.AwayFromZero)

                        '****START IF THE CIRCUIT RATIO DOES NOT EXCEED DESIRED MAX OR MIN****
                        If (sngCircuitRating <= 2 AndAlso sngCircuitRating > 0) Then
                            ' The suction size is kept only with the circuiting selected below.
                            Dim outSuctionSize As String = prinovioObj.OutConnSize
                            WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - PRINOVIO OutConnSize() [" & prinovioObj.OutConnSize & "]", False)

                            ' Multi-output mode adds capacity, sensible capacity and SCFM over
                            ' outputs 1 to OutCount() - 1. It keeps the lowest leaving dry bulb
                            ' and the highest leaving wet bulb and pressure drop, starting from
                            ' the scalar values. If OutCount() is 1 or less the loop does not run,
                            ' capacity stays 0, and the load test below rejects the candidate.
                            If intDXCalcCount >= 2 Then
                                outLDB = prinovioObj.OutLDB
                                outLWB = prinovioObj.OutLWB
                                outDelPrCoil = prinovioObj.OutDelPrCoil
                                Dim index As Integer
                                Dim outCount As Integer = prinovioObj.OutCount() - 1
                                For index = 1 To outCount Step 1
                                    outQCoil += prinovioObj.OutQcoil(index)
                                    outQS += prinovioObj.OutQSCoil(index)
                                    outSCFM += prinovioObj.OutSCFM(index)
                                    If (prinovioObj.OutLDB(index) < outLDB) Then
                                        outLDB = prinovioObj.OutLDB(index)
                                    End If
                                    If (prinovioObj.OutLWB(index) > outLWB) Then
                                        outLWB = prinovioObj.OutLWB(index)
                                    End If
                                    If (prinovioObj.OutDelPrCoil(index) > outDelPrCoil) Then
                                        outDelPrCoil = prinovioObj.OutDelPrCoil(index)
                                    End If
                                    WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - PRINOVIO OutQcoil(" & index & ") [" & prinovioObj.OutQcoil(index) & "]", False)
                                Next
                                outQT = outQCoil
                            Else
                                ' Single-output mode reads the scalar results directly, with no
                                ' summing.
                                outQT = prinovioObj.OutQcoil
                                outQCoil = prinovioObj.OutQcoil
                                outQS = prinovioObj.OutQSCoil
                                outSCFM = prinovioObj.OutSCFM
                                outLDB = prinovioObj.OutLDB
                                outLWB = prinovioObj.OutLWB
                                outDelPrCoil = prinovioObj.OutDelPrCoil
                            End If

                            ' One row per candidate that passes the ratio test. Columns 1 to 11
                            ' hold ratio, rows, circuits, OutNCirc, capacity, pressure drop, SCFM,
                            ' sensible capacity, leaving dry bulb, leaving wet bulb and air
                            ' pressure drop. The row is written even when a later filter rejects
                            ' the candidate.
                            sngPhySerp(serpentineCount, 1) = sngCircuitRating
                            sngPhySerp(serpentineCount, 2) = rows
                            sngPhySerp(serpentineCount, 3) = circuitNum
                            sngPhySerp(serpentineCount, 4) = Convert.ToSingle(prinovioObj.OutNCirc)
                            sngPhySerp(serpentineCount, 5) = outQCoil
                            sngPhySerp(serpentineCount, 6) = outDelPrCoil
                            sngPhySerp(serpentineCount, 7) = outSCFM
                            sngPhySerp(serpentineCount, 8) = outQS
                            sngPhySerp(serpentineCount, 9) = outLDB
                            sngPhySerp(serpentineCount, 10) = outLWB
                            sngPhySerp(serpentineCount, 11) = prinovioObj.OutAPD

                            outQT = outQCoil

                            ' Total capacity in tons per circuit. (12000 BTU/hr = 1 ton)
                            sngCircuitLoad = outQT / 12000.0F / circuitNum

                            WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - Circuit [" & circuitNum & "] is stored in valid circuits to return.", False)
                            WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - Total Capacity [" & outQCoil & "]", True)

                            ' 15 is the upper bound applied to the tube-side pressure drop;
                            ' sngTubesidePD takes the coil's DelPrCoil, not the OutDelPrCoil used
                            ' above.
                            sngVelocityMax = 15
                            sngTubesidePD = prinovioObj.DelPrCoil
                            ' Checked in order, and the first match wins. With program limits, a
                            ' drop above 15 ends the whole circuiting loop. A drop below 0.25, or
                            ' a load under 0.25, 0.5 or 0.75 tons per circuit for 3/8, 1/2 or 5/8
                            ' tubes, skips the candidate. A drop outside 2 to 10 skips it in every
                            ' mode. So with limits, a drop of 12 is skipped but 16 stops the
                            ' search; without limits, only the 2 to 10 band applies.
                            If sngTubesidePD > sngVelocityMax AndAlso bolProgramLimits = True Then
                                Exit For
                            ElseIf sngTubesidePD < 0.25 AndAlso bolProgramLimits = True Then
                                ' Skip this circuit.
                            ElseIf strTubeDia = "3/8" AndAlso sngCircuitLoad < 0.25 AndAlso bolProgramLimits = True Then
                                ' Skip this circuit.
                            ElseIf strTubeDia = "1/2" AndAlso sngCircuitLoad < 0.5 AndAlso bolProgramLimits = True Then
                                ' Skip this circuit.
                            ElseIf strTubeDia = "5/8" AndAlso sngCircuitLoad < 0.75 AndAlso bolProgramLimits = True Then
                                ' Skip this circuit.
                            ElseIf sngTubesidePD < 2 OrElse sngTubesidePD > 10 Then
                                ' Skip this circuit.
                            Else
                                ' A zero or negative load (for example, zero summed capacity)
                                ' stores nothing and leaves the counters unchanged.
                                If (sngCircuitLoad > 0) Then

                                    ' Without program limits, or when all good circuits are to be
                                    ' returned, each accepted candidate is copied to its own
                                    ' sngSerp row and selection follows the desired ratio.
                                    ' Otherwise only the best-capacity candidate is kept, in row
                                    ' 0.
                                    If (bolProgramLimits = False OrElse bolReturnAllGoodCircuits = True) Then
                                        sngSerp(serpentineCount, 1) = sngPhySerp(serpentineCount, 1)
                                        sngSerp(serpentineCount, 2) = sngPhySerp(serpentineCount, 2)
                                        sngSerp(serpentineCount, 3) = sngPhySerp(serpentineCount, 3)
                                        sngSerp(serpentineCount, 4) = sngPhySerp(serpentineCount, 4)
                                        sngSerp(serpentineCount, 5) = sngPhySerp(serpentineCount, 5)
                                        sngSerp(serpentineCount, 6) = sngPhySerp(serpentineCount, 6)
                                        sngSerp(serpentineCount, 7) = sngPhySerp(serpentineCount, 7)
                                        sngSerp(serpentineCount, 8) = sngPhySerp(serpentineCount, 8)
                                        sngSerp(serpentineCount, 9) = sngPhySerp(serpentineCount, 9)
                                        sngSerp(serpentineCount, 10) = sngPhySerp(serpentineCount, 10)
                                        sngSerp(serpentineCount, 11) = sngPhySerp(serpentineCount, 11)

                                        ' When DCR is less than or equal to zero, the circuit with the largest total capacity is selected.
                                        ' Otherwise the circuit whose circuit ratio equals DCR is selected.
                                        If (sngDesiredCircuitRatio <= 0) Then
                                            ' Largest-capacity selection: only a strictly larger
                                            ' capacity replaces the outputs chosen so far.
                                            If (outQT > maxTotalCapacity) Then
                                                isAHRI410Certified = prinovioObj.IsAHRI410Certified
                                                isAHRICertified = prinovioObj.IsAHRICertified
                                                dblOutSCFM = outSCFM
                                                dblOutACFM = prinovioObj.OutACFM
                                                intOutRows = prinovioObj.OutRows
                                                intOutFPI = Convert.ToInt16(prinovioObj.OutFPI)
                                                dblOutQT = outQT
                                                dblOutQS = outQS
                                                dblOutLDB = outLDB
                                                dblOutLWB = outLWB
                                                dblOutFluidPD = outDelPrCoil
                                                dblOutAPD = prinovioObj.OutAPD
                                                dblOutRefrigerantVelocity = prinovioObj.OutSuctLineVelocity
                                                If (prinovioObj.CFMT = "A") Then
                                                    dblOutFaceVelocity = prinovioObj.FVOperating
                                                Else
                                                    dblOutFaceVelocity = prinovioObj.FVStd
                                                End If

                                                ' Refrigerant charge uses the same output indexing
                                                ' as the capacity sums, 1 to OutCount() - 1, or the
                                                ' scalar in single-output mode.
                                                sngTotalCoilRefCharge = 0.0
                                                Dim index As Integer
                                                If intDXCalcCount >= 2 Then
                                                    Dim outCount As Integer = prinovioObj.OutCount() - 1
                                                    For index = 1 To outCount Step 1
                                                        sngTotalCoilRefCharge += Convert.ToSingle(prinovioObj.OutCoilRefCharge(index))
                                                        WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - PRINOVIO OutCoilRefCharge(" & index & ") [" & prinovioObj.OutCoilRefCharge(index) & "]", False)
                                                    Next
                                                Else
                                                    sngTotalCoilRefCharge = Convert.ToSingle(prinovioObj.OutCoilRefCharge)
                                                End If
                                                WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - sngTotalCoilRefCharge [" & sngTotalCoilRefCharge & "]", False)

                                                Dim sngTubeSpacing As Double = 0.0

                                                ' Rounded to 3 decimals away from zero. For example,
                                                ' Sr = 1.0825 gives 1.083, and with Sf = 1.5 the
                                                ' text becomes 1.5" x 1.083".
                                                sngTubeSpacing = (prinovioObj.Sr * 1000) / 1000
                                                sngTubeSpacing = Math.Round(sngTubeSpacing, 3, MidpointRounding.AwayFromZero)
                                                strOutTubeSpacing = String.Format("{0}""", prinovioObj.Sf) & " x " & String.Format("{0}""", sngTubeSpacing)

                                                ' Column 3 of this row holds circuitNum, so this
                                                ' matches the count just rated.
                                                intNumberOfCircuits = sngPhySerp(serpentineCount, 3)
                                                ' Totals are per-bank capacity times the bank count.
                                                ' For example, 120000 with 2 banks gives 240000.
                                                sngCalcTotalQt = outQT * intNumberOfBanks
                                                sngCalcTotalQs = outQS * intNumberOfBanks
                                                sngActFaceVelocity = dblOutFaceVelocity
                                                sngCircuitRatio = sngCircuitRating
                                                strSuctionSize = outSuctionSize
                                                ' Records the chosen count. After the loop it
                                                ' restores intNumberOfCircuits, which every pass
                                                ' reassigns. While it stays at -1 (nothing chosen),
                                                ' the last count tried remains.
                                                maxValidCircuit = circuitNum
                                                maxTotalCapacity = outQT
                                            End If
                                        ElseIf sngDesiredCircuitRatio = sngCircuitRating Then
                                            '***** This is the point where the circuit ratios are equal *****
                                            isAHRI410Certified = prinovioObj.IsAHRI410Certified
                                            ' Exact-ratio selection compares Singles already
                                            ' rounded to 4 decimals, so a desired ratio of 0.667
                                            ' never matches 0.6667. A later match overwrites an
                                            ' earlier one, and maxTotalCapacity is not updated in
                                            ' this branch.
                                            isAHRICertified = prinovioObj.IsAHRICertified
                                            dblOutSCFM = outSCFM
                                            dblOutACFM = prinovioObj.OutACFM
                                            intOutRows = prinovioObj.OutRows
                                            intOutFPI = Convert.ToInt16(prinovioObj.OutFPI)
                                            dblOutQT = outQT
                                            dblOutQS = outQS
                                            dblOutLDB = outLDB
                                            dblOutLWB = outLWB
                                            dblOutFluidPD = outDelPrCoil
                                            dblOutAPD = prinovioObj.OutAPD
                                            dblOutRefrigerantVelocity = prinovioObj.OutSuctLineVelocity
                                            If (prinovioObj.CFMT = "A") Then
                                                dblOutFaceVelocity = prinovioObj.FVOperating
                                            Else
                                                dblOutFaceVelocity = prinovioObj.FVStd
                                            End If

                                            sngTotalCoilRefCharge = 0.0
                                            Dim index As Integer
                                            If intDXCalcCount >= 2 Then
                                                Dim outCount As Integer = prinovioObj.OutCount() - 1
                                                For index = 1 To outCount Step 1
                                                    sngTotalCoilRefCharge += Convert.ToSingle(prinovioObj.OutCoilRefCharge(index))
                                                    WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - PRINOVIO OutCoilRefCharge(" & index & ") [" & prinovioObj.OutCoilRefCharge(index) & "]", False)
                                                Next
                                            Else
                                                sngTotalCoilRefCharge = Convert.ToSingle(prinovioObj.OutCoilRefCharge)
                                            End If
                                            WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - sngTotalCoilRefCharge [" & sngTotalCoilRefCharge & "]", False)

                                            Dim sngTubeSpacing As Double = 0.0

                                            sngTubeSpacing = (prinovioObj.Sr * 1000) / 1000
                                            sngTubeSpacing = Math.Round(sngTubeSpacing, 3, MidpointRounding.AwayFromZero)
                                            strOutTubeSpacing = String.Format("{0}""", prinovioObj.Sf) & " x " & String.Format("{0}""", sngTubeSpacing)

                                            intNumberOfCircuits = sngPhySerp(serpentineCount, 3)
                                            sngCalcTotalQt = outQT * intNumberOfBanks
                                            sngCalcTotalQs = outQS * intNumberOfBanks
                                            sngActFaceVelocity = dblOutFaceVelocity
                                            sngDesiredCircuitRatio = sngCircuitRating
                                            sngCircuitRatio = sngCircuitRating
                                            strSuctionSize = outSuctionSize
                                            maxValidCircuit = circuitNum
                                        End If
                                    Else
                                        ' Limits mode without return-all ignores the desired
                                        ' ratio. A candidate that beats the best so far replaces
                                        ' row 0 and resets intGoodCircuits, which the increment
                                        ' below brings back to 1. The first passing candidate that
                                        ' does not raise capacity ends the whole search.
                                        If (outQT > maxTotalCapacity) Then
                                            intGoodCircuits = 0
                                            ' Only sngSerp row 0 is reused here, while sngPhySerp
                                            ' still advances with serpentineCount.
                                            sngSerp(0, 1) = sngPhySerp(serpentineCount, 1)
                                            sngSerp(0, 2) = sngPhySerp(serpentineCount, 2)
                                            sngSerp(0, 3) = sngPhySerp(serpentineCount, 3)
                                            sngSerp(0, 4) = sngPhySerp(serpentineCount, 4)
                                            sngSerp(0, 5) = sngPhySerp(serpentineCount, 5)
                                            sngSerp(0, 6) = sngPhySerp(serpentineCount, 6)
                                            sngSerp(0, 7) = sngPhySerp(serpentineCount, 7)
                                            sngSerp(0, 8) = sngPhySerp(serpentineCount, 8)
                                            sngSerp(0, 9) = sngPhySerp(serpentineCount, 9)
                                            sngSerp(0, 10) = sngPhySerp(serpentineCount, 10)
                                            sngSerp(0, 11) = sngPhySerp(serpentineCount, 11)

                                            isAHRI410Certified = prinovioObj.IsAHRI410Certified
                                            isAHRICertified = prinovioObj.IsAHRICertified
                                            dblOutSCFM = outSCFM
                                            dblOutACFM = prinovioObj.OutACFM
                                            intOutRows = prinovioObj.OutRows
                                            intOutFPI = Convert.ToInt16(prinovioObj.OutFPI)
                                            dblOutQT = outQT
                                            dblOutQS = outQS
                                            dblOutLDB = outLDB
                                            dblOutLWB = outLWB
                                            dblOutFluidPD = outDelPrCoil
                                            dblOutAPD = prinovioObj.OutAPD
                                            dblOutRefrigerantVelocity = prinovioObj.OutSuctLineVelocity
                                            If (prinovioObj.CFMT = "A") Then
                                                dblOutFaceVelocity = prinovioObj.FVOperating
                                            Else
                                                dblOutFaceVelocity = prinovioObj.FVStd
                                            End If
                                            sngTotalCoilRefCharge = 0.0
                                            Dim index As Integer
                                            If intDXCalcCount >= 2 Then
                                                Dim outCount As Integer = prinovioObj.OutCount() - 1
                                                For index = 1 To outCount Step 1
                                                    sngTotalCoilRefCharge += Convert.ToSingle(prinovioObj.OutCoilRefCharge(index))
                                                    WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - PRINOVIO OutCoilRefCharge(" & index & ") [" & prinovioObj.OutCoilRefCharge(index) & "]", False)
                                                Next
                                            Else
                                                sngTotalCoilRefCharge = Convert.ToSingle(prinovioObj.OutCoilRefCharge)
                                            End If
                                            WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - sngTotalCoilRefCharge [" & sngTotalCoilRefCharge & "]", False)

                                            Dim sngTubeSpacing As Double = 0.0
                                            sngTubeSpacing = (prinovioObj.Sr * 1000) / 1000
                                            sngTubeSpacing = Math.Round(sngTubeSpacing, 3, MidpointRounding.AwayFromZero)
                                            strOutTubeSpacing = String.Format("{0}""", prinovioObj.Sf) & " x " & String.Format("{0}""", sngTubeSpacing)

                                            intNumberOfCircuits = circuitNum
                                            sngCalcTotalQt = outQT * intNumberOfBanks
                                            sngCalcTotalQs = outQS * intNumberOfBanks
                                            sngActFaceVelocity = dblOutFaceVelocity
                                            sngDesiredCircuitRatio = sngCircuitRating
                                            sngCircuitRatio = sngCircuitRating
                                            strSuctionSize = outSuctionSize
                                            maxValidCircuit = circuitNum
                                            maxTotalCapacity = outQT
                                        Else
                                            Exit For
                                        End If
                                    End If

                                    ' Counts advance only when numberTubes is at most 60. For a
                                    ' larger count, the selected fields stay set, but the next
                                    ' candidate overwrites the same rows of sngPhySerp and
                                    ' sngSerp.
                                    If (numberTubes <= 60) Then
                                        intGoodCircuits += 1
                                        serpentineCount += 1
                                    End If
                                End If
                            End If

                        End If

                    End If
                End If

                WriteToDebugLog("CalculateTKSDXCoilRating() [" & circuitNum & "] - Finished processing PRINOVIO Coil results.", True)
            Next
            '------------------------------------------------------------------------------------------------------------------------------------
            '                                                       ****END OF CIRCUITING LOOP****
            '------------------------------------------------------------------------------------------------------------------------------------
            ' Callers get the circuits of the circuiting kept, not of the last one tried.
            If maxValidCircuit > 0 Then intNumberOfCircuits = maxValidCircuit

            WriteToDebugLog("CalculateTKSDXCoilRating() - END PRINOVIO DX coil rating calculation.", True)
        Catch ex As Exception
            ' Any exception reaches this handler: a missing library, an absent type, a failing
            ' late-bound member, or an array index past the bounds set by ReDim. Fields assigned
            ' before the failure keep their values. Nothing is rethrown, so callers must check
            ' bolConfigurationError.
            WriteToDebugLog("CalculateTKSDXCoilRating() - EXCEPTION - " & ex.Message, True)
            WriteToDebugLog("CalculateTKSDXCoilRating() - SOURCE - " & ex.Source, True)
            WriteToDebugLog("CalculateTKSDXCoilRating() - STACK TRACE - " & ex.StackTrace, True)

            If ex.InnerException IsNot Nothing Then
                WriteToDebugLog("CalculateTKSDXCoilRating() - INNER EXCEPTION - " & ex.InnerException.Message, True)
            End If
            Call CloseDebugLog(True)

            ' A zero count together with bolConfigurationError tells callers the rating failed,
            ' even if some result fields were already filled in.
            validCircuitCount = 0
            bolConfigurationError = True
        End Try
    End Sub
#End Region

End Class
