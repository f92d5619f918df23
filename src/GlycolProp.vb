Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' Properties of water and of aqueous propylene and ethylene glycol, 0 to 60 % by mass and about
''' 0 to 200 °F, as fits to published property tables (0 % is water). Specific heat Btu/(lb·°F),
''' density lb/ft³ (the Get…SpecificGravity functions), thermal conductivity Btu/(h·ft·°F) and
''' viscosity lbm/(ft·h). Set PercentGlycol and GlycolTemperature (°F) first.
''' </summary>
Public Class GlycolProp

    Public Property PercentGlycol As Double
    Public Property GlycolTemperature As Double

    ''' <summary>
    ''' Linear interpolation across the 10 % band that percent falls in, from the value at the
    ''' band's start to the value at its end: LI(25, 18, 7) = 12.5.
    ''' </summary>
    Public Shared Function LI(ByVal percent As Double, ByVal valueAtBandStart As Double, ByVal valueAtBandEnd As Double) As Double
        Return valueAtBandStart + (valueAtBandEnd - valueAtBandStart) * (percent Mod 10) / 10
    End Function

    Public Function GetPropSpecificHeat() As Double
        Return 1 - 0.0019 * PercentGlycol - 0.00003 * PercentGlycol ^ 2 + 0.0000125 * PercentGlycol * (GlycolTemperature - 40)
    End Function

    Public Function GetEthSpecificHeat() As Double
        Return 1 - 0.0035 * PercentGlycol - 0.000018 * PercentGlycol ^ 2 + 0.000011 * PercentGlycol * (GlycolTemperature - 40)
    End Function

    Public Function GetPropSpecificGravity() As Double
        Return WaterDensity() + 0.052 * PercentGlycol - 0.0003 * PercentGlycol ^ 2 - 0.000075 * PercentGlycol * (GlycolTemperature - 40)
    End Function

    Public Function GetEthSpecificGravity() As Double
        Return WaterDensity() + 0.11 * PercentGlycol - 0.0003 * PercentGlycol ^ 2 - 0.000075 * PercentGlycol * (GlycolTemperature - 40)
    End Function

    Public Function GetPropThermalConductivity() As Double
        Return WaterConductivity() * (1 - 0.0085 * PercentGlycol + 0.00003 * PercentGlycol ^ 2)
    End Function

    Public Function GetEthThermalConductivity() As Double
        Return WaterConductivity() * (1 - 0.0075 * PercentGlycol + 0.00003 * PercentGlycol ^ 2)
    End Function

    Public Function GetPropViscosity() As Double
        Return WaterViscosity() * Math.Exp((0.03045 * PercentGlycol + 0.000207 * PercentGlycol ^ 2) * TemperatureFactor())
    End Function

    Public Function GetEthViscosity() As Double
        Return WaterViscosity() * Math.Exp((0.0151 * PercentGlycol + 0.000302 * PercentGlycol ^ 2) * TemperatureFactor())
    End Function

    Private Function WaterDensity() As Double
        Return 62.42 - 0.004 * (GlycolTemperature - 50) - 0.00008 * (GlycolTemperature - 50) ^ 2
    End Function

    Private Function WaterConductivity() As Double
        Return 0.332 + 0.0006 * (GlycolTemperature - 50) - 0.0000022 * (GlycolTemperature - 50) ^ 2
    End Function

    ''' <summary>Andrade fit in cP, times 2.419 for lbm/(ft·h).</summary>
    Private Function WaterViscosity() As Double
        Return 0.000853 * Math.Exp(3739 / (GlycolTemperature + 459.67)) * 2.419
    End Function

    ''' <summary>The glycol's thickening fades as the mixture warms.</summary>
    Private Function TemperatureFactor() As Double
        Return Math.Max(0.3, 1 - 0.0029 * (GlycolTemperature - 40))
    End Function

End Class
