Imports System.Reflection

''' <summary>
''' PRINOVIO_CWCoil as a calling program uses it: Selection, Rating, the own rating engine behind
''' the getters, the AHRI 410 check, the description and the debug log.
''' </summary>
Public Class CWCoilTests

    ''' <summary>
    ''' Calls the named non-public instance method through reflection with three Single arguments,
    ''' 14.696, 80 and 67, and widens its result to Double; a name with no such method leaves
    ''' GetMethod with Nothing, and overloads of that name make GetMethod throw
    ''' AmbiguousMatchException.
    ''' </summary>
    Private Shared Function Psychrometric(ByVal coil As PRINOVIO_CWCoil, ByVal name As String) As Double
        Return CDbl(GetType(PRINOVIO_CWCoil).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(coil, {14.696F, 80.0F, 67.0F}))
    End Function

    <Fact>
    Public Sub Psychrometrics_AtStandardPressure_GiveTheAirState()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        ' With CalcSCFM set, GetSCFM is expected to scale the 4000 of the assert by standard over
        ' actual specific volume: 4000 × 13.353531 ÷ 13.85 ≈ 3856.6, compared to whole units.
        coil.CalcSCFM = True

        ' The precision argument rounds both values to two decimals before comparing, so 31.454
        ' passes and 31.456 does not.
        Assert.Equal(31.45, Psychrometric(coil, "Enthalpy"), 2)
        Assert.Equal(60.37, Psychrometric(coil, "DewPoint"), 2)
        ' actual air at 13.85 ft³/lb is corrected to standard air at 13.3535 ft³/lb
        Assert.Equal(4000 * 13.353531 / 13.85, coil.GetSCFM(), 0)
    End Sub

    <Fact>
    Public Sub OwnEngine_RatesTheCoilWithinThePhysics()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()

        Assert.InRange(coil.GetQT(), 130000, 170000)
        Assert.InRange(coil.GetQs(), 0.5 * coil.GetQT(), coil.GetQT())
        Assert.InRange(coil.GetLDB(), 55, 58)
        Assert.InRange(coil.GetLWB(), 45, 66.9)
        Assert.True(coil.GetLWB() <= coil.GetLDB())
        ' Water takes 500 Btu/h per gpm per °F, so at 40 gpm a 150000 Btu/h coil leaves at 45 +
        ' 150000 ÷ 20000 = 52.5 °F.
        Assert.Equal(45 + coil.GetQT() / (500 * 40), coil.GetLeavingLiquidTemp(), 1)
        Assert.InRange(coil.GetLeavingLiquidVelocity(), 3, 5)
        Assert.InRange(coil.GetAirPD(), 0.05, 1)
        Assert.InRange(coil.GetFluidPD(), 1, 20)
        Assert.Equal(400, coil.GetFV(), 0)
        Assert.InRange(coil.FinSurfaceTemperature, 45, 60)
        ' The tube wall is expected to sit between the entering fluid and the fin surface, never
        ' warmer than the fin.
        Assert.InRange(coil.TubeWallSurfaceTemperature, 45, coil.FinSurfaceTemperature)
        ' "-" is the value both notices hold when nothing is flagged.
        Assert.Equal("-", coil.FluidVelocityNotice)
        Assert.Equal("-", coil.GlycolNotice)
    End Sub

    <Fact>
    Public Sub OwnEngine_CapacityFollowsRowsFinsAndWaterTemperature()
        ' Each variant changes one input from the same baseline coil, so each assert checks only
        ' the direction of one effect, not its size.
        Dim baseline As Single = NewCWCoil().GetQT()
        Dim moreRows As PRINOVIO_CWCoil = NewCWCoil()
        moreRows.NumRows = 6
        Dim moreFins As PRINOVIO_CWCoil = NewCWCoil()
        moreFins.FPI = 14
        Dim warmerWater As PRINOVIO_CWCoil = NewCWCoil()
        warmerWater.EWT = 50

        Assert.True(moreRows.GetQT() > baseline)
        Assert.True(moreFins.GetQT() > baseline)
        Assert.True(warmerWater.GetQT() < baseline)
    End Sub

    <Fact>
    Public Sub OwnEngine_DryAirGivesAllSensibleCapacity()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        ' A wet bulb of 55 leaves the air too dry to condense on the coil, so the whole capacity
        ' is sensible and Qs equals QT to the whole Btu/h.
        coil.EWB = 55

        Assert.Equal(coil.GetQT(), coil.GetQs(), 0)
        Assert.InRange(coil.GetLDB(), 45, 80)

        Dim warmFluid As PRINOVIO_CWCoil = NewCWCoil()
        ' Fluid at 85 °F is warmer than the 80 °F entering air, so the coil gives no cooling and
        ' the air leaves at its entering dry bulb.
        warmFluid.EWT = 85
        Assert.Equal(0, warmFluid.GetQT())
        Assert.Equal(80, warmFluid.GetLDB())
    End Sub

    <Fact>
    Public Sub OwnEngine_GlycolRatesLowerAndWarnsBelowFreezing()
        Dim glycol As PRINOVIO_CWCoil = NewCWCoil()
        glycol.GlycolType = "PROPYLENE"
        glycol.GlycolPerc = 30
        Dim weakGlycol As PRINOVIO_CWCoil = NewCWCoil()
        weakGlycol.GlycolType = "PROPYLENE"
        weakGlycol.GlycolPerc = 5
        weakGlycol.EWT = 25

        Assert.True(glycol.GetQT() < NewCWCoil().GetQT())
        Assert.Equal("-", glycol.GlycolNotice)
        ' GetQT is called only for its effect: the notice is read after a rating has run.
        weakGlycol.GetQT()
        ' At 25 °F entering, 5 % propylene glycol is too weak, and the notice names the 11.5 % the
        ' temperature needs.
        Assert.StartsWith("Current entering fluid temperature requires a 11.5% glycol", weakGlycol.GlycolNotice)
    End Sub

    <Fact>
    Public Sub OwnEngine_CalcGPMGivesTheFlowForTheWaterRise()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.CalcGPM = True
        coil.WaterDT = 10

        Assert.Equal(55, coil.GetLeavingLiquidTemp(), 1)
        ' The flow follows from the capacity and the 10° rise: 150000 Btu/h ÷ (500 × 10) = 30 gpm.
        Assert.Equal(coil.GetQT() / (500 * 10), coil.GetGPM(), 0)
    End Sub

    <Fact>
    Public Sub OwnEngine_CircuitsFollowTheCircuitRatio()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        ' Ratio 0 stands for no ratio, the full circuiting the comment below describes.
        coil.CircuitRatio = 0
        Dim fullCircuitVelocity As Single = coil.GetLeavingLiquidVelocity()

        ' without a ratio, a full circuit: one circuit per tube in a row
        Assert.InRange(fullCircuitVelocity, 3, 5)
        Assert.InRange(coil.GetFluidPD(), 1, 20)
        ' Halving the ratio doubles the tubes a circuit from 76 ÷ 19 = 4 to 8; integer division
        ' gives 76 \ 8 = 9 circuits, so the same flow runs 19 ÷ 9 ≈ 2.11 times faster.
        coil.CircuitRatio = 0.5
        ' 19 circuits become 76 tubes \ 8 a circuit = 9
        Assert.Equal(19 / 9 * fullCircuitVelocity, coil.GetLeavingLiquidVelocity(), 2)
    End Sub

    <Fact>
    Public Sub OwnEngine_LowFlowGivesTheLowVelocityNotice()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.GPM = 3
        coil.GetQT()

        ' At 3 gpm the velocity falls to 0.29 ft/s and the notice leads with that value to two
        ' decimals.
        Assert.StartsWith("Fluid velocity of 0.29 ft/s is below the minimum", coil.FluidVelocityNotice)
    End Sub

    <Fact>
    Public Sub OwnEngine_UnsupportedTubeGivesAConfigurationError()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        ' An unsupported diameter stops the rating: capacity 0 and a configuration error naming
        ' the diameter.
        coil.TubeDiam = "7/8"

        Assert.Equal(0, coil.GetQT())
        Assert.True(coil.ConfigurationError)
        Assert.Equal("Tube diameter 7/8 is not supported.", coil.ConfigurationErrorDescription)
    End Sub

    <Fact>
    Public Sub Rating_FillsTheOutResultsAndCircuitsThatTheGettersRerunOn()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.Rating(DataPath)

        Assert.False(coil.ConfigurationError)
        Assert.InRange(coil.OutQT, 100000, 200000)
        Assert.InRange(coil.OutQS, 0.5 * coil.OutQT, coil.OutQT)
        Assert.Equal(45 + coil.OutQT / (500 * coil.OutGPM), coil.OutLWT, 1)
        Assert.InRange(coil.OutLDB, 50, 65)
        Assert.Equal(4, coil.OutRows)
        Assert.Equal(12, coil.OutFPI)
        Assert.Equal(400, coil.OutFaceVelocity, 0)
        Assert.True(coil.OutFluidPD > 0 And coil.OutAPD > 0 And coil.OutFluidVelocity > 0 And coil.OutFluidVol > 0)
        Assert.Equal("1 5/8", coil.OutSupplyConn)
        ' The pair matches the face and row spacing clsCoilBase picks for TubeOD 4: 1.25 and 1.083
        ' in.
        Assert.Equal("1.25"" x 1.083""", coil.TubeSpacing)
        ' the circuit table runs in rising circuit count; the engine's circuiting is ratio 1
        Dim table As Single(,) = coil.CircuitingInfo
        Assert.Equal(20, coil.GoodCircuits)
        ' The table is indexed from 1; circuit counts in column 1 rise strictly and column 3 never
        ' falls as they do.
        For row As Integer = 2 To coil.GoodCircuits
            Assert.True(table(row, 3) >= table(row - 1, 3) And table(row, 1) > table(row - 1, 1))
        Next
        Assert.Equal(1, coil.CircuitRatio)
        Assert.Equal(0, coil.TubesLeft)
        ' The getters' own rating is held within 20 % of the engine's OutQT.
        Assert.InRange(coil.GetQT(), 0.8 * coil.OutQT, 1.2 * coil.OutQT)
    End Sub

    <Fact>
    Public Sub Rating_WithoutFlowTakesTheEnginesFlowForTheLeavingTemperature()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.GPM = 0
        coil.DesiredLWT = 55
        coil.Rating(DataPath)

        Assert.Equal(55, coil.OutLWT, 1)
        ' Without a given flow, the getters take the flow the engine found for 55 °F, to two
        ' decimals.
        Assert.Equal(coil.OutGPM, coil.GetGPM(), 2)
        Assert.InRange(coil.GetLeavingLiquidTemp(), 53, 57)
    End Sub

    <Fact>
    Public Sub Rating_WithoutTheDllsGivesAConfigurationError()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.Rating(IO.Path.Combine(DataPath, "no such folder"))

        Assert.True(coil.ConfigurationError)
        ' A missing DLL folder leaves no valid circuit counts.
        Assert.Equal(0, coil.validCircuitCount)
    End Sub

    <Fact>
    Public Sub Selection_PicksRowsAndFinsForTheTargetAndRatesThem()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        ' Zero rows and FPI leave both for the selection to choose; afterward NumRows and FPI hold
        ' the chosen coil.
        coil.NumRows = 0
        coil.FPI = 0
        coil.DesiredQs = 90000
        coil.DesiredLDB = 58
        coil.DesiredMaxPD = 6
        coil.Selection(DataPath)

        Assert.False(coil.SelectionError)
        Assert.True(coil.OutFluidPD <= 6)
        Assert.InRange(coil.NumRows, 1, 12)
        Assert.Equal(CInt(coil.NumRows), coil.OutRows)
        Assert.Equal(CInt(coil.FPI), coil.OutFPI)
        ' The target is sensible, so the total, which is never below it, is checked against 90000
        ' as well.
        Assert.True(coil.OutQT >= 90000 And coil.OutLDB <= 58)
    End Sub

    <Fact>
    Public Sub Selection_OnATotalHeatAloneReachesIt()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.NumRows = 0
        coil.FPI = 0
        coil.DesiredQt = 120000
        coil.Selection(DataPath)

        Assert.False(coil.SelectionError)
        Assert.True(coil.NumRows > 1)
        Assert.True(coil.OutQT >= 120000)
    End Sub

    <Fact>
    Public Sub Selection_ADutyNoCoilMeetsEndsWithTheNotice()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.NumRows = 0
        coil.FPI = 0
        ' No coil in range reaches 5,000,000 Btu/h, which sets both the selection and the
        ' configuration error.
        coil.DesiredQs = 5000000
        coil.Selection(DataPath)

        Assert.True(coil.SelectionError)
        Assert.True(coil.ConfigurationError)
        Assert.StartsWith("There are no coil selections for your duty requirements", coil.SelectionNotice)
    End Sub

    <Fact>
    Public Sub Selection_WithoutADutyGivesTheNotice()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        ' A coil with no duty target entered gets the notice asking for one.
        coil.Selection(DataPath)

        Assert.True(coil.SelectionError)
        Assert.StartsWith("You must enter Total Heat (TTH) or Leaving Wet Bulb (LWB)", coil.SelectionNotice)
    End Sub

    <Fact>
    Public Sub Description_NamesTheRatedCoil()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.Rating(DataPath)

        Assert.Equal("4WC - 4 - 24 x 60 x 4 - 12 AL", coil.ModelNumber)
        Assert.Equal("Sine Wave with Rippled Edge", coil.FinConfiguration)
        Assert.Equal("Smooth", coil.TubeConstruction)
        Assert.Equal(1.5, coil.ConnectSize)
        Assert.Equal(1, coil.ConnectNum)
    End Sub

    <Fact>
    Public Sub AhriCheck_CertifiesARatedCoilInsideEveryLimit()
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.Rating(DataPath)

        ' A rated coil inside every limit is certified, with "-" for no error.
        Assert.Equal(AhriCertificationLevel.Certified, coil.GetARICert())
        Assert.Equal("-", coil.GetARIErrorMessage())
        Assert.StartsWith("Certified in accordance with the AHRI", coil.GetARICertMessage())
    End Sub

    <Fact>
    Public Sub AhriCheck_FlagsCoilsOutsideALimit()
        ' 130 °F lies above the 100 °F EDB limit and two rows below the three rows clsCoilBase's
        ' own check needs.
        Dim hotAir As PRINOVIO_CWCoil = NewCWCoil()
        hotAir.EDB = 130
        hotAir.GetQT()
        Dim twoRows As PRINOVIO_CWCoil = NewCWCoil()
        twoRows.NumRows = 2
        twoRows.GetQT()

        Assert.Equal(AhriCertificationLevel.OutsideScope, hotAir.GetARICert())
        Assert.Equal("(EDB) falls outside the range of Standard Rating Conditions specified in Table 1 of 'AHRI Standard 410'.", hotAir.GetARIErrorMessage())
        Assert.Equal("Coil is outside the scope of AHRI Standard 410.", hotAir.GetARICertMessage())
        Assert.Equal(AhriCertificationLevel.NotCertified, twoRows.GetARICert())
        Assert.Equal("Coil is NOT certified by AHRI", twoRows.GetARICertMessage())
    End Sub

    <Fact>
    Public Sub DebugLog_SelectionWritesItsLinesToTheDesktop()
        Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        ' CreateDirectory is a no-op when the desktop exists, and makes the search below work
        ' where it does not.
        IO.Directory.CreateDirectory(desktop)
        ' The files already present are kept so that Except leaves only the log this selection
        ' writes, and Assert.Single then proves exactly one was written.
        Dim before As String() = IO.Directory.GetFiles(desktop, "PRINOVIO_CW Coil Engine Log*")
        Dim coil As PRINOVIO_CWCoil = NewCWCoil()
        coil.DesiredQt = 100000

        ' Without the DLLs the selection fails; closing the log asks the shell to open it, which
        ' Mono refuses and the selection's handlers absorb.
        coil.Selection(IO.Path.Combine(DataPath, "no such folder"), False, True)

        Dim logs As String() = IO.Directory.GetFiles(desktop, "PRINOVIO_CW Coil Engine Log*").Except(before).ToArray()
        Assert.True(coil.ConfigurationError)
        Assert.Single(logs)
        Dim text As String = IO.File.ReadAllText(logs(0))
        ' The log is deleted before its contents are checked, so a failing Contains still leaves
        ' the desktop as it was.
        IO.File.Delete(logs(0))
        Assert.Contains("PRINOVIO_CWCOIL:Selection() - Debug Logging started", text)
        Assert.Contains("CalculatePRINOVIOWaterCoilSelection() - EXCEPTION - Could Not locate PRINOVIO_Coil.dll", text)
    End Sub

End Class
