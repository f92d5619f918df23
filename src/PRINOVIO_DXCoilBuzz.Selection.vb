' Picks a direct-expansion coil: Selection checks that enough duty targets were given, has an
' external coil engine loaded by reflection find a row count and fins per inch, then rates the
' result and splits its circuits. SelectionTest walks the circuit table sngSerp from its highest
' good index downwards, using CoilAcceptanceTest to judge each candidate and
' FindHighestCapacityCircuit to re-pick the best circuit after each FPI change. These methods
' share state through class fields rather than parameters, so CoilAcceptanceTest reads whatever
' sngCalcTotalQt, sngCalcLDB, intNumberOfCircuits and similar fields the caller last loaded.
' Option Compare Text makes every string comparison here, including the Select Case labels, ignore
' case.
Option Compare Text

Imports System.IO

Partial Public Class PRINOVIO_DXCoilBuzz


#Region " Declarations "


#End Region

    ''' <summary>
    ''' Entry point for a selection run. On any exception it sets bolConfigurationError, zeroes
    ''' validCircuitCount and closes the debug log instead of rethrowing, so callers must check
    ''' bolSelectionError and bolConfigurationError rather than catch an exception.
    ''' </summary>
    Public Sub Selection(Optional ByVal prinovioDataPath As String = "", Optional ByVal isDataPathRelative As Boolean = False, Optional ByVal isDebug As Boolean = False, Optional ByVal doExcludeRefprop As Boolean = False)
        Try


            Dim sngPriorTotalQt As Single

            Dim intPriorRows As Int16
            Dim intPriorFPI As Int16

            sngPriorTotalQt = sngCalcTotalQt

            intPriorRows = intRows
            intPriorFPI = intFPI

            ' A log is created only when debugging is requested and none is open yet, so repeated
            ' calls keep writing to the same stream.
            If isDebug AndAlso debugFileStream Is Nothing Then
                CreateDebugLog()
            End If
            WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Selection() - Debug Logging started", False)

            Dim version As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
            WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Selection() - CoilEngine.dll version " & version.Major & "." & version.Minor & "." & version.Build & "." & version.Revision, False)

            ''Set up the program limits for tubing.
            Select Case strTubeDia
                ' 5/8 tubing has its own minimum FPI and any other diameter string gets the 1/2
                ' minimum; SelectionTest never lowers intFPI below intFPImin.
                Case "5/8"
                    intFPImin = cstMin58FPI
                Case Else
                    intFPImin = cstMin12FPI
            End Select

            ' Clearing the desired ratio and the notice first keeps values from an earlier run out
            ' of this one.
            sngDesiredCircuitRatio = 0
            DesiredCircuitRatio = 0
            strSelectionNotice = ""

            ' A positive entering wet bulb means a wet coil, where any of leaving wet bulb, total
            ' heat, leaving dry bulb or sensible heat is enough; otherwise the coil is all
            ' sensible and only sensible heat or leaving dry bulb count. The notice is set only
            ' when every accepted target is zero or less.
            If sngEWB > 0 Then
                If sngDesiredLWB <= 0 And sngDesiredQt <= 0 And sngDesiredLDB <= 0 And sngDesiredQs <= 0 Then
                    strSelectionNotice = "You must enter Total Heat (TTH) or Leaving Wet Bulb (LWB) to Select a Cooling Coil when using Entering Wet Bulb (EWB)."
                End If
            Else
                If sngDesiredQs <= 0 And sngDesiredLDB <= 0 Then
                    strSelectionNotice = "You must enter Total Sensible Heat (TSH) or Leaving Dry Bulb (LDB) to Select an all Sensible Coil."
                End If
            End If

            ' An empty notice means the inputs passed; any text stops the run before the coil
            ' engine is loaded.
            If Len(strSelectionNotice) > 0 Then
                bolSelectionError = True
                Exit Sub
            End If

            DesiredCircuitRatio = 0
            sngDesiredCircuitRatio = 0

            WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Selection() - Run CalculatePRINOVIOWaterCoilSelection()", True)
            ' On failure this method swallows its own exception, so the row and FPI test below is
            ' what decides whether a selection was found.
            CalculateTKSDXCoilSelection(prinovioDataPath, isDataPathRelative, doExcludeRefprop)

            ' Rating runs only when a positive row count and FPI came back; zero in either means
            ' no coil fits the duty.
            If intRows > 0 AndAlso FPI > 0 Then
                WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Selection() - Run Rating()", True)
                Rating(prinovioDataPath, isDataPathRelative, isDebug, doExcludeRefprop)
            Else
                WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Selection() - No good Row and FPI combination found for the given coil inputs.", True)
                strSelectionNotice = "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."
                bolSelectionError = True
            End If
            ' Stored as the desired ratio before DXCircuitSplits runs; in the no-selection branch
            ' it is whatever sngCircuitRatio already held.
            sngDesiredCircuitRatio = sngCircuitRatio

            DXCircuitSplits()


        Catch exp As Exception
            validCircuitCount = 0
            bolConfigurationError = True

            WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Selection() - EXCEPTION - " + exp.Message, True)
            WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Selection() - SOURCE - " + exp.Source, True)
            WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Selection() - STACK TRACE - " + exp.StackTrace, True)
            CloseDebugLog(True)
        End Try
    End Sub




    Private Sub CalcCircuitSplit()
        Dim intCounter As Int16

        'Clear out dimensioned array of appropriate number of variables Splitting Circuits 
        For intCounter = 1 To 4
            strDXCircuitSplit(intCounter) = ""
        Next intCounter

        Select Case UCase(Trim(CircuitingType))
            Case "INTERTWINE SPLIT (50/50)"
                ' Three branches pad to two digits: both shares below 10 get I0, a ceiling of 10
                ' or more with a floor below 10 pads only the second, otherwise neither is padded.
                ' Example: 19 circuits gives I10 and I09; 15 gives I08 and I07.
                If Math.Ceiling(NumberOfCircuits / 2) < 10 Then

                    strDXCircuitSplit(1) = "I0" & Math.Ceiling(NumberOfCircuits / 2)
                    strDXCircuitSplit(2) = "I0" & Math.Floor(NumberOfCircuits / 2)
                ElseIf Math.Floor(NumberOfCircuits / 2) < 10 Then
                    strDXCircuitSplit(1) = "I" & Math.Ceiling(NumberOfCircuits / 2)
                    strDXCircuitSplit(2) = "I0" & Math.Floor(NumberOfCircuits / 2)
                Else
                    strDXCircuitSplit(1) = "I" & Math.Ceiling(NumberOfCircuits / 2)
                    strDXCircuitSplit(2) = "I" & Math.Floor(NumberOfCircuits / 2)
                End If

                strDXCircuitSplit(3) = ""
                strDXCircuitSplit(4) = ""

            Case "INTERTWINE/FACE SPLIT (25/25/25/25)"
                ' Slot k takes the rounded-up share of (circuits - k + 1), so the shares add up to the
                ' circuits, larger first. Example: 10 circuits gives I03, I03, I02, I02 and 9 gives
                ' I03, I02, I02, I02.
                If Math.Ceiling(NumberOfCircuits / 4) < 10 Then
                    strDXCircuitSplit(1) = "I0" & Math.Ceiling(NumberOfCircuits / 4)
                    strDXCircuitSplit(2) = "I0" & Math.Ceiling((NumberOfCircuits - 1) / 4)
                    strDXCircuitSplit(3) = "I0" & Math.Ceiling((NumberOfCircuits - 2) / 4)
                    strDXCircuitSplit(4) = "I0" & Math.Floor(NumberOfCircuits / 4)
                ElseIf Math.Floor(NumberOfCircuits / 4) < 10 Then
                    strDXCircuitSplit(1) = "I" & Math.Ceiling(NumberOfCircuits / 4)
                    ' Slots 2 and 3 can fall below 10 while slot 1 reaches 10, so Format with 00
                    ' pads them. Example: 37 circuits gives I10, I09, I09, I09.
                    strDXCircuitSplit(2) = "I" & Format(Math.Ceiling((NumberOfCircuits - 1) / 4), "00")
                    strDXCircuitSplit(3) = "I" & Format(Math.Ceiling((NumberOfCircuits - 2) / 4), "00")
                    strDXCircuitSplit(4) = "I0" & Math.Floor(NumberOfCircuits / 4)
                Else
                    strDXCircuitSplit(1) = "I" & Math.Ceiling(NumberOfCircuits / 4)
                    strDXCircuitSplit(2) = "I" & Math.Ceiling((NumberOfCircuits - 1) / 4)
                    strDXCircuitSplit(3) = "I" & Math.Ceiling((NumberOfCircuits - 2) / 4)
                    strDXCircuitSplit(4) = "I" & Math.Floor(NumberOfCircuits / 4)
                End If


            Case "INTERTWINE SPLIT (33/33/33)"
                ' Slot 2 takes the rounded-up share of (circuits - 1), so the shares add up to the
                ' circuits. Example: 8 circuits gives I03, I03, I02 and 7 gives I03, I02, I02.
                If Math.Ceiling(NumberOfCircuits / 3) < 10 Then
                    strDXCircuitSplit(1) = "I0" & Math.Ceiling(NumberOfCircuits / 3)
                    strDXCircuitSplit(2) = "I0" & Math.Ceiling((NumberOfCircuits - 1) / 3)
                    strDXCircuitSplit(3) = "I0" & Math.Floor(NumberOfCircuits / 3)
                ElseIf Math.Floor(NumberOfCircuits / 3) < 10 Then
                    strDXCircuitSplit(1) = "I" & Math.Ceiling(NumberOfCircuits / 3)
                    ' Example: 28 circuits gives I10, I09, I09, with Format padding slot 2.
                    strDXCircuitSplit(2) = "I" & Format(Math.Ceiling((NumberOfCircuits - 1) / 3), "00")
                    strDXCircuitSplit(3) = "I0" & Math.Floor(NumberOfCircuits / 3)
                Else
                    strDXCircuitSplit(1) = "I" & Math.Ceiling(NumberOfCircuits / 3)
                    strDXCircuitSplit(2) = "I" & Math.Ceiling((NumberOfCircuits - 1) / 3)
                    strDXCircuitSplit(3) = "I" & Math.Floor(NumberOfCircuits / 3)
                End If
                strDXCircuitSplit(4) = ""

            ' Written in mixed case while the selector is upper-cased, but Option Compare Text
            ' makes the match ignore case. The output is the same two-slot halving as the 50/50
            ' intertwine split.
            Case "Face Split (1 to 4)"
                If Math.Ceiling(NumberOfCircuits / 2) < 10 Then

                    strDXCircuitSplit(1) = "I0" & Math.Ceiling(NumberOfCircuits / 2)
                    strDXCircuitSplit(2) = "I0" & Math.Floor(NumberOfCircuits / 2)
                ElseIf Math.Floor(NumberOfCircuits / 2) < 10 Then
                    strDXCircuitSplit(1) = "I" & Math.Ceiling(NumberOfCircuits / 2)
                    strDXCircuitSplit(2) = "I0" & Math.Floor(NumberOfCircuits / 2)
                Else
                    strDXCircuitSplit(1) = "I" & Math.Ceiling(NumberOfCircuits / 2)
                    strDXCircuitSplit(2) = "I" & Math.Floor(NumberOfCircuits / 2)
                End If

                strDXCircuitSplit(3) = ""
                strDXCircuitSplit(4) = ""
        End Select
    End Sub


    ''' <summary>
    ''' Runs the external coil engine to find rows and FPI, retrying with one more row each time it
    ''' returns none, up to 12 rows. Exceptions, including a missing library or running out of rows,
    ''' are logged and swallowed after setting bolConfigurationError.
    ''' </summary>
    Private Sub CalculateTKSDXCoilSelection(Optional ByVal prinovioDataPath As String = "", Optional ByVal isDataPathRelative As Boolean = False, Optional ByVal doExcludeRefprop As Boolean = False)
        'Setup the PRINOVIO.
        'Dimension variables and initialize with the TXV Properties.


        Dim strPrinovioCoilDLLPath As String 'prinovio_Coil.dll
        Dim strHDPsyTechDLLPath As String 'HDPsyTech.DLL
        Dim strRefpropDLLPath As String 'refprop.dll, optional file.
        Dim maxRows As Integer
        Dim validSelection As Boolean
        Try
            maxRows = 12 'To prevent infinite loop risk.

            ' Only one of rows or FPI is handed on as fixed: a given row count clears FPI,
            ' otherwise a given FPI clears the row count.
            If NumRows > 0 Then
                FPI = 0
            ElseIf FPI > 0 Then
                NumRows = 0
            End If

            ' Relative mode looks in the running application's base directory and ignores
            ' prinovioDataPath.
            If isDataPathRelative Then
                strPrinovioCoilDLLPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PRINOVIO_Coil.dll")
                strHDPsyTechDLLPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HDPsyTechDLL.dll")
                strRefpropDLLPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "refprop.dll")
            Else
                strPrinovioCoilDLLPath = Path.Combine(prinovioDataPath, "PRINOVIO_Coil.dll")
                strHDPsyTechDLLPath = Path.Combine(prinovioDataPath, "HDPsyTechDLL.dll")
                strRefpropDLLPath = Path.Combine(prinovioDataPath, "refprop.dll")
            End If

            If Not File.Exists(strPrinovioCoilDLLPath) Then Throw New Exception("Could Not locate PRINOVIO_Coil.dll at location " & strPrinovioCoilDLLPath)
            WriteToDebugLog("CalculateTKSDXCoilSelection() - Path to PRINOVIO_Coil.dll = [" + strPrinovioCoilDLLPath + "].", False)

            If Not File.Exists(strHDPsyTechDLLPath) Then Throw New Exception("Could Not locate HDPsyTechDLL.dll at location " & strHDPsyTechDLLPath)
            WriteToDebugLog("CalculateTKSDXCoilSelection() - Path to HDPsyTechDLL.dll = [" + strHDPsyTechDLLPath + "].", False)

            ' refprop.dll is optional and its absence is only logged, while the other two
            ' libraries are required.
            If Not File.Exists(strRefpropDLLPath) Then
                WriteToDebugLog("Warning: Could Not locate refprop.dll at location " & strRefpropDLLPath, False)
            Else
                WriteToDebugLog("CalculateTKSDXCoilSelection() - Path to refprop.dll = [" + strRefpropDLLPath + "].", False)
            End If
            'This While loop is necessary to test to see if a row selection exists for a given set of inputs or not.
            Do While (Not validSelection)
                'Create an instance of the PRINOVIO.
                Dim prinovio_Coil_dll = System.Reflection.Assembly.LoadFile(strPrinovioCoilDLLPath)
                ' Types are found by name and called late-bound through Object, so member names on
                ' clsEvap are checked only at run time; GetType returns Nothing for a missing type
                ' and CreateInstance then throws.
                Dim clsEvapType As Type = prinovio_Coil_dll.GetType("PRINOVIO_Coil.clsEvap")
                Dim clsEvap As Object = Activator.CreateInstance(clsEvapType)

                'Create an instance of the HDPsyTechDLL.
                Dim HDPsyTechDLL = System.Reflection.Assembly.LoadFile(strHDPsyTechDLLPath)
                Dim clsHDPsyTechDLLType As Type = HDPsyTechDLL.GetType("HDPsyTechDLL.clsHDPsyTechDLL")
                ' Kept in the class field cHDPsyTechDLL rather than a local, so the instance
                ' outlives this method.
                cHDPsyTechDLL = Activator.CreateInstance(clsHDPsyTechDLLType)


                'Setup the PRINOVIO.
                WriteToDebugLog("CalculateTKSDXCoilSelection() - SetupPRINOVIO", True)
                ' Each pass of the loop sets up and executes a fresh engine instance.
                SetupPRINOVIO(clsEvap, False, prinovioDataPath, isDataPathRelative, doExcludeRefprop)

                WriteToDebugLog("CalculateTKSDXCoilSelection() - PRINOVIO property values.", True)
                WriteToDebugLog(clsEvap.Parameters, True)

                'Execute the PRINOVIO.
                WriteToDebugLog("CalculateTKSDXCoilSelection() - run PRINOVIO .Execute()", True)
                Dim prinovioResult As Integer = clsEvap.Execute()
                WriteToDebugLog("CalculateTKSDXCoilSelection() - PRINOVIO .Execute() result = " & prinovioResult, True)


                'Get the results from the PRINOVIO.
                Dim askedRows As Integer = intRows
                ' askedRows keeps intRows from before the run, because these two lines overwrite
                ' intRows and intFPI with the engine's output.
                intRows = clsEvap.OutRows
                intFPI = clsEvap.OutFPI


                ' A result needs both rows and FPI nonzero. Otherwise the next pass asks for one
                ' row more than askedRows with FPI cleared, e.g. askedRows 4 gives NumRows 5; once
                ' askedRows reaches 12 a bare exception ends the search in the catch below.
                If intRows <> 0 AndAlso intFPI <> 0 Then
                    NumRows = intRows
                    FPI = intFPI
                    WriteToDebugLog("CalculateTKSDXCoilSelection() - Row = " & intRows & "; FPI = " & intFPI, True)
                    validSelection = True
                ElseIf askedRows < maxRows Then
                    NumRows = askedRows + 1
                    FPI = 0
                Else
                    Throw New Exception
                End If
            Loop

        Catch exp As Exception
            ' The catch neither rethrows nor resets intRows, so the caller sees failure through
            ' bolConfigurationError and its own checks of intRows and FPI.
            bolConfigurationError = True

            WriteToDebugLog("CalculateTKSDXCoilSelection() - EXCEPTION - " + exp.Message, True)
            WriteToDebugLog("CalculateTKSDXCoilSelection() - SOURCE - " + exp.Source, True)
            WriteToDebugLog("CalculateTKSDXCoilSelection() - STACK TRACE - " + exp.StackTrace, True)
            If exp.InnerException IsNot Nothing Then
                WriteToDebugLog("CalculateTKSDXCoilSelection() - INNER EXCEPTION - " + exp.InnerException.Message, True)
            End If
            CloseDebugLog(True)

        End Try

    End Sub


    ''' <summary>
    ''' Searches sngSerp, whose column 1 holds the circuit ratio and column 3 the circuit count,
    ''' from index intGoodCircuits downwards for a circuit that does the duty, then lowers FPI as
    ''' far as the duty allows. Returns with bolCoilDoesDuty True and the chosen circuit and FPI
    ''' left in the class fields, or False once index 0 is reached.
    ''' </summary>
    Private Sub SelectionTest()

        Dim intMyCircuitNo As Int16

        ''put highest performing coil in row (coils) with the most circuits
        ''into the lowest performance coil in the same circuit family.
        ''Cycle thru the performance metrics and accept or reject the coil.

        intMyCircuitNo = intGoodCircuits
        If intMyCircuitNo = 0 Then
            bolCoilDoesDuty = False
            Exit Sub
        End If

        Do
            ' Steps down one index at a time until a circuit passes CoilAcceptanceTest; GetQT runs
            ' before each test and bolChangedFlag is raised for every new circuit loaded.
            Do
                sngCircuitRatio = sngSerp(intMyCircuitNo, 1)
                intNumberOfCircuits = sngSerp(intMyCircuitNo, 3)
                bolChangedFlag = True
                GetQT()
                CoilAcceptanceTest()

                If Not bolCoilDoesDuty Then
                    intMyCircuitNo = intMyCircuitNo - 1
                    If intMyCircuitNo = 0 Then
                        bolCoilDoesDuty = False
                        Exit Sub
                    End If
                Else
                    Exit Do
                End If
            Loop

            Dim sngPriorTotalQt As Single

            'Loop to call the function to check the upper bound for total BTUH performance.
            Do
                ' Keeps stepping down while the circuit still passes and total capacity does not
                ' fall, then steps back one. Example: capacities 100, 105, 110, 108 at indices 5
                ' to 2 stop at 2 and settle on 3; running out at index 0 settles on 1.
                sngPriorTotalQt = sngCalcTotalQt

                intMyCircuitNo = intMyCircuitNo - 1
                If intMyCircuitNo <> 0 Then
                    sngCircuitRatio = sngSerp(intMyCircuitNo, 1)
                    intNumberOfCircuits = sngSerp(intMyCircuitNo, 3)
                    bolChangedFlag = True
                    GetQT()
                    CoilAcceptanceTest()
                Else
                    Exit Do
                End If
            Loop While bolCoilDoesDuty And sngCalcTotalQt >= sngPriorTotalQt

            ' The settled circuit is reloaded and retested because the loop left the fields
            ' holding the rejected one.
            intMyCircuitNo = intMyCircuitNo + 1
            sngCircuitRatio = sngSerp(intMyCircuitNo, 1)
            intNumberOfCircuits = sngSerp(intMyCircuitNo, 3)
            bolChangedFlag = True
            GetQT()
            CoilAcceptanceTest()

            If Not bolCoilDoesDuty Then Exit Sub

            ' Lowers FPI one step at a time, rebuilding the physical configuration and re-picking
            ' the best circuit each time; at the first FPI that fails it goes back one step,
            ' rebuilds, and forces bolCoilDoesDuty True.
            If Not bolTooMuchRPD Then
                Do While (intFPI > intFPImin)
                    intFPI = intFPI - 1
                    AssignToPhyClass()
                    clsPhysConfig.SetPhysicalProperties()
                    clsPhysConfig.CalcPhysicalCircuits()

                    intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                    CalcGoodCircuits()
                    FindHighestCapacityCircuit(intMyCircuitNo)
                    If Not (bolCoilDoesDuty) Then

                        intFPI = intFPI + 1

                        AssignToPhyClass()
                        clsPhysConfig.SetPhysicalProperties()
                        clsPhysConfig.CalcPhysicalCircuits()

                        intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                        CalcGoodCircuits()
                        FindHighestCapacityCircuit(intMyCircuitNo)

                        bolCoilDoesDuty = True
                        Exit Do
                    End If
                Loop
                ' On every path through the loop above bolCoilDoesDuty ends True, so this branch
                ' returns with the lowest FPI that passed.
                If bolCoilDoesDuty Then Exit Sub
            Else
                ' When bolTooMuchRPD is set, FPI is lowered until the coil passes without that
                ' flag, then the inner loop keeps lowering FPI as in the branch above; a failing
                ' FPI in the outer loop moves on to the next circuit index.
                Do While (intFPI > intFPImin)
                    intFPI = intFPI - 1
                    AssignToPhyClass()
                    clsPhysConfig.SetPhysicalProperties()
                    clsPhysConfig.CalcPhysicalCircuits()

                    intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                    CalcGoodCircuits()
                    FindHighestCapacityCircuit(intMyCircuitNo)
                    If Not (bolCoilDoesDuty) Then
                        Exit Do
                    ElseIf Not bolTooMuchRPD Then


                        Do While (intFPI > intFPImin)

                            intFPI = intFPI - 1

                            AssignToPhyClass()
                            clsPhysConfig.SetPhysicalProperties()
                            clsPhysConfig.CalcPhysicalCircuits()

                            intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                            CalcGoodCircuits()
                            FindHighestCapacityCircuit(intMyCircuitNo)

                            If Not (bolCoilDoesDuty) Then

                                intFPI = intFPI + 1

                                AssignToPhyClass()
                                clsPhysConfig.SetPhysicalProperties()
                                clsPhysConfig.CalcPhysicalCircuits()

                                intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                                CalcGoodCircuits()
                                FindHighestCapacityCircuit(intMyCircuitNo)

                                bolCoilDoesDuty = True
                                Exit Do
                            End If

                        Loop

                        If bolCoilDoesDuty Then
                            Exit Do
                        End If

                    End If
                Loop
            End If

            ' No acceptable FPI for this circuit: move to the next lower index and restart from
            ' intMaxFPI, rebuilding the physical circuits so intGoodCircuits reflects the reset
            ' FPI.
            intMyCircuitNo = intMyCircuitNo - 1

            If intMyCircuitNo = 0 Then
                bolCoilDoesDuty = False
                Exit Sub
            End If

            sngCircuitRatio = sngSerp(intMyCircuitNo, 1)
            intNumberOfCircuits = sngSerp(intMyCircuitNo, 3)
            bolChangedFlag = True

            intFPI = intMaxFPI

            AssignToPhyClass()
            clsPhysConfig.SetPhysicalProperties()
            clsPhysConfig.CalcPhysicalCircuits()

            intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
            CalcGoodCircuits()

        Loop
    End Sub

    ''' <summary>
    ''' Re-picks the best circuit after an FPI change and returns its index through intMyCircuitNo.
    ''' Unlike SelectionTest it takes total capacity from column 5 of sngSerp times intNumberOfBanks
    ''' instead of calling GetQT, and the first comparison uses whatever sngCalcTotalQt held on
    ''' entry because the starting circuit's capacity is not loaded.
    ''' </summary>
    Private Sub FindHighestCapacityCircuit(ByRef intMyCircuitNo As Int16)

        Dim sngPriorTotalQt As Single

        intMyCircuitNo = intGoodCircuits
        sngCircuitRatio = sngSerp(intMyCircuitNo, 1)
        intNumberOfCircuits = sngSerp(intMyCircuitNo, 3)
        bolChangedFlag = True

        Do
            sngPriorTotalQt = sngCalcTotalQt

            intMyCircuitNo = intMyCircuitNo - 1
            If intMyCircuitNo <> 0 Then
                sngCircuitRatio = sngSerp(intMyCircuitNo, 1)
                intNumberOfCircuits = sngSerp(intMyCircuitNo, 3)
                bolChangedFlag = True
                sngCalcTotalQt = sngSerp(intMyCircuitNo, 5) * intNumberOfBanks
                CoilAcceptanceTest()
            Else
                Exit Do
            End If
        Loop While bolCoilDoesDuty And sngCalcTotalQt >= sngPriorTotalQt

        ' Steps back to the last circuit before the loop stopped, or index 1 if it ran out, and
        ' leaves CoilAcceptanceTest's verdict for the caller.
        intMyCircuitNo = intMyCircuitNo + 1
        sngCircuitRatio = sngSerp(intMyCircuitNo, 1)
        intNumberOfCircuits = sngSerp(intMyCircuitNo, 3)
        bolChangedFlag = True
        sngCalcTotalQt = sngSerp(intMyCircuitNo, 5) * intNumberOfBanks
        CoilAcceptanceTest()

    End Sub


    ''' <summary>
    ''' Sets bolCoilDoesDuty and bolTooMuchRPD from the calculated fields against the desired ones.
    ''' Both flags are reset first and every failing check only clears bolCoilDoesDuty, so earlier
    ''' verdicts never carry over and the checks' order does not matter. A desired value of zero or
    ''' less means that target is not set.
    ''' </summary>
    Private Sub CoilAcceptanceTest()
        ' Determine if a coil is acceptable for the given criteria

        bolTooMuchRPD = False
        bolCoilDoesDuty = True

        ' Wet-coil checks apply when total heat or leaving wet bulb is wanted or entering wet bulb
        ' is given; with a positive calculated total they compare totals, otherwise they fall back
        ' to sensible heat.
        If (sngDesiredQt > 0) Or (sngDesiredLWB > 0) Or sngEWB > 0 Then
            If sngCalcTotalQt > 0 Then
                If sngDesiredLWB > 0 And sngCalcLWB > sngDesiredLWB Then bolCoilDoesDuty = False
                If sngDesiredQt > 0 And sngCalcTotalQt < sngDesiredQt Then bolCoilDoesDuty = False
                If sngDesiredQt <= 0 And sngDesiredLWB <= 0 And sngCalcTotalQt < sngDesiredQt Then bolCoilDoesDuty = False
                If sngDesiredQt <= 0 And sngDesiredLWB <= 0 And sngDesiredLDB > 0 And sngCalcLDB > sngDesiredLDB Then bolCoilDoesDuty = False
                If (sngDesiredQt <= 0) And (sngDesiredLWB <= 0) And (sngDesiredLDB <= 0) Then If sngCalcTotalQs < sngDesiredQs Then bolCoilDoesDuty = False


                ' Load per circuit in tons at 12000 Btuh per ton: 240000 Btuh over 2 banks and 10
                ' circuits gives 1.0.
                sngCIRLoad = sngCalcTotalQt / intNumberOfBanks / intNumberOfCircuits / 12000
            Else

                If sngCalcTotalQs < sngDesiredQs Then bolCoilDoesDuty = False
                If sngDesiredLDB > 0 And sngCalcLDB > sngDesiredLDB Then bolCoilDoesDuty = False

                sngCIRLoad = sngCalcTotalQs / intNumberOfBanks / intNumberOfCircuits / 12000
            End If
        Else
            'Check for a desired leaving dry bulb
            If sngCalcLDB > sngDesiredLDB And sngDesiredLDB > 0 Then bolCoilDoesDuty = False
            ' Dry coil: only leaving dry bulb and sensible heat are checked, and sngCIRLoad keeps
            ' its previous value, which the minimum-load test below still reads.
            If sngDesiredQs > 0 And sngCalcTotalQs < sngDesiredQs Then bolCoilDoesDuty = False
        End If

        '1/2 inch coil specific pressure drop criteria - 15 fpm
        Const conMaxPressureDropWater = 15

        ' Exceeding the pressure drop limit sets bolTooMuchRPD, which SelectionTest reads; the
        ' minimum load per circuit for each tube size is checked only when the drop is within the
        ' limit, e.g. a 1/2 tube at 0.4 tons fails. These limits apply only when bolProgramLimits
        ' is True.
        If sngTubesidePD > conMaxPressureDropWater And bolProgramLimits = True Then
            bolTooMuchRPD = True
            bolCoilDoesDuty = False
        Else
            If strTubeDia = "1/2" And sngCIRLoad < 0.5 And bolProgramLimits = True Then
                bolCoilDoesDuty = False
            ElseIf strTubeDia = "5/8" And sngCIRLoad < 0.75 And bolProgramLimits = True Then
                bolCoilDoesDuty = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks the size string up in a fixed table instead of parsing the fraction, e.g. 1 3/8 gives
    ''' 1.25; any string not listed returns 0.
    ''' </summary>
    Private Function ConvertConnectionSizeToDouble(ByVal prinovioConnSize As String) As Double
        Select Case prinovioConnSize
            Case "1/2"
                ConvertConnectionSizeToDouble = 0.5
            Case "7/8"
                ConvertConnectionSizeToDouble = 0.75
            Case "1 1/8"
                ConvertConnectionSizeToDouble = 1
            Case "1 3/8"
                ConvertConnectionSizeToDouble = 1.25
            Case "1 5/8"
                ConvertConnectionSizeToDouble = 1.5
            Case "2 1/8"
                ConvertConnectionSizeToDouble = 2
            Case "2 5/8"
                ConvertConnectionSizeToDouble = 2.5
            Case "3 1/8"
                ConvertConnectionSizeToDouble = 3
            Case "4 1/8"
                ConvertConnectionSizeToDouble = 4
        End Select
    End Function


End Class
