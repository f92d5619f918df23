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
            dblRefrate = dblQt / (dblSuctionEnthalpy - dblLiquidEnthalpy) / 60 / intNumberOfCircuits
            ' tube side and fin metal, referred to the external surface
            dblInnerRes = GetTubesideThermalRes() + dblRmD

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
            sngCalcLDB = WetSectionLDB(dblBoundaryDB, dblBoundaryEnth, dblWetArea)
            finSurfaceTemp = dblSurfaceTemp
        Else
            sngCalcLDB = sngEDB - dblQt / (0.243 * sngAirMassFlow)
            finSurfaceTemp = sngSatSuctionTemp + ((sngEDB + sngCalcLDB) / 2 - sngSatSuctionTemp) * dblInnerRes / (dblRaD + dblInnerRes)
        End If
        sngCalcQt = dblQt
        sngCalcTotalQt = sngCalcQt * intNumberOfBanks
        sngCalcQs = Math.Min(sngCalcQt, 0.243 * sngAirMassFlow * (sngEDB - sngCalcLDB))
        sngCalcTotalQs = sngCalcQs * intNumberOfBanks
        sngCalcLWB = LeavingWetBulb(sngCalcLDB, dblLeavingAirEnth)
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

    ''' <summary>
    ''' Leaving dry bulb of a wet section that takes air at boundaryDB and boundaryEnth down to
    ''' dblLeavingAirEnth over wetArea: the air moves straight toward the saturated state of its
    ''' effective surface, by the bypass factor of the air-side transfer units.
    ''' </summary>
    Private Function WetSectionLDB(ByVal boundaryDB As Double, ByVal boundaryEnth As Double, ByVal wetArea As Double) As Single
        Dim bypass As Double = Math.Exp(-wetArea / (0.243 * dblRaW * sngAirMassFlow))
        ' With no resistance to a reference, GetSurfaceTemp gives the saturation temperature of
        ' the effective surface enthalpy.
        Dim surfaceTemp As Double = GetSurfaceTemp(1000000000.0, 0, (dblLeavingAirEnth - bypass * boundaryEnth) / (1 - bypass))
        Return CSng(surfaceTemp + bypass * (boundaryDB - surfaceTemp))
    End Function

    ''' <summary>
    ''' The wet bulb at which Enthalpy gives H at dry bulb DB (secant iteration).
    ''' </summary>
    Private Function LeavingWetBulb(ByVal DB As Single, ByVal H As Double) As Single
        Dim WB0 As Single = DB
        Dim WB1 As Single = DB - 10
        Dim F0 As Double = Enthalpy(sngBP, DB, WB0) - H
        Dim F1 As Double = Enthalpy(sngBP, DB, WB1) - H
        Do Until Math.Abs(F1) < 0.001 Or F1 = F0
            Dim WB2 As Single = CSng(WB1 - F1 * (WB1 - WB0) / (F1 - F0))
            WB0 = WB1 : F0 = F1 : WB1 = WB2
            F1 = Enthalpy(sngBP, DB, WB1) - H
        Loop
        Return WB1
    End Function

End Class
