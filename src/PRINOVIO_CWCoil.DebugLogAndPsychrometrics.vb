' Writes a timestamped debug log to a desktop file and supplies the moist-air property functions
' used in rating the coil. CreateDebugLog must open the stream before WriteToDebugLog records
' anything, and CloseDebugLog releases it and can open the file. SaturationPressure feeds HumRat,
' which feeds Volume, SpecHeat, Enthalpy and DewPoint. SetSCFM uses Volume at the entering air to
' scale each bank's flow to standard air, and GetSurfaceTemp iterates on saturated Enthalpy.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class PRINOVIO_CWCoil

    Public Sub WriteToDebugLog(ByVal debugText As String, Optional ByVal doAddExtraLine As Boolean = False)
        ' Writes are silently dropped when no log is open.
        If debugFileStream IsNot Nothing Then
            ' Each entry is prefixed with the local time to ten-thousandths of a second.
            Dim textBytes As Byte() = New Text.UTF8Encoding(True).GetBytes(DateTime.Now.ToString("[HH:mm:ss:ffff] ") & debugText & Environment.NewLine)
            debugFileStream.Write(textBytes, 0, textBytes.Length)
            If doAddExtraLine Then
                Dim lineBytes As Byte() = New Text.UTF8Encoding(True).GetBytes(Environment.NewLine)
                debugFileStream.Write(lineBytes, 0, lineBytes.Length)
            End If
        End If
    End Sub

    Public Sub CreateDebugLog()
        ' Any open log is closed first so its handle is not left open when the field is replaced.
        If debugFileStream IsNot Nothing Then
            debugFileStream.Close()
            debugFileStream = Nothing
        End If
        ' The UTC tick count keeps two logs created within the same second from sharing a name.
        Dim logFile As New IO.FileInfo(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "/PRINOVIO_CW Coil Engine Log - " & DateTime.Now.ToString("[yyyy-MM-dd HH-mm-ss]") & " - " & DateTime.UtcNow.Ticks.ToString() & ".txt")
        debugFileStream = logFile.Create()
    End Sub

    Public Sub CloseDebugLog(Optional ByVal doOpen As Boolean = False)
        If debugFileStream IsNot Nothing Then
            ' The path is read before Close, because the file is launched only after the stream is
            ' released.
            Dim logPath As String = debugFileStream.Name
            debugFileStream.Close()
            debugFileStream = Nothing
            If doOpen Then Process.Start(logPath)
        End If
    End Sub

    Private Sub SetSCFM()
        ' Per-bank flow, as in the DX coil.
        sngCFM = sngCFMProvided / intNumberOfBanks

        Dim sngVolume As Single = CSng(Volume(sngBP, sngEDB, sngEWB))
        ' 13.353531 ft³/lb is standard air, the same constant CalculateConstantStuff uses.
        If bolCalcSCFM Then
            ' For example, 1000 CFM per bank at 14.0 ft³/lb gives 1000 × 13.353531 / 14.0 ≈ 953.8
            ' SCFM.
            sngSCFM = sngCFM * (13.353531 / sngVolume)
        Else
            sngSCFM = sngCFM
        End If

        ' Each call clears sngWetPortion to 0.
        sngWetPortion = 0
    End Sub

    ''' <summary>
    ''' For example, dry air (WB 0) at 14.696 psia and 80 °F gives 1545.32 × 539.67 / (28.9645 ×
    ''' 14.696 × 144) ≈ 13.61 ft³/lb.
    ''' </summary>
    Private Function Volume(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single) As Double
        Dim dblHumRatio As Double

        ' A wet bulb of 0 is taken as dry air.
        If WB <> 0 Then dblHumRatio = HumRat(PSia, DB, WB, 0, 1)

        ' Ideal-gas volume in ft³/lb dry air; ×144 turns psia into lb/ft².
        Volume = 1545.32 * (DB + 459.67) * (1 + 1.6078 * dblHumRatio) / (28.9645 * PSia * 144)
    End Function

    Private Function SpecHeat(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single) As Double
        ' Humid specific heat in Btu/lb·°F.
        SpecHeat = 0.24 + HumRat(PSia, DB, WB, 0, 1) * 0.447
    End Function

    Private Function Enthalpy(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single) As Double
        ' Enthalpy in Btu/lb dry air from the wet-bulb humidity ratio, as HumRat type 1 gives it.
        Enthalpy = 0.24 * DB + HumRat(PSia, DB, WB, 0, 1) * (1061 + 0.444 * DB)
    End Function

    Private Function SaturationPressure(ByRef temp As Single) As Double
        Dim rank As Double = temp + 459.67

        ' Two curve fits share the AriMinFinSurfaceTemp threshold: C1–C7 below it, C8–C13 at or
        ' above it. HumRat subtracts the result from PSia, so both must be in the same units.
        If temp < AriMinFinSurfaceTemp Then
            SaturationPressure = Math.Exp(SaturationPressure_C1 / rank + SaturationPressure_C2 + _
             SaturationPressure_C3 * rank + SaturationPressure_C4 * (rank * rank) + _
             SaturationPressure_C5 * (rank * rank * rank) + SaturationPressure_C6 * rank ^ 4 + _
             SaturationPressure_C7 * Math.Log(rank))
        Else
            SaturationPressure = Math.Exp(SaturationPressure_C8 / rank + SaturationPressure_C9 + _
             SaturationPressure_C10 * rank + SaturationPressure_C11 * (rank * rank) + _
             SaturationPressure_C12 * (rank * rank * rank) + SaturationPressure_C13 * Math.Log(rank))
        End If
    End Function

    ''' <summary>
    ''' For FunType 1, RelHum is ignored.
    ''' </summary>
    Private Function HumRat(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single, ByVal RelHum As Double, ByVal FunType As Short) As Double
        Dim dblSatPressure As Double
        Dim dblHumRatio As Double

        ' Type 1 derives the humidity ratio from the wet bulb. Any other type uses RelHum as a 0–1
        ' fraction at the dry bulb.
        If FunType = 1 Then
            dblSatPressure = SaturationPressure(WB)
            dblHumRatio = 0.62198 * dblSatPressure / (PSia - dblSatPressure)
            ' The saturated humidity ratio at the wet bulb is corrected for the dry-bulb
            ' depression, DB − WB.
            HumRat = ((1093 - 0.556 * WB) * dblHumRatio - 0.24 * (DB - WB)) / (1093 + 0.444 * DB - WB)
        Else
            dblSatPressure = RelHum * SaturationPressure(DB)
            HumRat = 0.62198 * dblSatPressure / (PSia - dblSatPressure)
        End If
    End Function

    Private Function DewPoint(ByRef PSia As Single, ByRef DB As Single, ByRef WB As Single) As Double
        Dim dblHumRatio As Double = HumRat(PSia, DB, WB, 0, 1)
        Dim dblLogPressure As Double

        ' The floor keeps the Log argument positive when the air is dry or WB is 0.
        If dblHumRatio < 0.00001 Then dblHumRatio = 0.00001

        dblLogPressure = Math.Log(PSia * dblHumRatio / (0.62198 + dblHumRatio))

        ' The dry bulb picks between the two dew-point fits, using the same threshold as
        ' SaturationPressure.
        If DB >= AriMinFinSurfaceTemp Then
            DewPoint = 100.45 + 33.193 * dblLogPressure + 2.319 * dblLogPressure ^ 2 + _
             0.17074 * dblLogPressure ^ 3 + 1.2063 * Math.Exp(dblLogPressure * 0.1984)
        Else
            DewPoint = 90.12 + 26.142 * dblLogPressure + 0.8927 * dblLogPressure ^ 2
        End If
    End Function

    Private Function GetSurfaceTemp(ByRef dblCoilChar As Double, ByRef RefTemp As Single, ByRef H As Double) As Double
        Dim dblF0, dblF0_last As Double
        Dim F_1, F_0, T_0 As Single

        ' Secant iteration on residual = H - (T - RefTemp) / dblCoilChar - saturated enthalpy at
        ' T, starting 28 and 30 °F below the entering wet bulb, until it is below 0.01 Btu/lb.
        F_1 = sngEWB - 28
        F_0 = F_1 - 2
        ' The callers' coil characteristic of 1e9 makes the middle term vanish, so the result is
        ' the saturation temperature whose enthalpy equals H.
        dblF0_last = H - (F_1 - RefTemp) / dblCoilChar - Enthalpy(sngBP, F_1, F_1)
        Do
            dblF0 = H - (F_0 - RefTemp) / dblCoilChar - Enthalpy(sngBP, F_0, F_0)
            T_0 = F_0
            ' Secant step: the straight line through the last two points is extended to zero
            ' residual, and the older point is dropped.
            F_0 = CSng(F_0 - dblF0 * ((F_0 - F_1) / (dblF0 - dblF0_last)))
            F_1 = T_0
            dblF0_last = dblF0
        Loop Until Math.Abs(dblF0) < 0.01
        GetSurfaceTemp = F_0
    End Function

End Class
