Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Math
Imports System.IO
Imports System.Collections.Generic

Partial Public Class PRINOVIO_DXCoilBuzz


#Region "Methods"

#Region "Private Methods"

    ''' <summary>
    ''' Sets PRINOVIO properties based on the program's unit configuration
    ''' </summary>
    ''' <param name="coilPRINOVIO"></param>
    ''' <remarks>The intention for this is to reduce the writing of redundant code</remarks>
    Public Sub SetupPRINOVIO(ByRef coilPRINOVIO As Object, ByVal isRatingMode As Boolean, Optional ByVal prinovioDataPath As String = "", Optional ByVal isDataPathRelative As Boolean = False, Optional ByVal doExcludeRefprop As Boolean = False)

        ' Use the application folder if no file path was specified, or under it for a relative one
        If Not String.IsNullOrEmpty(prinovioDataPath) AndAlso Not isDataPathRelative Then
            ' coilPRINOVIO is late-bound under Option Strict Off, so a misspelled property here fails
            ' only at run time.
            coilPRINOVIO.DataFilePath = prinovioDataPath
        Else
            ' An empty path gives the application base directory itself.
            coilPRINOVIO.DataFilePath = AppDomain.CurrentDomain.BaseDirectory & prinovioDataPath
        End If
        WriteToDebugLog("DataFilePath = " & coilPRINOVIO.DataFilePath, False)

        WriteToDebugLog("Quantity = " & intNumberOfBanks, False)

        coilPRINOVIO.FPI = FPI
        WriteToDebugLog("FPI = " & coilPRINOVIO.FPI, False)

        coilPRINOVIO.EDB = sngEDB
        WriteToDebugLog("EDB = " & coilPRINOVIO.EDB, False)

        coilPRINOVIO.EWB = sngEWB
        WriteToDebugLog("EWB = " & coilPRINOVIO.EWB, False)

        coilPRINOVIO.ALTD = intElevation
        WriteToDebugLog("ALTD = " & coilPRINOVIO.ALTD, False)

        coilPRINOVIO.FlowType = 1
        WriteToDebugLog("FlowType = " & coilPRINOVIO.FlowType, False)

        WriteToDebugLog("Input CFM = " & sngCFMProvided, False)

        ' Airflow is split evenly across the banks, so 12000 CFM over 2 banks gives 6000 per bank.
        ' The division is floating point, so zero banks yields infinity rather than an exception.
        coilPRINOVIO.CFM = CType(sngCFMProvided / intNumberOfBanks, Single)
        WriteToDebugLog("Adjusted CFM = " & coilPRINOVIO.CFM, False)

        If isRatingMode = True Then
            ' A calculation count of 2 always selects circuit-split mode, whatever the circuiting
            ' type. Any other combination except the three-way intertwine split uses plain rating
            ' mode.
            If intDXCalcCount = 2 Then
                coilPRINOVIO.ExecutionMode = "C"
                CalcCircuitSplit()
                coilPRINOVIO.CircuitSplit(1) = strDXCircuitSplit(1)
                coilPRINOVIO.CircuitSplit(2) = strDXCircuitSplit(2)
                coilPRINOVIO.CircuitSplit(3) = strDXCircuitSplit(3)
                coilPRINOVIO.CircuitSplit(4) = strDXCircuitSplit(4)
                WriteToDebugLog("coilPRINOVIO.CircuitSplit(1) =  " & coilPRINOVIO.CircuitSplit(1), False)
                WriteToDebugLog("coilPRINOVIO.CircuitSplit(2) =  " & coilPRINOVIO.CircuitSplit(2), False)
                WriteToDebugLog("coilPRINOVIO.CircuitSplit(3) =  " & coilPRINOVIO.CircuitSplit(3), False)
                WriteToDebugLog("coilPRINOVIO.CircuitSplit(4) =  " & coilPRINOVIO.CircuitSplit(4), False)

            ElseIf Trim(UCase(strCircuitingType)) = "INTERTWINE SPLIT (33/33/33)" AndAlso intDXCalcCount = 3 Then
                coilPRINOVIO.ExecutionMode = "C"
                CalcCircuitSplit()
                coilPRINOVIO.CircuitSplit(1) = strDXCircuitSplit(1)
                coilPRINOVIO.CircuitSplit(2) = strDXCircuitSplit(2)
                coilPRINOVIO.CircuitSplit(3) = strDXCircuitSplit(3)
                coilPRINOVIO.CircuitSplit(4) = strDXCircuitSplit(4)
                ' The connection size is changed only for the three-way split and only above
                ' 1.625. Every other path leaves ConnectionSize as it was.
                If SuctionConn > 1.625 Then coilPRINOVIO.ConnectionSize = "1 1/8"
                WriteToDebugLog("coilPRINOVIO.CircuitSplit(1) =  " & coilPRINOVIO.CircuitSplit(1), False)
                WriteToDebugLog("coilPRINOVIO.CircuitSplit(2) =  " & coilPRINOVIO.CircuitSplit(2), False)
                WriteToDebugLog("coilPRINOVIO.CircuitSplit(3) =  " & coilPRINOVIO.CircuitSplit(3), False)
                WriteToDebugLog("coilPRINOVIO.CircuitSplit(4) =  " & coilPRINOVIO.CircuitSplit(4), False)
            Else
                coilPRINOVIO.ExecutionMode = "R"
            End If
            WriteToDebugLog("ExecutionMode = " & coilPRINOVIO.ExecutionMode, False)

            coilPRINOVIO.Rows = NumRows
            WriteToDebugLog("Rows = " & coilPRINOVIO.Rows, False)

            ' This overrides the FlowType of 1 set earlier, so it must stay after that line. Only
            ' rating and circuit-split modes with one or two rows get 0. Sizing mode keeps 1.
            If NumRows > 0 AndAlso NumRows < 3 Then
                coilPRINOVIO.FlowType = 0
            End If

        Else
            ' Sizing mode sets the targets below instead of Rows and the circuit split.
            coilPRINOVIO.ExecutionMode = "S"
            WriteToDebugLog("ExecutionMode = " & coilPRINOVIO.ExecutionMode, False)

            coilPRINOVIO.TargetCapacity = sngDesiredQt
            WriteToDebugLog("TargetCapacity = " & coilPRINOVIO.TargetCapacity, False)

            coilPRINOVIO.TargetLDB = sngDesiredLDB
            WriteToDebugLog("TargetLDB = " & coilPRINOVIO.TargetLDB, False)

            'Only calculate a min LWB if we can perform the proper psychro calculations
            If cHDPsyTechDLL IsNot Nothing Then
                ' sngMinLWB is refreshed only when the psychrometric library is loaded. Otherwise
                ' the comparison below uses whatever value it already held.
                sngMinLWB = cHDPsyTechDLL.HDWetBulb(sngDesiredLDB, intElevation, humidityRatio)
            End If

            ' A desired leaving wet bulb at or below the minimum (compared after rounding to one
            ' decimal) is replaced by the leaving dry bulb. For example, a minimum of 51.26
            ' formats to "51.3", so a request of 51.3 targets the LDB. A negative request skips
            ' this and is passed through as is.
            If sngDesiredLWB >= 0 AndAlso sngDesiredLWB <= Val(String.Format("{0:#.0}", sngMinLWB)) Then
                coilPRINOVIO.TargetLWB = sngDesiredLDB
            Else
                coilPRINOVIO.TargetLWB = sngDesiredLWB
            End If
            WriteToDebugLog("TargetLWB = " & coilPRINOVIO.TargetLWB, False)
        End If

        'Note:
        '     RefFileName  = The data file containing the required refrigerant property and critical point data.
        '                    Applicable files for PRINOVIO Versions 1-4 (up to 03/2005):
        '                    All versions (*.FLD) Data Files for Pure Fluids:
        '                         HCFC22,  HFC507A,  R134A,  R404A, R410A, R507
        '                    Also R12, R22, R407C
        '                    PRINOVIO Version 4 (up to 03/2005) includes all *.FLD files, NOT up to date
        '                    PRINOVIO Version 5 (03/2015) includes: Pure Fluids:
        '                         Mixtures: R123, R134A, R1234YF, R1234ZE, R1233zd(E), R1150,
        '                                   HFC404A68.MIX R404A = 44% R125 + 4% R134A + 52% R143a
        '                                   HFC410A50.MIX R410A = 50% R032 and 50% R125
        '                                   R407C23.MIX   R407C = 23% R125 + 25% R134A + 52% R032
        '                                   R507A50.MIX   R507A = 50% R125 + 50% R143a
        '                                   R508A39.MIX   R508B = 39% R023 + 61% R116
        '        2015 Version 5; even though the documentation has not been updated with the most recent
        '                        refrigerants, and the support list is limited, POSSIBLY, the code
        '                        supports additional refrigerants based on an included program
        '                        called "mixprop.exe".  This program appears to be a GUI front end
        '                        that utilizes the REFPROP 4 Database Library code, to read .MIX
        '                        mixture files based on individual component .FLD component files.
        '                        When an unsupported refrigerant is attempted to be used, the
        '                        program prompts for the mixprop.exe program to be run, which
        '                        reads the .MIX files.  If any errors were received they were not
        '                        clearly identified or captured by PRINOVIO.
        '                        There is also a worksheet input file called "mixture.txt".
        '                        This file can also be created in a text editor or Excel,
        '                        then saved as a .txt file, rather than from the mixprop.exe
        '                        program.  From the mixprop.exe program, a list of refrigerant
        '                        components is maintained, so any additional refrigerants needed
        '                        to be added to that list, can be used to create and load the
        '                        new refrigerants from a combination of other refrigerants.
        '                        All other .FLD and other files identified as properties of 3-4 refrigerants
        '                        may be merely thermophysical properties and not the data required
        '                        by PRINOVIO as it has not been explicitly defined as a .MIX file.
        Select Case strRefrigType
            ' Option Compare Text makes these cases case-insensitive. An unlisted refrigerant
            ' leaves RefFileName unchanged.
            Case "R-22"
                coilPRINOVIO.RefFileName = "R22.FLD"
            Case "R-134A"
                coilPRINOVIO.RefFileName = "R134A.FLD"
            Case "R-407C"
                coilPRINOVIO.RefFileName = "R407C.MIX"
            Case "R-410A"
                coilPRINOVIO.RefFileName = "R410A.MIX"
            Case "R-32"
                coilPRINOVIO.RefFileName = "R32.FLD"
            Case "R-454B"
                coilPRINOVIO.RefFileName = "R454B.MIX"
            Case "R-513A"
                coilPRINOVIO.RefFileName = "R513A.MIX"
            Case "R-1234yf"
                coilPRINOVIO.RefFileName = "R1234YF.FLD"
            Case "R-1234ze"
                coilPRINOVIO.RefFileName = "R1234ZEE.FLD"
        End Select
        WriteToDebugLog("RefFileName = " & coilPRINOVIO.RefFileName, False)

        ' True sends "A" and False sends "S".
        If bolCalcSCFM = True Then
            coilPRINOVIO.CFMT = "A"
        Else
            coilPRINOVIO.CFMT = "S"
        End If
        WriteToDebugLog("CFMT = " & coilPRINOVIO.CFMT, False)

        ' A tube diameter other than 5/8 or 1/2 leaves both TubeOD and FIN_TYPE unchanged.
        Select Case strTubeDia
            Case "5/8"
                coilPRINOVIO.TubeOD = 5
                coilPRINOVIO.FIN_TYPE = "W"
            Case "1/2"
                coilPRINOVIO.TubeOD = 4
                coilPRINOVIO.FIN_TYPE = "S"
        End Select
        WriteToDebugLog("TubeOD = " & coilPRINOVIO.TubeOD, False)
        WriteToDebugLog("FIN_TYPE = " & coilPRINOVIO.FIN_TYPE, False)

        Select Case strTubeSurface
            ' Both spellings are accepted and mapped to the rifled surface.
            Case "RIFFLED"
                coilPRINOVIO.TubeSurface = "R"
                coilPRINOVIO.RifledTube = True
            Case "RIFLED"
                coilPRINOVIO.TubeSurface = "R"
                coilPRINOVIO.RifledTube = True
            Case Else
                coilPRINOVIO.TubeSurface = "S"
        End Select
        WriteToDebugLog("TubeSurface = " & coilPRINOVIO.TubeSurface, False)
        WriteToDebugLog("RifledTube = " & coilPRINOVIO.RifledTube, False)

        coilPRINOVIO.FinHeight = sngFinHeight
        WriteToDebugLog("FinHeight = " & coilPRINOVIO.FinHeight, False)

        coilPRINOVIO.FinLength = sngFinLength
        WriteToDebugLog("FinLength = " & coilPRINOVIO.FinLength, False)

        coilPRINOVIO.Conn_Tube = "L"
        WriteToDebugLog("Conn_Tube = " & coilPRINOVIO.Conn_Tube, False)

        ' String.Contains is an ordinal, case-sensitive match that Option Compare Text does not
        ' affect. Only an upper-case "SAME" sets SameEnd.
        If strHand.Contains("SAME") Then
            coilPRINOVIO.SameEnd = True
        Else
            coilPRINOVIO.SameEnd = False
        End If
        WriteToDebugLog("SameEnd = " & coilPRINOVIO.SameEnd, False)

        ' The value is rounded to five decimals, so any extra precision from the Single-to-Double
        ' conversion is removed.
        coilPRINOVIO.TubeThickness = Round(sngTubeWallThickness, 5)
        WriteToDebugLog("TubeThickness = " & coilPRINOVIO.TubeThickness, False)

        coilPRINOVIO.TubeMatl = "CU"
        WriteToDebugLog("TubeMatl = " & coilPRINOVIO.TubeMatl, False)

        'Fin thickness is supposed to be 0.0060, 0.0080, and 0.0100 
        'based on .UNS file designations of: 22 fins per inch = 0.0060, 
        '                                    25 fins per inch = 0.0080, and
        '                                    30 fins per inch = 0.0100. 
        Select Case sngFinThickness.ToString("0.0000")
            Case "0.0060"
                coilPRINOVIO.FinThickness = 0.0057
            Case "0.0080"
                coilPRINOVIO.FinThickness = 0.0077
            Case Else
                coilPRINOVIO.FinThickness = 0.0097
        End Select
        WriteToDebugLog("FinThickness = " & coilPRINOVIO.FinThickness, False)

        coilPRINOVIO.FinMatl = strFinMaterial
        WriteToDebugLog("FinMatl = " & coilPRINOVIO.FinMatl, False)

        coilPRINOVIO.SUPHT = intSuperHeat
        WriteToDebugLog("SuperHeat = " & coilPRINOVIO.SUPHT, False)

        coilPRINOVIO.Trss = sngSatSuctionTemp
        WriteToDebugLog("SuctionTemp = " & coilPRINOVIO.Trss, False)

        coilPRINOVIO.Trliq = sngLiquidTemp
        WriteToDebugLog("LiquidTemp = " & coilPRINOVIO.Trliq, False)

        WriteToDebugLog("SetupPRINOVIO() - Finished setting PRINOVIO properties.", False)

    End Sub

#End Region 'Private Methods

#End Region 'Methods

End Class
