''' <summary>
''' PRINOVIO_DXCoilBuzz as a calling program uses it: Rating through the coil engine, Selection,
''' the circuit splits, the own rating engine behind the getters, the AHRI 410 check and the
''' getters' debug files.
''' </summary>
Public Class DXCoilTests

    ''' <summary>
    ''' Reads CircuitingInfo as one row per circuiting: column 1 is the circuit ratio, 3 the number
    ''' of circuits, 5 the capacity and 6 the refrigerant pressure drop, and only the first
    ''' GoodCircuits rows are filled.
    ''' </summary>
    <Fact>
    Public Sub Rating_KeepsTheHighestCapacityCircuiting()
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil()
        Dim table As Single(,) = coil.CircuitingInfo
        ' Finds the row with the largest capacity in column 5; Rating is expected to report
        ' exactly that row.
        Dim best As Integer = Enumerable.Range(0, coil.GoodCircuits).OrderByDescending(Function(i) table(i, 5)).First()

        Assert.False(coil.ConfigurationError)
        Assert.Equal("", coil.ValidCircuitNotice)
        ' Uses And rather than AndAlso, so both counts are read even when the first test fails.
        Assert.True(coil.validCircuitCount > 0 And coil.GoodCircuits >= 2)
        Assert.Equal(table(best, 5), coil.OutQT, 0)
        Assert.Equal(table(best, 3), coil.NumberOfCircuits)
        Assert.Equal(table(best, 1), coil.CircuitRatio)
        Assert.InRange(coil.OutQS, 0.5 * coil.OutQT, coil.OutQT)
        Assert.InRange(coil.OutLDB, 45, 80)
        Assert.InRange(coil.OutFluidPD, 2, 10)
        ' The face area is 24 × 48 / 144 = 8 sq ft, so 1600 cfm gives 1600 / 8 = 200 fpm.
        Assert.Equal(200, coil.OutFaceVelocity, 0)
        Assert.Equal(1600, coil.OutSCFM, 0)
        Assert.Equal(4, coil.OutRows)
        Assert.Equal("1 1/8", coil.SuctionSize)
        Assert.Equal("1.25"" x 1.083""", coil.TubeSpacing)
        ' The middle figure comes from 4 / CircuitRatio; a kept ratio of 4/7, for example, gives
        ' "4DX - 7 - 24 x 48 x 4 - 12 AL".
        Assert.Equal("4DX - " & CInt(4 / coil.CircuitRatio) & " - 24 x 48 x 4 - 12 AL", coil.ModelNumber)
    End Sub

    <Fact>
    Public Sub Rating_KeepsAStoredDesiredCircuitRatio()
        Dim first As PRINOVIO_DXCoilBuzz = RatedDXCoil()
        Dim table As Single(,) = first.CircuitingInfo
        ' The ratio is set before Rating runs, so Rating takes the stored row whose ratio matches
        ' instead of the highest-capacity row.
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.DesiredCircuitRatio = table(1, 1))

        Assert.Equal(table(1, 1), coil.CircuitRatio)
        Assert.Equal(table(1, 3), coil.NumberOfCircuits)
        Assert.Equal(table(1, 6), coil.OutFluidPD, 3)
    End Sub

    <Fact>
    Public Sub Rating_UnmatchedDesiredCircuitRatioTakesTheLastStoredCircuiting()
        Dim table As Single(,) = RatedDXCoil().CircuitingInfo
        ' No stored circuiting has a ratio of 0.9, so the last filled row, GoodCircuits - 1, is
        ' expected.
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.DesiredCircuitRatio = 0.9)
        Dim last As Integer = coil.GoodCircuits - 1

        Assert.Equal(table(last, 1), coil.CircuitRatio)
        Assert.Equal(table(last, 3), coil.NumberOfCircuits)
        Assert.StartsWith("4DX - ", coil.ModelNumber)
    End Sub

    <Fact>
    Public Sub Rating_AllSensibleSearchLowersTheWetBulbUntilNoMoistureIsRemoved()
        ' An EWB of 0 starts the search, and the test expects the search to write the wet bulb it
        ' settles on back into EWB.
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.EWB = 0)

        Assert.InRange(coil.EWB, 46, 75)
        ' With no moisture removed, the sensible and total capacity must match.
        Assert.Equal(coil.OutQT, coil.OutQS, 0)
        Assert.True(coil.OutQT > 0)
    End Sub

    <Fact>
    Public Sub Rating_AllSensibleSearchWithoutValidCircuitsGivesTheNotice()
        ' So little air through so small a coil leaves every circuiting outside 2–10 psi.
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c)
                                                          ' The face is 8 × 24 / 144 = 1.33 sq ft, so 300 cfm
                                                          ' gives about 225 fpm.
                                                          c.FinH = 8
                                                          c.FinL = 24
                                                          c.CFM = 300
                                                          c.EWB = 0
                                                      End Sub)

        Assert.Equal("No ALL Sensible Circuits were found for this coil.", coil.ValidCircuitNotice)
        Assert.Equal(0, coil.GoodCircuits)
    End Sub

    <Fact>
    Public Sub Rating_WithoutTheDllsGivesAConfigurationError()
        Dim coil As PRINOVIO_DXCoilBuzz = NewDXCoil()
        ' A folder that does not hold the DLLs gives ConfigurationError and leaves no valid
        ' circuits.
        coil.Rating(IO.Path.Combine(DataPath, "no such folder"))

        Assert.True(coil.ConfigurationError)
        Assert.Equal(0, coil.validCircuitCount)
    End Sub

    <Fact>
    Public Sub Rating_CircuitSplitPassesRateEachSplit()
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil()
        Dim firstPass As Double = coil.OutQT
        ' The split type and connection size are set before DXCircuitSplits, and intDXCalcCount is
        ' set to the number of passes that the next Rating makes.
        coil.CircuitingType = "Intertwine Split (50/50)"
        coil.ConnectSize = 2
        coil.DXCircuitSplits()
        coil.intDXCalcCount = 2
        coil.Rating(DataPath)

        Assert.False(coil.ConfigurationError)
        Assert.InRange(coil.OutQT, 0.9 * firstPass, 1.1 * firstPass)
        ' A two-way split fills only slots 1 and 2, so slot 3 stays empty.
        Assert.StartsWith("I0", coil.DXCircuitSplit(2))
        Assert.Equal("", coil.DXCircuitSplit(3))

        ' the splits of the kept 7 circuits add up to 7, so they rate as the whole coil did
        coil.CircuitingType = "Intertwine Split (33/33/33)"
        coil.intDXCalcCount = 3
        coil.Rating(DataPath)
        Assert.False(coil.ConfigurationError)
        Assert.InRange(coil.OutQT, 0.999 * firstPass, 1.001 * firstPass)
        Assert.StartsWith("I0", coil.DXCircuitSplit(3))

        ' a pass counts only the circuitings it rates (7 and 8 here), and keeps the 7
        coil.CircuitingType = "Intertwine/Face Split (25/25/25/25)"
        ' Two passes are requested here, not the four the split type names.
        coil.intDXCalcCount = 2
        coil.Rating(DataPath)
        Assert.Equal(2, coil.GoodCircuits)
        Assert.Equal(7, coil.NumberOfCircuits)
        Assert.InRange(coil.OutQT, 0.999 * firstPass, 1.001 * firstPass)
    End Sub

    <Fact>
    Public Sub Selection_PicksRowsAndFinsForTheTotalHeatAndRatesThem()
        ' NumRows and FPI are set to zero, which leaves Selection to choose both for a DesiredQt
        ' of 50000 Btu/h.
        Dim coil As PRINOVIO_DXCoilBuzz = NewDXCoil()
        coil.NumRows = 0
        coil.FPI = 0
        coil.DesiredQt = 50000
        coil.Selection(DataPath)

        Assert.False(coil.SelectionError)
        Assert.InRange(coil.NumRows, 1, 12)
        Assert.InRange(coil.FPI, 8, 14)
        Assert.True(coil.OutQT > 0)
        ' The rated row count must match the row count that Selection chose.
        Assert.Equal(CInt(coil.NumRows), coil.OutRows)
    End Sub

    <Fact>
    Public Sub Selection_ADutyNoCoilMeetsEndsWithTheNotice()
        Dim coil As PRINOVIO_DXCoilBuzz = NewDXCoil()
        coil.NumRows = 0
        coil.FPI = 0
        ' No coil in the search can meet 5,000,000 Btu/h, so both the selection flag and the
        ' configuration flag are expected.
        coil.DesiredQt = 5000000
        coil.Selection(DataPath)

        Assert.True(coil.SelectionError)
        Assert.True(coil.ConfigurationError)
        Assert.StartsWith("There are no coil selections for your duty requirements", coil.SelectionNotice)
    End Sub

    <Fact>
    Public Sub Selection_WithoutADutyGivesTheNotice()
        Dim coil As PRINOVIO_DXCoilBuzz = NewDXCoil()
        ' A new coil sets neither DesiredQt nor a leaving wet bulb, so Selection stops with the
        ' notice.
        coil.Selection(DataPath)

        Assert.True(coil.SelectionError)
        Assert.StartsWith("You must enter Total Heat (TTH) or Leaving Wet Bulb (LWB)", coil.SelectionNotice)
    End Sub

    ''' <summary>
    ''' Sets the connection size, split type and suction size before DXCircuitSplits reads them; the
    ''' suction size "1 3/8" reappears as 1.375 in column 2 of the table.
    ''' </summary>
    Private Shared Function Split(ByVal coil As PRINOVIO_DXCoilBuzz, ByVal connectSize As Single, ByVal circuitingType As String) As Single(,)
        coil.ConnectSize = connectSize
        coil.CircuitingType = circuitingType
        coil.SuctionSize = "1 3/8"
        coil.DXCircuitSplits()
        Return coil.CircuitTable
    End Function

    ''' <summary>
    ''' Takes rows 1 to 4 of one column, skipping row 0; these rows are the four distributor slots.
    ''' </summary>
    Private Shared Function Column(ByVal table As Single(,), ByVal index As Integer) As Single()
        Return {table(1, index), table(2, index), table(3, index), table(4, index)}
    End Function

    <Fact>
    Public Sub CircuitSplits_DivideTheRatedCircuitsAmongTheDistributors()
        Dim seven As PRINOVIO_DXCoilBuzz = RatedDXCoil()
        ' A ratio of 0.5714 picks the stored circuiting with nine circuits.
        Dim nine As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.DesiredCircuitRatio = 0.5714)
        Assert.Equal(7, seven.NumberOfCircuits)
        Assert.Equal(9, nine.NumberOfCircuits)

        Dim halves As Single(,) = Split(seven, 2, "Intertwine Split (50/50)")
        ' The 7 circuits split as 4 and 3.
        Assert.Equal({4, 3, 0, 0}, Column(halves, 1))
        Assert.Equal(1.375, halves(1, 2))
        ' The first half's tons are the total in Btu/h divided by 12000, taken per circuit over 7
        ' circuits, then times its 4 circuits.
        Assert.Equal(seven.OutQT / 12000 / 7 * 4, halves(1, 3), 3)
        ' The percentages are 4/7 ≈ 57 and 3/7 ≈ 43.
        Assert.Equal(57, seven.DXCircuitPercent(1))
        Assert.Equal(43, seven.DXCircuitPercent(2))

        ' Nine circuits over four paths gives 3, 2, 2, 2; over three paths it gives 3, 3, 3.
        Assert.Equal({3, 2, 2, 2}, Column(Split(nine, 3, "Intertwine/Face Split (25/25/25/25)"), 1))
        Assert.Equal({3, 3, 3, 0}, Column(Split(nine, 5, "Intertwine Split (33/33/33)"), 1))

        ' These percentages are set by hand before the split: 40, 30, 20 and 10 percent of 9
        ' circuits are expected to give 4, 3, 2 and 0.
        nine.DXCircuitPercent(1) = 40
        nine.DXCircuitPercent(2) = 30
        nine.DXCircuitPercent(3) = 20
        nine.DXCircuitPercent(4) = 10
        Assert.Equal({4, 3, 2, 0}, Column(Split(nine, 4, "Face Split (1 to 4)"), 1))
        Assert.Equal("", nine.CircuitSplitError)
        ' The path with more circuits is expected to carry more refrigerant charge.
        Assert.True(nine.DXRefCharge(1) > nine.DXRefCharge(3))
    End Sub

    <Fact>
    Public Sub CircuitSplits_MoreThan36CircuitsForceASplit()
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c)
                                                          ' The face is 48 × 120 / 144 = 40 sq ft, so 20000
                                                          ' cfm gives 500 fpm and pushes the circuit count
                                                          ' above 36.
                                                          c.FinH = 48
                                                          c.FinL = 120
                                                          c.CFM = 20000
                                                      End Sub)
        Assert.True(coil.NumberOfCircuits > 36)

        Dim table As Single(,) = Split(coil, 1, "No Circuit Splits")

        ' "No Circuit Splits" is overridden: the type becomes a 50/50 split, and its two halves
        ' hold every circuit.
        Assert.True(coil.ForcedCircuiting)
        Assert.Equal("Intertwine Split (50/50)", coil.CircuitingType)
        Assert.Equal(coil.NumberOfCircuits, table(1, 1) + table(2, 1))
    End Sub

    <Fact>
    Public Sub CircuitSplits_ASingleCircuitPathIsAnError()
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c)
                                                          ' The face is 12 × 48 / 144 = 4 sq ft, so 800 cfm
                                                          ' gives 200 fpm and four circuits.
                                                          c.FinH = 12
                                                          c.CFM = 800
                                                      End Sub)
        Assert.Equal(4, coil.NumberOfCircuits)
        Dim five As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c)
                                                          c.FinH = 18
                                                          c.CFM = 1000
                                                      End Sub)
        Assert.Equal(5, five.NumberOfCircuits)

        Split(coil, 5, "Intertwine Split (33/33/33)")
        Split(five, 5, "Intertwine Split (33/33/33)")

        Assert.StartsWith("Coil and duty requires a single circuit and single distributor feed tube.", coil.CircuitSplitError)
        ' After the error, CircuitRatio is expected to be zeroed.
        Assert.Equal(0, coil.CircuitRatio)
        ' 2, 1, 2: the middle path's error stands though the last path has two circuits
        Assert.StartsWith("Coil and duty requires a single circuit", five.CircuitSplitError)
    End Sub

    <Fact>
    Public Sub OwnEngine_RecomputesTheRatedCircuitingWithinThePhysics()
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil()
        ' GetLDB runs the coil's own calculation; the other getters read what that run left.
        Dim leavingDryBulb As Single = coil.GetLDB()

        Assert.InRange(leavingDryBulb, 45, 80)
        Assert.InRange(coil.GetLWB(), 45, Math.Min(67, leavingDryBulb))
        Assert.InRange(coil.GetQT(), 0.6 * coil.OutQT, 1.4 * coil.OutQT)
        Assert.InRange(coil.GetQs(), 0.5 * coil.GetQT(), coil.GetQT())
        Assert.Equal(1600, coil.GetSCFM(), 0)
        Assert.Equal(200, coil.GetFV(), 0)
        Assert.InRange(coil.GetAirPD(), 0.01, 1)
        ' Both engines are expected to report the same pressure drop for the rated circuiting, to
        ' 3 decimals.
        Assert.Equal(coil.OutFluidPD, coil.GetFluidPD(), 3)

        Dim ratedCapacity As Single = coil.GetQT()
        ' GetLDB is called again after the change; without it, GetQT would still report the 45 °F
        ' result.
        coil.SuctionTemp = 40
        coil.GetLDB()
        ' A colder suction temperature is expected to raise the capacity.
        Assert.True(coil.GetQT() > ratedCapacity)
    End Sub

    <Fact>
    Public Sub OwnEngine_FewerCircuitsCarryMoreFlowEachAndRateHigher()
        Dim table As Single(,) = RatedDXCoil().CircuitingInfo
        ' Row 0 of the table has fewer circuits than row 1, so each circuit carries more
        ' refrigerant.
        Dim fewer As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.DesiredCircuitRatio = table(0, 1))
        Dim more As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.DesiredCircuitRatio = table(1, 1))
        fewer.GetLDB()
        more.GetLDB()

        Assert.True(fewer.NumberOfCircuits < more.NumberOfCircuits)
        Assert.True(fewer.GetQT() > more.GetQT())
    End Sub

    <Fact>
    Public Sub OwnEngine_FollowsRowsDryAirAndRefrigerant()
        Dim fourRows As PRINOVIO_DXCoilBuzz = RatedDXCoil()
        fourRows.GetLDB()
        Dim sixRows As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.NumRows = 6)
        sixRows.GetLDB()
        Dim dryAir As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.EWB = 55)
        dryAir.GetLDB()
        Dim r22 As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.RefrigType = "R-22")
        Dim r32 As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.RefrigType = "R-32")
        r32.GetLDB()
        Dim unknown As PRINOVIO_DXCoilBuzz = RatedDXCoil()
        ' The refrigerant is changed after Rating, so only the GetLDB calculation meets the
        ' unknown name.
        unknown.RefrigType = "R-999"
        unknown.GetLDB()

        Assert.True(sixRows.GetQT() > fourRows.GetQT())
        Assert.Equal(dryAir.GetQT(), dryAir.GetQs(), 0)
        ' GetLDB is called inside the assertion, which also fills the value the next line reads
        ' with GetQT.
        Assert.InRange(r22.GetLDB(), 45, 80)
        Assert.True(r22.GetQT() > 0)
        ' no tube-side curve for R-32, and a fluid the property library does not know, are errors
        Assert.True(r32.ConfigurationError)
        Assert.Equal("No tube-side coefficient for R-32 in 1/2 tubes.", r32.ConfigurationErrorDescription)
        Assert.True(unknown.ConfigurationError)
        Assert.Contains("unknown fluid", unknown.ConfigurationErrorDescription)
    End Sub

    <Fact>
    Public Sub AhriCheck_CertifiesARatingInsideEveryLimitAndFlagsTheOthers()
        ' A ratio of 0.4444 picks a circuiting whose rating falls inside every certification
        ' limit.
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c) c.DesiredCircuitRatio = 0.4444)
        Assert.Equal(AhriCertificationLevel.Certified, coil.GetARICert())
        Assert.StartsWith("Certified in accordance with the AHRI", coil.GetARICertMessage())

        coil.EDB = 130
        ' An EDB of 130 °F falls outside the standard's rating conditions, which is a different
        ' level from not certified.
        Assert.Equal(AhriCertificationLevel.OutsideScope, coil.GetARICert())
        Assert.Equal("(EDB) falls outside the range of Standard Rating Conditions specified in Table 1 of 'AHRI Standard 410'.", coil.GetARIErrorMessage())

        coil.EDB = 80
        coil.RefrigType = "R-454B"
        Assert.Equal(AhriCertificationLevel.NotCertified, coil.GetARICert())

        Dim limited As PRINOVIO_DXCoilBuzz = RatedDXCoil(Sub(c)
                                                             ' The face is 8 × 48 / 144 = 2.67 sq ft, so 600 cfm
                                                             ' gives 225 fpm; ProgramLimits leaves a single valid
                                                             ' circuiting.
                                                             c.FinH = 8
                                                             c.CFM = 600
                                                             c.ProgramLimits = True
                                                         End Sub)
        Assert.Equal(1, limited.GoodCircuits)
        Assert.Equal(AhriCertificationLevel.Certified, limited.GetARICert())
        Assert.EndsWith(coil.RefrigTypeNotice, coil.GetARICertMessage())
        Assert.StartsWith("Coils marked for use with A2L refrigerants", coil.RefrigTypeNotice)
    End Sub

    <Fact>
    Public Sub AhriCheck_RefrigerantPressureDropOutside2To8IsNotCertified()
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil()
        ' The default coil's kept circuiting drops more than 8 psi, which the check below must
        ' flag.
        Assert.True(coil.OutFluidPD > 8)

        Assert.Equal(AhriCertificationLevel.NotCertified, coil.GetARICert())
        ' The notice formats the drop with two decimals.
        Assert.StartsWith("Refrigerant Pressure Drop of " & coil.OutFluidPD.ToString("0.00"), coil.RefrigPDNotice)
        Assert.EndsWith(coil.RefrigPDNotice, coil.GetARICertMessage())
    End Sub

    <Fact>
    Public Sub EnableDebug_GettersWriteTheirDebugFileBesideTheAssembly()
        Dim coil As PRINOVIO_DXCoilBuzz = RatedDXCoil()
        ' The file sits beside the assembly, not in DataPath, and its name carries the circuit
        ' count.
        Dim debugFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(PRINOVIO_DXCoilBuzz).Assembly.Location), "EvapDebug_CIR" & coil.NumberOfCircuits & ".txt")
        ' Any file left from an earlier run is deleted first, so the read sees only this call's
        ' output; File.Delete does not throw when the file is absent.
        IO.File.Delete(debugFile)
        coil.EnableDebug = True

        coil.GetLDB()

        Dim text As String = IO.File.ReadAllText(debugFile)
        IO.File.Delete(debugFile)
        ' The values are written quoted and comma-separated, with the 45 °F suction temperature as
        ' "45.0".
        Assert.Contains("""CalculateConstantStuff- sngSatSuctionTemp"",""45.0""", text)
        Assert.Contains("""GetBuzzRatingCapFirstGuess""", text)
    End Sub

End Class
