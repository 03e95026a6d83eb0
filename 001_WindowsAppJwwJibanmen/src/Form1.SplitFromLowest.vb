' Splits a closed boundary into two groups along a line at 3 m above a minimum height, cutting
' each crossed segment at the 3 m point. Each boundary line carries start and end heights in
' millimetres. The lines are stored twice in a row so that a walk can start at the segment where
' the boundary first rises to 3 m and go once round without wrapping indices. Segments between
' that rising crossing and the later falling crossing go to the second pair of shared arrays on
' Hairetsu, and all others go to the first pair. Both groups include the split line, whose open
' ends are only filled once the falling crossing is reached. Each written entry gets a length
' rounded to a whole coordinate unit and an area equal to its mean height times its length.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Results are written to Hairetsu.stLIneSp1_1/stTrape1_1 (group 1) and
    ''' Hairetsu.stLIneSp1_2/stTrape1_2 (group 2). sMinHgt is in metres while the trapezoid heights
    ''' are in millimetres, which is why the split level in millimetres appears throughout as 3000 +
    ''' sMinHgt * 1000.
    ''' </summary>
    Private Sub SepFrmMnmlbl(stLine() As Hairetsu.Line, stTrape() As Hairetsu.Trape, sMinHgt As Single, ByRef iFrstNum As Integer)

        Dim i, LineNumber, TrapeNumber As Integer

        LineNumber = UBound(stLine)
        ' TrapeNumber is the upper bound of an array holding two copies of the boundary; for 4
        ' lines, LineNumber 3 gives TrapeNumber 7, so indices 0-3 hold the first copy and 4-7 the
        ' second.
        TrapeNumber = (LineNumber + 1) * 2 - 1

        Dim stLineSp(TrapeNumber) As Hairetsu.Line
        Dim stTrapeSp(TrapeNumber) As Hairetsu.Trape
        ' The trapezoid outputs are sized for the doubled array, which is more than either group
        ' needs; they are trimmed once the walk is done.
        ReDim Hairetsu.stTrape1_1(TrapeNumber)
        ReDim Hairetsu.stTrape1_2(TrapeNumber)

        ' First copy; only points, heights and lengths are copied, because SqrSum is computed
        ' afresh for every output entry.
        For i = 0 To LineNumber

            stLineSp(i).StPoint.ptX = stLine(i).StPoint.ptX
            stLineSp(i).StPoint.ptY = stLine(i).StPoint.ptY
            stLineSp(i).EnPoint.ptX = stLine(i).EnPoint.ptX
            stLineSp(i).EnPoint.ptY = stLine(i).EnPoint.ptY
            stTrapeSp(i).StHgt = stTrape(i).StHgt
            stTrapeSp(i).EnHgt = stTrape(i).EnHgt
            stTrapeSp(i).SameStHgt = stTrape(i).SameStHgt
            stTrapeSp(i).SameEnHgt = stTrape(i).SameEnHgt
            stTrapeSp(i).PreHgt = stTrape(i).PreHgt
            stTrapeSp(i).AftHgt = stTrape(i).AftHgt
            stTrapeSp(i).Lngth = stTrape(i).Lngth


        Next

        ' Second copy at offset LineNumber + 1, so any index from a start segment up to one full
        ' turn later stays inside the array.
        For i = 0 To LineNumber

            stLineSp(LineNumber + i + 1).StPoint.ptX = stLine(i).StPoint.ptX
            stLineSp(LineNumber + i + 1).StPoint.ptY = stLine(i).StPoint.ptY
            stLineSp(LineNumber + i + 1).EnPoint.ptX = stLine(i).EnPoint.ptX
            stLineSp(LineNumber + i + 1).EnPoint.ptY = stLine(i).EnPoint.ptY
            stTrapeSp(LineNumber + i + 1).StHgt = stTrape(i).StHgt
            stTrapeSp(LineNumber + i + 1).EnHgt = stTrape(i).EnHgt
            stTrapeSp(LineNumber + i + 1).SameStHgt = stTrape(i).SameStHgt
            stTrapeSp(LineNumber + i + 1).SameEnHgt = stTrape(i).SameEnHgt
            stTrapeSp(LineNumber + i + 1).PreHgt = stTrape(i).PreHgt
            stTrapeSp(LineNumber + i + 1).AftHgt = stTrape(i).AftHgt
            stTrapeSp(LineNumber + i + 1).Lngth = stTrape(i).Lngth

        Next

        Dim StHgt, EnHgt, SameStHgt, SameEnHgt, AftHgt As Double
        Dim FstNum, ScndNum As Integer
        Dim SptMnr, SptRnn, SptCnt As Integer
        Dim i_1, i_2 As Integer
        Dim PtX1_1, PtY1_1, PtX2_1, PtY2_1, PtX1_2, PtY1_2 As Double
        Dim Length, OrgLength As Double

        ' Heights are converted from millimetres to metres above sMinHgt, rounded to the
        ' millimetre so that a point on the 3 m level compares equal to 3. The first match is where
        ' the boundary reaches the 3 m level. SptMnr 3 puts the split at the line's end point, and
        ' SptMnr 2 puts it inside the line.
        For i = 0 To TrapeNumber

            StHgt = Math.Round(stTrapeSp(i).StHgt / 1000 - sMinHgt, 3)
            EnHgt = Math.Round(stTrapeSp(i).EnHgt / 1000 - sMinHgt, 3)
            SameEnHgt = Math.Round(stTrapeSp(i).SameEnHgt / 1000 - sMinHgt, 3)
            AftHgt = Math.Round(stTrapeSp(i).AftHgt / 1000 - sMinHgt, 3)

            ' Branch order matters, because the first condition that holds decides SptMnr, and
            ' Exit For keeps the earliest segment. If nothing matches, FstNum stays 0 and SptCnt
            ' stays 0, which later leads to the error branch.
            If EnHgt < 3 And SameEnHgt = 3 Then
                FstNum = i
                SptMnr = 3
                SptCnt = 1
                Exit For
            ElseIf EnHgt <= 3 And SameEnHgt > 3 Then
                FstNum = i
                SptMnr = 3
                SptCnt = 1
                Exit For
            ElseIf StHgt <= 3 And EnHgt = 3 And SameEnHgt = 3 And AftHgt > 3 Then
                FstNum = i
                SptMnr = 3
                SptCnt = 1
                Exit For
            ElseIf StHgt < 3 And EnHgt > 3 Then
                FstNum = i
                SptMnr = 2
                SptCnt = 1
                Exit For
            End If
        Next

        ' Searching from FstNum + 1 into the second copy finds the falling crossing even when it
        ' comes before FstNum in the original order. SptRnn 1 places the split at the start point
        ' of the ScndNum line, and SptRnn 2 places it inside that line. SptCnt reaches 2 only when
        ' both searches succeed.
        For i = FstNum + 1 To TrapeNumber

            StHgt = Math.Round(stTrapeSp(i).StHgt / 1000 - sMinHgt, 3)
            EnHgt = Math.Round(stTrapeSp(i).EnHgt / 1000 - sMinHgt, 3)
            SameStHgt = Math.Round(stTrapeSp(i).SameStHgt / 1000 - sMinHgt, 3)

            If SameStHgt >= 3 And StHgt < 3 Then
                ScndNum = i
                SptRnn = 1
                SptCnt = SptCnt + 1
                Exit For
            ElseIf StHgt = 3 And EnHgt < 3 Then
                ScndNum = i
                SptRnn = 1
                SptCnt = SptCnt + 1
                Exit For
            ElseIf StHgt > 3 And EnHgt < 3 Then
                ScndNum = i
                SptRnn = 2
                SptCnt = SptCnt + 1
                Exit For
            End If
        Next

        ' The line outputs have room for every original line plus the extra entries that splitting
        ' adds; they are trimmed after the walk.
        ReDim Hairetsu.stLIneSp1_1(LineNumber + 1 + 1)
        ReDim Hairetsu.stLIneSp1_2(LineNumber + 1 + 1)

        ' Any other count means one of the two crossings was not found.
        If SptCnt = 2 Then

            i_1 = 0
            i_2 = 0

            ' The walk covers one more line than the boundary has, so it ends on the copy of the
            ' FstNum line. That repeated entry lands last in group 1 and is cut off by the ReDim
            ' Preserve below. FstNum is at most LineNumber, so the last index stays within
            ' TrapeNumber.
            For i = FstNum To FstNum + LineNumber + 1

                PtX1_1 = stLineSp(i).StPoint.ptX
                PtY1_1 = stLineSp(i).StPoint.ptY
                PtX2_1 = stLineSp(i).EnPoint.ptX
                PtY2_1 = stLineSp(i).EnPoint.ptY
                ' Raw millimetre heights are used from here on, not the rounded metre values that
                ' the searches compared.
                StHgt = stTrapeSp(i).StHgt
                EnHgt = stTrapeSp(i).EnHgt
                ' OrgLength is the input length, used unchanged for lines that are copied whole.
                OrgLength = stTrapeSp(i).Lngth


                ' Line 0 is placed at i = 0 when the walk starts on it, else at its second copy.
                If (i = LineNumber + 1 And FstNum > 0) Or i = 0 Then
                    ' i_1 is read before anything for this line is written, so it is the group-1
                    ' index the line would take if it goes to group 1.
                    iFrstNum = i_1
                End If

                ' The walk starts at FstNum with both counters at 0. So group 1 index 0 holds this
                ' line or its lower part, group 1 index 1 holds the split line, and group 2 index
                ' 0 holds the split line running back. The ScndNum step patches these fixed
                ' indices.
                If i = FstNum Then

                    If SptMnr = 3 Then
                        'FstNum側が3mを上回ってる場合の処理

                        If EnHgt < StHgt AndAlso StHgt > 3000 + sMinHgt * 1000 Then
                            Dim dHgt1_1 As Double
                            Dim dHgt1_2 As Double

                            ' Only the part below the split level is kept. For example, StHgt 5000,
                            ' EnHgt 2000 and sMinHgt 0 give a fraction of 2000 / 3000, so the kept
                            ' part starts two thirds of the way along, at height 3000.
                            dHgt1_1 = StHgt - (3000 + sMinHgt * 1000)
                            dHgt1_2 = StHgt - EnHgt
                            PtX1_2 = (PtX1_1 + (PtX2_1 - PtX1_1) * dHgt1_1 / dHgt1_2)
                            PtY1_2 = (PtY1_1 + (PtY2_1 - PtY1_1) * dHgt1_1 / dHgt1_2)

                            ' The kept part begins on the split level, so its start height is
                            ' replaced by the level rather than taken from the input.
                            Hairetsu.stTrape1_1(i_1).StHgt = 3000 + sMinHgt * 1000
                            Hairetsu.stTrape1_1(i_1).EnHgt = EnHgt

                            Hairetsu.stLIneSp1_1(i_1).StPoint.ptX = PtX1_2
                            Hairetsu.stLIneSp1_1(i_1).StPoint.ptY = PtY1_2
                            Hairetsu.stLIneSp1_1(i_1).EnPoint.ptX = PtX2_1
                            Hairetsu.stLIneSp1_1(i_1).EnPoint.ptY = PtY2_1


                            ' The distance is rounded to a whole unit by formatting it in
                            ' thousands to three decimals; 1234.56 becomes 1.23456, is formatted
                            ' as 1.235, and scales back to 1235.
                            Length = Val(Format(Math.Sqrt(((PtX1_2 - PtX2_1) ^ 2 + (PtY1_2 - PtY2_1) ^ 2)) / 1000, "0.000")) * 1000
                            ' SqrSum is the trapezoid area: the mean of the two end heights times
                            ' the rounded length.
                            Hairetsu.stTrape1_1(i_1).SqrSum = (Hairetsu.stTrape1_1(i_1).StHgt + Hairetsu.stTrape1_1(i_1).EnHgt) / 2 * Length
                            Hairetsu.stTrape1_1(i_1).Lngth = Length


                            i_1 = i_1 + 1


                        Else

                            ' Otherwise the whole FstNum line goes to group 1 unchanged, keeping
                            ' its input length.
                            Hairetsu.stLIneSp1_1(i_1).StPoint.ptX = PtX1_1
                            Hairetsu.stLIneSp1_1(i_1).StPoint.ptY = PtY1_1
                            Hairetsu.stLIneSp1_1(i_1).EnPoint.ptX = PtX2_1
                            Hairetsu.stLIneSp1_1(i_1).EnPoint.ptY = PtY2_1
                            Hairetsu.stTrape1_1(i_1).StHgt = StHgt
                            Hairetsu.stTrape1_1(i_1).EnHgt = EnHgt
                            Hairetsu.stTrape1_1(i_1).SqrSum = (Hairetsu.stTrape1_1(i_1).StHgt + Hairetsu.stTrape1_1(i_1).EnHgt) / 2 * OrgLength
                            Hairetsu.stTrape1_1(i_1).Lngth = OrgLength
                            i_1 = i_1 + 1

                        End If


                        'ScndNum側の処理
                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptX = PtX2_1
                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptY = PtY2_1
                        ' This entry is the split line in group 1. Only its start and start height
                        ' are set here; its end, end height, length and area are filled at ScndNum
                        ' through index 1.
                        Hairetsu.stTrape1_1(i_1).StHgt = 3000 + sMinHgt * 1000
                        i_1 = i_1 + 1

                        ' Group 2 opens with the same split line running back to this point; its
                        ' start is filled at ScndNum through index 0.
                        Hairetsu.stLIneSp1_2(i_2).EnPoint.ptX = PtX2_1
                        Hairetsu.stLIneSp1_2(i_2).EnPoint.ptY = PtY2_1
                        Hairetsu.stTrape1_2(i_2).EnHgt = 3000 + sMinHgt * 1000
                        i_2 = i_2 + 1


                    ElseIf SptMnr = 2 Then

                        'FstNum側、ScndNum側ともに3m以下の場合の処理

                        Dim hgt1_1, hgt2_1 As Double

                        ' The line rises through the split level. With sMinHgt 0, StHgt 2000 and
                        ' EnHgt 5000, hgt1_1 is 1 and hgt2_1 is 2, so the split point lies a third
                        ' of the way from start to end.
                        hgt1_1 = 3 - (stTrapeSp(i).StHgt / 1000 - sMinHgt)
                        hgt2_1 = stTrapeSp(i).EnHgt / 1000 - sMinHgt - 3

                        PtX1_2 = PtX1_1 + (PtX2_1 - PtX1_1) * hgt1_1 / (hgt1_1 + hgt2_1)
                        PtY1_2 = PtY1_1 + (PtY2_1 - PtY1_1) * hgt1_1 / (hgt1_1 + hgt2_1)

                        'FstNum側の処理

                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptX = PtX1_1
                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptY = PtY1_1
                        Hairetsu.stLIneSp1_1(i_1).EnPoint.ptX = PtX1_2
                        Hairetsu.stLIneSp1_1(i_1).EnPoint.ptY = PtY1_2
                        ' The lower part, from the start to the split point, goes to group 1 with
                        ' a measured length instead of the input one.
                        Hairetsu.stTrape1_1(i_1).StHgt = StHgt
                        Hairetsu.stTrape1_1(i_1).EnHgt = 3000 + sMinHgt * 1000

                        Length = Val(Format(Math.Sqrt(((PtX1_2 - PtX1_1) ^ 2 + (PtY1_2 - PtY1_1) ^ 2)) / 1000, "0.000")) * 1000
                        Hairetsu.stTrape1_1(i_1).SqrSum = (Hairetsu.stTrape1_1(i_1).StHgt + Hairetsu.stTrape1_1(i_1).EnHgt) / 2 * Length
                        Hairetsu.stTrape1_1(i_1).Lngth = Length


                        i_1 = i_1 + 1

                        'ScndNum側の処理

                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptX = PtX1_2
                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptY = PtY1_2
                        Hairetsu.stTrape1_1(i_1).StHgt = 3000 + sMinHgt * 1000
                        i_1 = i_1 + 1

                        Hairetsu.stLIneSp1_2(i_2).EnPoint.ptX = PtX1_2
                        Hairetsu.stLIneSp1_2(i_2).EnPoint.ptY = PtY1_2
                        Hairetsu.stTrape1_2(i_2).EnHgt = 3000 + sMinHgt * 1000
                        i_2 = i_2 + 1
                        ' The upper part, from the split point to the end, becomes group 2's
                        ' second entry, right after the split line.
                        Hairetsu.stLIneSp1_2(i_2).StPoint.ptX = PtX1_2
                        Hairetsu.stLIneSp1_2(i_2).StPoint.ptY = PtY1_2
                        Hairetsu.stLIneSp1_2(i_2).EnPoint.ptX = PtX2_1
                        Hairetsu.stLIneSp1_2(i_2).EnPoint.ptY = PtY2_1
                        Hairetsu.stTrape1_2(i_2).StHgt = 3000 + sMinHgt * 1000
                        Hairetsu.stTrape1_2(i_2).EnHgt = EnHgt

                        Length = Val(Format(Math.Sqrt(((PtX1_2 - PtX2_1) ^ 2 + (PtY1_2 - PtY2_1) ^ 2)) / 1000, "0.000")) * 1000
                        Hairetsu.stTrape1_2(i_2).SqrSum = (Hairetsu.stTrape1_2(i_2).StHgt + Hairetsu.stTrape1_2(i_2).EnHgt) / 2 * Length
                        Hairetsu.stTrape1_2(i_2).Lngth = Length

                        i_2 = i_2 + 1
                    End If


                ElseIf i < ScndNum Then
                    Hairetsu.stLIneSp1_2(i_2).StPoint.ptX = PtX1_1
                    Hairetsu.stLIneSp1_2(i_2).StPoint.ptY = PtY1_1
                    Hairetsu.stLIneSp1_2(i_2).EnPoint.ptX = PtX2_1
                    Hairetsu.stLIneSp1_2(i_2).EnPoint.ptY = PtY2_1
                    Hairetsu.stTrape1_2(i_2).StHgt = StHgt
                    Hairetsu.stTrape1_2(i_2).EnHgt = EnHgt
                    Hairetsu.stTrape1_2(i_2).SqrSum = (Hairetsu.stTrape1_2(i_2).StHgt + Hairetsu.stTrape1_2(i_2).EnHgt) / 2 * OrgLength
                    Hairetsu.stTrape1_2(i_2).Lngth = OrgLength
                    i_2 = i_2 + 1

                ElseIf i = ScndNum Then

                    ' With SptRnn 1 the crossing is this line's start point, so the line itself
                    ' stays whole and goes to group 1.
                    If SptRnn = 1 Then

                        Dim Pt1PtX, Pt1PtY As Double
                        Pt1PtX = PtX1_1
                        Pt1PtY = PtY1_1

                        ' Setting the end of the split line started at FstNum completes it, so
                        ' only now can its length and area be computed.
                        Hairetsu.stLIneSp1_1(1).EnPoint.ptX = Pt1PtX
                        Hairetsu.stLIneSp1_1(1).EnPoint.ptY = Pt1PtY
                        Hairetsu.stTrape1_1(1).EnHgt = 3000 + sMinHgt * 1000
                        Length = Val(Format(Math.Sqrt(((Hairetsu.stLIneSp1_1(1).StPoint.ptX - Pt1PtX) ^ 2 + (Hairetsu.stLIneSp1_1(1).StPoint.ptY - Pt1PtY) ^ 2)) / 1000, "0.000")) * 1000
                        Hairetsu.stTrape1_1(1).SqrSum = (Hairetsu.stTrape1_1(1).StHgt + Hairetsu.stTrape1_1(1).EnHgt) / 2 * Length
                        Hairetsu.stTrape1_1(1).Lngth = Length

                        ' Group 2 index 0 is the same split line in reverse. Its end was set at
                        ' FstNum, so filling its start completes it, and its measures are computed
                        ' here.
                        Hairetsu.stLIneSp1_2(0).StPoint.ptX = Pt1PtX
                        Hairetsu.stLIneSp1_2(0).StPoint.ptY = Pt1PtY
                        Hairetsu.stTrape1_2(0).StHgt = 3000 + sMinHgt * 1000
                        Length = Val(Format(Math.Sqrt(((Hairetsu.stLIneSp1_2(0).EnPoint.ptX - Pt1PtX) ^ 2 + (Hairetsu.stLIneSp1_2(0).EnPoint.ptY - Pt1PtY) ^ 2)) / 1000, "0.000")) * 1000
                        Hairetsu.stTrape1_2(0).SqrSum = (Hairetsu.stTrape1_2(0).StHgt + Hairetsu.stTrape1_2(0).EnHgt) / 2 * Length
                        Hairetsu.stTrape1_2(0).Lngth = Length

                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptX = Pt1PtX
                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptY = Pt1PtY
                        Hairetsu.stLIneSp1_1(i_1).EnPoint.ptX = PtX2_1
                        Hairetsu.stLIneSp1_1(i_1).EnPoint.ptY = PtY2_1

                        Hairetsu.stTrape1_1(i_1).StHgt = StHgt
                        Hairetsu.stTrape1_1(i_1).EnHgt = EnHgt
                        Hairetsu.stTrape1_1(i_1).SqrSum = (Hairetsu.stTrape1_1(i_1).StHgt + Hairetsu.stTrape1_1(i_1).EnHgt) / 2 * OrgLength
                        Hairetsu.stTrape1_1(i_1).Lngth = OrgLength

                        i_1 = i_1 + 1


                    ElseIf SptRnn = 2 Then

                        Dim Pt1PtX, Pt1PtY As Double


                        Dim HgtL2_1, Hgtw3_1 As Double

                        ' With sMinHgt 0, StHgt 5000 and EnHgt 2000, HgtL2_1 is 2 and Hgtw3_1 is
                        ' 1. The crossing then lies a third of the way back from the end point,
                        ' where the height is 3000.
                        HgtL2_1 = stTrapeSp(i).StHgt / 1000 - sMinHgt - 3
                        Hgtw3_1 = 3 - (stTrapeSp(i).EnHgt / 1000 - sMinHgt)


                        Pt1PtX = PtX2_1 + (PtX1_1 - PtX2_1) * Hgtw3_1 / (HgtL2_1 + Hgtw3_1)
                        Pt1PtY = PtY2_1 + (PtY1_1 - PtY2_1) * Hgtw3_1 / (HgtL2_1 + Hgtw3_1)

                        ' As with SptRnn 1, this completes the split line at group 1 index 1,
                        ' which now ends at the crossing inside the line.
                        Hairetsu.stLIneSp1_1(1).EnPoint.ptX = Pt1PtX
                        Hairetsu.stLIneSp1_1(1).EnPoint.ptY = Pt1PtY
                        Hairetsu.stTrape1_1(1).EnHgt = 3000 + sMinHgt * 1000
                        Length = Val(Format(Math.Sqrt(((Hairetsu.stLIneSp1_1(1).StPoint.ptX - Pt1PtX) ^ 2 + (Hairetsu.stLIneSp1_1(1).StPoint.ptY - Pt1PtY) ^ 2)) / 1000, "0.000")) * 1000
                        Hairetsu.stTrape1_1(1).SqrSum = (Hairetsu.stTrape1_1(1).StHgt + Hairetsu.stTrape1_1(1).EnHgt) / 2 * Length
                        Hairetsu.stTrape1_1(1).Lngth = Length

                        ' The lower part, from the crossing to the end, follows the split line in
                        ' group 1.
                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptX = Pt1PtX
                        Hairetsu.stLIneSp1_1(i_1).StPoint.ptY = Pt1PtY
                        Hairetsu.stLIneSp1_1(i_1).EnPoint.ptX = PtX2_1
                        Hairetsu.stLIneSp1_1(i_1).EnPoint.ptY = PtY2_1
                        Hairetsu.stTrape1_1(i_1).StHgt = 3000 + sMinHgt * 1000
                        Hairetsu.stTrape1_1(i_1).EnHgt = EnHgt
                        Length = Val(Format(Math.Sqrt(((PtX2_1 - Pt1PtX) ^ 2 + (PtY2_1 - Pt1PtY) ^ 2)) / 1000, "0.000")) * 1000
                        Hairetsu.stTrape1_1(i_1).SqrSum = (Hairetsu.stTrape1_1(i_1).StHgt + Hairetsu.stTrape1_1(i_1).EnHgt) / 2 * Length
                        Hairetsu.stTrape1_1(i_1).Lngth = Length
                        i_1 = i_1 + 1


                        ' Group 2 index 0, the reverse split line, gets the crossing as its start,
                        ' and its length and area are completed.
                        Hairetsu.stLIneSp1_2(0).StPoint.ptX = Pt1PtX
                        Hairetsu.stLIneSp1_2(0).StPoint.ptY = Pt1PtY
                        Hairetsu.stTrape1_2(0).StHgt = 3000 + sMinHgt * 1000
                        Length = Val(Format(Math.Sqrt(((Hairetsu.stLIneSp1_2(0).EnPoint.ptX - Pt1PtX) ^ 2 + (Hairetsu.stLIneSp1_2(0).EnPoint.ptY - Pt1PtY) ^ 2)) / 1000, "0.000")) * 1000
                        Hairetsu.stTrape1_2(0).SqrSum = (Hairetsu.stTrape1_2(0).StHgt + Hairetsu.stTrape1_2(0).EnHgt) / 2 * Length
                        Hairetsu.stTrape1_2(0).Lngth = Length

                        ' The upper part, from the start to the crossing, is the last piece of the
                        ' raised section and is appended to group 2.
                        Hairetsu.stLIneSp1_2(i_2).StPoint.ptX = PtX1_1
                        Hairetsu.stLIneSp1_2(i_2).StPoint.ptY = PtY1_1
                        Hairetsu.stLIneSp1_2(i_2).EnPoint.ptX = Pt1PtX
                        Hairetsu.stLIneSp1_2(i_2).EnPoint.ptY = Pt1PtY
                        Hairetsu.stTrape1_2(i_2).StHgt = StHgt
                        Hairetsu.stTrape1_2(i_2).EnHgt = 3000 + sMinHgt * 1000
                        Length = Val(Format(Math.Sqrt(((Pt1PtX - PtX1_1) ^ 2 + (Pt1PtY - PtY1_1) ^ 2)) / 1000, "0.000")) * 1000
                        Hairetsu.stTrape1_2(i_2).SqrSum = (Hairetsu.stTrape1_2(i_2).StHgt + Hairetsu.stTrape1_2(i_2).EnHgt) / 2 * Length
                        Hairetsu.stTrape1_2(i_2).Lngth = Length

                        i_2 = i_2 + 1


                    End If


                ElseIf i > ScndNum Then
                    ' Lines after the falling crossing are below the split level and continue
                    ' group 1 until the walk ends.
                    Hairetsu.stLIneSp1_1(i_1).StPoint.ptX = PtX1_1
                    Hairetsu.stLIneSp1_1(i_1).StPoint.ptY = PtY1_1
                    Hairetsu.stLIneSp1_1(i_1).EnPoint.ptX = PtX2_1
                    Hairetsu.stLIneSp1_1(i_1).EnPoint.ptY = PtY2_1
                    Hairetsu.stTrape1_1(i_1).StHgt = StHgt
                    Hairetsu.stTrape1_1(i_1).EnHgt = EnHgt
                    Hairetsu.stTrape1_1(i_1).SqrSum = (Hairetsu.stTrape1_1(i_1).StHgt + Hairetsu.stTrape1_1(i_1).EnHgt) / 2 * OrgLength
                    Hairetsu.stTrape1_1(i_1).Lngth = OrgLength
                    i_1 = i_1 + 1

                End If

            Next

            ReDim Preserve Hairetsu.stLIneSp1_1(i_1 - 2)
            ' Group 2 keeps every entry it received, because i_2 is one past its last index.
            ReDim Preserve Hairetsu.stLIneSp1_2(i_2 - 1)
            ReDim Preserve Hairetsu.stTrape1_1(i_1 - 2)
            ReDim Preserve Hairetsu.stTrape1_2(i_2 - 1)

        Else
            ' Without both crossings the method shows an error, calls Purge and closes the form;
            ' the output arrays keep the sizes set above.
            MessageBox.Show("分割線を特定できませんでした。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Call Purge()
            Me.Close()
        End If


    End Sub

End Class
