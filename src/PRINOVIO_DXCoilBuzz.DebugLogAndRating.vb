' Keeps an optional timestamped debug log on the desktop and runs the coil rating, which picks a
' circuit row from the sngSerp results table. CreateDebugLog opens the log stream, WriteToDebugLog
' appends to it, and CloseDebugLog releases it; while no stream is open, every write is silently
' skipped. Rating first runs AssignToPhyClass, CalculateTKSDXCoilRating and the clsPhysConfig
' calculations, either at the given EWB or by searching EWB values. It then copies one row into
' the shared selection fields and calls DXCircuitSplits.
Imports System.IO
Imports System.Text

Partial Public Class PRINOVIO_DXCoilBuzz

    Public Sub WriteToDebugLog(ByVal debugText As String, Optional ByVal doAddExtraLine As Boolean = False)
        If debugFileStream IsNot Nothing Then
            ' Each entry gets an "[HH:mm:ss:ffff] " local-time prefix and a trailing newline, so
            ' entries written within the same second can still be ordered.
            Dim textBytes As Byte() = New UTF8Encoding(True).GetBytes(DateTime.Now.ToString("[HH:mm:ss:ffff] ") & debugText & Environment.NewLine)
            debugFileStream.Write(textBytes, 0, textBytes.Length)
            If doAddExtraLine Then
                Dim lineBytes As Byte() = New UTF8Encoding(True).GetBytes(Environment.NewLine)
                debugFileStream.Write(lineBytes, 0, lineBytes.Length)
            End If
        End If
    End Sub

    Public Sub CreateDebugLog()
        ' Any open log is closed first, so at most one stream is held and creating a new log never
        ' leaks the old handle.
        If debugFileStream IsNot Nothing Then
            debugFileStream.Close()
            debugFileStream = Nothing
        End If
        ' The UTC tick count is appended after the second-resolution timestamp so that two logs
        ' created in the same second still get distinct file names.
        Dim logFile As New FileInfo(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "/PRINOVIO_DX Coil Engine Log - " & DateTime.Now.ToString("[yyyy-MM-dd HH-mm-ss]") & " - " & DateTime.UtcNow.Ticks.ToString() & ".txt")
        debugFileStream = logFile.Create()
    End Sub

    Public Sub CloseDebugLog(Optional ByVal doOpen As Boolean = False)
        If debugFileStream IsNot Nothing Then
            ' The path is read before Close, while the stream is still available, so the file can
            ' be handed to Process.Start afterwards.
            Dim logPath As String = debugFileStream.Name
            debugFileStream.Close()
            debugFileStream = Nothing
            If doOpen Then Process.Start(logPath)
        End If
    End Sub

    Public Sub Rating(Optional ByVal prinovioDataPath As String = "", Optional ByVal isDataPathRelative As Boolean = False, Optional ByVal isDebug As Boolean = False, Optional ByVal doExcludeRefprop As Boolean = False)
        ' A log is created only when debugging is requested and none is open; otherwise the
        ' WriteToDebugLog calls below do nothing.
        If isDebug AndAlso debugFileStream Is Nothing Then CreateDebugLog()
        WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Rating() - Debug Logging started", False)
        Dim circuitIsSensible() As Boolean
        Dim allSensible, ratioFound As Boolean
        Dim i, selIndex As Short
        Dim maxCapacity As Single
        Dim asmVersion As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
        WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Rating() - CoilEngine.dll version " & asmVersion.Major & "." & asmVersion.Minor & "." & asmVersion.Build & "." & asmVersion.Revision, False)
        strSelectionNotice = ""
        ' A non-positive EWB asks for a search: try 75, then step down by 1 until every good
        ' circuit comes out all-sensible or the value reaches cstDXminEWB.
        If sngEWB <= 0 Then
            sngEWB = 75
            ' Do...Loop While runs the body at least once, so 75 is always tried even if
            ' cstDXminEWB is 75 or higher.
            Do
                WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Rating() - Assign coil properties to CoilEngine [EWB = 75].", False)
                AssignToPhyClass()
                WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Rating() - Start PRINOVIO Coil rating calculation.", False)
                CalculateTKSDXCoilRating(prinovioDataPath, isDataPathRelative, doExcludeRefprop)
                clsPhysConfig.SetPhysicalProperties()
                clsPhysConfig.CalcPhysicalCircuits()
                intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
                If Not (validCircuitCount > 0) Then
                    strSelectionNotice = "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."
                    bolSelectionError = True
                    Exit Sub
                End If
                If bolConfigurationError Then Exit Sub
                ' ReDim takes an upper bound, so the array has intGoodCircuits + 1 elements and
                ' indices 0 to intGoodCircuits - 1 are all in range.
                ReDim circuitIsSensible(intGoodCircuits)
                If intGoodCircuits > 0 Then
                    For i = 0 To intGoodCircuits - 1
                        sngCircuitRatio = sngSerp(i, 1)
                        intNumberOfCircuits = CShort(sngSerp(i, 3))
                        bolChangedFlag = True
                        dblOutFluidPD = sngSerp(i, 6)
                        sngCalcTotalQt = sngSerp(i, 5) * intNumberOfBanks
                        sngCalcTotalQs = sngSerp(i, 8) * intNumberOfBanks
                        ' A row counts as sensible when the whole parts of the two bank totals
                        ' match; for example, 12345.7 and 12345.2 both truncate to 12345.
                        If Int(sngCalcTotalQt) = Int(sngCalcTotalQs) Then circuitIsSensible(i) = True
                    Next
                    allSensible = True
                    For i = 0 To intGoodCircuits - 1
                        If Not circuitIsSensible(i) Then allSensible = False
                    Next
                    If allSensible Then
                        ' Leaving the loop here skips the decrement, so sngEWB keeps the value at
                        ' which all circuits were sensible.
                        Exit Do
                    End If
                End If
                sngEWB -= 1
            Loop While sngEWB > cstDXminEWB
            ' If a pass found no good circuits, allSensible keeps its value from an earlier pass,
            ' which can only be False, because a True value would already have ended the loop.
            If Not allSensible Then
                intGoodCircuits = 0
                strValidCircuitNotice = "No ALL Sensible Circuits were found for this coil."
                Exit Sub
            End If
        Else
            WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Rating() - Assign coil properties to CoilEngine [EWB = " & sngEWB & "].", False)
            AssignToPhyClass()
            WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Rating() - Start PRINOVIO Coil rating calculation.", False)
            CalculateTKSDXCoilRating(prinovioDataPath, isDataPathRelative, doExcludeRefprop)
            clsPhysConfig.SetPhysicalProperties()
            clsPhysConfig.CalcPhysicalCircuits()
            intGoodPhysicalCircuits = clsPhysConfig.GoodPhysicalCircuits
            If Not (validCircuitCount > 0) Then
                strSelectionNotice = "There are no coil selections for your duty requirements based on the coil construction constraints or entering conditions given.  Please check your input data for errors and if this condition persists, make note of the input data and consult the factory."
                bolSelectionError = True
                Exit Sub
            End If
            If bolConfigurationError Then Exit Sub
            strValidCircuitNotice = ""
            If Not (intGoodCircuits > 0) Then
                strValidCircuitNotice = "No valid circuits were found for this coil, probably due to too low or high refrigerant pressure drop."
                Exit Sub
            End If
        End If
        WriteToDebugLog("PRINOVIO_DXCOILBUZZ:Rating() - Process any PRINOVIO data results.", False)
        ' With no desired ratio, the row with the largest column-5 value is chosen; because the
        ' test is strict, the first of several equal rows wins. If no value is above 0, selIndex
        ' stays 0.
        If intGoodCircuits > 0 And sngDesiredCircuitRatio = 0 Then
            maxCapacity = 0
            For i = 0 To intGoodCircuits - 1
                If sngSerp(i, 5) > maxCapacity Then
                    selIndex = i
                    maxCapacity = sngSerp(i, 5)
                End If
            Next
            sngCircuitRatio = sngSerp(selIndex, 1)
            ' Storing the chosen ratio as the desired ratio means a later call takes the matching
            ' branch below, unless the field is cleared first.
            sngDesiredCircuitRatio = sngCircuitRatio
            intNumberOfCircuits = CShort(sngSerp(selIndex, 3))
            sngTubesidePD = sngSerp(selIndex, 6)
            dblOutFluidPD = sngSerp(selIndex, 6)
            bolChangedFlag = True
            sngCalcTotalQt = sngSerp(selIndex, 5) * intNumberOfBanks
            sngCalcTotalQs = sngSerp(selIndex, 8) * intNumberOfBanks
            DXCircuitSplits()
            ' If the splits report an error, rows are retried from index intGoodCircuits - 2 down
            ' to 0 until one splits without error; if none succeeds, row 0's values stay assigned.
            If Len(strCircuitSplitError) > 0 Then
                For i = intGoodCircuits - 2 To 0 Step -1
                    sngCircuitRatio = sngSerp(i, 1)
                    sngDesiredCircuitRatio = sngCircuitRatio
                    intNumberOfCircuits = CShort(sngSerp(i, 3))
                    sngTubesidePD = sngSerp(i, 6)
                    dblOutFluidPD = sngSerp(i, 6)
                    bolChangedFlag = True
                    selIndex = intNumberOfCircuits
                    sngCalcTotalQt = sngSerp(i, 5) * intNumberOfBanks
                    sngCalcTotalQs = sngSerp(i, 8) * intNumberOfBanks
                    intNumberOfCircuits = selIndex
                    DXCircuitSplits()
                    If Len(strCircuitSplitError) = 0 Then
                        Exit For
                    End If
                Next
            End If
            bolChangedFlag = True
            selIndex = intNumberOfCircuits
            intNumberOfCircuits = selIndex
            ' DXCircuitSplits runs once more on whichever row is now assigned, even when the retry
            ' loop already ran it successfully.
            DXCircuitSplits()
        ElseIf intGoodCircuits > 0 And sngDesiredCircuitRatio > 0 Then
            ratioFound = False
            For i = 0 To intGoodCircuits - 1
                ' This is an exact Single comparison on column 1, so the requested ratio must
                ' equal a stored value bit for bit. The first matching row is used.
                If sngSerp(i, 1) = sngDesiredCircuitRatio Then
                    ratioFound = True
                    sngCircuitRatio = sngSerp(i, 1)
                    intNumberOfCircuits = CShort(sngSerp(i, 3))
                    sngTubesidePD = sngSerp(i, 6)
                    dblOutFluidPD = sngSerp(i, 6)
                    sngCalcTotalQt = sngSerp(i, 5) * intNumberOfBanks
                    sngCalcTotalQs = sngSerp(i, 8) * intNumberOfBanks
                    Exit For
                End If
            Next
            If Not ratioFound Then
                ' When no row matches, the last good row is used and it replaces the requested
                ' ratio.
                sngCircuitRatio = sngSerp(intGoodCircuits - 1, 1)
                sngDesiredCircuitRatio = sngCircuitRatio
                intNumberOfCircuits = CShort(sngSerp(intGoodCircuits - 1, 3))
                sngTubesidePD = sngSerp(intGoodCircuits - 1, 6)
                dblOutFluidPD = sngSerp(intGoodCircuits - 1, 6)
                sngCalcTotalQt = sngSerp(intGoodCircuits - 1, 5) * intNumberOfBanks
                sngCalcTotalQs = sngSerp(intGoodCircuits - 1, 8) * intNumberOfBanks
            End If
            bolChangedFlag = True
            selIndex = intNumberOfCircuits
            intNumberOfCircuits = selIndex
            DXCircuitSplits()
        End If
    End Sub

End Class
