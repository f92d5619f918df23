Option Strict Off
Option Explicit On

''' <summary>
''' STAND-IN for the outside coil simulation engine PRINOVIO_Coil.dll (clsFluid, clsEvap), which
''' cannot be had here. This base holds what both coil objects share: the inputs the coil classes
''' write, the results they read (no index or 0 is the whole coil, i is result i), and a plain
''' coil model: effectiveness on the coil's external surface, taking the larger of a dry
''' (sensible) and a wet (enthalpy) exchange, with the wet leaving air moved straight toward its
''' effective saturated surface. Every output follows from the inputs.
''' </summary>
Public MustInherit Class clsCoilBase

    Public Property DataFilePath As String
    Public Property ExecutionMode As String
    Public Property FPI As Integer
    Public Property Rows As Integer
    Public Property EDB As Single
    Public Property EWB As Single
    Public Property ALTD As Integer
    Public Property FlowType As Integer
    Public Property CFM As Single
    Public Property CFMT As String
    Public Property TubeOD As Integer
    Public Property FIN_TYPE As String
    Public Property FinHeight As Single
    Public Property FinLength As Single
    Public Property FinThickness As Double
    Public Property FinMatl As String
    Public Property TubeThickness As Double
    Public Property TubeMatl As String
    Public Property TubeSurface As String
    Public Property Conn_Tube As String
    Public Property SameEnd As Boolean
    Public Property TargetCapacity As Single
    Public Property TargetLDB As Single
    Public Property TargetLWB As Single
    Public Property ConnectionSize As String = ""

    Public ReadOnly Property FVOperating As Double
    Public ReadOnly Property FVStd As Double
    ''' <summary>Face and row tube spacing, in.</summary>
    Public ReadOnly Property Sf As Double
    Public ReadOnly Property Sr As Double
    Public ReadOnly Property IsAHRI410Certified As Boolean
    Public ReadOnly Property IsAHRICertified As Boolean

    ''' <summary>One rated coil, or one part of it.</summary>
    Protected Class Result
        Public Rows, FPI, Circuits As Integer
        Public Qt, Qs, SCFM, ACFM, LDB, LWB, APD, PD As Double
        Public GPM, LFT, Velocity, TCollar, FluidVolume, RefCharge, SuctionVelocity As Double
        Public SupplyConn As String = ""
    End Class

    Protected Results As New List(Of Result) From {New Result}
    Protected Errors As New List(Of String)

    ' air state and flow of the current rating: pressure psia, mass flow lb/h, enthalpy Btu/lb
    Protected dblPressure, dblAirMass, dblEnterEnth As Double
    ' bore diameter, in; tubes in one row of the face
    Protected dblTubeID As Double
    Protected intTubesInRow As Integer

    Public Function Execute() As Integer
        Results = New List(Of Result) From {New Result}
        Errors.Clear()
        Dim faceSpacing As Double = Choose(Math.Max(1, Math.Min(3, TubeOD - 2)), 1.0, 1.25, 1.5)
        _Sf = faceSpacing
        _Sr = Choose(Math.Max(1, Math.Min(3, TubeOD - 2)), 0.866, 1.083, 1.299)
        intTubesInRow = CInt(Int(FinHeight / faceSpacing))
        dblTubeID = (TubeOD / 8.0) - 2 * TubeThickness
        If TubeOD < 3 Or TubeOD > 5 Or intTubesInRow < 1 Or FinLength <= 0 Or CFM <= 0 Then
            Errors.Add("Coil geometry or air flow is not valid.")
            Return 1001
        End If

        ' standard atmosphere at the altitude; standard air is 0.075 lb/ft³
        dblPressure = 14.696 * (1 - 0.0000068754 * ALTD) ^ 5.2559
        Dim humidity As Double = HumidityRatio(EDB, EWB)
        Dim density As Double = dblPressure * 144 * 28.9645 / (1545.32 * (EDB + 459.67) * (1 + 1.6078 * humidity))
        Dim faceArea As Double = FinHeight * FinLength / 144
        Dim scfm As Double = If(CFMT = "A", CFM * density / 0.075, CFM)
        dblAirMass = scfm * 0.075 * 60
        dblEnterEnth = Enthalpy(EDB, humidity)
        _FVStd = scfm / faceArea
        _FVOperating = scfm * 0.075 / density / faceArea
        Results(0).SCFM = scfm
        Results(0).ACFM = scfm * 0.075 / density
        Return Run()
    End Function

    Protected MustOverride Function Run() As Integer

    ''' <summary>
    ''' Rates rows × fpi of this face, over the given fraction of it, against an inside medium at
    ''' insideTemp (°F) with an inside resistance insideRes (h·ft²·°F/Btu, per ft² of external
    ''' surface). A finite insideCapacity (Btu/h·°F) is a fluid in counterflow; 0 is a refrigerant
    ''' at constant temperature. Fills the air results of r, or with capacityOnly its Qt alone.
    ''' </summary>
    Protected Sub RateAir(ByVal r As Result, ByVal faceFraction As Double, ByVal insideTemp As Double, ByVal insideRes As Double, ByVal insideCapacity As Double, Optional ByVal capacityOnly As Boolean = False)
        Dim airMass As Double = dblAirMass * faceFraction
        Dim faceArea As Double = FinHeight * FinLength / 144 * faceFraction
        ' both faces of the fins plus the bare tube, per ft² of face per row
        Dim surface As Double = faceArea * r.Rows * (2 * r.FPI * _Sr + Math.PI * TubeOD / 8.0 / _Sf)
        ' air-side coefficient with an 80 % surface efficiency; bonded (louvered) fins gain 40 %
        Dim airRes As Double = 1 / (0.8 * 10 * (_FVStd / 500) ^ 0.6 * If(FIN_TYPE = "B", 1.4, 1.0))
        Dim slope As Double = (SatEnthalpy((EWB + insideTemp) / 2 + 1) - SatEnthalpy((EWB + insideTemp) / 2 - 1)) / 2

        Dim qDry As Double = Exchange(airMass * 0.243, insideCapacity, surface / (airRes + insideRes)) * (EDB - insideTemp)
        Dim qWet As Double = Exchange(airMass, insideCapacity / slope, surface / (0.243 * airRes + slope * insideRes)) * (dblEnterEnth - SatEnthalpy(insideTemp))
        Dim leavingEnth As Double

        r.Qt = Math.Max(qDry, qWet)
        If capacityOnly Then Return
        leavingEnth = dblEnterEnth - r.Qt / airMass
        If qDry >= qWet Then
            r.LDB = EDB - r.Qt / (0.243 * airMass)
        Else
            Dim bypass As Double = Math.Exp(-surface / (0.243 * airRes * airMass))
            Dim surfaceTemp As Double = SatTemperature((leavingEnth - bypass * dblEnterEnth) / (1 - bypass))
            r.LDB = surfaceTemp + bypass * (EDB - surfaceTemp)
        End If
        r.Qs = Math.Min(r.Qt, 0.243 * airMass * (EDB - r.LDB))
        r.LWB = WetBulb(r.LDB, (leavingEnth - 0.24 * r.LDB) / (1061 + 0.444 * r.LDB))
        r.SCFM = Results(0).SCFM * faceFraction
        r.ACFM = Results(0).ACFM * faceFraction
        ' in. of water: grows with rows, fins and the 1.7 power of face velocity; wet adds a third
        r.APD = 0.055 * r.Rows * (r.FPI / 10.0) ^ 0.8 * (_FVStd / 500) ^ 1.7 * If(qWet > qDry, 4 / 3, 1)
        r.TCollar = insideTemp + (r.LDB - insideTemp) * insideRes / (airRes + insideRes)
        _IsAHRI410Certified = r.Rows >= 3 And _FVStd >= 100 And _FVStd <= 800 And EDB >= 65 And EDB <= 100
        _IsAHRICertified = _IsAHRI410Certified
    End Sub

    ''' <summary>
    ''' Heat (Btu/h per unit of inlet difference) of an exchanger: counterflow effectiveness–NTU,
    ''' or 1 − e^−NTU against a constant temperature when otherCapacity is 0.
    ''' </summary>
    Private Shared Function Exchange(ByVal airCapacity As Double, ByVal otherCapacity As Double, ByVal ua As Double) As Double
        If otherCapacity <= 0 Then Return airCapacity * (1 - Math.Exp(-ua / airCapacity))
        Dim cMin As Double = Math.Min(airCapacity, otherCapacity)
        Dim ratio As Double = cMin / Math.Max(airCapacity, otherCapacity)
        Dim ntu As Double = ua / cMin
        If Math.Abs(1 - ratio) < 0.000001 Then Return cMin * ntu / (1 + ntu)
        Return cMin * (1 - Math.Exp(-ntu * (1 - ratio))) / (1 - ratio * Math.Exp(-ntu * (1 - ratio)))
    End Function

    ''' <summary>Circuit counts from the passes through the coil depth, rows ÷ 2 or rows × n tubes each.</summary>
    Protected Function PassCircuits(ByVal rows As Integer) As List(Of Integer)
        Dim counts As New List(Of Integer)
        Dim totalTubes As Integer = intTubesInRow * rows
        If rows Mod 2 = 0 Then counts.Add(totalTubes \ (rows \ 2))
        For passes As Integer = 1 To intTubesInRow
            counts.Add(totalTubes \ (rows * passes))
        Next
        Return counts
    End Function

    ' psychrometrics, °F and psia (Magnus saturation pressure over water)
    Private Function SaturationPressure(ByVal temperature As Double) As Double
        Return 0.0885877 * Math.Exp(17.625 * (temperature - 32) / 1.8 / ((temperature - 32) / 1.8 + 243.04))
    End Function

    Protected Function HumidityRatio(ByVal dryBulb As Double, ByVal wetBulb As Double) As Double
        Dim saturation As Double = 0.62198 * SaturationPressure(wetBulb) / (dblPressure - SaturationPressure(wetBulb))
        Return Math.Max(0, ((1093 - 0.556 * wetBulb) * saturation - 0.24 * (dryBulb - wetBulb)) / (1093 + 0.444 * dryBulb - wetBulb))
    End Function

    Private Shared Function Enthalpy(ByVal dryBulb As Double, ByVal humidity As Double) As Double
        Return 0.24 * dryBulb + humidity * (1061 + 0.444 * dryBulb)
    End Function

    Private Function SatEnthalpy(ByVal temperature As Double) As Double
        Return Enthalpy(temperature, HumidityRatio(temperature, temperature))
    End Function

    Private Function SatTemperature(ByVal enthalpy As Double) As Double
        Return Bisect(Function(t) SatEnthalpy(t) > enthalpy, -40, 200)
    End Function

    Private Function WetBulb(ByVal dryBulb As Double, ByVal humidity As Double) As Double
        Return Bisect(Function(t) HumidityRatio(dryBulb, t) > humidity, -40, dryBulb)
    End Function

    ''' <summary>The point in low…high where isAbove turns true.</summary>
    Protected Shared Function Bisect(ByVal isAbove As Func(Of Double, Boolean), ByVal low As Double, ByVal high As Double) As Double
        For pass As Integer = 1 To 50
            If isAbove((low + high) / 2) Then high = (low + high) / 2 Else low = (low + high) / 2
        Next
        Return (low + high) / 2
    End Function

    ''' <summary>The smallest coil (rows, then FPI) in the search range that passes meetsTarget.</summary>
    Protected Function Search(ByVal rate As Func(Of Integer, Integer, Result), ByVal meetsTarget As Func(Of Result, Boolean)) As Result
        Dim minFPI As Integer = If(TubeOD = 5, 6, 8)
        For r As Integer = If(Rows > 0, Rows, 1) To If(Rows > 0, Rows, 10)
            For f As Integer = If(FPI > 0, FPI, minFPI) To If(FPI > 0, FPI, 14)
                Dim candidate As Result = rate(r, f)
                If candidate IsNot Nothing AndAlso meetsTarget(candidate) Then Return candidate
            Next
        Next
        Return New Result
    End Function

    Protected Function MeetsAirTargets(ByVal r As Result) As Boolean
        Return (TargetCapacity <= 0 Or r.Qt >= TargetCapacity) And (TargetLDB <= 0 Or r.LDB <= TargetLDB) And (TargetLWB <= 0 Or r.LWB <= TargetLWB)
    End Function

    ''' <summary>The inputs, one "Name = value" a line, for the caller's log.</summary>
    Public ReadOnly Property Parameters As String
        Get
            Dim text As New Text.StringBuilder
            For Each item In Me.GetType().GetProperties()
                If item.CanWrite AndAlso item.GetIndexParameters().Length = 0 Then text.AppendLine(item.Name & " = " & CStr(item.GetValue(Me)))
            Next
            Return text.ToString()
        End Get
    End Property

    Public Overridable ReadOnly Property OutCount As Integer
        Get
            Return Results.Count - 1
        End Get
    End Property

    Public ReadOnly Property OutErrors_Count As Integer
        Get
            Return Errors.Count
        End Get
    End Property

    Public ReadOnly Property OutErrors(ByVal i As Integer) As String
        Get
            Return Errors(i - 1)
        End Get
    End Property

    Public ReadOnly Property OutRows(Optional ByVal i As Integer = 0) As Integer
        Get
            Return Results(i).Rows
        End Get
    End Property
    Public ReadOnly Property OutFPI(Optional ByVal i As Integer = 0) As Integer
        Get
            Return Results(i).FPI
        End Get
    End Property
    Public ReadOnly Property OutNCirc(Optional ByVal i As Integer = 0) As Integer
        Get
            Return Results(i).Circuits
        End Get
    End Property
    Public ReadOnly Property OutQcoil(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).Qt
        End Get
    End Property
    Public ReadOnly Property OutQSCoil(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).Qs
        End Get
    End Property
    Public ReadOnly Property OutSCFM(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).SCFM
        End Get
    End Property
    Public ReadOnly Property OutACFM(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).ACFM
        End Get
    End Property
    Public ReadOnly Property OutLDB(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).LDB
        End Get
    End Property
    Public ReadOnly Property OutLWB(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).LWB
        End Get
    End Property
    Public ReadOnly Property OutAPD(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).APD
        End Get
    End Property
    Public ReadOnly Property OutDelPrCoil(Optional ByVal i As Integer = 0) As Double
        Get
            Return Results(i).PD
        End Get
    End Property

End Class
