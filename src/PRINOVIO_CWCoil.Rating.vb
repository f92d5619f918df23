Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class PRINOVIO_CWCoil

    ''' <summary>
    ''' Rates the given coil through PRINOVIO_Coil.clsFluid and fills the Out… results, the circuit
    ''' table and the engine's circuiting, which the getters then rerun on.
    ''' </summary>
    ''' <param name="prinovioDataPath">Absolute path to directory with PRINOVIO data files.</param>
    ''' <param name="isDataPathRelative">True if path relative to application working directory; otherwise, false.</param>
    ''' <param name="isDebug">True if debug mode, otherwise false.</param>
    ''' <param name="doExcludeRefprop">True if exclude refprop call to using from code regardless if refprop is installed.</param>
    Public Sub Rating(Optional ByVal prinovioDataPath As String = "", _
                      Optional ByVal isDataPathRelative As Boolean = False, _
                      Optional ByVal isDebug As Boolean = False, _
                      Optional ByVal doExcludeRefprop As Boolean = False)
        Const noSelectionNotice As String = _
            "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."
        Dim prinovioAssemblyPath As String
        Dim prinovioPsychAssemblyPath As String
        Dim refpropAssemblyPath As String
        Dim i As Short

        ' Any exception below is caught rather than rethrown, so callers see a failure only
        ' through bolConfigurationError, validCircuitCount of zero and the debug log.
        Try
            ' A debug log is opened only when isDebug is set and no stream exists yet, so a log
            ' opened earlier by Selection is reused.
            If isDebug = True AndAlso debugFileStream Is Nothing Then
                CreateDebugLog()
            End If
            WriteToDebugLog("PRINOVIO_CWCOIL:Rating() - Debug Logging started", False)
            ' Cleared first so a notice left by an earlier run cannot survive a successful rating.
            strSelectionNotice = ""

            ' The circuit table comes from the tube sheet.
            AssignToPhyClass()
            ' Physical properties must be set before the circuits are calculated, and both must
            ' run before CalcGoodCircuits reads GoodPhysicalCircuits and PhysicalCircuit.
            clsPhysConfig.SetPhysicalProperties()
            clsPhysConfig.CalcPhysicalCircuits()
            intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
            ' When there are no circuitings, the sub returns with bolSelectionError set before any
            ' library is loaded, and the Out results keep their earlier values.
            If Not CalcGoodCircuits() Then
                WriteToDebugLog("PRINOVIO_CWCOIL:Rating() - No circuiting fits the tube sheet.", True)
                strSelectionNotice = noSelectionNotice
                bolSelectionError = True
                Return
            End If

            ' In relative mode, prinovioDataPath is ignored and all three files are looked for
            ' beside the application.
            If isDataPathRelative Then
                prinovioAssemblyPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PRINOVIO_Coil.dll")
                prinovioPsychAssemblyPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HDPsyTechDLL.dll")
                refpropAssemblyPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "refprop.dll")
            Else
                prinovioAssemblyPath = IO.Path.Combine(prinovioDataPath, "PRINOVIO_Coil.dll")
                prinovioPsychAssemblyPath = IO.Path.Combine(prinovioDataPath, "HDPsyTechDLL.dll")
                refpropAssemblyPath = IO.Path.Combine(prinovioDataPath, "refprop.dll")
            End If

            ' PRINOVIO_Coil.dll and HDPsyTechDLL.dll must exist; refprop.dll is only looked for.
            If Not IO.File.Exists(prinovioAssemblyPath) Then
                ' This throw is caught below and becomes bolConfigurationError, not
                ' bolSelectionError.
                Throw New Exception("Could Not locate PRINOVIO_Coil.dll at location " & prinovioAssemblyPath)
            End If
            WriteToDebugLog("Rating() - Path to PRINOVIO_Coil.dll = [" & prinovioAssemblyPath & "].", False)
            If Not IO.File.Exists(prinovioPsychAssemblyPath) Then
                Throw New Exception("Could Not locate HDPsyTechDLL.dll at location " & prinovioPsychAssemblyPath)
            End If
            WriteToDebugLog("Rating() - Path to HDPsyTechDLL.dll = [" & prinovioPsychAssemblyPath & "].", False)
            ' A missing refprop.dll only logs a warning and the rating continues.
            If Not IO.File.Exists(refpropAssemblyPath) Then
                WriteToDebugLog("Warning: Could Not locate refprop.dll at location " & refpropAssemblyPath, False)
            Else
                WriteToDebugLog("Rating() - Path to refprop.dll = [" & refpropAssemblyPath & "].", False)
            End If

            ' The assembly is loaded from the file on each call. Option Strict Off lets every
            ' member of fluidObject below bind late, at run time.
            Dim fluidObject As Object = Activator.CreateInstance(Reflection.Assembly.LoadFile(prinovioAssemblyPath).GetType("PRINOVIO_Coil.clsFluid"))
            ' cHDPsyTechDLL must exist before SetupPRINOVIO runs, which is passed True here where
            ' the selection search passes False.
            cHDPsyTechDLL = Activator.CreateInstance(Reflection.Assembly.LoadFile(prinovioPsychAssemblyPath).GetType("HDPsyTechDLL.clsHDPsyTechDLL"))

            WriteToDebugLog("Rating() - SetupPRINOVIO", True)
            SetupPRINOVIO(fluidObject, True, prinovioDataPath, isDataPathRelative, doExcludeRefprop)
            WriteToDebugLog(fluidObject.Parameters, True)
            Dim retval As Integer = fluidObject.Execute()
            WriteToDebugLog("Rating() - PRINOVIO .Execute() result = " & retval, True)
            ' A nonzero return or no output rows ends as a selection error, and no Out field is
            ' read.
            If retval <> 0 OrElse fluidObject.OutCount < 1 Then
                strSelectionNotice = noSelectionNotice
                bolSelectionError = True
                Return
            End If

            ' Every result is taken from output row 1; the engine's rows are indexed from 1.
            dblOutQT = fluidObject.OutQcoil(1)
            dblOutQS = fluidObject.OutQSCoil(1)
            dblOutSCFM = fluidObject.OutSCFM(1)
            dblOutACFM = fluidObject.OutACFM(1)
            dblOutLDB = fluidObject.OutLDB(1)
            dblOutLWB = fluidObject.OutLWB(1)
            dblOutLWT = fluidObject.OutLFT(1)
            dblOutGPM = fluidObject.OutGPM(1)
            dblOutFluidPD = fluidObject.OutDelPrCoil(1)
            dblOutAPD = fluidObject.OutAPD(1)
            dblOutFluidVelocity = fluidObject.OutFluidVelocity(1)
            dblOutTCollar = fluidObject.OutTCollar(1)
            dblOutFluidVol = fluidObject.OutFluidVolume(1)
            strOutSupplyConn = fluidObject.OutSupplyConn(1)
            strOutReturnConn = fluidObject.OutReturnConn(1)
            intOutRows = fluidObject.OutRows(1)
            intOutFPI = fluidObject.OutFPI(1)
            ' A CFMT of "A" reports the operating face velocity; any other value reports the
            ' standard one.
            If fluidObject.CFMT = "A" Then
                dblOutFaceVelocity = fluidObject.FVOperating
            Else
                dblOutFaceVelocity = fluidObject.FVStd
            End If
            ' For example, Sf 1.25 and Sr 1.0833 give 1.25" x 1.083"; only Sr is rounded.
            strOutTubeSpacing = String.Format("{0}""", fluidObject.Sf) & " x " & String.Format("{0}""", Math.Round(CDbl(fluidObject.Sr), 3, MidpointRounding.AwayFromZero))
            ' The connection the engine sized, as the nominal size SetupPRINOVIO maps to it (OD less 1/8).
            Dim connParts() As String = Split(strOutSupplyConn)
            ' Only a whole number, a space and a fraction is parsed: "1 3/8" gives 1 + 3/8 - 0.125
            ' = 1.25. Any other shape leaves sngConnectSize unchanged.
            If connParts.Length = 2 Then
                sngConnectSize = CSng(Val(connParts(0)) + Val(Split(connParts(1), "/")(0)) / Val(Split(connParts(1), "/")(1)) - 0.125)
            End If
            ' An engine count of zero or less is raised to 1.
            intNumConnections = Math.Max(1, CInt(fluidObject.ConnectionNumber))
            isAHRI410Certified = fluidObject.IsAHRI410Certified
            isAHRICertified = fluidObject.IsAHRICertified
            validCircuitCount = intGoodCircuits

            ' The own engine rates the engine's circuiting, or the desired ratio's, for the getters
            ' and the AHRI check.
            intNumberOfCircuits = fluidObject.OutNCirc(1)
            ' A desired ratio selects the row by ratio; otherwise the row is chosen by the
            ' engine's circuit count. The first match wins. With no match, the ratio and tubes
            ' left keep their earlier values.
            For i = 1 To intGoodCircuits
                If (sngDesiredCircuitRatio > 0 AndAlso sngSerp(i, 1) = sngDesiredCircuitRatio) OrElse _
                   (sngDesiredCircuitRatio <= 0 AndAlso sngSerp(i, 3) = intNumberOfCircuits) Then
                    sngCircuitRatio = sngSerp(i, 1)
                    intNumberOfCircuits = sngSerp(i, 3)
                    intTubesLeft = sngSerp(i, 7)
                    Exit For
                End If
            Next
            ' A flow is derived only when none was given: 20 from the engine with 2 banks gives
            ' 40.
            If sngGPM <= 0 Then sngGPM = CSng(dblOutGPM * intNumberOfBanks)
            SetSCFM()
            GetCapacity()
            WriteToDebugLog("PRINOVIO_CWCOIL:Rating() - QT = " & dblOutQT & "; circuits = " & intNumberOfCircuits, True)

        Catch exp As Exception

            ' The circuit count is zeroed so nothing reads a circuit table from a failed run, and
            ' the debug log is closed.
            validCircuitCount = 0
            bolConfigurationError = True
            WriteToDebugLog("PRINOVIO_CWCOIL:Rating() - EXCEPTION - " & exp.Message, True)
            WriteToDebugLog("PRINOVIO_CWCOIL:Rating() - SOURCE - " & exp.Source, True)
            WriteToDebugLog("PRINOVIO_CWCOIL:Rating() - STACK TRACE - " & exp.StackTrace, True)
            CloseDebugLog(True)

        End Try
    End Sub

    ''' <summary>
    ''' Fills sngSerp rows 1 to n with the tube sheet's circuitings in rising circuit count:
    ''' column 1 circuit ratio, 3 circuits, 4 flow per bank, 7 tubes left. False when there are
    ''' none.
    ''' </summary>
    Private Function CalcGoodCircuits() As Boolean
        Dim i, physicalRow As Short

        ' The count is read from clsPhysConfig, so its circuits must be recalculated for the
        ' current FPI before this call.
        intGoodCircuits = clsPhysConfig.GoodPhysicalCircuits
        ' ReDim discards the old table. Row 0 and columns 0, 2, 5 and 6 are never filled and stay
        ' zero.
        ReDim sngSerp(intGoodCircuits, 7)
        ' The physical circuitings run from the most circuits down.
        For i = 1 To intGoodCircuits
            ' The physical rows are reversed: with 3 circuitings, i = 1 reads physical row 3 and i
            ' = 3 reads row 1.
            physicalRow = intGoodCircuits + 1 - i
            sngSerp(i, 1) = clsPhysConfig.PhysicalCircuit(physicalRow, 1)
            sngSerp(i, 3) = clsPhysConfig.PhysicalCircuit(physicalRow, 3)
            ' Every row holds the same flow per bank: 40 with 2 banks gives 20, which
            ' SelectionTest multiplies back by intNumberOfBanks.
            sngSerp(i, 4) = sngGPM / intNumberOfBanks
            sngSerp(i, 7) = clsPhysConfig.PhysicalCircuit(physicalRow, 4)
        Next
        ' With zero circuitings, the table still exists but holds only the unused row 0.
        Return intGoodCircuits > 0
    End Function

End Class
