' Works out how a DX coil's refrigerant circuits are divided among distributor feeds, grades the
' selection against AHRI rating limits, and returns results to callers. DXCircuitSplits picks a
' layout from sngConnectSize and computes each feed's circuit count, load, percentage and charge.
' For each feed it calls CalcSuctionConn and DXMaxDistribFeedCheck, then StoreCircuitData fills a
' row of sngCircuitTable; the check can raise sngConnectSize or set strCircuitSplitError, which
' the caller reads straight after. ValidARIRange resets intErrorNum and strARIError, lets each
' Check routine append a tag, then maps the outcome to an AhriCertificationLevel that GetARICert
' returns. The air-side getters rerun SetSCFM and GetCapacity first when bolChangedFlag is set,
' and Option Compare Text makes = comparisons of strings case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class PRINOVIO_DXCoilBuzz
#Region "DX COILS"
    ''' <summary>
    ''' Picks the layout from sngConnectSize: 1 is one feed, 2 is two feeds, 3 is four even feeds, 4
    ''' is four feeds sized by sngDXCircuitPercent and 5 is three even feeds. The branches are
    ''' tested in ascending order and re-test the size, so when DXMaxDistribFeedCheck raises the
    ''' size the same call falls through into the next larger layout. An error in
    ''' strCircuitSplitError stops the routine with the table only partly filled.
    ''' </summary>
    Public Sub DXCircuitSplits()

        Dim intFace As Short
        Dim intIndexer As Short
        Dim intActualCir As Short

        ' DX CIRCUIT SPLITS (CREATES THE intGoodCircuits INFO)


        For intFace = 1 To 4

            ' Zeroes the count, suction and load columns of all four rows, so rows that a smaller
            ' layout does not use read as empty.
            sngCircuitTable(intFace, 1) = 0
            sngCircuitTable(intFace, 2) = 0
            sngCircuitTable(intFace, 3) = 0

        Next intFace

        Dim intCir As Short
        intCir = intNumberOfCircuits
        Dim intCircuits() As Single

        If sngCalcTotalQt > 0 Then
            ' Per-circuit load in tons (12,000 Btu/h per ton) for one bank, from total capacity,
            ' or from sensible capacity when total is not positive. Example: 240,000 total, 2
            ' banks and 10 circuits give 240000/2/10/12000 = 1 ton per circuit.
            sngCIRLoad = sngCalcTotalQt / intNumberOfBanks / intCir / 12000
        Else
            sngCIRLoad = sngCalcTotalQs / intNumberOfBanks / intCir / 12000
        End If

        ' Charge per circuit per bank; each feed's charge below is its circuit count times this.
        sngCoilRefCharge = sngTotalCoilRefCharge / intNumberOfBanks / intCir

        ' Three or fewer circuits always use a single feed, whatever size was requested.
        If intCir <= 3 Then
            sngConnectSize = 1
            strCircuitingType = "No Circuit Splits"
        End If

        ' A four-way even split with seven or fewer circuits drops to two feeds; counts of three
        ' or fewer are already size 1 here and never match.
        If intCir <= 7 And sngConnectSize = 3 Then
            sngConnectSize = 2
            strCircuitingType = "Intertwine Split (50/50)"
        End If

        Dim intGCir As Short

        If sngConnectSize = 1 Then
            For intFace = 1 To 4
                sngDXCircuitPercent(intFace) = 0
                sngDXRefCharge(intFace) = 0
            Next intFace

            ' The single feed carries every circuit, so the check sees the full count; above the
            ' limit it raises sngConnectSize to 2, the test below fails and control reaches the
            ' two-feed branch.
            intActualCir = intCir
            DXMaxDistribFeedCheck(intActualCir)
            sngTotalCIRLoad = intCir * sngCIRLoad
            CalcSuctionConn()
        End If


        ' Row 1 is stored only if the layout is still a single feed after the check; split 1 gets
        ' 100 percent and the whole charge.
        If Trim(UCase(strCircuitingType)) = "NO CIRCUIT SPLITS" And sngConnectSize = 1 Then
            intGCir = 1
            Call StoreCircuitData(intGCir, intActualCir, sngSuctionConn, sngTotalCIRLoad)
            sngDXCircuitPercent(1) = 100
            sngDXRefCharge(1) = intCir * sngCoilRefCharge
            Exit Sub
        End If

        ' DX CIRCUIT SPLITS (CREATES THE intGoodCircuits INFO)

        ' TWO PHYSICAL CIRCUITS
        If sngConnectSize = 2 Then
            ' DEFAULT PERCENTAGES AND CHARGE TO ZERO
            For intFace = 1 To 4
                sngDXCircuitPercent(intFace) = 0
                sngDXRefCharge(intFace) = 0
            Next intFace

            ' Assigning the Double from / to a Short rounds half to even, so 9 circuits give 4 and
            ' 11 give 6; the next line bumps 4 to 5, so feed 1 always holds the larger half.
            intActualCir = intCir / 2

            ' FIRST PHYSICAL CIRCUIT CARRIES ROUND UP AMOUNT
            If intActualCir < (intCir - intActualCir) Then intActualCir = intActualCir + 1

            sngTotalCIRLoad = intActualCir * sngCIRLoad

            ' Whole-number percent for feed 1: 5 of 9 is 55.56, stored as 56, leaving 44 for feed
            ' 2.
            sngDXCircuitPercent(1) = CShort((intActualCir / intCir) * 100)
            sngDXRefCharge(1) = intActualCir * sngCoilRefCharge

            CalcSuctionConn()
            DXMaxDistribFeedCheck(intActualCir)

            ' The check clears and then may set strCircuitSplitError, so it is read right after
            ' each call. If the half still exceeds the limit, the size becomes 3 with no error,
            ' the inner test fails and control moves on to the four-feed branch.
            If strCircuitSplitError <> "" Then Exit Sub

            ' TWO PHYSICAL CIRCUITS
            If sngConnectSize = 2 Then
                ' Feed 1 goes in row 1; feed 2 then takes the remaining circuits.
                intGCir = 1
                Call StoreCircuitData(intGCir, intActualCir, sngSuctionConn, sngTotalCIRLoad)

                ' SECOND PHYSICAL CIRCUIT
                intActualCir = intCir - intActualCir
                sngDXCircuitPercent(2) = 100 - sngDXCircuitPercent(1)
                sngDXRefCharge(2) = intActualCir * sngCoilRefCharge

                sngTotalCIRLoad = intActualCir * sngCIRLoad

                CalcSuctionConn()
                DXMaxDistribFeedCheck(intActualCir)

                If strCircuitSplitError <> "" Then Exit Sub

                ' TWO PHYSICAL CIRCUITS
                If sngConnectSize = 2 Then
                    intGCir = 2
                    Call StoreCircuitData(intGCir, intActualCir, sngSuctionConn, sngTotalCIRLoad)
                    sngDXRefCharge(intGCir) = intActualCir * sngCoilRefCharge
                    Exit Sub
                End If
            End If
        End If

        ' FOUR PHYSICAL CIRCUITS
        If sngConnectSize = 3 Then
            ' MONKEY WITH INDEX VALUES TO IDIOT-PROOF
            ' PATH ASSIGNMENT

            Dim intBaseValue As Integer
            Dim intAssign As Integer

            ' Even four-way split: the remainder goes to feeds 1, 3 and then 2, so 10 circuits
            ' give 3, 2, 3, 2 and 11 give 3, 3, 3, 2.
            intBaseValue = intCir \ 4
            intAssign = intCir Mod 4

            ' Index 0 is a pad, so feeds are numbered 1 to 4 like the table rows.
            Dim intCircuits4() As Integer = {0, intBaseValue, intBaseValue, intBaseValue, intBaseValue}

            Select Case intAssign
                Case 1
                    intCircuits4(1) += 1
                Case 2
                    intCircuits4(1) += 1
                    intCircuits4(3) += 1
                Case 3
                    intCircuits4(1) += 1
                    intCircuits4(2) += 1
                    intCircuits4(3) += 1

            End Select

            For intIndexer = 1 To 4

                ' Percent is each feed's share rounded to a whole number, so the shares need not
                ' add to 100: 9 circuits give 3, 2, 2, 2 and 33, 22, 22, 22, which sums to 99.
                Call SetIntertwineSplit(intIndexer, intCircuits4(intIndexer), CShort((intCircuits4(intIndexer) / intCir) * 100))
                If strCircuitSplitError <> "" Then Exit Sub

                sngDXRefCharge(intIndexer) = intCircuits4(intIndexer) * sngCoilRefCharge

            Next intIndexer

            ' Returning here keeps the even four-way layout out of the percentage-based branch
            ' below.
            Exit Sub

        End If

        ' Holds the circuit counts for feeds 1 to 4 in the percentage-based layout; index 0 is not
        ' used.
        ReDim intCircuits(4)

        ' FOUR PHYSICAL CIRCUITS
        If sngConnectSize = 4 Then

            ' SPLIT FOR TWO OR MORE CIRCUITS IF FACE IS GREATER THAN 3 COLS

            intGCir = intCir

            ' IF NO FACE PERCENTAGES ARE GIVEN THEN ASSIGN 25% BY DEFAULT
            If sngDXCircuitPercent(1) <= 0 Then
                For intIndexer = 1 To 4

                    sngDXCircuitPercent(intIndexer) = 25

                Next intIndexer
            Else
                ' OK FACE PERCENTS HAVE BEEN SUPPLIED SO LETS SPLIT UP THE CIRCUITS
            End If


            ' intGCir is the pool of circuits not yet assigned. Each feed with a positive percent
            ' takes its rounded share, which is then adjusted. A share of one or less grows by one
            ' while more than two remain, else it takes the pool. A share at or above the pool
            ' takes the pool. A share that would leave exactly one circuit drops by one if it is
            ' above two, else it takes the pool. Example: 4 circuits at 25 each give feed 1 two
            ' and feed 2 the last two.
            For intIndexer = 1 To 4

                If sngDXCircuitPercent(intIndexer) > 0 And intGCir > 0 Then

                    ' CShort rounds half to even, so 10 circuits at 25 percent gives 2, not 3.
                    intCircuits(intIndexer) = CShort(intCir * (sngDXCircuitPercent(intIndexer) / 100))

                    Select Case intCircuits(intIndexer)
                        Case Is <= 1
                            If intGCir > 2 Then
                                intCircuits(intIndexer) = intCircuits(intIndexer) + 1
                            Else
                                intCircuits(intIndexer) = intGCir
                            End If
                        Case Is >= intGCir
                            intCircuits(intIndexer) = intGCir
                        Case Else
                            If intGCir - intCircuits(intIndexer) <= 1 Then
                                If intCircuits(intIndexer) > 2 Then
                                    intCircuits(intIndexer) = intCircuits(intIndexer) - 1
                                Else
                                    intCircuits(intIndexer) = intGCir
                                End If
                            End If
                    End Select

                    ' SUM PERCENTAGES FROM ROUND CIRCUITS
                    sngDXCircuitPercent(intIndexer) = intCircuits(intIndexer) / intCir * 100
                    ' DECREMENT THE TRUE CIRCUIT POOL
                    intGCir = intGCir - intCircuits(intIndexer)

                ElseIf intGCir <= 0 Then
                    ' Once the pool is empty, later feeds get zero percent; a feed with no percent
                    ' while circuits remain is left with zero circuits.
                    sngDXCircuitPercent(intIndexer) = 0
                End If

            Next intIndexer


            ' OKAY WE STILL HAVE CIRCUITS LEFT OVER, NOW INCHING UP THE EXTRA
            If intGCir > 0 And sngDXCircuitPercent(1) > 0 Then
                ' Hands out the leftover circuits one at a time until the pool is empty. With 10
                ' circuits at 25 percent, the first pass gives 2 to each feed and leaves 2, which
                ' this loop adds to feeds 1 and 3, for 3, 2, 3, 2.
                Do

                    For intIndexer = 1 To 4
                        If intCircuits(intIndexer) > 0 Then
                            intCircuits(intIndexer) = intCircuits(intIndexer) + 1
                            sngDXCircuitPercent(intIndexer) = intCircuits(intIndexer) / intCir * 100
                            intGCir = intGCir - 1

                            If intGCir <= 0 Then Exit For
                        Else
                            Exit For
                        End If

                        ' Together with Next, this steps the index by two, so a pass visits feeds
                        ' 1 and 3; a zero-count feed ends the pass, and the Do loop starts again
                        ' from feed 1.
                        intIndexer = intIndexer + 1

                    Next intIndexer

                Loop While intGCir > 0
            End If


            ' Stores each feed's row in order, running the capacity check on its count; the loop
            ' ends at the first feed with no circuits.
            For intIndexer = 1 To 4

                If intCircuits(intIndexer) > 0 Then

                    intActualCir = CShort(intCircuits(intIndexer))

                    sngTotalCIRLoad = intActualCir * sngCIRLoad

                    CalcSuctionConn()
                    DXMaxDistribFeedCheck(intActualCir)

                    If strCircuitSplitError <> "" Then Exit Sub

                    ' intGCir is reused here as the table row index, not the pool.
                    intGCir = intIndexer

                    StoreCircuitData(intGCir, intActualCir, sngSuctionConn, sngTotalCIRLoad)
                    sngDXRefCharge(intIndexer) = intActualCir * sngCoilRefCharge
                Else
                    Exit For

                End If

            Next intIndexer

            Array.Clear(intCircuits, 0, intCircuits.Length)

        ElseIf sngConnectSize = 5 Then

            Dim intBaseValue As Integer
            Dim intAssign As Integer

            ' Even three-way split: the remainder goes to feed 1 and then feed 3, so 10 circuits
            ' give 4, 3, 3 and 11 give 4, 3, 4; only indexes 1 to 3 are read.
            intBaseValue = intCir \ 3
            intAssign = intCir Mod 3

            Dim intCircuits3() As Integer = {0, intBaseValue, intBaseValue, intBaseValue, intBaseValue}

            Select Case intAssign
                Case 1
                    intCircuits3(1) += 1
                Case 2
                    intCircuits3(1) += 1
                    intCircuits3(3) += 1
            End Select

            For intIndexer = 1 To 3
                Call SetIntertwineSplit(intIndexer, intCircuits3(intIndexer), CShort((intCircuits3(intIndexer) / intCir) * 100))
                If strCircuitSplitError <> "" Then Exit Sub

                sngDXRefCharge(intIndexer) = intCircuits3(intIndexer) * sngCoilRefCharge
            Next intIndexer
        End If
    End Sub

    ''' <summary>
    ''' Shared step for the even layouts. It sets this feed's load and percent, refreshes the
    ''' suction size and runs the capacity check on this feed's count, writing the row only if no
    ''' error resulted. The percent is set even when the check fails, and the caller must still test
    ''' strCircuitSplitError, because an error here only skips the store.
    ''' </summary>
    Private Sub SetIntertwineSplit(ByVal index As Integer, ByVal numberOfCircuits As Integer, ByVal circuitPercentage As Integer)
        sngTotalCIRLoad = numberOfCircuits * sngCIRLoad

        sngDXCircuitPercent(index) = circuitPercentage

        CalcSuctionConn()
        DXMaxDistribFeedCheck(numberOfCircuits)
        If strCircuitSplitError <> "" Then Exit Sub

        StoreCircuitData(index, numberOfCircuits, sngSuctionConn, sngTotalCIRLoad)
    End Sub

    ''' <summary>
    ''' Writes one row of sngCircuitTable: column 1 is circuits, column 2 is suction connection in
    ''' inches and column 3 is total load in tons. Callers pass rows 1 to 4, the rows cleared at the
    ''' start of DXCircuitSplits.
    ''' </summary>
    Private Sub StoreCircuitData(ByRef intIndx As Short, ByRef intCir As Short, ByRef sngSuct As Single, ByRef sngCLoad As Single)

        sngCircuitTable(intIndx, 1) = intCir
        sngCircuitTable(intIndx, 2) = sngSuct
        sngCircuitTable(intIndx, 3) = sngCLoad

    End Sub

    ' CIRCUITS EXCEEDING 36 PER TUBESHEET INITIATES THE USE OF INTERTWINE & FACE SPLIT DISTRIBUTORS
    ' CIRCUITS EXCEEDING 40 PER TUBESHEET IS ILLOGICAL.  IF DX & CIRCUITS PER TS > 40 SEND BACK REFUSAL
    '***************************************************************************************************
    Private Sub DXMaxDistribFeedCheck(ByRef intCir As Short)

        ' Cleared on every call, so only the result of the latest check is held.
        strCircuitSplitError = ""

        Dim DXMaxCirPerTubesheet As Short = 36

        ' Above 36 circuits on one feed, a single feed is raised to two feeds and two feeds to
        ' four even feeds, while the three-way layout keeps its size. These raises set no error,
        ' so DXCircuitSplits carries on with the larger layout. The four-feed layouts end with an
        ' error, zero good circuits and a zero ratio.
        If intCir > DXMaxCirPerTubesheet Then

            ' REVISED LOGIC SO WHEN A CIRCUIT SPLIT IS TOO HIGH, IT ALLOWS THE DESIGNER TO INCREASE SPLITS AN DIVIDED UP THE CIRCUITS.  THE CIRCUITS ARE DIVIDED MINIMUM TO THE MOST EVEN SPLITS FOR MULTIPLE DISTRIBUTORS.
            Select Case sngConnectSize
                Case 1       ' FORCES CONSERVATIVE TOTAL CIRCUITING TO BE FOR A TWO DISTRIBUTORS
                    sngConnectSize = 2
                    bolForcedCircuiting = True
                    strCircuitingType = "Intertwine Split (50/50)"

                Case 2      ' FORCES CONSERVATIVE TOTAL CIRCUITING TO BE FOR FOUR DISTRIBUTORS (INTERTWINE/FACE SPLIT)
                    sngConnectSize = 3
                    bolForcedCircuiting = True
                    strCircuitingType = "Intertwine/Face Split (25/25/25/25)"

                Case 3, 4   ' INITIAL DESIGN FAILURE WILL CAUSE NO RESPONSE FOR TWO OR FOUR DISTRIBUTORS
                    sngConnectSize = 0
                    strCircuitSplitError = "Too many circuits would be required under current load, no distributor available."
                    intGoodPhysicalCircuits = 0
                    sngCircuitRatio = 0

                Case 5
                    sngConnectSize = 5
                    bolForcedCircuiting = True
                    strCircuitingType = "Intertwine/Face Split (33/33/33)"

                Case Else
            End Select
        ElseIf intCir = 1 Then
            ' Exactly one circuit on a feed is reported as an error; zero or negative counts pass
            ' with no error.
            strCircuitSplitError = "Coil and duty requires a single circuit and single distributor feed tube.  Distributor and circuiting not available." & Chr(13) & "If using 5/8 tubes, try using 1/2 tubes."
            intGoodPhysicalCircuits = 0
            sngCircuitRatio = 0

        End If
    End Sub

    ' FIND THE SUCTION CONNECTION SIZE FOR MULTIPLE DX CIRCUITS
    '***************************************************************************************************
    Private Sub CalcSuctionConn()
        ' Maps the nominal suction size text to decimal inches. Any other text, Nothing included,
        ' gives 2.625. The result does not depend on the load just computed.
        Select Case SuctionSize
            Case "1 1/8"
                sngSuctionConn = 1.125
            Case "1 3/8"
                sngSuctionConn = 1.375
            Case "1 5/8"
                sngSuctionConn = 1.625
            Case "2 1/8"
                sngSuctionConn = 2.125
            Case "2 5/8"
                sngSuctionConn = 2.625
            Case Else
                sngSuctionConn = 2.625
        End Select

    End Sub

#End Region

#Region "ARI'S CRAZY METHOD"
    ''' <summary>
    ''' Resets the error count and opens the tag list with "(". Every range check that fails adds
    ''' one to intErrorNum and appends "Tag, "; the pressure-drop and A2L checks are skipped for
    ''' factory users. The result is chosen in this order: dehumidifying carryover, pressure-drop
    ''' notice, A2L notice, any remaining error, then the 410 flag.
    ''' </summary>
    Private Function ValidARIRange() As AhriCertificationLevel
        intErrorNum = 0
        strARIError = "("

        CheckFHFL()
        CheckFaceVelocity()
        CheckEDB()              ' DRY BULB
        CheckEWB()              ' WET BULB
        CheckSuctionTemp()      ' = 30 - 55
        CheckLiqTemp()          ' = 80 TO 135
        CheckSHTemp()
        CheckForDortatroSurfaces()
        CheckMoistureCarryover()
        If isDAFactoryUser = False Then CheckTubePD()
        If isDAFactoryUser = False Then CheckA2LRefrigerants()

        'Check against 410 limits, independant of failure of 410
        If strARIError <> "(" Then strARIError = Left(strARIError, Len(strARIError) - 2) & ")"

        ' When fin height exceeds fin length and that is the only error, the list is worded as
        ' outside certified coils. Otherwise a non-empty list is worded against the 410 rating
        ' conditions, and an empty list becomes "-".
        If sngFinHeight > sngFinLength And intErrorNum <= 1 Then
            strARIError = strARIError & " falls outside the range of AHRI Certified Coils"
        Else
            If strARIError <> "(" Then
                strARIError = strARIError & " falls outside the range of Standard Rating Conditions specified in Table 1 of 'AHRI Standard 410'."
            Else
                strARIError = "-"
            End If
        End If

        ' IndexOf above 0 is enough, because the list always starts with "("; the error list is
        ' emptied and the not-certified message is set instead.
        If strARIError.IndexOf("Dehumidifying coils") > 0 Then
            strARIError = ""
            strARICertMessage = "Coil is NOT certified by AHRI" & vbNewLine & "Dehumidifying coils with fins taller than 60"" may experience moisture carryover."
            Return AhriCertificationLevel.NotCertified
        End If

        ' Only CheckTubePD's 2 to 8 psig range notice begins with this text; its over-maximum
        ' notice begins "Refrigerant PD" and does not reach this return.
        If RefrigPDNotice IsNot Nothing AndAlso RefrigPDNotice.StartsWith("Refrigerant Pressure Drop") Then
            strARIError = ""
            strARICertMessage = "Coil is NOT certified by AHRI" & vbNewLine & RefrigPDNotice
            Return AhriCertificationLevel.NotCertified
        End If

        If RefrigTypeNotice IsNot Nothing AndAlso RefrigTypeNotice.StartsWith("Coils marked for use with A2L refrigerants") Then
            strARIError = ""
            strARICertMessage = "Coil is NOT certified by AHRI" & vbNewLine & RefrigTypeNotice
            Return AhriCertificationLevel.NotCertified
        End If

        ' Any range error still counted gives OutsideScope, even if the 410 flag is set.
        If intErrorNum > 0 Then
            strARICertMessage = ARICompliance
            Return AhriCertificationLevel.OutsideScope
        ElseIf isAHRI410Certified Then
            strARICertMessage = ARICertified
            Return AhriCertificationLevel.Certified
        Else
            ' With no errors and no 410 flag, the "-" placeholder is replaced by the not-certified
            ' text.
            If strARIError = "-" Then strARIError = ARINotCertified ' This case ahri spits an error if the coil or selection is not A2L.  
            strARICertMessage = ARINotCertified
            Return AhriCertificationLevel.NotCertified
        End If

    End Function

    ''' <summary>
    ''' Rules apply only to manufacturers other than DORTATRO, compared case-insensitively under
    ''' Option Compare Text. A 3/8 tube counts as one error and skips the other surface rules.
    ''' </summary>
    Private Sub CheckForDortatroSurfaces()
        ' NO AHRI RATING FOR 3/8" COILS.
        If strManufacturer <> "DORTATRO" Then
            If strTubeDia = "3/8" Then
                intErrorNum = intErrorNum + 1
                strARIError = strARIError & "3/8 tube, "
            Else
                If sngFinThickness < 0.006 Then
                    intErrorNum = intErrorNum + 1
                    strARIError = strARIError & "Fin Thk<0.006, "
                End If

                If strFinType = "ENHANCED" Then
                    intErrorNum = intErrorNum + 1
                    strARIError = strARIError & "Louvered Fins, "
                End If

                If intFPI > 14 Then
                    intErrorNum = intErrorNum + 1
                    strARIError = strARIError & "FPI>14, "
                End If

                If strTubeDia = "1/2" And intFPI < cstMin12FPI Then
                    intErrorNum = intErrorNum + 1
                    strARIError = strARIError & "FPI<8, "
                End If

                If strTubeEnhancement = "RIFLED" Then
                    intErrorNum = intErrorNum + 1
                    strARIError = strARIError & "Rifled Tube, "
                End If

                If strTubeDia = "1/2" And sngTubeWallThickness > 0.025 Then
                    intErrorNum = intErrorNum + 1
                    strARIError = strARIError & "TW>0.025, "
                End If

                ' Applies to every tube diameter, unlike the upper wall limit above, which applies
                ' only to 1/2 tubes.
                If sngTubeWallThickness < 0.017 Then
                    intErrorNum = intErrorNum + 1
                    strARIError = strARIError & "TW<0.017, "
                End If

                If sngFinHeight > 60 Then
                    intErrorNum = intErrorNum + 1
                    strARIError = strARIError & "FH>60, "
                End If

                If strTubeDia = "1/2" And sngFinLength > 216 Then
                    intErrorNum = intErrorNum + 1
                    strARIError = strARIError & "FL>216, "
                End If

            End If
        End If

    End Sub

    Private Sub Check2RDX()
        If intRows < 3 Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "Rows < 3, "
        End If
    End Sub

    Private Sub CheckRefrigType()
        ' Only R-22 passes; any other refrigerant counts one error, and its own name is appended
        ' as the tag.
        Select Case strRefrigType
            Case "R-22"
            Case Else
                intErrorNum = intErrorNum + 1
                strARIError = strARIError + strRefrigType + ", "
        End Select
    End Sub

    Private Sub CheckSuctionTemp()
        ' Both limits are exclusive, so values equal to cstDXminST or cstDXmaxST pass.
        If sngSatSuctionTemp < cstDXminST Or sngSatSuctionTemp > cstDXmaxST Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "SuctionT, "
        End If
    End Sub

    Private Sub CheckLiqTemp()
        If sngLiquidTemp < cstDXminLIQT Or sngLiquidTemp > cstDXmaxLIQT Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "LiquidT, "
        End If
    End Sub

    Private Sub CheckSHTemp()
        If intSuperHeat < cstDXminSH Or intSuperHeat > cstDXmaxSH Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "Superheat, "
        End If
    End Sub

    Private Sub CheckEWB()
        ' Only an upper wet-bulb limit is checked.
        If sngEWB > cstDXARImaxEWB Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "EWB, "
        End If
    End Sub

    Private Sub CheckEDB()
        If sngEDB < cstDXARIminEDB Or sngEDB > cstDXARImaxEDB Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError + "EDB, "
        End If
    End Sub

    Private Sub CheckFinSurfaceTemp()
        ' The threshold is written into the tag, so the message shows the limit in °F.
        If finSurfaceTemp < AriMinFinSurfaceTemp Then
            intErrorNum += 1
            strARIError += "Fin Surface Temp < " & AriMinFinSurfaceTemp & "°F, "
        End If
    End Sub

    Private Sub CheckFaceVelocity()

        ' Sensible when sensible capacity exceeds 95 percent of total, e.g. 96 of 100. Sensible
        ' coils share the lower face-velocity limit but use their own upper limit.
        IsSensible = (dblOutQS > 0.95 * dblOutQT)

        If IsSensible AndAlso (sngActFaceVelocity < cstDXARIminFV Or sngActFaceVelocity > cstSensibleDXARImaxFV) Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError & "FV, "
        ElseIf Not IsSensible AndAlso (sngActFaceVelocity < cstDXARIminFV Or sngActFaceVelocity > cstDXARImaxFV) Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError & "FV, "
        End If

    End Sub

    Private Sub CheckMoistureCarryover()
        Dim maxHeight As Single
        ' Uses a strict less-than, so at exactly 95 percent a coil counts as neither sensible in
        ' CheckFaceVelocity nor dehumidifying here.
        Dim isDehumidifyingCoil As Boolean = dblOutQS < 0.95 * dblOutQT
        ' maxHeight stays 0 for diameters or coil types not listed, which makes the height test
        ' below false.
        Select Case strTubeDia
            Case "1/2"
                maxHeight = cstMax4CH
            Case "5/8"
                Select Case strCoilType
                    Case "CW", "HW", "DX"
                        maxHeight = cstMax5CH
                End Select
        End Select
        ' Flags only heights above 60 up to the diameter's maximum; ValidARIRange searches for
        ' this tag to return NotCertified.
        If isDehumidifyingCoil AndAlso (sngFinHeight > 60 AndAlso sngFinHeight <= maxHeight) Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError & "Dehumidifying coils, "
        End If
    End Sub

    Private Sub CheckFHFL()
        If sngFinHeight > sngFinLength Then
            intErrorNum = intErrorNum + 1
            strARIError = strARIError & "FH > FL, "
        End If
    End Sub

    Private Sub CheckTubePD()
        strRefrigPDNotice = ""
        ' Above the maximum gives the 15 psig notice; below the minimum or above the warning level
        ' gives the 2 to 8 psig notice. The notice is cleared first, so a value in range leaves it
        ' empty.
        If sngTubesidePD > cstDXmaxRPD Then
            strRefrigPDNotice = "Refrigerant PD of " & String.Format("{0:0.00}", sngTubesidePD) & " psig is higher than the maximum recommended of 15 psig"
        ElseIf sngTubesidePD < cstDXminRPD OrElse sngTubesidePD > cstDXmaxWarningRPD Then
            strRefrigPDNotice = "Refrigerant Pressure Drop of " & String.Format("{0:0.00}", sngTubesidePD) & " psig is outside the range of 2-8 psig recommended for application.  Consult Factory to change selection to meet criteria."
        End If
    End Sub

    Private Sub CheckA2LRefrigerants()
        strRefrigTypeNotice = ""
        ' String.Equals compares ordinally and is not affected by Option Compare Text, so these
        ' names must match in case.
        If strRefrigType.Equals("R-454B") OrElse
               strRefrigType.Equals("R-32") OrElse
               strRefrigType.Equals("R-1234YF") OrElse
               strRefrigType.Equals("R-1234ZE") Then

            strRefrigTypeNotice = "Coils marked for use with A2L refrigerants are provided only as like for like replacement parts in equipment designed for use with A2L refrigerants. See coil IOM for additional details."
        End If
    End Sub

    Public Function GetARICert() As AhriCertificationLevel
        ' With debugging on, a debug file named for the circuit count is opened for output in the
        ' application folder, replacing any earlier file, and closed once the result is taken;
        ' each getter below repeats this pattern.
        If bolEnableDebug Then
            intDebugFileNum = FreeFile()
            FileOpen(intDebugFileNum, My.Application.Info.DirectoryPath & "\EvapDebug_CIR" & Trim(CStr(intNumberOfCircuits)) & ".txt", OpenMode.Output)
        End If

        GetARICert = ValidARIRange()

        If bolEnableDebug Then
            FileClose(intDebugFileNum)
        End If
    End Function

    Public Function GetARIErrorMessage() As String
        GetARIErrorMessage = strARIError
    End Function

    Public Function GetARICertMessage() As String
        GetARICertMessage = strARICertMessage
    End Function

    Public Function GetQT() As Single
        If bolEnableDebug Then
            intDebugFileNum = FreeFile()
            FileOpen(intDebugFileNum, My.Application.Info.DirectoryPath & "\EvapDebug_CIR" & Trim(CStr(intNumberOfCircuits)) & ".txt", OpenMode.Output)
        End If

        ' Returns the stored total as it stands, with no recomputation, unlike the air-side
        ' getters below.
        GetQT = sngCalcTotalQt

        If bolEnableDebug Then
            FileClose(intDebugFileNum)
        End If
    End Function

    Public Function GetQs() As Single
        If bolEnableDebug Then
            intDebugFileNum = FreeFile()
            FileOpen(intDebugFileNum, My.Application.Info.DirectoryPath & "\EvapDebug_CIR" & Trim(CStr(intNumberOfCircuits)) & ".txt", OpenMode.Output)
        End If

        GetQs = sngCalcTotalQs

        If bolEnableDebug Then
            FileClose(intDebugFileNum)
        End If
    End Function

    Public Function GetLWB() As Single
        If bolEnableDebug Then
            intDebugFileNum = FreeFile()
            FileOpen(intDebugFileNum, My.Application.Info.DirectoryPath & "\EvapDebug_CIR" & Trim(CStr(intNumberOfCircuits)) & ".txt", OpenMode.Output)
        End If

        ' When bolChangedFlag is set, SetSCFM and then GetCapacity run before the value is read;
        ' each air-side getter uses this same order.
        If bolChangedFlag Then
            Call SetSCFM()
            Call GetCapacity()
        End If

        GetLWB = sngCalcLWB

        If bolEnableDebug Then
            FileClose(intDebugFileNum)
        End If
    End Function

    Public Function GetLDB() As Single
        If bolEnableDebug Then
            intDebugFileNum = FreeFile()
            FileOpen(intDebugFileNum, My.Application.Info.DirectoryPath & "\EvapDebug_CIR" & Trim(CStr(intNumberOfCircuits)) & ".txt", OpenMode.Output)
        End If

        If bolChangedFlag Then
            Call SetSCFM()
            Call GetCapacity()
        End If

        GetLDB = sngCalcLDB

        If bolEnableDebug Then
            FileClose(intDebugFileNum)
        End If
    End Function

    Public Function GetSCFM() As Single
        If bolEnableDebug Then
            intDebugFileNum = FreeFile()
            FileOpen(intDebugFileNum, My.Application.Info.DirectoryPath & "\EvapDebug_CIR" & Trim(CStr(intNumberOfCircuits)) & ".txt", OpenMode.Output)
        End If

        If bolChangedFlag Then
            Call SetSCFM()
            Call GetCapacity()
        End If

        ' The stored airflow is multiplied by intNumberOfBanks, so 2,000 stored on 3 banks returns
        ' 6,000.
        GetSCFM = sngSCFM * intNumberOfBanks

        If bolEnableDebug Then
            FileClose(intDebugFileNum)
        End If
    End Function

    Public Function GetFV() As Single
        If bolEnableDebug Then
            intDebugFileNum = FreeFile()
            FileOpen(intDebugFileNum, My.Application.Info.DirectoryPath & "\EvapDebug_CIR" & Trim(CStr(intNumberOfCircuits)) & ".txt", OpenMode.Output)
        End If

        If bolChangedFlag Then
            Call SetSCFM()
            Call GetCapacity()
        End If

        GetFV = sngActFaceVelocity

        If bolEnableDebug Then
            FileClose(intDebugFileNum)
        End If
    End Function

    Public Function GetAirPD() As Single
        If bolEnableDebug Then
            intDebugFileNum = FreeFile()
            FileOpen(intDebugFileNum, My.Application.Info.DirectoryPath & "\EvapDebug_CIR" & Trim(CStr(intNumberOfCircuits)) & ".txt", OpenMode.Output)
        End If

        If bolChangedFlag Then
            Call SetSCFM()
            Call GetCapacity()
        End If

        GetAirPD = sngAirsidePD

        If bolEnableDebug Then
            FileClose(intDebugFileNum)
        End If
    End Function
#End Region
End Class
