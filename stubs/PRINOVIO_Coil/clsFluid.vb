Option Strict Off
Option Explicit On

''' <summary>
''' STAND-IN for PRINOVIO_Coil.clsFluid, the outside engine's water and glycol coil (see
''' clsCoilBase). Mode "R" rates the coil as given (with GPM 0 it finds the flow that leaves at
''' LFT); mode "S" finds the smallest rows and FPI, of those that came in as 0, meeting the targets
''' within MaxFluidVelocity and MaxFluidPD, and returns 0 rows and FPI when none does.
''' </summary>
Public Class clsFluid
    Inherits clsCoilBase

    Public Property EFT As Single
    Public Property Tubes As Integer
    Public Property GPM As Double
    Public Property LFT As Double
    Public Property MaxFluidVelocity As Double
    Public Property MaxFluidPD As Double
    Public Property FFOutside As Double
    Public Property FFInside As Double
    ''' <summary>-1 or 0 water, 1 ethylene glycol, 2 propylene glycol.</summary>
    Public Property FluidType As Integer
    Public Property PctGlycol As Integer
    Public Property GlycolJfzMultiplier As Double
    Public Property GlycolFFactMultiplier As Double
    Public Property LiquidConductivity As Double
    Public Property LiquidViscosity As Double
    Public Property LiquidDensity As Double
    Public Property LiquidSpecificHeat As Double
    Public Property LiquidFreezingPoint As Double
    Public Property UseOldARIMethod As Boolean
    Public Property ConnectionNumber As Integer

    Public ReadOnly Property OutGPM(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).GPM
        End Get
    End Property
    Public ReadOnly Property OutLFT(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).LFT
        End Get
    End Property
    Public ReadOnly Property OutFluidVelocity(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).Velocity
        End Get
    End Property
    Public ReadOnly Property OutTCollar(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).TCollar
        End Get
    End Property
    Public ReadOnly Property OutFluidVolume(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).FluidVolume
        End Get
    End Property
    Public ReadOnly Property OutSupplyConn(Optional ByVal i As Integer = 0) As String
        Get
            Return Results(i).SupplyConn
        End Get
    End Property
    Public ReadOnly Property OutReturnConn(Optional ByVal i As Integer = 0) As String
        Get
            Return Results(i).SupplyConn
        End Get
    End Property

    Protected Overrides Function Run() As Integer
        Dim coil As Result
        If GPM <= 0 And LFT <= EFT Then
            Errors.Add("Give a fluid flow, or a leaving fluid temperature above the entering one.")
            Return 1002
        End If
        If ExecutionMode = "S" Then
            coil = Search(AddressOf RateFlow, Function(r) MeetsAirTargets(r) And r.Velocity <= MaxFluidVelocity And r.PD <= MaxFluidPD)
        Else
            coil = RateFlow(Rows, FPI)
        End If
        Results = New List(Of Result) From {coil, coil}
        Return 0
    End Function

    ''' <summary>Rates rows × fpi at the given GPM, or at the GPM that leaves at LFT.</summary>
    Private Function RateFlow(ByVal rows As Integer, ByVal fpi As Integer) As Result
        If GPM > 0 Then Return Rate(rows, fpi, GPM)
        ' more flow leaves colder: bisect the flow on the leaving temperature
        Dim flow As Double = Bisect(Function(g) Rate(rows, fpi, g).LFT < LFT, 0.05, 2000)
        Return Rate(rows, fpi, flow)
    End Function

    Private Function Rate(ByVal rows As Integer, ByVal fpi As Integer, ByVal flow As Double) As Result
        Dim r As New Result With {.Rows = rows, .FPI = fpi, .GPM = flow}
        Dim glycol As Double = If(FluidType > 0, PctGlycol, 0)
        Dim specHeat As Double = 1 - If(FluidType = 1, 0.0035, 0.0025) * glycol
        Dim capacity As Double = flow * 500 * specHeat
        Dim boreArea As Double = Math.PI / 4 * (dblTubeID / 12) ^ 2
        Dim totalTubes As Integer = intTubesInRow * rows

        ' The circuiting with the most circuits whose velocity reaches 2 ft/s, within the maximum.
        For Each count As Integer In PassCircuits(rows)
            Dim velocity As Double = flow * 0.002228 / (count * boreArea)
            If MaxFluidVelocity > 0 And velocity > MaxFluidVelocity And r.Circuits > 0 Then Exit For
            r.Circuits = count
            r.Velocity = velocity
            If velocity >= 2 Then Exit For
        Next

        ' water film coefficient, lowered by glycol, referred to the external surface
        Dim insideCoefficient As Double = 150 * (1 + 0.011 * EFT) * r.Velocity ^ 0.8 / dblTubeID ^ 0.2 * (1 - 0.008 * glycol)
        Dim surfaceRatio As Double = (2 * fpi * Sr + Math.PI * TubeOD / 8.0 / Sf) / (Math.PI * dblTubeID / Sf)
        RateAir(r, 1, EFT, surfaceRatio * (1 / insideCoefficient + FFInside), capacity)

        r.LFT = EFT + r.Qt / capacity
        Dim tubesPerCircuit As Double = totalTubes / r.Circuits
        Dim reynolds As Double = r.Velocity * dblTubeID / 12 / 0.0000141 / (1 + 0.04 * glycol)
        ' feet of water: Blasius friction along the circuit and a velocity head at each bend
        r.PD = (0.3164 * reynolds ^ -0.25 * tubesPerCircuit * FinLength / dblTubeID + tubesPerCircuit - 1) * r.Velocity ^ 2 / 64.35
        r.FluidVolume = totalTubes * boreArea * FinLength / 12 * 7.48
        r.SupplyConn = ConnectionSize
        If r.SupplyConn = "" Then
            ' the smallest copper size (OD less 1/8 in bore) that keeps the fluid under 8 ft/s
            For Each size As String In {"1 1/8", "1 3/8", "1 5/8", "2 1/8", "2 5/8", "3 1/8", "4 1/8"}
                r.SupplyConn = size
                Dim outside As Double = Val(Split(size)(0)) + Val(Split(Split(size)(1), "/")(0)) / 8
                If flow * 0.002228 / (Math.PI / 4 * ((outside - 0.125) / 12) ^ 2) <= 8 Then Exit For
            Next
        End If
        Return r
    End Function

End Class
