' Splits a closed ring of profile segments at a level 3 m below sMaxHgt and writes the two pieces
' into the shared Hairetsu arrays. Set 1 holds the part at or above the level and set 2 the part
' below it. SepFrmMaxlbl doubles the ring so scans can wrap around. It then finds where the
' profile first comes down to the level and where it next rises back, and walks one lap from the
' first point, cutting the two boundary segments at their crossings. Both sets are closed by a
' segment along the level, every stored segment gets a length and trapezoid area, and iFrstNum
' reports where original segment 0 lands in set 1.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' stTrape must have at least as many entries as stLine, because entry i of each describes the
    ''' same segment. The result is returned only through the four Hairetsu split arrays and
    ''' iFrstNum.
    ''' </summary>
    Private Sub SepFrmMaxlbl(stLine() As Hairetsu.Line, stTrape() As Hairetsu.Trape, sMaxHgt As Single, ByRef iFrstNum As Integer)
        ' The split level expressed relative to sMaxHgt in metres. The literal -3 in the first
        ' search is the same value.
        Const aCrossLine As Double = -3
        Dim i As Integer
        Dim iLnMaxN As Integer = UBound(stLine)
        ' Upper bound of the doubled arrays. For example, 5 segments (UBound 4) give 10 entries
        ' with an upper bound of 9.
        Dim iLnMaxNDoubs As Integer = iLnMaxN * 2 + 1
        Dim iCountUpNum As Integer
        Dim iCountDnNum As Integer
        Dim stPt0 As Double
        Dim stPt1 As Double
        Dim edPt0 As Double
        Dim edPt1 As Double
        Dim dCPt0 As Double
        Dim dCPt1 As Double
        Dim iTopNum As Integer
        Dim iTopSpec As Integer
        Dim iBtmNum As Integer
        Dim iBtmSpec As Integer
        Dim iCount As Integer
        Dim dCrossStHgt As Double
        Dim dCrossEdHgt As Double
        Dim dCrossSameStHgt As Double
        Dim dCrossSameEnHgt As Double
        Dim dCrossAftHgt As Double
        Dim dCrossLength As Double
        Dim dLength As Double
        Dim dSepStHgt As Double
        Dim dSepEdHgt As Double
        ' Local copies that hold only the fields the split reads; other fields of the input
        ' structures are not carried over.
        Dim stLIneSp1_12(iLnMaxNDoubs) As Hairetsu.Line
        Dim stTrape1_12(iLnMaxNDoubs) As Hairetsu.Trape
        ' ReDim without Preserve discards any earlier results in the shared trapezoid arrays. They
        ' are sized generously here and trimmed to the real counts at the end.
        ReDim Hairetsu.stTrape1_1(iLnMaxNDoubs)
        ReDim Hairetsu.stTrape1_2(iLnMaxNDoubs)
        For i = 0 To iLnMaxN
            stLIneSp1_12(i).StPoint.PtX = stLine(i).StPoint.PtX
            stLIneSp1_12(i).StPoint.PtY = stLine(i).StPoint.PtY
            stLIneSp1_12(i).EnPoint.PtX = stLine(i).EnPoint.PtX
            stLIneSp1_12(i).EnPoint.PtY = stLine(i).EnPoint.PtY
            stTrape1_12(i).StHgt = stTrape(i).StHgt
            stTrape1_12(i).EnHgt = stTrape(i).EnHgt
            stTrape1_12(i).SameStHgt = stTrape(i).SameStHgt
            stTrape1_12(i).SameEnHgt = stTrape(i).SameEnHgt
            stTrape1_12(i).PreHgt = stTrape(i).PreHgt
            stTrape1_12(i).AftHgt = stTrape(i).AftHgt
            stTrape1_12(i).Lngth = stTrape(i).Lngth
        Next
        ' The second copy starts at offset iLnMaxN + 1, so indices j and j + iLnMaxN + 1 hold the
        ' same original segment. This lets a lap that starts at any segment run forward without
        ' wrapping the index.
        For i = 0 To iLnMaxN
            stLIneSp1_12(iLnMaxN + i + 1).StPoint.PtX = stLine(i).StPoint.PtX
            stLIneSp1_12(iLnMaxN + i + 1).StPoint.PtY = stLine(i).StPoint.PtY
            stLIneSp1_12(iLnMaxN + i + 1).EnPoint.PtX = stLine(i).EnPoint.PtX
            stLIneSp1_12(iLnMaxN + i + 1).EnPoint.PtY = stLine(i).EnPoint.PtY
            stTrape1_12(iLnMaxN + i + 1).StHgt = stTrape(i).StHgt
            stTrape1_12(iLnMaxN + i + 1).EnHgt = stTrape(i).EnHgt
            stTrape1_12(iLnMaxN + i + 1).SameStHgt = stTrape(i).SameStHgt
            stTrape1_12(iLnMaxN + i + 1).SameEnHgt = stTrape(i).SameEnHgt
            stTrape1_12(iLnMaxN + i + 1).PreHgt = stTrape(i).PreHgt
            stTrape1_12(iLnMaxN + i + 1).AftHgt = stTrape(i).AftHgt
            stTrape1_12(iLnMaxN + i + 1).Lngth = stTrape(i).Lngth
        Next
        ' Finds the first segment where the profile drops to the split level. iTopSpec 3 means it
        ' meets the level at the segment end, and 2 means it crosses inside the segment. Heights
        ' are stored in millimetres and sMaxHgt is in metres, hence the division by 1000; the
        ' differences are rounded to the millimetre so that a point on the level equals -3.
        For i = 0 To iLnMaxNDoubs
            dCrossStHgt = Math.Round(stTrape1_12(i).StHgt / 1000 - sMaxHgt, 3)
            dCrossEdHgt = Math.Round(stTrape1_12(i).EnHgt / 1000 - sMaxHgt, 3)
            dCrossSameEnHgt = Math.Round(stTrape1_12(i).SameEnHgt / 1000 - sMaxHgt, 3)
            dCrossAftHgt = Math.Round(stTrape1_12(i).AftHgt / 1000 - sMaxHgt, 3)

            ' The three spec 3 tests differ in which neighbouring height confirms the drop:
            ' SameEnHgt on the level, SameEnHgt below it, or AftHgt below it when the segment ends
            ' exactly on the level.
            If dCrossEdHgt > -3 And dCrossSameEnHgt = aCrossLine Then
                iTopNum = i : iTopSpec = 3 : iCount = 1 : Exit For
            ElseIf dCrossEdHgt >= -3 And dCrossSameEnHgt < aCrossLine Then
                iTopNum = i : iTopSpec = 3 : iCount = 1 : Exit For
            ElseIf dCrossStHgt >= aCrossLine And dCrossEdHgt = aCrossLine And dCrossSameEnHgt = aCrossLine And dCrossAftHgt < aCrossLine Then
                iTopNum = i : iTopSpec = 3 : iCount = 1 : Exit For
            ElseIf dCrossStHgt > aCrossLine And dCrossEdHgt < -3 Then
                iTopNum = i : iTopSpec = 2 : iCount = 1 : Exit For
            End If
        Next
        ' Only the first rise after the top segment counts. Because the array is doubled, this
        ' rise can lie before the top segment in the original order. If nothing matches, iCount
        ' stays at 1 and the split is rejected.
        For i = iTopNum + 1 To iLnMaxNDoubs
            dCrossStHgt = Math.Round(stTrape1_12(i).StHgt / 1000 - sMaxHgt, 3)
            dCrossEdHgt = Math.Round(stTrape1_12(i).EnHgt / 1000 - sMaxHgt, 3)
            dCrossSameStHgt = Math.Round(stTrape1_12(i).SameStHgt / 1000 - sMaxHgt, 3)

            ' Spec 1 means the profile is back at or above the level exactly at the start of
            ' segment i. Spec 2 means it rises through the level inside the segment.
            If dCrossSameStHgt <= aCrossLine And dCrossStHgt > aCrossLine Then
                iBtmNum = i : iBtmSpec = 1 : iCount += 1 : Exit For
            ElseIf dCrossStHgt = aCrossLine And dCrossEdHgt > aCrossLine Then
                iBtmNum = i : iBtmSpec = 1 : iCount += 1 : Exit For
            ElseIf dCrossStHgt < aCrossLine And dCrossEdHgt > aCrossLine Then
                iBtmNum = i : iBtmSpec = 2 : iCount += 1 : Exit For
            End If
        Next
        ' Fresh line arrays for both sets. Later code writes fixed indices 1 of set 1 and 0 of set
        ' 2, so these must be cleared here and not reused from a previous call.
        ReDim Hairetsu.stLIneSp1_1(iLnMaxN + 1 + 1)
        ReDim Hairetsu.stLIneSp1_2(iLnMaxN + 1 + 1)
        ' iCount reaches 2 only when both searches matched. If the first search fails, iTopNum and
        ' iCount stay 0, so a bottom match alone gives only 1.
        If iCount = 2 Then
            iCountUpNum = 0
            iCountDnNum = 0
            ' Runs iLnMaxN + 2 indices: one full lap starting at the top segment, plus the second
            ' copy of that top segment.
            For i = iTopNum To iTopNum + iLnMaxN + 1
                stPt0 = stLIneSp1_12(i).StPoint.PtX
                stPt1 = stLIneSp1_12(i).StPoint.PtY
                edPt0 = stLIneSp1_12(i).EnPoint.PtX
                edPt1 = stLIneSp1_12(i).EnPoint.PtY
                dCrossStHgt = stTrape1_12(i).StHgt
                dCrossEdHgt = stTrape1_12(i).EnHgt
                dCrossLength = stTrape1_12(i).Lngth

                ' This is recorded before segment i is stored, so iFrstNum is the upper-set
                ' position at which original segment 0 would be placed: at i = 0 when the scan
                ' starts on it, else at its second copy.
                If (i = iLnMaxN + 1 And iTopNum > 0) Or i = 0 Then
                    iFrstNum = iCountUpNum
                End If
                ' The top segment is always the first iteration. Its writes therefore land at set
                ' 1 indices 0 and 1 and at set 2 index 0, and the bottom branch depends on those
                ' fixed positions.
                If i = iTopNum Then
                    If iTopSpec = 3 Then
                        ' When the segment rises from below the split level, only the part above
                        ' it is kept. Start 1000, end 5000 and sMaxHgt 5 give a cut a quarter of
                        ' the way along, with the kept part starting at height 2000.
                        If dCrossEdHgt > dCrossStHgt AndAlso dCrossStHgt < -3000 + sMaxHgt * 1000 Then
                            dSepStHgt = -3000 + sMaxHgt * 1000 - dCrossStHgt
                            dSepEdHgt = dCrossEdHgt - dCrossStHgt
                            Hairetsu.stTrape1_1(iCountUpNum).StHgt = -3000 + sMaxHgt * 1000
                            Hairetsu.stTrape1_1(iCountUpNum).EnHgt = dCrossEdHgt
                            dCPt0 = stPt0 + (edPt0 - stPt0) * dSepStHgt / dSepEdHgt
                            dCPt1 = stPt1 + (edPt1 - stPt1) * dSepStHgt / dSepEdHgt
                            Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtX = dCPt0
                            Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtY = dCPt1
                            Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtX = edPt0
                            Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtY = edPt1
                            ' The length is rounded to a whole unit through a three-decimal
                            ' string. For example, 1234.5678 becomes "1.235" and then 1235.
                            dLength = Math.Sqrt((dCPt0 - edPt0) ^ 2 + (dCPt1 - edPt1) ^ 2) / 1000
                            dLength = Val(Format(dLength, "0.000")) * 1000
                            ' Trapezoid area: mean height times length. For example, heights 2000
                            ' and 5000 over a length of 3000 give 3500 × 3000.
                            Hairetsu.stTrape1_1(iCountUpNum).SqrSum = (Hairetsu.stTrape1_1(iCountUpNum).StHgt + Hairetsu.stTrape1_1(iCountUpNum).EnHgt) / 2 * dLength
                            Hairetsu.stTrape1_1(iCountUpNum).Lngth = dLength
                            iCountUpNum = iCountUpNum + 1
                        Else
                            Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtX = stPt0
                            Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtY = stPt1
                            Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtX = edPt0
                            Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtY = edPt1
                            Hairetsu.stTrape1_1(iCountUpNum).StHgt = dCrossStHgt
                            Hairetsu.stTrape1_1(iCountUpNum).EnHgt = dCrossEdHgt
                            Hairetsu.stTrape1_1(iCountUpNum).SqrSum = (Hairetsu.stTrape1_1(iCountUpNum).StHgt + Hairetsu.stTrape1_1(iCountUpNum).EnHgt) / 2 * dCrossLength
                            Hairetsu.stTrape1_1(iCountUpNum).Lngth = dCrossLength
                            iCountUpNum = iCountUpNum + 1
                        End If
                        ' Placeholder segment along the level, starting at the top crossing. Its
                        ' end point, EnHgt, length and area are filled in through index 1 when the
                        ' bottom segment is reached.
                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtX = edPt0
                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtY = edPt1
                        Hairetsu.stTrape1_1(iCountUpNum).StHgt = -3000 + sMaxHgt * 1000
                        iCountUpNum = iCountUpNum + 1

                        ' Set 2 starts with the same split line running the other way, ending at
                        ' the top crossing. Its start point is filled in at the bottom segment.
                        Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtX = edPt0
                        Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtY = edPt1
                        Hairetsu.stTrape1_2(iCountDnNum).EnHgt = -3000 + sMaxHgt * 1000
                        iCountDnNum = iCountDnNum + 1

                    ElseIf iTopSpec = 2 Then
                        ' Both differences are negative, and their ratio gives the fraction along
                        ' the segment. For example, sMaxHgt 10 (level 7 m), start 9000 and end
                        ' 4000 give -2 and -3, so the crossing is 0.4 of the way along, where the
                        ' height is 9 + 0.4 × (4 − 9) = 7.
                        dSepStHgt = sMaxHgt - stTrape1_12(i).StHgt / 1000 - 3
                        dSepEdHgt = 3 - (sMaxHgt - (stTrape1_12(i).EnHgt / 1000))
                        dCPt0 = stPt0 + (edPt0 - stPt0) * dSepStHgt / (dSepStHgt + dSepEdHgt)
                        dCPt1 = stPt1 + (edPt1 - stPt1) * dSepStHgt / (dSepStHgt + dSepEdHgt)

                        ' The part from the start to the crossing lies above the level, so it
                        ' stays in set 1 with its end height set to the level.
                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtX = stPt0
                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtY = stPt1
                        Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtY = dCPt1
                        Hairetsu.stTrape1_1(iCountUpNum).StHgt = dCrossStHgt
                        Hairetsu.stTrape1_1(iCountUpNum).EnHgt = -3000 + sMaxHgt * 1000
                        dLength = Math.Sqrt((dCPt0 - stPt0) ^ 2 + (dCPt1 - stPt1) ^ 2) / 1000
                        dLength = Val(Format(dLength, "0.000")) * 1000
                        Hairetsu.stTrape1_1(iCountUpNum).SqrSum = (Hairetsu.stTrape1_1(iCountUpNum).StHgt + Hairetsu.stTrape1_1(iCountUpNum).EnHgt) / 2 * dLength
                        Hairetsu.stTrape1_1(iCountUpNum).Lngth = dLength
                        iCountUpNum = iCountUpNum + 1

                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtY = dCPt1
                        Hairetsu.stTrape1_1(iCountUpNum).StHgt = -3000 + sMaxHgt * 1000
                        iCountUpNum = iCountUpNum + 1

                        Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtY = dCPt1
                        Hairetsu.stTrape1_2(iCountDnNum).EnHgt = -3000 + sMaxHgt * 1000
                        iCountDnNum = iCountDnNum + 1


                        ' The remainder below the level becomes the first real segment of set 2,
                        ' directly after the split-line placeholder.
                        Hairetsu.stLIneSp1_2(iCountDnNum).StPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_2(iCountDnNum).StPoint.PtY = dCPt1
                        Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtX = edPt0
                        Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtY = edPt1
                        Hairetsu.stTrape1_2(iCountDnNum).StHgt = -3000 + sMaxHgt * 1000
                        Hairetsu.stTrape1_2(iCountDnNum).EnHgt = dCrossEdHgt

                        dLength = Math.Sqrt((dCPt0 - edPt0) ^ 2 + (dCPt1 - edPt1) ^ 2) / 1000
                        dLength = Val(Format(dLength, "0.000")) * 1000
                        Hairetsu.stTrape1_2(iCountDnNum).SqrSum = (Hairetsu.stTrape1_2(iCountDnNum).StHgt + Hairetsu.stTrape1_2(iCountDnNum).EnHgt) / 2 * dLength
                        Hairetsu.stTrape1_2(iCountDnNum).Lngth = dLength
                        iCountDnNum = iCountDnNum + 1
                    End If
                ElseIf i < iBtmNum Then
                    Hairetsu.stLIneSp1_2(iCountDnNum).StPoint.PtX = stPt0
                    Hairetsu.stLIneSp1_2(iCountDnNum).StPoint.PtY = stPt1
                    Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtX = edPt0
                    Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtY = edPt1
                    Hairetsu.stTrape1_2(iCountDnNum).StHgt = dCrossStHgt
                    Hairetsu.stTrape1_2(iCountDnNum).EnHgt = dCrossEdHgt
                    Hairetsu.stTrape1_2(iCountDnNum).SqrSum = (Hairetsu.stTrape1_2(iCountDnNum).StHgt + Hairetsu.stTrape1_2(iCountDnNum).EnHgt) / 2 * dCrossLength
                    Hairetsu.stTrape1_2(iCountDnNum).Lngth = dCrossLength
                    iCountDnNum = iCountDnNum + 1
                ElseIf i = iBtmNum Then
                    ' With spec 1 the crossing is the start point of the bottom segment, so no cut
                    ' is needed and the whole segment goes to set 1.
                    If iBtmSpec = 1 Then
                        dCPt0 = stPt0
                        dCPt1 = stPt1
                        ' Closes the set 1 placeholder at the crossing. Both of its ends sit on
                        ' the level, so its area is the level height times its rounded length.
                        Hairetsu.stLIneSp1_1(1).EnPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_1(1).EnPoint.PtY = dCPt1
                        Hairetsu.stTrape1_1(1).EnHgt = -3000 + sMaxHgt * 1000
                        dLength = Math.Sqrt((Hairetsu.stLIneSp1_1(1).StPoint.PtX - dCPt0) ^ 2 + (Hairetsu.stLIneSp1_1(1).StPoint.PtY - dCPt1) ^ 2) / 1000
                        dLength = Val(Format(dLength, "0.000")) * 1000
                        Hairetsu.stTrape1_1(1).SqrSum = (Hairetsu.stTrape1_1(1).StHgt + Hairetsu.stTrape1_1(1).EnHgt) / 2 * dLength
                        Hairetsu.stTrape1_1(1).Lngth = dLength

                        ' Closes set 2's first segment at the same point, so both sets share one
                        ' split line between the two crossings.
                        Hairetsu.stLIneSp1_2(0).StPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_2(0).StPoint.PtY = dCPt1
                        Hairetsu.stTrape1_2(0).StHgt = -3000 + sMaxHgt * 1000
                        dLength = Math.Sqrt((Hairetsu.stLIneSp1_2(0).EnPoint.PtX - dCPt0) ^ 2 + (Hairetsu.stLIneSp1_2(0).EnPoint.PtY - dCPt1) ^ 2) / 1000
                        dLength = Val(Format(dLength, "0.000")) * 1000
                        Hairetsu.stTrape1_2(0).SqrSum = (Hairetsu.stTrape1_2(0).StHgt + Hairetsu.stTrape1_2(0).EnHgt) / 2 * dLength
                        Hairetsu.stTrape1_2(0).Lngth = dLength

                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtY = dCPt1
                        Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtX = edPt0
                        Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtY = edPt1
                        Hairetsu.stTrape1_1(iCountUpNum).StHgt = dCrossStHgt
                        Hairetsu.stTrape1_1(iCountUpNum).EnHgt = dCrossEdHgt
                        Hairetsu.stTrape1_1(iCountUpNum).SqrSum = (Hairetsu.stTrape1_1(iCountUpNum).StHgt + Hairetsu.stTrape1_1(iCountUpNum).EnHgt) / 2 * dCrossLength
                        Hairetsu.stTrape1_1(iCountUpNum).Lngth = dCrossLength
                        iCountUpNum = iCountUpNum + 1
                    ElseIf iBtmSpec = 2 Then
                        ' Mirror of the top interpolation, measured from the end point. For
                        ' example, sMaxHgt 10, start 5000 and end 8000 give -2 and -1, so the
                        ' crossing lies 1/3 of the way back from the end, where the height is 8 +
                        ' (5 − 8)/3 = 7.
                        dSepStHgt = 3 - (sMaxHgt - stTrape1_12(i).StHgt / 1000)
                        dSepEdHgt = sMaxHgt - stTrape1_12(i).EnHgt / 1000 - 3
                        dCPt0 = edPt0 + (stPt0 - edPt0) * dSepEdHgt / (dSepStHgt + dSepEdHgt)
                        dCPt1 = edPt1 + (stPt1 - edPt1) * dSepEdHgt / (dSepStHgt + dSepEdHgt)

                        ' Same closing of the set 1 placeholder as spec 1, but at the interpolated
                        ' interior point.
                        Hairetsu.stLIneSp1_1(1).EnPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_1(1).EnPoint.PtY = dCPt1
                        Hairetsu.stTrape1_1(1).EnHgt = -3000 + sMaxHgt * 1000
                        dLength = Math.Sqrt((Hairetsu.stLIneSp1_1(1).StPoint.PtX - dCPt0) ^ 2 + (Hairetsu.stLIneSp1_1(1).StPoint.PtY - dCPt1) ^ 2) / 1000
                        dLength = Val(Format(dLength, "0.000")) * 1000
                        Hairetsu.stTrape1_1(1).SqrSum = (Hairetsu.stTrape1_1(1).StHgt + Hairetsu.stTrape1_1(1).EnHgt) / 2 * dLength
                        Hairetsu.stTrape1_1(1).Lngth = dLength

                        ' The part from the crossing to the end rises above the level and
                        ' continues set 1.
                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtY = dCPt1
                        Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtX = edPt0
                        Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtY = edPt1
                        Hairetsu.stTrape1_1(iCountUpNum).StHgt = -3000 + sMaxHgt * 1000
                        Hairetsu.stTrape1_1(iCountUpNum).EnHgt = dCrossEdHgt

                        dLength = Math.Sqrt((dCPt0 - edPt0) ^ 2 + (dCPt1 - edPt1) ^ 2) / 1000
                        dLength = Val(Format(dLength, "0.000")) * 1000
                        Hairetsu.stTrape1_1(iCountUpNum).SqrSum = (Hairetsu.stTrape1_1(iCountUpNum).StHgt + Hairetsu.stTrape1_1(iCountUpNum).EnHgt) / 2 * dLength
                        Hairetsu.stTrape1_1(iCountUpNum).Lngth = dLength
                        iCountUpNum = iCountUpNum + 1

                        Hairetsu.stLIneSp1_2(0).StPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_2(0).StPoint.PtY = dCPt1
                        Hairetsu.stTrape1_2(0).StHgt = -3000 + sMaxHgt * 1000
                        dLength = Math.Sqrt((Hairetsu.stLIneSp1_2(0).EnPoint.PtX - dCPt0) ^ 2 + (Hairetsu.stLIneSp1_2(0).EnPoint.PtY - dCPt1) ^ 2) / 1000
                        dLength = Val(Format(dLength, "0.000")) * 1000
                        Hairetsu.stTrape1_2(0).SqrSum = (Hairetsu.stTrape1_2(0).StHgt + Hairetsu.stTrape1_2(0).EnHgt) / 2 * dLength
                        Hairetsu.stTrape1_2(0).Lngth = dLength

                        ' The part from the start to the crossing is below the level and becomes
                        ' the last segment of set 2.
                        Hairetsu.stLIneSp1_2(iCountDnNum).StPoint.PtX = stPt0
                        Hairetsu.stLIneSp1_2(iCountDnNum).StPoint.PtY = stPt1
                        Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtX = dCPt0
                        Hairetsu.stLIneSp1_2(iCountDnNum).EnPoint.PtY = dCPt1
                        Hairetsu.stTrape1_2(iCountDnNum).StHgt = dCrossStHgt
                        Hairetsu.stTrape1_2(iCountDnNum).EnHgt = -3000 + sMaxHgt * 1000
                        dLength = Math.Sqrt((dCPt0 - stPt0) ^ 2 + (dCPt1 - stPt1) ^ 2) / 1000
                        dLength = Val(Format(dLength, "0.000")) * 1000
                        Hairetsu.stTrape1_2(iCountDnNum).SqrSum = (Hairetsu.stTrape1_2(iCountDnNum).StHgt + Hairetsu.stTrape1_2(iCountDnNum).EnHgt) / 2 * dLength
                        Hairetsu.stTrape1_2(iCountDnNum).Lngth = dLength
                        iCountDnNum = iCountDnNum + 1
                    End If
                ElseIf i > iBtmNum Then
                    Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtX = stPt0
                    Hairetsu.stLIneSp1_1(iCountUpNum).StPoint.PtY = stPt1
                    Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtX = edPt0
                    Hairetsu.stLIneSp1_1(iCountUpNum).EnPoint.PtY = edPt1
                    Hairetsu.stTrape1_1(iCountUpNum).StHgt = dCrossStHgt
                    Hairetsu.stTrape1_1(iCountUpNum).EnHgt = dCrossEdHgt
                    Hairetsu.stTrape1_1(iCountUpNum).SqrSum = (Hairetsu.stTrape1_1(iCountUpNum).StHgt + Hairetsu.stTrape1_1(iCountUpNum).EnHgt) / 2 * dCrossLength
                    Hairetsu.stTrape1_1(iCountUpNum).Lngth = dCrossLength
                    iCountUpNum = iCountUpNum + 1
                End If
            Next
            ' The upper bound iCountUpNum − 2 drops the last set 1 entry written. When the lap
            ' ends past the bottom segment, that entry is the second copy of the top segment
            ' already stored at index 0. Set 2 keeps every entry written.
            ReDim Preserve Hairetsu.stLIneSp1_1(iCountUpNum - 2)
            ReDim Preserve Hairetsu.stLIneSp1_2(iCountDnNum - 1)
            ReDim Preserve Hairetsu.stTrape1_1(iCountUpNum - 2)
            ReDim Preserve Hairetsu.stTrape1_2(iCountDnNum - 1)
        Else
            ' If the split line cannot be identified, this shows an error, calls Purge and closes
            ' the form. It returns without setting iFrstNum or trimming the shared arrays.
            MessageBox.Show("分割線を特定できませんでした。", "エラー",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Call Purge() : Me.Close() : Exit Sub

        End If

    End Sub


End Class
