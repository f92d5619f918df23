' Selects and checks a chilled water coil. Selection checks that the inputs name a duty target. It
' then calls CalculatePRINOVIOWaterCoilSelection, which loads the PRINOVIO_Coil and HDPsyTechDLL
' assemblies at run time and asks them for a row and FPI pair, and it calls Rating only when both
' values come back nonzero. SelectionTest walks the circuiting table sngSerp from its highest
' index downward, lowering FPI while CoilAcceptanceTest still passes. ValidARIRange runs a chain
' of range checks that each bump intErrorNum and append a label to strARIError, then turns that
' list into an AhriCertificationLevel and a message. All of these methods share state only through
' class fields, so the order of calls matters. Option Compare Text makes VB string comparisons and
' Select Case string matches case-insensitive.
Option Compare Text

Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Imports System.Diagnostics.FileVersionInfo

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class PRINOVIO_CWCoil


    '****************************************************************************************
    '*
    '* Begin Selection Routines
    '*
    '****************************************************************************************

    ''' <summary>
    ''' Selects a Chilled Water Coil and Writes Output Files
    ''' </summary>
    ''' <param name="prinovioDataPath">Absolute path to directory with PRINOVIO data files.</param>
    ''' <param name="isDataPathRelative">True if path relative to application working directory; otherwise, false.</param>
    ''' <param name="isDebug">True if debug mode, otherwise false.</param>
    ''' <param name="doExcludeRefprop">True if exclude refprop call to using from code regardless if refprop is installed.</param>
    ''' <remarks></remarks>
    Sub Selection(Optional ByVal prinovioDataPath As String = "", _
                  Optional ByVal isDataPathRelative As Boolean = False, _
                  Optional ByVal isDebug As Boolean = False, _
                  Optional doExcludeRefprop As Boolean = False)

        ' Any exception thrown by validation, logging or Rating lands in the Catch below, which
        ' zeroes validCircuitCount, sets bolConfigurationError and closes the debug log.
        Try

            ' The incoming GPM is captured before anything else so it can be written back into
            ' sngGPM just before the library search runs.
            Dim MemGPM As Single = sngGPM
            Dim MemRows As Short = intRows
            Dim MemFPI As Short = intFPI

            ' A log is created only when debug is requested and no stream is open yet, so repeated
            ' calls reuse an existing log.
            If isDebug = True AndAlso debugFileStream Is Nothing Then
                CreateDebugLog()
            End If

            WriteToDebugLog("PRINOVIO_CWCOIL:Selection() - Debug Logging started", False)

            ' Writes coil engine version number to debug file.
            Dim version As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
            ' The assembly version is written as Major.Minor.Build.Revision so each log can be
            ' matched to the engine that produced it.
            WriteToDebugLog("PRINOVIO_CWCOIL:Selection() - CoilEngine.dll version " & _
                    version.Major & "." & version.Minor & "." & version.Build & "." & version.Revision, False)

            ' intFPImin is the floor that SelectionTest lowers FPI toward. Under Option Compare
            ' Text the match ignores case, and any value other than "5/8", including an empty one,
            ' takes the 1/2-inch minimum.
            Select Case strTubeDia
                Case "5/8"
                    intFPImin = cstMin58FPI
                Case Else 'All tubes are 1/2 or 3/8.
                    intFPImin = cstMin12FPI
            End Select

            ' The ratio and notice are cleared so that a notice from an earlier call on the same
            ' object does not stop this one.
            sngDesiredCircuitRatio = 0
            DesiredCircuitRatio = 0
            strSelectionNotice = ""

            'Check to see that the user entered required parameters for selection.
            If sngEWB > 0 = False Then 'Sensible Cooling Coil

                ' Reached when EWB is zero or less, because the test above parses as (sngEWB > 0)
                ' = False. Both the Qs and LDB targets must be missing to raise the notice, since
                ' And evaluates both sides.
                If sngDesiredQs <= 0 And sngDesiredLDB <= 0 Then
                    strSelectionNotice = _
                        "You must enter Total Sensible Heat (TSH) or Leaving Dry Bulb (LDB) to Select an all Sensible Coil."
                End If

            Else 'Cooling Coil

                ' The notice is raised only when all four targets are zero or less. For example, a
                ' cooling coil given only a desired LDB passes this check.
                If sngDesiredLWB <= 0 And sngDesiredQt <= 0 And _
                   sngDesiredLDB <= 0 And sngDesiredQs <= 0 Then
                    strSelectionNotice = _
                        "You must enter Total Heat (TTH) or Leaving Wet Bulb (LWB) to Select a Cooling Coil when using Entering Wet Bulb (EWB)."
                End If

            End If

            ' Any notice here means required input is missing, so the method returns before the
            ' library is loaded, with bolSelectionError set.
            If Len(strSelectionNotice) > 0 Then
                bolSelectionError = True
                Return
            End If

            strFluidVelocityNotice = "-"

            ' sngGPM is restored from the value saved at entry, so the search starts from the
            ' caller's flow.
            sngGPM = MemGPM

            DesiredCircuitRatio = 0
            sngDesiredCircuitRatio = 0

            WriteToDebugLog("PRINOVIO_CWCOIL:Selection() - Run CalculatePRINOVIOWaterCoilSelection()", True)
            ' On failure this call logs the exception and sets bolConfigurationError instead of
            ' throwing, so the row and FPI test below is what decides whether Rating runs.
            CalculatePRINOVIOWaterCoilSelection(prinovioDataPath, isDataPathRelative, doExcludeRefprop)

            ' CalculatePRINOVIOWaterCoilSelection catches its own exceptions and only sets
            ' bolConfigurationError. A zero row or FPI count is what turns a failed search into a
            ' selection error here.
            If intRows > 0 AndAlso FPI > 0 Then
                WriteToDebugLog("PRINOVIO_HWCOIL:Selection() - Run Rating()", True)
                ' Rating receives the same data path and flags, so it looks for the same files the
                ' search used.
                Rating(prinovioDataPath, isDataPathRelative, isDebug, doExcludeRefprop)
            Else
                ' No good Row and fpi selection.
                WriteToDebugLog("PRINOVIO_CWCOIL:Selection() - No good Row and FPI combination found for the given coil inputs.", True)
                ' Reached when the search left rows or FPI at zero, whether it ran out of rows or
                ' threw.
                strSelectionNotice = _
                    "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."
                bolSelectionError = True
            End If


        Catch exp As Exception

            ' validCircuitCount is zeroed so later code does not read a circuit count from a
            ' failed run.
            validCircuitCount = 0
            bolConfigurationError = True
            WriteToDebugLog("PRINOVIO_CWCOIL:Selection() - EXCEPTION - " & exp.Message, True)
            WriteToDebugLog("PRINOVIO_CWCOIL:Selection() - SOURCE - " & exp.Source, True)
            WriteToDebugLog("PRINOVIO_CWCOIL:Selection() - STACK TRACE - " & exp.StackTrace, True)
            ' The log is closed here, so a later call in debug mode opens a new one through
            ' CreateDebugLog.
            CloseDebugLog(True)

        End Try

    End Sub

    ''' <summary>
    ''' Runs a coil selection given an entering air condition, and coil faceplate dimensions.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SelectionTest()

        ' TestCircuit starts at intGoodCircuits, the highest sngSerp index, and counts down. Index
        ' 0 means every circuiting has been tried.
        Dim GoodCircuitTest As Boolean
        Dim TestCircuit As Short = intGoodCircuits

        Do

            If TestCircuit = 0 Then
                bolCoilDoesDuty = False
                Exit Do
            End If

            ' From each sngSerp row, column 1 gives the circuit ratio, column 3 the circuit count,
            ' column 7 the leftover tubes, and column 4 a per-bank GPM. For example, 5 GPM with
            ' two banks gives a sngGPM of 10.
            sngCircuitRatio = sngSerp(TestCircuit, 1)
            intNumberOfCircuits = sngSerp(TestCircuit, 3)
            intTubesLeft = sngSerp(TestCircuit, 7)
            sngGPM = sngSerp(TestCircuit, 4) * intNumberOfBanks
            ' bolChangedFlag is set to True before every GetQT call in this method.
            bolChangedFlag = True
            Call GetQT()

            ' CoilAcceptanceTest sets bolCoilDoesDuty, bolTooMuchWPD and bolTooMuchWV from the
            ' results GetQT just produced.
            Call CoilAcceptanceTest()

            ' If the starting FPI cannot do the duty at the first circuiting, the method returns
            ' at once with bolCoilDoesDuty False and tries no other circuiting.
            If bolCoilDoesDuty = False Then Return

            ' The duty and both the pressure-drop and velocity limits are met, so lower FPIs are
            ' tried to find the smallest FPI that still does the duty.
            If bolTooMuchWPD = False And bolTooMuchWV = False Then

                ' FPI drops one step per pass and stops at intFPImin. For example, starting at 14
                ' with a minimum of 8, it tries 13 down to 8.
                Do While intFPI > intFPImin

                    intFPI = intFPI - 1
                    ' After every FPI change the physical setup is rebuilt in this order (assign,
                    ' set properties, calculate circuits) before CalcGoodCircuits. A False result
                    ' ends the whole search with a selection error.
                    AssignToPhyClass()
                    clsPhysConfig.SetPhysicalProperties()
                    clsPhysConfig.CalcPhysicalCircuits()
                    intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits

                    GoodCircuitTest = CalcGoodCircuits()

                    If GoodCircuitTest = False Then

                        strSelectionNotice = _
                            "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."

                        bolSelectionError = True
                        Return

                    End If

                    ' The row is read again because the circuit table was just rebuilt for the new
                    ' FPI.
                    sngCircuitRatio = sngSerp(TestCircuit, 1)
                    intNumberOfCircuits = sngSerp(TestCircuit, 3)
                    intTubesLeft = sngSerp(TestCircuit, 7)
                    sngGPM = sngSerp(TestCircuit, 4) * intNumberOfBanks
                    bolChangedFlag = True
                    Call GetQT()

                    Call CoilAcceptanceTest()

                    ' The lower FPI failed, so FPI goes back up one step to the last value that
                    ' passed. For example, if 12 passes and 11 fails, the result is 12.
                    If bolCoilDoesDuty = False Then

                        intFPI = intFPI + 1

                        AssignToPhyClass()
                        clsPhysConfig.SetPhysicalProperties()
                        clsPhysConfig.CalcPhysicalCircuits()
                        intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                        GoodCircuitTest = CalcGoodCircuits()

                        If GoodCircuitTest = False Then

                            strSelectionNotice = _
                                "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."

                            bolSelectionError = True
                            Return

                        End If

                        sngCircuitRatio = sngSerp(TestCircuit, 1)
                        intNumberOfCircuits = sngSerp(TestCircuit, 3)
                        intTubesLeft = sngSerp(TestCircuit, 7)
                        sngGPM = sngSerp(TestCircuit, 4) * intNumberOfBanks
                        bolChangedFlag = True
                        Call GetQT()
                        ' The acceptance test is not run again. bolCoilDoesDuty is set from the
                        ' earlier passing step, while the pressure-drop and velocity flags keep
                        ' the values from the failed lower-FPI test, and the check further down
                        ' reads them.
                        bolCoilDoesDuty = True
                        Exit Do


                    End If

                Loop

                ' This returns either when the loop reached intFPImin with every step passing, or
                ' when the loop never ran because FPI was already at or below the minimum.
                If bolCoilDoesDuty = True Then Return

            ElseIf bolTooMuchWPD = True Or bolTooMuchWV = True Then

                ' Pressure drop or fluid velocity is over its limit, so FPI is lowered until a
                ' step passes both limits. From that point the same search for the smallest
                ' passing FPI runs as in the branch above.
                Do While intFPI > intFPImin

                    intFPI = intFPI - 1

                    AssignToPhyClass()
                    clsPhysConfig.SetPhysicalProperties()
                    clsPhysConfig.CalcPhysicalCircuits()
                    intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                    GoodCircuitTest = CalcGoodCircuits()

                    If GoodCircuitTest = False Then

                        strSelectionNotice = _
                            "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."

                        bolSelectionError = True
                        Return

                    End If

                    sngCircuitRatio = sngSerp(TestCircuit, 1)
                    intNumberOfCircuits = sngSerp(TestCircuit, 3)
                    intTubesLeft = sngSerp(TestCircuit, 7)
                    sngGPM = sngSerp(TestCircuit, 4) * intNumberOfBanks
                    bolChangedFlag = True
                    Call GetQT()

                    Call CoilAcceptanceTest()

                    ' A lower FPI that cannot do the duty ends this branch. The check below then
                    ' fails, and the next circuiting is tried.
                    If bolCoilDoesDuty = False Then Exit Do

                    If bolTooMuchWPD = False And bolTooMuchWV = False Then

                        Do While intFPI > intFPImin

                            intFPI = intFPI - 1

                            AssignToPhyClass()
                            clsPhysConfig.SetPhysicalProperties()
                            clsPhysConfig.CalcPhysicalCircuits()
                            intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                            GoodCircuitTest = CalcGoodCircuits()

                            If GoodCircuitTest = False Then

                                strSelectionNotice = _
                                    "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."

                                bolSelectionError = True
                                Return

                            End If

                            sngCircuitRatio = sngSerp(TestCircuit, 1)
                            intNumberOfCircuits = sngSerp(TestCircuit, 3)
                            intTubesLeft = sngSerp(TestCircuit, 7)
                            sngGPM = sngSerp(TestCircuit, 4) * intNumberOfBanks
                            bolChangedFlag = True
                            Call GetQT()

                            Call CoilAcceptanceTest()

                            If bolCoilDoesDuty = False Then

                                intFPI = intFPI + 1

                                AssignToPhyClass()
                                clsPhysConfig.SetPhysicalProperties()
                                clsPhysConfig.CalcPhysicalCircuits()
                                intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                                GoodCircuitTest = CalcGoodCircuits()

                                If GoodCircuitTest = False Then

                                    strSelectionNotice = _
                                        "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."

                                    bolSelectionError = True
                                    Return

                                End If

                                sngCircuitRatio = sngSerp(TestCircuit, 1)
                                intNumberOfCircuits = sngSerp(TestCircuit, 3)
                                intTubesLeft = sngSerp(TestCircuit, 7)
                                sngGPM = sngSerp(TestCircuit, 4) * intNumberOfBanks
                                bolChangedFlag = True
                                Call GetQT()
                                bolCoilDoesDuty = True
                                Exit Do

                            End If

                        Loop

                        ' Leaves the outer FPI loop once the inner search has settled on an FPI.
                        If bolCoilDoesDuty = True Then Exit Do

                    End If

                Loop

            End If

            ' A circuiting is accepted only when duty, pressure drop and velocity all pass.
            ' Otherwise the next lower sngSerp index is tried.
            If bolCoilDoesDuty = True And bolTooMuchWPD = False And _
                    bolTooMuchWV = False Then Return

            'If we've made it this far then the program didn't find a
            'good selection.  Try the next largest circuiting.

            TestCircuit = TestCircuit - 1

            ' Every circuiting index is used up, so the search ends with no coil that does the
            ' duty.
            If TestCircuit = 0 Then
                bolCoilDoesDuty = False
                Exit Do
            End If

            ' The next circuiting starts again from intMaxFPI, so each circuiting gets the full
            ' FPI range.
            sngCircuitRatio = sngSerp(TestCircuit, 1)
            intNumberOfCircuits = sngSerp(TestCircuit, 3)
            intTubesLeft = sngSerp(TestCircuit, 7)
            sngGPM = sngSerp(TestCircuit, 4) * intNumberOfBanks
            bolChangedFlag = True
            intFPI = intMaxFPI

            ' The rebuild runs before CalcGoodCircuits so the circuit table matches the reset FPI.
            ' GetQT then runs when the loop returns to its top.
            AssignToPhyClass()
            clsPhysConfig.SetPhysicalProperties()
            clsPhysConfig.CalcPhysicalCircuits()
            intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
            GoodCircuitTest = CalcGoodCircuits()

            ' A failed rebuild exits with a selection error and no further circuitings.
            If GoodCircuitTest = False Then

                strSelectionNotice = _
                    "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."

                bolSelectionError = True
                Exit Do

            End If

        Loop

    End Sub

    ' New automatic 6/10/2002 
    Private Sub CalculatePRINOVIOWaterCoilSelection(Optional ByVal prinovioDataPath As String = "", _
                                               Optional ByVal isDataPathRelative As Boolean = False, _
                                               Optional ByVal doExcludeRefprop As Boolean = False)

        ' Asks the PRINOVIO_Coil library for rows and FPI. With rows fixed it raises rows one at a
        ' time, up to maxNumRow, until the library returns a row and FPI pair that are both
        ' nonzero.
        Dim prinovioAssemblyPath As String
        Dim prinovioPsychAssemblyPath As String
        Dim refpropAssemblyPath As String
        Dim maxNumRow As Integer

        Dim rowDoesDuty As Boolean

        Try

            ' Twelve is the highest row count the retry loop below will ask for.
            maxNumRow = 12
            'Initially, set the FPI to 0 so that the coil engine will run through the FPI range.
            If Me.NumRows > 0 Then
                ' Exactly one of rows or FPI is fixed for the library. When both are zero, both
                ' stay zero and nothing is fixed.
                Me.FPI = 0
            ElseIf Me.FPI > 0 Then
                Me.NumRows = 0
            End If

            ' With a relative path, prinovioDataPath is ignored and all three files are taken from
            ' the application base directory.
            If isDataPathRelative Then
                prinovioAssemblyPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PRINOVIO_Coil.dll")
                prinovioPsychAssemblyPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HDPsyTechDLL.dll")
                refpropAssemblyPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "refprop.dll")
            Else
                prinovioAssemblyPath = IO.Path.Combine(prinovioDataPath, "PRINOVIO_Coil.dll")
                prinovioPsychAssemblyPath = IO.Path.Combine(prinovioDataPath, "HDPsyTechDLL.dll")
                refpropAssemblyPath = IO.Path.Combine(prinovioDataPath, "refprop.dll")
            End If

            ' PRINOVIO_Coil.dll and HDPsyTechDLL.dll must exist. refprop.dll is optional and its
            ' absence is only logged.
            If Not IO.File.Exists(prinovioAssemblyPath) Then
                ' The exception is caught by this method's own Catch, so the caller sees only
                ' bolConfigurationError.
                Throw New Exception("Could Not locate PRINOVIO_Coil.dll at location " & prinovioAssemblyPath)
            Else
                WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - Path to PRINOVIO_Coil.dll = [" & prinovioAssemblyPath & "].", False)
            End If

            If Not IO.File.Exists(prinovioPsychAssemblyPath) Then
                Throw New Exception("Could Not locate HDPsyTechDLL.dll at location " & prinovioPsychAssemblyPath)
            Else
                WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - Path to HDPsyTechDLL.dll = [" & prinovioPsychAssemblyPath & "].", False)
            End If

            If Not IO.File.Exists(refpropAssemblyPath) Then
                WriteToDebugLog("Warning: Could Not locate refprop.dll at location " & refpropAssemblyPath, False)
            Else
                WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - Path to refprop.dll = [" & refpropAssemblyPath & "].", False)
            End If

            rowDoesDuty = False

            ' Each pass loads the assemblies again and creates new objects, so no library state
            ' from an earlier row count carries over.
            Do While rowDoesDuty = False
                'Loop through the FPI until a good selection is found.

                Dim prinovioAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFile(prinovioAssemblyPath)
                ' fluidObject is declared As Object, so Parameters, Execute, OutLDB, OutRows,
                ' OutFPI and OutCount are resolved late, at run time, by name.
                Dim fluidType As Type = prinovioAssembly.GetType("PRINOVIO_Coil.clsFluid")
                Dim fluidObject As Object = System.Activator.CreateInstance(fluidType)

                Dim opRow As Integer
                opRow = 1
                Dim lowestLDB As Single
                lowestLDB = 0

                Dim prinovioPsychAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFile(prinovioPsychAssemblyPath)
                Dim psychType As Type = prinovioPsychAssembly.GetType("HDPsyTechDLL.clsHDPsyTechDLL")
                ' cHDPsyTechDLL is created before SetupPRINOVIO runs and is replaced on every pass.
                cHDPsyTechDLL = System.Activator.CreateInstance(psychType)

                WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - SetupPRINOVIO", True)
                ' Setup runs on the new fluid object before its Parameters are logged and Execute
                ' is called.
                SetupPRINOVIO(fluidObject, False, prinovioDataPath, isDataPathRelative, doExcludeRefprop)
                WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - PRINOVIO property values.", True)
                WriteToDebugLog(fluidObject.Parameters, True)
                WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - run PRINOVIO .Execute()", True)
                ' The return value is only logged. Success is judged by the row and FPI outputs
                ' below.
                Dim retval As Integer = fluidObject.Execute()
                WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - PRINOVIO .Execute() result = " & retval, True)
                ' Output 1 seeds the search, and a strict less-than keeps the earliest of equal
                ' values. For example, outputs of 55.2, 54.8 and 54.8 give opRow 2.
                lowestLDB = fluidObject.OutLDB(1)

                For rowNum As Integer = 1 To fluidObject.OutCount
                    If fluidObject.OutLDB(rowNum) < lowestLDB Then
                        lowestLDB = fluidObject.OutLDB(rowNum)
                        opRow = rowNum
                    End If
                Next

                ' The requested row count is saved before intRows is replaced by the library
                ' output, because the retry builds on the request. Asking for 4 and getting zero
                ' back leads to a request for 5 with FPI 0, and a request at 12 throws. When rows
                ' were zero because FPI was fixed, the next pass asks for 1 row.
                Dim askedRows As Integer = intRows
                intRows = fluidObject.OutRows(opRow)
                intFPI = fluidObject.OutFPI(opRow)
                If intRows <> 0 AndAlso intFPI <> 0 Then
                    NumRows = intRows
                    FPI = intFPI
                    WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - Row = " & intRows & "; FPI = " & intFPI, True)
                    rowDoesDuty = True
                Else
                    If (askedRows < maxNumRow) Then
                        NumRows = askedRows + 1
                        FPI = 0
                    Else
                        ' This bare exception is caught below, so reaching the row cap is reported
                        ' only through bolConfigurationError and the debug log.
                        Throw New Exception
                    End If
                End If
            Loop

        Catch exp As Exception

            ' Exceptions are logged and swallowed, and the log is closed. Selection then reads the
            ' row and FPI fields to decide what to do.
            bolConfigurationError = True
            WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - EXCEPTION - " & exp.Message, True)
            WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - SOURCE - " & exp.Source, True)
            WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - STACK TRACE - " & exp.StackTrace, True)
            If exp.InnerException IsNot Nothing Then
                WriteToDebugLog("CalculatePRINOVIOWaterCoilSelection() - INNER EXCEPTION - " & exp.InnerException.Message, True)
            End If
            CloseDebugLog(True)

        End Try

    End Sub

    ''' <summary>
    ''' Coil Selection Acceptance Test. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CoilAcceptanceTest()

        Dim desiredMaxPD As Single
        Dim SCFMused As Single

        If bolCalcSCFM = True Then 'Check to see if SCFM was calculated.
            SCFMused = sngSCFM
        Else
            SCFMused = sngCFM
        End If

        ' With a requested maximum, the limit gets 5% headroom: 10 becomes about 10.53. No
        ' requested maximum (zero or less) uses 23.
        If Me.sngDesiredMaxPD <= 0 Then
            desiredMaxPD = 23
        Else
            desiredMaxPD = Me.sngDesiredMaxPD * 1 / 0.95
        End If

        ' The pass flag starts True. Each failing condition below only clears it, so any single
        ' failure rejects the coil. bolTooMuchWV is set at the end on every path.
        bolTooMuchWPD = False
        bolCoilDoesDuty = True

        ' The cooling branch is taken when a total heat target, an LWB target or an EWB is given.
        ' Otherwise only the sensible checks apply.
        If sngDesiredQt > 0 Or sngDesiredLWB > 0 Or sngEWB > 0 Then
            ' With a positive calculated total heat, the cooling targets are compared. Otherwise
            ' the coil is judged on sensible heat against the initial guess and on LDB.
            If sngCalcTotalQt > 0 Then

                If sngDesiredLWB > 0 And sngCalcLWB > sngDesiredLWB Then
                    bolCoilDoesDuty = False
                End If

                If sngDesiredQt > 0 And sngCalcTotalQt < sngDesiredQt Then
                    bolCoilDoesDuty = False
                End If

                ' With no total heat or LWB target, the calculated total must at least reach
                ' sngCalcInitialTotalHeatGuess.
                If sngDesiredQt <= 0 And sngDesiredLWB <= 0 And _
                sngCalcTotalQt < sngCalcInitialTotalHeatGuess Then
                    bolCoilDoesDuty = False
                End If

                If sngDesiredQt <= 0 And sngDesiredLWB <= 0 And sngDesiredLDB > 0 And _
                sngCalcLDB > sngDesiredLDB Then
                    bolCoilDoesDuty = False
                End If

                ' The sensible heat target applies only when no total heat, LWB or LDB target was
                ' given.
                If sngDesiredQt <= 0 And sngDesiredLWB <= 0 And sngDesiredLDB <= 0 And _
                     sngCalcTotalQs < sngDesiredQs Then
                    bolCoilDoesDuty = False
                End If

            Else

                If sngCalcTotalQs < sngCalcInitialTotalHeatGuess Then
                    bolCoilDoesDuty = False
                End If

                If sngDesiredLDB > 0 And sngCalcLDB > sngDesiredLDB Then
                    bolCoilDoesDuty = False
                End If

            End If

        Else 'Do Sensible

            ' A zero LDB or Qs target is skipped, so only the targets that were given are checked.
            If sngCalcLDB > sngDesiredLDB And sngDesiredLDB > 0 Then
                bolCoilDoesDuty = False
            End If

            If sngDesiredQs > 0 And sngCalcTotalQs < sngDesiredQs Then
                bolCoilDoesDuty = False
            End If

        End If

        ' A pressure drop exactly equal to the limit still passes, because the test is strictly
        ' greater than.
        If Me.sngTubesidePD > desiredMaxPD Then
            bolTooMuchWPD = True
        End If

        ' FluidVelocityStatus values below 2 pass. Any value of 2 or more counts as too much fluid
        ' velocity.
        If FluidVelocityStatus() < 2 Then
            bolTooMuchWV = False 'Less than allowable.
        Else
            bolTooMuchWV = True 'Bigger than allowable.
        End If

    End Sub

    ''' <summary>
    ''' Each Check routine may add to intErrorNum and append a label to strARIError. After the
    ''' checks, the list is closed and the labels are tested in a fixed priority order to choose the
    ''' level and strARICertMessage. Since the list always begins with "(", a label found by IndexOf
    ''' is at a position above 0.
    ''' </summary>
    Private Function ValidARIRange() As AhriCertificationLevel

        ' Set error to zero.  Any other value means the coil cannot be ARI certified.
        intErrorNum = 0

        ' Declare string to add errors (used as flags).
        strARIError = "("

        Check2RCW() 'Minimum rows must be greater than 2.
        CheckFHFL()
        CheckFrostFinSurfaceTemp()
        CheckFaceVelocity()
        ' Check for entering air temperature of 65 - 120 °F.
        CheckEDB()

        CheckEWB()
        CheckFFI()
        CheckTubeVelocity()
        CheckFluidTemp()

        CheckReynoldsNumber() ' Check for minimum Reynolds Number.

        CheckSmallFHOddTubes() ' Odd tubes will not allow the minimum Reynolds Number of 3100 to be achieved.

        CheckMoistureCarryover()

        ' When any label was added, the last two characters are dropped (the ", " that most checks
        ' end with), and the list is closed with ")".
        If strARIError <> "(" Then

            ' Delete the last ", "
            strARIError = Left(strARIError, Len(strARIError) - 2)
            strARIError = strARIError + ")"

        End If

        ' With fins taller than they are long and at most one error, the general AHRI range
        ' wording is used instead of the Table 1 wording.
        If sngFinHeight > sngFinLength And intErrorNum <= 1 Then

            ' Add message to the end of the string.
            strARIError = strARIError + " falls outside the range of AHRI Certified Coils"

        ElseIf strARIError <> "(" Then

            ' Add message to the end of the string.
            strARIError = strARIError + " falls outside the range of Standard Rating Conditions specified in Table 1 of 'AHRI Standard 410'."
        Else

            strARIError = "-" 'No Errors

        End If

        ' Unit is subject to AHRI System Certification if and only if...
        If intErrorNum = 0 AndAlso intGlycolPercentage > 0 AndAlso strTubeDia = "1/2" Then

            ' With no errors, glycol and 1/2-inch tubes, the result is always NotCertified, and
            ' the warning text is blanked.
            strARIError = "" 'Clear the warning box
            strARICertMessage = ARINotCertified

            ' 1/2'' tubes don't have fluid velocities high enough to be considered "turbulent flow," which is a 
            ' limitation of this program (crashes).

            Return AhriCertificationLevel.NotCertified

        End If

        ' The first label found, in this order, decides the result: odd tubes, surface
        ' temperature, Reynolds number, dehumidifying coils, then rows.
        If strARIError.IndexOf("Odd tubes in Circuiting") > 0 Then

            strARIError = "Odd tubes in Circuiting"
            strARICertMessage = ARINotCertified

            Return AhriCertificationLevel.NotCertified

        ElseIf strARIError.IndexOf("Surface Temperature of") > 0 Then

            ' The message is rebuilt from dblOutTCollar rounded to two places, replacing the whole
            ' error list with just this text.
            strARIError = "Surface Temperature of " & Math.Round(dblOutTCollar, 2) & " °F is below 35.00 °F [1.67 °C].  Frosting may occur during operation resulting in increased air pressure drop and reduced capacity over time."
            strARICertMessage = ARINotCertified

            Return AhriCertificationLevel.NotCertified

        ElseIf strARIError.IndexOf("Reynolds Num") > 0 Then

            strARIError = ""
            strARICertMessage = "Coil is NOT certified by AHRI" & vbNewLine & "Low Reynolds Number"

            Return AhriCertificationLevel.NotCertified

        ElseIf strARIError.IndexOf("Dehumidifying coils") > 0 Then

            strARIError = ""
            strARICertMessage = "Coil is NOT certified by AHRI" & vbNewLine & "Dehumidifying coils with fins taller than 60"" may experience moisture carryover."

            Return AhriCertificationLevel.NotCertified

        ElseIf strARIError.IndexOf("Rows < 3") > 0 Then

            strARIError = ""
            strARICertMessage = ARINotCertified

            Return AhriCertificationLevel.NotCertified

        ElseIf intErrorNum > 0 Then
            ' Suited to use outside of the scope of ARI 410-2010.

            strARICertMessage = ARICompliance

            ' Any other combination of errors keeps the built list in strARIError and reports the
            ' coil as outside the scope of certification.
            Return AhriCertificationLevel.OutsideScope

        ElseIf intErrorNum = 0 AndAlso isAHRI410Certified = True Then

            ' Vector is in scope of the ARI 410-2010.

            strARICertMessage = ARICertified

            ' No errors alone is not enough. isAHRI410Certified must also be True for the
            ' Certified level.
            Return AhriCertificationLevel.Certified

        Else

            ' If no certifications are applicable, we know by default that this selection is not certified.

            If strARIError = "-" Then
                ' The "-" no-error marker is replaced so the warning text says the coil is not
                ' certified.
                strARIError = ARINotCertified
            End If

            strARICertMessage = ARINotCertified

            Return AhriCertificationLevel.NotCertified

        End If

    End Function
    ''' <summary>
    ''' Flags row counts of 0, 1 or 2.
    ''' </summary>
    Private Sub Check2RCW()

        ' Check if number of rows < 3.  It is not intended for use in the certification range.
        If intRows < 3 Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "Rows < 3, "
        End If

    End Sub
    ''' <summary>
    ''' Flags fins 30 or shorter when the circuiting leaves a nonzero intTubesLeft.
    ''' </summary>
    Private Sub CheckSmallFHOddTubes()

        ' Check if the fin height is <= 30 and if #of tubes is odd. If it is, indicate the incapability to achieve
        ' a Re of 3100 for water.
        If Me.sngFinHeight <= 30 And Me.intTubesLeft <> 0 Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "Odd tubes in Circuiting, "
        End If

    End Sub
    Private Sub CheckEDB()
        ' The bounds are inclusive, so an EDB equal to either constant passes.
        If sngEDB < cstCoolARIminEDB Or sngEDB > cstCoolARImaxEDB Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "EDB, "
        End If
    End Sub
    Private Sub CheckFFI()

        ' The 0.001 tolerance means a water FFI counts as present only above 0.001. The Trim$ and
        ' Option Compare Text let " water " match "WATER".
        Dim delta As Single = 1.0 / 1000.0

        If Trim$(strGlycolType) = "WATER" AndAlso ffi - delta > 0 Then
            intErrorNum += 1
            strARIError += "FFI, "
        End If

    End Sub
    Private Sub CheckFaceVelocity()
        'Add check to determine the range this program can select coils within.

        IsSensible = dblOutQS > 0.95 * dblOutQT

        ' Both coil kinds share the same minimum face velocity. Only the maximum differs between
        ' sensible and cooling coils.
        If IsSensible AndAlso (Me.sngActFaceVelocity < cstCoolARIminFV Or Me.sngActFaceVelocity > cstSensibleCoolARImaxFV) Then
            ' Check FV for Sensible Cooling coils.
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "FV, "
        ElseIf Not IsSensible AndAlso (Me.sngActFaceVelocity < cstCoolARIminFV Or Me.sngActFaceVelocity > cstCoolARImaxFV) Then
            ' Check FV for Chilled Water coils.
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "FV, "
        End If

    End Sub

    ' Check if an ARI selection has a chance of moisture carryover.
    Private Sub CheckMoistureCarryover()

        ' True when QS is below 95% of QT, the opposite test from CheckFaceVelocity.
        Dim isDehumidifyingCoil As Boolean = dblOutQS < 0.95 * dblOutQT
        ' MaxFinHeight stays 0 for tube sizes other than 1/2 and 5/8, and for 5/8 coils of other
        ' types. In those cases the height test below can never hold.
        Dim MaxFinHeight As Single

        Select Case strTubeDia

            Case "1/2"
                MaxFinHeight = cstMax4CH
            Case "5/8"

                Select Case strCoilType

                    Case "CW", "HW", "DX"
                        MaxFinHeight = cstMax5CH
                End Select

        End Select

        ' Flags only heights above 60 and at or below MaxFinHeight. The label has no trailing ",
        ' ", unlike most other labels.
        If isDehumidifyingCoil AndAlso (sngFinHeight > 60 AndAlso sngFinHeight <= MaxFinHeight) Then
            intErrorNum += 1
            strARIError += "Dehumidifying coils with fins taller than 60"" may experience moisture carryover."
        End If

    End Sub

    ''' <summary>
    ''' Applies only with glycol, and only below AriMinFinSurfaceTemp, strictly.
    ''' </summary>
    Private Sub CheckMinimumFinSurfaceTemp()

        ' Minimum fin surface temperature of 35 F (1.67°C) needed for dripping moisture from coil.
        If finSurfaceTemp < AriMinFinSurfaceTemp And intGlycolPercentage > 0 Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "Minimum Fin Surface Temp, "
        End If

    End Sub
    ''' <summary>
    ''' A collar temperature equal to AriFrostFinSurfaceTemp still flags. The appended text carries
    ''' the temperature rounded to two places, with no trailing ", ".
    ''' </summary>
    Private Sub CheckFrostFinSurfaceTemp()

        ' Minimum fin surface temperature of 35 F (1.67°C) needed for dripping moisture from coil.
        If Me.dblOutTCollar <= AriFrostFinSurfaceTemp And intGlycolPercentage > 0 Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "Surface Temperature of " & Math.Round(dblOutTCollar, 2) & " °F is below 35.00 °F [1.67 °C].  Frosting may occur during operation resulting in increased air pressure drop and reduced capacity over time."
        End If

    End Sub
    ''' <summary>
    ''' Glycol mixes use their own maximum velocity, and both ends of the range are inclusive.
    ''' </summary>
    Private Sub CheckTubeVelocity()

        Dim velocityLimit As Single

        Select Case intGlycolPercentage

            Case Is > 0
                velocityLimit = cstCoolARImaxGV 'Hydronic/Chilled Water with Unknown non-zero Glycol %'s

            Case Else   'Hydronic/Chilled Water
                velocityLimit = cstCoolARImaxWV

        End Select

        If Me.sngGlycolVelocity < cstCoolARIminWV Or Me.sngGlycolVelocity > velocityLimit Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "WV, "
        End If

    End Sub
    ''' <summary>
    ''' Glycol raises or lowers only the maximum EWB. The minimum is the same for both fluids.
    ''' </summary>
    Private Sub CheckEWB()

        Dim temperatureLimit As Single

        Select Case intGlycolPercentage

            Case Is > 0
                temperatureLimit = cstCoolARImaxEWBG 'Hydronic/Chilled Water with Unknown non-zero Glycol %'s

            Case Else                               'Hydronic/Chilled Water
                temperatureLimit = cstCoolARImaxEWB

        End Select

        If sngEWB < cstCoolARIminEWB Or sngEWB > temperatureLimit Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "EWB, "
        End If

    End Sub
    ''' <summary>
    ''' A Reynolds number equal to the limit is flagged, because the test uses less-than-or-equal.
    ''' </summary>
    Private Sub CheckReynoldsNumber()

        Dim reLimit As Single

        Select Case intGlycolPercentage

            Case Is > 0
                reLimit = cstCoolARIminReynoldsG 'Hydronic/Chilled Water with Unknown non-zero Glycol %'s

            Case Else '(Glycol%==0)
                reLimit = cstCoolARIminReynolds

        End Select

        If dblReynoldsNum <= reLimit Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "Reynolds Num, "
        End If

    End Sub
    ''' <summary>
    ''' The fluid temperature bounds are inclusive, so an EWT exactly at a limit passes.
    ''' </summary>
    Private Sub CheckFluidTemp()

        Dim minEWT As Single
        Dim maxEWT As Single

        Select Case intGlycolPercentage

            Case Is > 0 'Hydronic/Chilled Water with Unknown non-zero Glycol %'s

                minEWT = cstCoolARIminEGT '32 °F should be a more practical fluid temperature...
                maxEWT = cstCoolARImaxEGT

            Case Else   'Hydronic/Chilled Water
                minEWT = cstCoolARIminEWT
                maxEWT = cstCoolARImaxEWT

        End Select

        ' Glycol allows an EWT from 0 to 90, plain water from 35 to 90.
        If sngEWT < minEWT Or sngEWT > maxEWT Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "EWT, "
        End If

    End Sub
    ''' <summary>
    ''' Flags any nonzero glycol percentage as an error on its own.
    ''' </summary>
    Private Sub CheckForGlycol()

        If Me.intGlycolPercentage > 0 Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "Glycol, "
        End If

    End Sub
    ''' <summary>
    ''' Returns early when finSurfaceTemp is Nothing. Otherwise it flags glycol coils below the
    ''' limit, and the label includes the limit value.
    ''' </summary>
    Private Sub CheckFinSurfaceTemp()

        If IsNothing(finSurfaceTemp) Then Return
        If finSurfaceTemp < AriMinFinSurfaceTemp And intGlycolPercentage > 0 Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "Fin Temp < " & AriMinFinSurfaceTemp & "°F, "
        End If

    End Sub

End Class
