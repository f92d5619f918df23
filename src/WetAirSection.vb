Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' The leaving air of a wet coil section, shared by both coils' rating engines. Each coil hands in
''' its own psychrometric functions.
''' </summary>
Friend Module WetAirSection

    ''' <summary>
    ''' Leaving dry bulb of a wet section that takes air at boundaryDB and boundaryEnth down to
    ''' leavingEnth with airTransferUnits (wet area over 0.243 × RaW × air mass flow): the air moves
    ''' straight toward the saturated state of its effective surface, by the bypass factor.
    ''' saturationTemp gives the saturation temperature of an enthalpy.
    ''' </summary>
    Friend Function WetSectionLDB(ByVal saturationTemp As Func(Of Double, Double), ByVal boundaryDB As Double, ByVal boundaryEnth As Double,
                                  ByVal leavingEnth As Double, ByVal airTransferUnits As Double) As Single
        Dim bypass As Double = Math.Exp(-airTransferUnits)
        Dim surfaceTemp As Double = saturationTemp((leavingEnth - bypass * boundaryEnth) / (1 - bypass))
        Return CSng(surfaceTemp + bypass * (boundaryDB - surfaceTemp))
    End Function

    ''' <summary>
    ''' The wet bulb at which enthalpy(DB, WB) gives H at dry bulb DB (secant iteration).
    ''' </summary>
    Friend Function LeavingWetBulb(ByVal enthalpy As Func(Of Single, Single, Double), ByVal DB As Single, ByVal H As Double) As Single
        Dim WB0 As Single = DB
        Dim WB1 As Single = DB - 10
        Dim F0 As Double = enthalpy(DB, WB0) - H
        Dim F1 As Double = enthalpy(DB, WB1) - H
        Do Until Math.Abs(F1) < 0.001 Or F1 = F0
            Dim WB2 As Single = CSng(WB1 - F1 * (WB1 - WB0) / (F1 - F0))
            WB0 = WB1 : F0 = F1 : WB1 = WB2
            F1 = enthalpy(DB, WB1) - H
        Loop
        Return WB1
    End Function

End Module
