Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class PRINOVIO_DXCoilBuzz

    ''' <summary>
    ''' The own rating engine: the refrigerant evaporates at sngSatSuctionTemp; the surface is dry
    ''' while it stays above the entering dew point (a sensible exchange on dblRaD) and wet past
    ''' that (an enthalpy exchange on dblRaW). The capacity is iterated with the refrigerant flow
    ''' that sets the tube-side resistance.
    ''' </summary>
    Private Sub GetCapacity()
        Dim dblCoilSurface, dblQt, dblLastQt, dblInnerRes, dblSatEnthRef As Double
        Dim dblBoundaryDB, dblBoundaryEnth, dblDryArea, dblWetArea, dblSurfaceTemp, dblSlope As Double
        Dim intPass As Integer

        CalculateConstantStuff()
        If bolConfigurationError Then Exit Sub

        dblCoilSurface = clsPhysConfig.A0OverAfNr * sngFaceArea * intRows
        dblSatEnthRef = Enthalpy(sngBP, sngSatSuctionTemp, sngSatSuctionTemp)
        dblQt = GetBuzzRatingCapFirstGuess()
        Do
            dblLastQt = dblQt
            dblLeavingAirEnth = dblEnteringAirEnth - dblQt / sngAirMassFlow
            dblRefrate = dblQt / (dblSuctionEnthalpy - dblLiquidEnthalpy) / intNumberOfCircuits
            ' tube side and fin metal, referred to the external surface
            dblInnerRes = GetTubesideThermalRes() + dblRmD
            If bolConfigurationError Then Exit Sub

            ' The dry surface reaches the entering dew point once the air has cooled to dblBoundaryDB.
            dblBoundaryDB = sngSatSuctionTemp + (sngEnteringAirDewPointTemp - sngSatSuctionTemp) * (dblRaD + dblInnerRes) / dblInnerRes
            If sngEnteringAirDewPointTemp <= sngSatSuctionTemp Then
                ' a surface above the refrigerant never falls to the dew point
                dblDryArea = dblCoilSurface
            ElseIf sngEDB > dblBoundaryDB Then
                dblDryArea = sngAirMassFlow * 0.243 * (dblRaD + dblInnerRes) * Math.Log((sngEDB - sngSatSuctionTemp) / (dblBoundaryDB - sngSatSuctionTemp))
            Else
                dblBoundaryDB = sngEDB
                dblDryArea = 0
            End If

            If dblDryArea >= dblCoilSurface Then
                dblWetArea = 0
                dblQt = sngAirMassFlow * 0.243 * (sngEDB - sngSatSuctionTemp) * (1 - Math.Exp(-dblCoilSurface / (sngAirMassFlow * 0.243 * (dblRaD + dblInnerRes))))
            Else
                dblWetArea = dblCoilSurface - dblDryArea
                dblBoundaryEnth = dblEnteringAirEnth - 0.243 * (sngEDB - dblBoundaryDB)
                ' The saturated-enthalpy slope between the refrigerant and the surface turns the
                ' inner resistance to an enthalpy basis.
                dblSurfaceTemp = GetSurfaceTemp(dblInnerRes / (0.243 * dblRaW), sngSatSuctionTemp, (dblBoundaryEnth + dblLeavingAirEnth) / 2)
                dblSlope = (Enthalpy(sngBP, dblSurfaceTemp, dblSurfaceTemp) - dblSatEnthRef) / (dblSurfaceTemp - sngSatSuctionTemp)
                dblQt = sngAirMassFlow * (dblEnteringAirEnth - dblBoundaryEnth) + sngAirMassFlow * (dblBoundaryEnth - dblSatEnthRef) * _
                        (1 - Math.Exp(-dblWetArea / (sngAirMassFlow * (0.243 * dblRaW + dblSlope * dblInnerRes))))
            End If
            intPass += 1
        Loop Until Math.Abs(dblQt - dblLastQt) < 0.001 * dblQt Or intPass >= 50

        dblLeavingAirEnth = dblEnteringAirEnth - dblQt / sngAirMassFlow
        If dblWetArea > 0 Then
            sngCalcLDB = WetSectionLDB(Function(h) GetSurfaceTemp(1000000000.0, 0, h), dblBoundaryDB, dblBoundaryEnth, dblLeavingAirEnth, dblWetArea / (0.243 * dblRaW * sngAirMassFlow))
            finSurfaceTemp = dblSurfaceTemp
        Else
            sngCalcLDB = sngEDB - dblQt / (0.243 * sngAirMassFlow)
            finSurfaceTemp = sngSatSuctionTemp + ((sngEDB + sngCalcLDB) / 2 - sngSatSuctionTemp) * dblInnerRes / (dblRaD + dblInnerRes)
        End If
        sngCalcQt = dblQt
        sngCalcTotalQt = sngCalcQt * intNumberOfBanks
        sngCalcQs = Math.Min(sngCalcQt, 0.243 * sngAirMassFlow * (sngEDB - sngCalcLDB))
        sngCalcTotalQs = sngCalcQs * intNumberOfBanks
        sngCalcLWB = LeavingWetBulb(Function(DB, WB) Enthalpy(sngBP, DB, WB), sngCalcLDB, dblLeavingAirEnth)
        sngAirsidePD = AirPDrop.GetPD(sngStdFaceVelocity, intRows, intFPI, strTubeDia, dblWetArea > 0)
        If bolEnableDebug Then WriteLine(intDebugFileNum, "GetCapacity- sngCalcQt", String.Format("{0:0}", sngCalcQt))

        bolChangedFlag = False
    End Sub

    ''' <summary>
    ''' Recounts intGoodCircuits as the sngSerp rows holding a circuiting whose circuit count the
    ''' tube sheet still allows (no more than its largest circuit count).
    ''' </summary>
    Private Sub CalcGoodCircuits()
        Dim i As Integer

        intGoodCircuits = 0
        For i = 0 To sngSerp.GetUpperBound(0)
            If sngSerp(i, 3) > 0 AndAlso sngSerp(i, 3) <= clsPhysConfig.PhysicalCircuit(1, 3) Then intGoodCircuits += 1
        Next
    End Sub

End Class
