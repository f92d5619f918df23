Option Strict Off
Option Explicit On

''' <summary>
''' STAND-IN for HDPsyTechDLL.dll, the outside psychrometric library that the coil classes load
''' by path from the data folder. Only HDWetBulb is called. It reads the humidity ratio in grams
''' of water per kilogram of dry air (the callers pass 3.85) and computes the wet bulb of that air
''' at the standard-atmosphere pressure of the elevation.
''' </summary>
Public Class clsHDPsyTechDLL

    ''' <summary>Wet bulb, °F, of air at dryBulb (°F) and humidityRatio (g/kg) at elevation (ft).</summary>
    Public Function HDWetBulb(ByVal dryBulb As Double, ByVal elevation As Double, ByVal humidityRatio As Double) As Double
        Dim pressure As Double = 14.696 * (1 - 0.0000068754 * elevation) ^ 5.2559
        Dim low As Double = -40
        Dim high As Double = dryBulb
        ' The humidity ratio a wet bulb gives rises with the wet bulb; bisect on it.
        For pass As Integer = 1 To 60
            Dim wetBulb As Double = (low + high) / 2
            Dim saturationPressure As Double = 0.0885877 * Math.Exp(17.625 * (wetBulb - 32) / 1.8 / ((wetBulb - 32) / 1.8 + 243.04))
            Dim saturationRatio As Double = 0.62198 * saturationPressure / (pressure - saturationPressure)
            Dim ratio As Double = ((1093 - 0.556 * wetBulb) * saturationRatio - 0.24 * (dryBulb - wetBulb)) / (1093 + 0.444 * dryBulb - wetBulb)
            If ratio > humidityRatio / 1000 Then high = wetBulb Else low = wetBulb
        Next
        Return (low + high) / 2
    End Function

End Class
