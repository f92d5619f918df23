Option Strict Off
Option Explicit On

''' <summary>
''' STAND-IN for PRINOVIO_Coil.clsEvap, the outside engine's DX evaporator (see clsCoilBase). The
''' refrigerant evaporates at the mean of the suction temperature and the saturation temperature
''' its pressure drop adds at the inlet; its flow is the capacity over the enthalpy rise from the
''' liquid line to the superheated suction, both from the Nist7 stand-in. Mode "R" rates Circuits
''' (or one circuit per tube in a row), mode "C" rates each CircuitSplit ("I07" is 7 circuits) as
''' result 1 … OutCount − 1, mode "S" finds the smallest rows and FPI meeting the targets.
''' </summary>
Public Class clsEvap
    Inherits clsCoilBase

    Public Property RefFileName As String
    Public Property RifledTube As Boolean
    Public Property SUPHT As Integer
    Public Property Trss As Single
    Public Property Trliq As Single
    Public Property Circuits As Integer

    Private strCircuitSplit(4) As String
    ' refrigerant: enthalpy rise Btu/lb, suction vapour and liquid density lb/ft³, dP/dT psi/°F
    Private dblEnthalpyRise, dblVapourDensity, dblLiquidDensity, dblPressureSlope As Double

    Public Property CircuitSplit(ByVal i As Integer) As String
        Get
            Return strCircuitSplit(i)
        End Get
        Set(ByVal value As String)
            strCircuitSplit(i) = value
        End Set
    End Property

    Public Overrides ReadOnly Property OutCount As Integer
        Get
            Return Results.Count
        End Get
    End Property

    Public ReadOnly Property NumberTubes As Integer
        Get
            Return intTubesInRow * Rows
        End Get
    End Property

    ''' <summary>Circuit counts the tube sheet takes: from 2 up to two circuits per tube in a row.</summary>
    Public Function ValidCircuits() As List(Of Integer)
        Dim counts As New List(Of Integer)
        For count As Integer = 2 To 2 * intTubesInRow
            counts.Add(count)
        Next
        Return counts
    End Function

    Public Function ValidCircuits_Count() As Integer
        Return ValidCircuits().Count
    End Function

    ''' <summary>The engine's own range limits; the stand-in keeps none.</summary>
    Public Sub ClearLimits()
    End Sub

    Public ReadOnly Property DelPrCoil As Double
        Get
            Return Results(0).PD
        End Get
    End Property
    Public ReadOnly Property OutConnSize As String
        Get
            Return Results(0).SupplyConn
        End Get
    End Property
    Public ReadOnly Property OutSuctLineVelocity As Double
        Get
            Return Results(0).SuctionVelocity
        End Get
    End Property
    Public ReadOnly Property OutCoilRefCharge(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).RefCharge
        End Get
    End Property

    Protected Overrides Function Run() As Integer
        Dim properties As New Nist7
        Dim fluid As String = RefFileName
        Try
            ' The property library names R-22 and R-134a without the .FLD ending.
            If fluid = "R22.FLD" Or fluid = "R134A.FLD" Then fluid = IO.Path.GetFileNameWithoutExtension(fluid)
            Dim suctionPressure As Double = properties.Pressure(fluid, "T", "E", Trss, 1)
            dblEnthalpyRise = properties.Enthalpy(fluid, "TP", "E", Trss + SUPHT, suctionPressure) - properties.Enthalpy(fluid, "TQ", "E", Trliq, 0)
            dblVapourDensity = properties.Density(fluid, "PQ", "E", suctionPressure, 1)
            dblLiquidDensity = properties.Density(fluid, "PQ", "E", suctionPressure, 0)
            dblPressureSlope = (properties.Pressure(fluid, "T", "E", Trss + 1, 1) - properties.Pressure(fluid, "T", "E", Trss - 1, 1)) / 2
        Catch ex As ArgumentException
            Errors.Add(ex.Message)
            Return 1003
        End Try

        Select Case ExecutionMode
            Case "S"
                Results(0) = Search(AddressOf RateBest, AddressOf MeetsAirTargets)
            Case "C"
                Dim total As Integer = 0
                For i As Integer = 1 To 4
                    total += CInt(Val(Mid(strCircuitSplit(i) & "", 2)))
                Next
                For i As Integer = 1 To 4
                    Dim count As Integer = CInt(Val(Mid(strCircuitSplit(i) & "", 2)))
                    If count > 0 Then Results.Add(Rate(Rows, FPI, count, count / total))
                Next
                ' the whole coil sums the splits
                Dim whole As New Result
                For Each part As Result In Results.GetRange(1, Results.Count - 1)
                    whole = Sum(whole, part)
                Next
                Results(0) = whole
            Case Else
                Results(0) = Rate(Rows, FPI, If(Circuits > 0, Circuits, intTubesInRow), 1)
        End Select
        Return 0
    End Function

    Private Function Sum(ByVal whole As Result, ByVal part As Result) As Result
        Return New Result With {.Rows = part.Rows, .FPI = part.FPI, .Circuits = whole.Circuits + part.Circuits,
            .Qt = whole.Qt + part.Qt, .Qs = whole.Qs + part.Qs, .SCFM = whole.SCFM + part.SCFM, .ACFM = whole.ACFM + part.ACFM,
            .LDB = (whole.LDB * whole.Circuits + part.LDB * part.Circuits) / (whole.Circuits + part.Circuits),
            .LWB = (whole.LWB * whole.Circuits + part.LWB * part.Circuits) / (whole.Circuits + part.Circuits),
            .APD = part.APD, .PD = Math.Max(whole.PD, part.PD), .RefCharge = whole.RefCharge + part.RefCharge,
            .SuctionVelocity = part.SuctionVelocity, .SupplyConn = part.SupplyConn}
    End Function

    ''' <summary>rows × fpi at the valid circuit count that gives the most capacity.</summary>
    Private Function RateBest(ByVal rows As Integer, ByVal fpi As Integer) As Result
        Dim best As Result = Nothing
        For Each count As Integer In ValidCircuits()
            Dim candidate As Result = Rate(rows, fpi, count, 1)
            If best Is Nothing OrElse candidate.Qt > best.Qt Then best = candidate
        Next
        Return best
    End Function

    ''' <summary>Rates rows × fpi with the given circuits over a fraction of the face.</summary>
    Private Function Rate(ByVal rows As Integer, ByVal fpi As Integer, ByVal circuits As Integer, ByVal faceFraction As Double) As Result
        Dim r As New Result With {.Rows = rows, .FPI = fpi, .Circuits = circuits}
        Dim boreArea As Double = Math.PI / 4 * (dblTubeID / 12) ^ 2
        Dim circuitLength As Double = intTubesInRow * rows * faceFraction / circuits * FinLength / 12
        Dim surfaceRatio As Double = (2 * fpi * Sr + Math.PI * TubeOD / 8.0 / Sf) / (Math.PI * dblTubeID / Sf)
        ' The flow of a capacity sets the film coefficient and the pressure drop, which set the
        ' capacity the air gives; bisect for the capacity that gives itself, then rate it whole.
        Dim rateAt = Function(capacity As Double, capacityOnly As Boolean) As Double
                         Dim massFlux As Double = capacity / dblEnthalpyRise / circuits / boreArea
                         ' evaporating film Btu/(h·ft²·°F), rifled tubes 50 % more
                         Dim insideCoefficient As Double = 350 * (massFlux / 150000) ^ 0.8 * If(RifledTube, 1.5, 1)
                         ' twelve times the all-vapour Blasius drop, a typical two-phase multiplier; psi
                         Dim reynolds As Double = massFlux * dblTubeID / 12 / 0.029
                         r.PD = 12 * 0.3164 * reynolds ^ -0.25 * circuitLength / (dblTubeID / 12) * (massFlux / 3600) ^ 2 / (2 * dblVapourDensity) / 32.174 / 144
                         RateAir(r, faceFraction, Trss + r.PD / dblPressureSlope / 2, surfaceRatio / insideCoefficient, 0, capacityOnly)
                         Return r.Qt
                     End Function
        rateAt(Bisect(Function(capacity) rateAt(capacity, True) < capacity, 1, dblAirMass * faceFraction * dblEnterEnth), False)

        Dim refrigerantFlow As Double = r.Qt / dblEnthalpyRise
        ' three quarters of the inside volume vapour, the rest liquid
        r.RefCharge = intTubesInRow * rows * faceFraction * boreArea * FinLength / 12 * (0.75 * dblVapourDensity + 0.25 * dblLiquidDensity)
        ' the smallest suction line (OD less 1/16 in bore) that keeps the vapour under 1500 fpm
        For Each size As String In {"7/8", "1 1/8", "1 3/8", "1 5/8", "2 1/8", "2 5/8", "3 1/8"}
            r.SupplyConn = size
            Dim parts() As String = Split(size)
            Dim outside As Double = If(parts.Length = 2, Val(parts(0)), 0) + Val(Split(parts(parts.Length - 1), "/")(0)) / 8
            r.SuctionVelocity = refrigerantFlow / dblVapourDensity / 60 / (Math.PI / 4 * ((outside - 0.0625) / 12) ^ 2)
            If r.SuctionVelocity <= 1500 Then Exit For
        Next
        Return r
    End Function

End Class
