''' <summary>
''' The rules of the parts the rating engines rest on: the tube sheet, the air-side resistances,
''' the glycol properties and the pressure drops.
''' </summary>
Public Class PartsTests

    ''' <summary>
    ''' Sets the sheet's inputs and then calls SetPhysicalProperties, which derives the surfaces the
    ''' tests read; reading them before that call would skip the derivation.
    ''' </summary>
    Private Shared Function TubeSheet(Optional ByVal fpi As Short = 12, Optional ByVal finMaterial As String = "AL", Optional ByVal rows As Short = 4) As PhysicalConfig
        Dim sheet As New PhysicalConfig With {.TubeDiam = "1/2", .FPI = fpi, .FinThickness = 0.0075F, .TubeWallThick = 0.016F,
                                              .FH = 24, .NumRows = rows, .FinMaterial = finMaterial}
        sheet.SetPhysicalProperties()
        Return sheet
    End Function

    Private Shared Function AirSide(Optional ByVal faceVelocity As Single = 500, Optional ByVal finType As String = "STANDARD",
                                    Optional ByVal tubeDia As String = "1/2", Optional ByVal fpi As Short = 12, Optional ByVal rows As Short = 4) As RaDRaW
        Return New RaDRaW With {.CoilType = "CW", .FinType = finType, .TubeDia = tubeDia, .FPI = fpi, .Rows = rows, .FaceVelocity = faceVelocity}
    End Function

    <Fact>
    Public Sub TubeSheet_GivesTheSurfacesOfAHalfInchTube()
        Dim sheet As PhysicalConfig = TubeSheet()

        ' The bore is 0.5 − 2 × 0.016 = 0.468 in.
        Assert.Equal(0.468, sheet.TubeID, 4)
        ' 24 in of fin height at a 1.25 in spacing is 19.2, which gives 19 whole tubes.
        Assert.Equal(19, sheet.TubesInRow)
        Assert.Equal(23.4, sheet.A0OverAfNr, 1)
        Assert.Equal(19.9, sheet.SurfaceRatio, 1)
        ' More fins per inch add fin surface to the ratio.
        Assert.True(TubeSheet(fpi:=14).A0OverAfNr > sheet.A0OverAfNr)
    End Sub

    <Fact>
    Public Sub TubeSheet_CircuitsRunInWholePassesThroughTheDepth()
        Dim sheet As PhysicalConfig = TubeSheet()
        sheet.CalcPhysicalCircuits()

        ' 76 tubes: 2, 4, 8, 12 … tubes per circuit
        Assert.Equal(20, sheet.GoodPhysicalCircuits)
        ' With 4 rows, a ratio r gives 4 / r tubes per circuit and 19 × r circuits: r = 2 gives 2
        ' tubes and 38 circuits.
        Assert.Equal({2.0F, 2.0F, 38.0F, 0.0F}, {sheet.PhysicalCircuit(1, 1), sheet.PhysicalCircuit(1, 2), sheet.PhysicalCircuit(1, 3), sheet.PhysicalCircuit(1, 4)})
        Assert.Equal({1.0F, 4.0F, 19.0F, 0.0F}, {sheet.PhysicalCircuit(2, 1), sheet.PhysicalCircuit(2, 2), sheet.PhysicalCircuit(2, 3), sheet.PhysicalCircuit(2, 4)})
        Assert.Equal(1 / 3, sheet.PhysicalCircuit(4, 1), 5)
        ' r = 1/3 gives 12 tubes per circuit, and 19 / 3 = 6.33 is cut to 6 circuits.
        Assert.Equal({12.0F, 6.0F, 4.0F}, {sheet.PhysicalCircuit(4, 2), sheet.PhysicalCircuit(4, 3), sheet.PhysicalCircuit(4, 4)})

        Dim oddRows As PhysicalConfig = TubeSheet(rows:=3)
        oddRows.CalcPhysicalCircuits()
        ' With 3 rows, a ratio of 2 would leave 1.5 tubes per circuit, so the first row starts at
        ' ratio 1.
        Assert.Equal(1, oddRows.PhysicalCircuit(1, 1))
        Assert.Equal(19, oddRows.GoodPhysicalCircuits)
    End Sub

    <Fact>
    Public Sub TubeSheet_FinShareOfTheAirResistanceGrowsWithTheConductanceAndFallsWithCopper()
        Dim aluminium As PhysicalConfig = TubeSheet()

        ' The argument is scaled by the test; the product of argument and result is expected to
        ' grow with it.
        Assert.InRange(aluminium.GetRm(12), 0.005, 0.03)
        ' a stronger air side lowers the fin efficiency, so the fins take a larger share
        Assert.True(20 * aluminium.GetRm(20) > 12 * aluminium.GetRm(12))
        ' Copper conducts better, so its fins take a smaller share.
        Assert.True(TubeSheet(finMaterial:="CU").GetRm(12) < aluminium.GetRm(12))
    End Sub

    <Fact>
    Public Sub AirSide_ResistanceFallsWithVelocityAndEnhancedFins()
        Dim standard As RaDRaW = AirSide()

        ' The inverse of the resistance, a conductance, is expected to lie between 10 and 14.
        Assert.InRange(1 / standard.RaD, 10, 14)
        ' For this coil, the dry and wet resistances come out equal.
        Assert.Equal(standard.RaD, standard.RaW)
        Assert.True(AirSide(faceVelocity:=600).RaD < standard.RaD)
        Assert.True(AirSide(finType:="ENHANCED").RaD < standard.RaD)
        Assert.False(standard.ConfigurationError)
    End Sub

    <Theory>
    <InlineData("7/8", "STANDARD", 12, 4, 500, "Tube diameter 7/8 is not supported.")>
    <InlineData("1/2", "WAVY", 12, 4, 500, "Fin type WAVY is not supported.")>
    <InlineData("1/2", "STANDARD", 30, 4, 500, "Fins per inch of 30 is outside the range of 4 to 18.")>
    <InlineData("1/2", "STANDARD", 12, 0, 500, "Rows of 0 is outside the range of 1 to 12.")>
    <InlineData("1/2", "STANDARD", 12, 4, 20, "Face velocity of 20 fpm is outside the range of the air-side correlation.")>
    Public Sub AirSide_OutsideTheCorrelationIsAConfigurationError(tubeDia As String, finType As String, fpi As Short, rows As Short, faceVelocity As Single, description As String)
        ' Each inline case breaks exactly one limit, and the description names that limit.
        Dim airSideResistance As RaDRaW = AirSide(faceVelocity, finType, tubeDia, fpi, rows)

        Assert.True(airSideResistance.ConfigurationError)
        Assert.Equal(description, airSideResistance.ConfigurationErrorDescription)
    End Sub

    <Fact>
    Public Sub Glycol_WaterIsZeroPercentAndGlycolThickensTheFluid()
        Dim water As New GlycolProp With {.PercentGlycol = 0, .GlycolTemperature = 50}
        Dim propylene As New GlycolProp With {.PercentGlycol = 30, .GlycolTemperature = 50}
        Dim warmPropylene As New GlycolProp With {.PercentGlycol = 30, .GlycolTemperature = 100}
        ' Uses the same settings as propylene; only the Eth getters called on it tell it apart.
        Dim ethylene As New GlycolProp With {.PercentGlycol = 30, .GlycolTemperature = 50}

        Assert.Equal(1.0, water.GetPropSpecificHeat(), 2)
        ' For water the value is a density near 62.4, not a ratio near 1.
        Assert.Equal(62.4, water.GetEthSpecificGravity(), 1)
        Assert.Equal(0.33, water.GetPropThermalConductivity(), 2)
        Assert.Equal(3.2, water.GetEthViscosity(), 1)
        Assert.True(propylene.GetPropSpecificHeat() < 1 And ethylene.GetEthSpecificHeat() < propylene.GetPropSpecificHeat())
        Assert.True(propylene.GetPropSpecificGravity() > 62.4 And ethylene.GetEthSpecificGravity() > propylene.GetPropSpecificGravity())
        Assert.True(propylene.GetPropThermalConductivity() < 0.33)
        Assert.True(propylene.GetPropViscosity() > 2 * water.GetPropViscosity())
        Assert.True(warmPropylene.GetPropViscosity() < propylene.GetPropViscosity())
        ' 25 gives 12.5, the mean of 18 and 7, and 0 returns the second argument.
        Assert.Equal(12.5, GlycolProp.LI(25, 18, 7))
        Assert.Equal(32, GlycolProp.LI(0, 32, 26))
    End Sub

    <Fact>
    Public Sub PressureDrops_GrowWithFlowAndAWetSurface()
        Dim air As New AirPD
        Dim fluid As New FluidPD

        ' The arguments are face velocity, rows, fins per inch, tube size and whether the surface
        ' is wet.
        Assert.InRange(air.GetPD(500, 4, 12, "1/2", False), 0.1, 0.6)
        Assert.True(air.GetPD(500, 4, 12, "1/2", True) > air.GetPD(500, 4, 12, "1/2", False))
        Assert.True(air.GetPD(600, 4, 12, "1/2", False) > air.GetPD(500, 4, 12, "1/2", False))
        Assert.True(air.GetPD(500, 6, 12, "1/2", False) > air.GetPD(500, 4, 12, "1/2", False))
        ' 4 ft/s through four 60 in tubes of 0.468 in bore: turbulent Darcy friction and three bends
        Assert.Equal(4.5, fluid.GetPD(4, 0.468, 4, 60, 11000, 1), 1)
        ' A last argument of 1.05 instead of 1 raises the drop.
        Assert.True(fluid.GetPD(4, 0.468, 4, 60, 11000, 1.05) > fluid.GetPD(4, 0.468, 4, 60, 11000, 1))
        ' laminar friction is 64 / Re
        Assert.Equal((64 / 1000 * 4 * 60 / 0.468 + 0.75 * 3) * 0.25 / 64.348, fluid.GetPD(0.5, 0.468, 4, 60, 1000, 1), 3)
    End Sub

End Class
