Option Strict Off
Option Explicit On

''' <summary>
''' STAND-IN for the interface to NIST's refrigerant property library (Nist7), which cannot be had
''' here. It answers only the calls CoilEngine makes, in English units ("E"): °F, psia, Btu/lb
''' (saturated liquid 0 at -40 °F) and lb/ft³. Every answer is computed from the fluid's critical
''' temperature, critical pressure, acentric factor, molar mass and ideal-gas heat capacity:
''' Lee–Kesler vapour pressure, Clausius–Clapeyron latent heat with a Tsonopoulos-type second
''' virial coefficient for the vapour and the Rackett equation for the liquid, and the
''' Rowlinson–Bondi liquid heat capacity. Blends are taken as pseudo-pure fluids (no glide).
''' </summary>
Public Class Nist7

    Private Const cstGasConstant As Double = 8.314462 ' J/(mol·K)
    Private Const cstPaPerPsi As Double = 6894.757
    Private Const cstJPerGramPerBtuPerLb As Double = 2.326

    ' critical temperature K, critical pressure MPa, acentric factor, molar mass g/mol, ideal-gas cp J/(mol·K)
    Private dblTc, dblPc, dblOmega, dblMolarMass, dblCpIdeal As Double

    ''' <summary>Saturation pressure, psia, at a temperature (°F); spec "T".</summary>
    Public Function Pressure(ByVal fluid As String, ByVal spec As String, ByVal units As String, ByVal temperature As Double, ByVal quality As Double) As Double
        SetFluid(fluid, spec, "T")
        Return SaturationPressure(Kelvin(temperature)) / cstPaPerPsi
    End Function

    ''' <summary>
    ''' Enthalpy, Btu/lb: spec "TQ" at a saturation temperature (°F) and quality; spec "TP" of the
    ''' vapour at a temperature (°F) and pressure (psia).
    ''' </summary>
    Public Function Enthalpy(ByVal fluid As String, ByVal spec As String, ByVal units As String, ByVal temperature As Double, ByVal value2 As Double) As Double
        SetFluid(fluid, spec, "TQ", "TP")
        If spec = "TQ" Then
            Return (LiquidEnthalpy(Kelvin(temperature)) + value2 * LatentHeat(Kelvin(temperature))) / dblMolarMass / cstJPerGramPerBtuPerLb
        End If
        Dim satTemp As Double = SaturationTemperature(value2 * cstPaPerPsi)
        Return (LiquidEnthalpy(satTemp) + LatentHeat(satTemp) + dblCpIdeal * (Kelvin(temperature) - satTemp)) / dblMolarMass / cstJPerGramPerBtuPerLb
    End Function

    ''' <summary>Density, lb/ft³, at a saturation pressure (psia) and quality; spec "PQ".</summary>
    Public Function Density(ByVal fluid As String, ByVal spec As String, ByVal units As String, ByVal pressure As Double, ByVal quality As Double) As Double
        SetFluid(fluid, spec, "PQ")
        Dim satTemp As Double = SaturationTemperature(pressure * cstPaPerPsi)
        Dim molarVolume As Double = quality * VapourVolume(satTemp) + (1 - quality) * LiquidVolume(satTemp)
        ' g/mol over m³/mol is g/m³; 1 kg/m³ is 0.062428 lb/ft³
        Return dblMolarMass / molarVolume / 1000 * 0.062428
    End Function

    Private Sub SetFluid(ByVal fluid As String, ByVal spec As String, ByVal ParamArray knownSpecs() As String)
        If Array.IndexOf(knownSpecs, UCase(spec)) < 0 Then Throw New ArgumentException("Nist7 stand-in: unsupported input pair " & spec)
        Select Case UCase(fluid)
            Case "R12" : SetConstants(385.12, 4.1361, 0.1795, 120.91, 72)
            Case "R22" : SetConstants(369.3, 4.99, 0.2208, 86.47, 57)
            Case "R134A" : SetConstants(374.21, 4.0593, 0.3268, 102.03, 87)
            Case "R407C.MIX" : SetConstants(359.3, 4.63, 0.363, 86.2, 70)
            Case "R410A.MIX" : SetConstants(344.5, 4.901, 0.296, 72.58, 57)
            Case "R32.FLD" : SetConstants(351.26, 5.782, 0.2769, 52.02, 43)
            Case "R454B.MIX" : SetConstants(351.25, 5.27, 0.29, 62.6, 52)
            Case "R513A.MIX" : SetConstants(368.1, 3.77, 0.29, 108.4, 95)
            Case "R1234YF.FLD" : SetConstants(367.85, 3.3822, 0.276, 114.04, 105)
            Case "R1234ZEE.FLD" : SetConstants(382.51, 3.6349, 0.313, 114.04, 103)
            Case Else
                Throw New ArgumentException("Nist7 stand-in: unknown fluid " & fluid)
        End Select
    End Sub

    Private Sub SetConstants(ByVal tc As Double, ByVal pcMPa As Double, ByVal omega As Double, ByVal molarMass As Double, ByVal cpIdeal As Double)
        dblTc = tc : dblPc = pcMPa * 1000000.0 : dblOmega = omega : dblMolarMass = molarMass : dblCpIdeal = cpIdeal
    End Sub

    Private Shared Function Kelvin(ByVal fahrenheit As Double) As Double
        Return (fahrenheit + 459.67) / 1.8
    End Function

    ''' <summary>Lee–Kesler vapour pressure, Pa.</summary>
    Private Function SaturationPressure(ByVal temperature As Double) As Double
        Dim tr As Double = temperature / dblTc
        Dim f0 As Double = 5.92714 - 6.09648 / tr - 1.28862 * Math.Log(tr) + 0.169347 * tr ^ 6
        Dim f1 As Double = 15.2518 - 15.6875 / tr - 13.4721 * Math.Log(tr) + 0.43577 * tr ^ 6
        Return dblPc * Math.Exp(f0 + dblOmega * f1)
    End Function

    ''' <summary>dP/dT along saturation, Pa/K, from the Lee–Kesler derivative.</summary>
    Private Function SaturationSlope(ByVal temperature As Double) As Double
        Dim tr As Double = temperature / dblTc
        Dim f0 As Double = 6.09648 / tr ^ 2 - 1.28862 / tr + 6 * 0.169347 * tr ^ 5
        Dim f1 As Double = 15.6875 / tr ^ 2 - 13.4721 / tr + 6 * 0.43577 * tr ^ 5
        Return SaturationPressure(temperature) * (f0 + dblOmega * f1) / dblTc
    End Function

    ''' <summary>Saturation temperature, K, of a pressure in Pa (Newton on the vapour pressure).</summary>
    Private Function SaturationTemperature(ByVal pressure As Double) As Double
        Dim temperature As Double = 0.7 * dblTc
        For pass As Integer = 1 To 50
            Dim change As Double = (SaturationPressure(temperature) - pressure) / SaturationSlope(temperature)
            temperature -= change
            If Math.Abs(change) < 0.00001 Then Exit For
        Next
        Return temperature
    End Function

    ''' <summary>Saturated vapour molar volume, m³/mol, with Z = 1 + B·P / (R·T).</summary>
    Private Function VapourVolume(ByVal temperature As Double) As Double
        Dim tr As Double = temperature / dblTc
        Dim b As Double = (0.083 - 0.422 / tr ^ 1.6 + dblOmega * (0.139 - 0.172 / tr ^ 4.2)) * cstGasConstant * dblTc / dblPc
        Return cstGasConstant * temperature / SaturationPressure(temperature) + b
    End Function

    ''' <summary>Saturated liquid molar volume, m³/mol (Rackett).</summary>
    Private Function LiquidVolume(ByVal temperature As Double) As Double
        Dim zRackett As Double = 0.29056 - 0.08775 * dblOmega
        Return cstGasConstant * dblTc / dblPc * zRackett ^ (1 + (1 - temperature / dblTc) ^ (2 / 7))
    End Function

    ''' <summary>Latent heat, J/mol (Clausius–Clapeyron).</summary>
    Private Function LatentHeat(ByVal temperature As Double) As Double
        Return temperature * (VapourVolume(temperature) - LiquidVolume(temperature)) * SaturationSlope(temperature)
    End Function

    ''' <summary>
    ''' Saturated liquid enthalpy, J/mol, from 0 at -40 °F: the Rowlinson–Bondi liquid heat
    ''' capacity integrated by the trapezoid rule.
    ''' </summary>
    Private Function LiquidEnthalpy(ByVal temperature As Double) As Double
        Dim start As Double = Kelvin(-40)
        Dim steps As Integer = 40
        Dim width As Double = (temperature - start) / steps
        Dim total As Double = 0
        For i As Integer = 0 To steps
            Dim weight As Double = If(i = 0 Or i = steps, 0.5, 1)
            Dim tr As Double = (start + i * width) / dblTc
            total += weight * (dblCpIdeal + cstGasConstant * (1.586 + 0.49 / (1 - tr) + _
                     dblOmega * (4.2775 + 6.3 * (1 - tr) ^ (1 / 3) / tr + 0.4355 / (1 - tr))))
        Next
        Return total * width
    End Function

End Class
