Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' Air-side pressure drop of a plate-fin coil, inches of water, from the Gray and Webb (1986)
''' fin friction factor at standard air; condensate on a wet coil raises it by a third.
''' </summary>
Public Class AirPD

    Public Function GetPD(ByVal faceVelocity As Single, ByVal rows As Short, ByVal fpi As Short, ByVal tubeDia As String, ByVal isWet As Boolean) As Single
        Dim tubeOD, faceSpacing, rowSpacing As Single
        If Not PhysicalConfig.GetTubeSpacing(tubeDia, tubeOD, faceSpacing, rowSpacing) Or fpi <= 0 Then Return 0

        ' nominal 0.006 in fins, standard air at 0.075 lb/ft³ and 0.0437 lb/(ft·h)
        Dim freeFlowRatio As Double = (1 - (tubeOD + 0.012) / faceSpacing) * (1 - 0.006 * fpi)
        Dim massVelocity As Double = 0.075 * faceVelocity / 60 / freeFlowRatio
        Dim reynolds As Double = massVelocity * 3600 * (tubeOD + 0.012) / 12 / 0.0437
        Dim friction As Double = 0.508 * reynolds ^ -0.521 * (faceSpacing / (tubeOD + 0.012)) ^ 1.318
        ' surface over free-flow area: both faces of every fin through the depth of the coil
        Dim areaRatio As Double = 2 * fpi * rows * rowSpacing / freeFlowRatio
        ' lbm/(ft·s²) over gc gives lbf/ft²; 5.202 lbf/ft² is one inch of water
        Dim pressureDrop As Double = friction * areaRatio * massVelocity ^ 2 / (2 * 0.075) / 32.174 / 5.202

        Return CSng(If(isWet, pressureDrop * 4 / 3, pressureDrop))
    End Function

End Class

''' <summary>
''' Tube-side pressure drop of a fluid circuit, feet of water: Darcy friction (64 / Re laminar,
''' Blasius turbulent) along the circuit plus a loss of 0.75 velocity heads at each return bend.
''' </summary>
Public Class FluidPD

    Public Function GetPD(ByVal velocity As Single, ByVal tubeID As Single, ByVal tubesPerCircuit As Single, ByVal finLength As Single, ByVal reynolds As Double, ByVal specificGravity As Double) As Single
        If reynolds <= 0 Or tubeID <= 0 Then Return 0

        Dim friction As Double = If(reynolds < 2300, 64 / reynolds, 0.3164 * reynolds ^ -0.25)
        Dim velocityHead As Double = velocity ^ 2 / (2 * 32.174)
        Dim bends As Double = Math.Max(tubesPerCircuit - 1, 0)

        ' feet of the fluid, times its specific gravity for feet of water
        Return CSng((friction * tubesPerCircuit * finLength / tubeID + 0.75 * bends) * velocityHead * specificGravity)
    End Function

End Class
