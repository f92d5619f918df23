Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class PRINOVIO_CWCoil

    ''' <summary>
    ''' The own rating engine: finds the capacity per bank whose required external area,
    ''' GetTotalExternalArea, equals the coil's surface, then fills the calculated results.
    ''' </summary>
    Private Sub GetCapacity()
        Dim sngQt, sngQtLow, sngQtHigh As Single
        Dim dblCoilSurface, dblSpecHeat, dblDensity As Double
        Dim dblBoundaryDB, dblBoundaryEnth As Double
        Dim intPass As Integer

        CalculateConstantStuff()
        If bolConfigurationError Then Exit Sub

        ' The circuits are the tube sheet's for the circuit ratio (rows / tubes per circuit) that a
        ' caller, rating or selection set; without one, a full circuit (ratio 1) has one circuit
        ' per tube in a row.
        intNumberOfCircuits = CShort(clsPhysConfig.TubesInRow * intRows \ Math.Max(1, CInt(intRows / If(sngCircuitRatio > 0, sngCircuitRatio, 1))))
        CalculateConstantStuff()

        dblCoilSurface = clsPhysConfig.A0OverAfNr * sngFaceArea * intRows

        ' With CalcGPM the fluid rises WaterDT, so its properties are taken at EWT + WaterDT / 2.
        If bolCalcGPM Then
            dblSpecHeat = GlycolSpecificHeat(sngEWT + sngWaterDT / 2)
            dblDensity = GlycolSpecificGravity(sngEWT + sngWaterDT / 2) / 62.4
        End If

        ' The area a capacity needs; a capacity the coil cannot give counts as needing endless area.
        Dim trialArea = Function(qtValue As Single) As Double
                            If bolCalcGPM Then sngGPM = qtValue * intNumberOfBanks / (500 * dblSpecHeat * dblDensity * sngWaterDT)
                            Dim dblArea As Double = GetTotalExternalArea(qtValue)
                            Return If(bolCapTooHigh Or dblArea <= 0, Double.MaxValue, dblArea)
                        End Function

        ' GetRatingCapFirstGuess gives MBH; double it until it needs more than the coil's surface,
        ' then halve the bracket to 0.1 %.
        sngCalcInitialTotalHeatGuess = CSng(GetRatingCapFirstGuess() * 1000)
        sngQtHigh = sngCalcInitialTotalHeatGuess
        Do While trialArea(sngQtHigh) < dblCoilSurface And intPass < 30
            sngQtLow = sngQtHigh
            sngQtHigh *= 2
            intPass += 1
        Loop
        Do While sngQtHigh - sngQtLow > 0.001 * sngQtHigh
            sngQt = (sngQtLow + sngQtHigh) / 2
            If trialArea(sngQt) < dblCoilSurface Then sngQtLow = sngQt Else sngQtHigh = sngQt
        Loop
        sngQt = sngQtLow
        If sngQt <= 0 Then
            ' The coil can give no capacity (fluid no colder than the air): the air leaves as it entered.
            sngCalcQt = 0 : sngCalcTotalQt = 0 : sngCalcQs = 0 : sngCalcTotalQs = 0
            sngCalcLDB = sngEDB : sngCalcLWB = sngEWB
            bolChangedFlag = False
            Exit Sub
        End If
        trialArea(sngQt)
        WriteToDebugLog("GetCapacity() - Qt per bank = " & sngQt & " Btu/h, GPM = " & sngGPM, False)

        sngCalcQt = sngQt
        sngCalcTotalQt = sngQt * intNumberOfBanks

        ' The dry section cools the air to the wet/dry boundary; the wet section then approaches
        ' its surface temperature.
        If bolFullyDry Then
            sngCalcLDB = sngEDB - sngQt / (0.243 * sngAirMassFlow)
        Else
            dblBoundaryEnth = If(bolFullyWet, dblEnteringAirEnth, dblAirEnthalpyBoun)
            dblBoundaryDB = sngEDB - (dblEnteringAirEnth - dblBoundaryEnth) / 0.243
            sngCalcLDB = WetSectionLDB(Function(h) GetSurfaceTemp(1000000000.0, 0, h), dblBoundaryDB, dblBoundaryEnth, dblLeavingAirEnth, dblWetCoilArea / (0.243 * dblRaW * sngAirMassFlow))
        End If
        sngCalcQs = Math.Min(sngQt, 0.243 * sngAirMassFlow * (sngEDB - sngCalcLDB))
        sngCalcTotalQs = sngCalcQs * intNumberOfBanks
        sngCalcLWB = LeavingWetBulb(Function(DB, WB) Enthalpy(sngBP, DB, WB), sngCalcLDB, dblLeavingAirEnth)

        ' The air-side flux at the fluid's entry crosses the fin metal to reach the tube wall.
        tubeWallSurfaceTemp = finSurfaceTemp - (dblLeavingAirEnth - Enthalpy(sngBP, finSurfaceTemp, finSurfaceTemp)) / (0.243 * dblRaW) * dblRmW

        sngAirsidePD = AirPDrop.GetPD(sngStdFaceVelocity, intRows, intFPI, strTubeDia, Not bolFullyDry)
        sngTubesidePD = FluidPDrop.GetPD(sngGlycolVelocity, clsPhysConfig.TubeID, CSng(clsPhysConfig.TubesInRow * intRows / intNumberOfCircuits), _
                                         sngFinLength, dblReynoldsNum, GlycolSpecificGravity(dblMeanGT) / 62.4)

        strGlycolNotice = CheckGlycolPercent()
        Select Case FluidVelocityStatus()
            Case 2
                strFluidVelocityNotice = String.Format("Fluid velocity of {0:0.00} ft/s is below the minimum of {1} ft/s.", sngGlycolVelocity, cstCoolminWV)
            Case 4
                strFluidVelocityNotice = String.Format("Fluid velocity of {0:0.00} ft/s is above the maximum of {1} ft/s.", sngGlycolVelocity, cstCoolmaxWV)
            Case Else
                strFluidVelocityNotice = "-"
        End Select

        bolChangedFlag = False
    End Sub

    ''' <summary>
    ''' Nu / Pr^(1/3) of the Sieder–Tate in-tube correlation.
    ''' </summary>
    Private Function HTFactorG(ByVal reynolds As Double) As Double
        Return 0.027 * reynolds ^ 0.8
    End Function

    ''' <summary>
    ''' The coil is fully dry when the wet/dry boundary lies at or past the leaving air.
    ''' </summary>
    Private Sub CheckIfFullyDry()
        bolFullyDry = dblAirEnthalpyBoun <= dblLeavingAirEnth
    End Sub

End Class
