' Builds a line-based drawing script for a ground-level calculation and writes it over the file at
' sFilePathJ. It first edits the header lines already in Hairetsu.sArrayJ: it drops the first
' line, sets the "cn" entry and cuts the array at the first "#" line. It then appends layer and
' line attribute records, then "x1 y1 x2 y2" segments, "ch" text, "ci" circles, an "lc10" colour
' and "sl" fill records. The output covers the heading boxes and leaders, the elevation
' projections with their dimensions, and a summary table shifted to the right of the drawing.
' Every append writes into the array's spare last slot and then grows it by one, and a closing "#"
' fills that slot before the write. It reads stMidashi1, stPolyline1, stLine1, stTrape1, stTouei1,
' stTable1 and the sEach… and total strings, so these must already be filled and aligned by
' heading index.
Partial Public Class TextWork

    Sub TextOut1()

        Dim I As Integer
        Dim j As Integer
        Dim iCnt As Integer
        Dim sName As String
        Dim k As Integer
        Dim dTx1 As Double
        Dim dTy1 As Double
        Dim dTx2 As Double
        Dim dTy2 As Double
        Dim dTx3 As Double
        Dim dTy3 As Double
        Dim dTx4 As Double
        Dim dTy4 As Double
        Dim dCx As Double
        Dim dCy As Double
        Dim dTW As Double
        Dim dTH As Double
        Dim iLayerNum1 As Integer
        Dim dCalW As Double
        Dim dCalH As Double
        Dim iLngR As Integer
        Dim iLngG As Integer
        Dim iLngB As Integer
        Dim iColorCode As Integer
        Dim s1 As String
        Dim iCntr As Integer
        Dim sGouKei As String
        Dim dTate As Double
        Dim dYoko As Double
        Dim iShosu As Integer
        Dim iKeta As Integer
        Dim dCircleR As Single
        Dim dMaxLng As Double
        Dim iCol As Integer
        ' siOffset is never reassigned below, so it stays 0 in every overline position formula.
        Dim siOffset As Single = 0

        iCnt = UBound(Hairetsu.sArrayJ)
        ' The layer group is one hexadecimal-style character: "a" to "f" in either case map to 10
        ' to 15. Anything else goes through Val, so "3" gives 3 and a non-numeric string gives 0.
        If (sCngLayerG = "a") Or (sCngLayerG = "A") Then
            iLayerNum1 = 10
        ElseIf (sCngLayerG = "b") Or (sCngLayerG = "B") Then
            iLayerNum1 = 11
        ElseIf (sCngLayerG = "c") Or (sCngLayerG = "C") Then
            iLayerNum1 = 12
        ElseIf (sCngLayerG = "d") Or (sCngLayerG = "D") Then
            iLayerNum1 = 13
        ElseIf (sCngLayerG = "e") Or (sCngLayerG = "E") Then
            iLayerNum1 = 14
        ElseIf (sCngLayerG = "f") Or (sCngLayerG = "F") Then
            iLayerNum1 = 15
        Else
            iLayerNum1 = Val(sCngLayerG)
        End If
        ' The reciprocal of the group's iLyrNm entry is compared with the drawing scale iScale. A
        ' mismatch only shows a warning, and all output below is still computed with iScale.
        iCngScale = 1 / iLyrNm(iLayerNum1)
        If iCngScale = iScale Then
        Else
            MessageBox.Show("レイヤグループの縮尺が異なるため正しく描画できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' Every element moves down one slot and the last slot is then dropped, so the array's
        ' original first line is removed before the header is edited.
        For I = 0 To UBound(Hairetsu.sArrayJ) - 1
            Hairetsu.sArrayJ(I) = Hairetsu.sArrayJ(I + 1)
        Next
        ReDim Preserve Hairetsu.sArrayJ(UBound(Hairetsu.sArrayJ) - 1)
        iCnt = UBound(Hairetsu.sArrayJ)
        ' The scan does not stop at a match, so the last line starting with "cn" is the one
        ' replaced. If there is none, iCol stays 0 and the first line is overwritten with the "cn"
        ' value.
        iCol = 0
        For I = 0 To iCnt
            sName = Hairetsu.sArrayJ(I)
            If Left(sName, 2) = "cn" Then
                iCol = I
            End If
        Next
        Hairetsu.sArrayJ(iCol) = "cn" & Hairetsu.iCngTxtType
        ' Finds the first line starting with "#". Everything after it is discarded, and that line
        ' itself becomes the "lg" record. If no "#" line exists, k stays 0, only the first line is
        ' kept and it is then overwritten.
        k = 0
        iCnt = UBound(Hairetsu.sArrayJ)
        For I = 0 To iCnt
            sName = Hairetsu.sArrayJ(I)
            If Left(sName, 1) = "#" Then
                k = I
                Exit For
            End If
        Next
        ReDim Preserve Hairetsu.sArrayJ(k)
        iCnt = UBound(Hairetsu.sArrayJ)
        ' Append pattern used throughout: write into the last slot, then ReDim Preserve one
        ' larger. The array therefore always ends with an empty spare slot for the next record.
        ' Example: after a cut at k = 5, "lg" goes into slot 5 and the array grows to 0..6.
        Hairetsu.sArrayJ(iCnt) = "lg" & Hairetsu.sCngLayerG
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ly" & Hairetsu.sCngLayerY
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "lc" & Hairetsu.iCngLnType
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        iCnt = UBound(Hairetsu.sArrayJ)
        ' Line type 1 stays active for every segment until the projection loop switches to type 5
        ' for each GL line.
        Hairetsu.sArrayJ(iCnt) = "lt" & 1
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)

        ' Only element 1 of stLine1 becomes a plain segment here. Its coordinates are written as
        ' stored, unlike the box offsets below, which are divided by iScale.
        For I = 0 To UBound(Hairetsu.stLine1)
            If (I = 1) Then
                dTx1 = stLine1(I).StPoint.ptX
                dTy1 = stLine1(I).StPoint.ptY
                dTx2 = stLine1(I).EnPoint.ptX
                dTy2 = stLine1(I).EnPoint.ptY
                iCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
                ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            End If
        Next I
        ' One pass per heading I. stPolyline1, TblFlag1, stLine1 and stTrape1 are indexed with the
        ' same I, so each needs at least as many elements as stMidashi1.
        For I = 0 To UBound(Hairetsu.stMidashi1)
            ' TblFlag1 = 0 selects the stMBox template, with four box edges and two dividers. Any
            ' other value selects stMBox2, with four box edges and one divider.
            If Hairetsu.TblFlag1(I) = 0 Then
                For j = 0 To 3
                    ' A template point is an unscaled offset: BoxPst plus the template point,
                    ' divided by iScale and added to the heading's anchor. Example: anchor x 10,
                    ' BoxPst.ptX 500, edge start 200 and iScale 100 give 10 + 700 / 100 = 17.
                    dTx1 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox.Box(j).StPoint.ptX) / iScale
                    dTy1 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox.Box(j).StPoint.ptY) / iScale
                    dTx2 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox.Box(j).EnPoint.ptX) / iScale
                    dTy2 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox.Box(j).EnPoint.ptY) / iScale
                    iCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
                    ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                    ' For headings 1 and 2 a "①" goes at the first box edge's start X, raised a
                    ' quarter text height above its end Y.
                    If (I = 1) And (j = 0) Then
                        sName = "①"
                        iCnt = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & (dTy2 + (siTxtTypeH / iScale) * 0.25) & " " & 1 & " " & 0 & " " & """" & sName
                        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                    End If
                    ' With exactly two headings (UBound 1), heading 0 is marked as well. Heading 1
                    ' is already covered by the test above, so both headings get a mark.
                    If ((I = 2) And (j = 0)) Or ((UBound(Hairetsu.stMidashi1) = 1) And (I = 0) And (j = 0)) Then
                        sName = "①"
                        iCnt = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & (dTy2 + (siTxtTypeH / iScale) * 0.25) & " " & 1 & " " & 0 & " " & """" & sName
                        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                    End If
                Next j
                For j = 0 To 1
                    dTx1 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox.Sikir(j).StPoint.ptX) / iScale
                    dTy1 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox.Sikir(j).StPoint.ptY) / iScale
                    dTx2 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox.Sikir(j).EnPoint.ptX) / iScale
                    dTy2 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox.Sikir(j).EnPoint.ptY) / iScale
                    iCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
                    ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                Next j
            Else
                For j = 0 To 3
                    dTx1 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox2.Box(j).StPoint.ptX) / iScale
                    dTy1 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox2.Box(j).StPoint.ptY) / iScale
                    dTx2 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox2.Box(j).EnPoint.ptX) / iScale
                    dTy2 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox2.Box(j).EnPoint.ptY) / iScale
                    iCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
                    ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                    ' Same "①" placement rules as in the stMBox branch, applied to stMBox2's first
                    ' edge.
                    If (I = 1) And (j = 0) Then
                        sName = "①"
                        iCnt = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & (dTy2 + (siTxtTypeH / iScale) * 0.25) & " " & 1 & " " & 0 & " " & """" & sName
                        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                    End If
                    If ((I = 2) And (j = 0)) Or ((UBound(Hairetsu.stMidashi1) = 1) And (I = 0) And (j = 0)) Then
                        sName = "①"
                        iCnt = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & (dTy2 + (siTxtTypeH / iScale) * 0.25) & " " & 1 & " " & 0 & " " & """" & sName
                        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                    End If

                Next j
                ' The loop runs once because stMBox2 has only the divider Sikir(0) to draw.
                For j = 0 To 0
                    dTx1 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox2.Sikir(j).StPoint.ptX) / iScale
                    dTy1 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox2.Sikir(j).StPoint.ptY) / iScale
                    dTx2 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox2.Sikir(j).EnPoint.ptX) / iScale
                    dTy2 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox2.Sikir(j).EnPoint.ptY) / iScale
                    iCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
                    ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                Next j
            End If

            ' The Hikid offsets are added to the anchor without BoxPst, unlike the box parts, so
            ' the leaders do not move with the box position.
            For j = 0 To 1
                dTx1 = stPolyline1(I).ptX + stMidashi1(I).Hikid(j).StPoint.ptX / iScale
                dTy1 = stPolyline1(I).ptY + stMidashi1(I).Hikid(j).StPoint.ptY / iScale
                dTx2 = stPolyline1(I).ptX + stMidashi1(I).Hikid(j).EnPoint.ptX / iScale
                dTy2 = stPolyline1(I).ptY + stMidashi1(I).Hikid(j).EnPoint.ptY / iScale
                iCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
                ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                If (j = 0) Then
                    ' The dot at the first leader's start has a radius of one fifth of the text
                    ' height divided by iScale. For example, height 5 at iScale 100 gives 0.01.
                    dCircleR = ((siTxtTypeH / 5) / iScale)
                    iCnt = UBound(Hairetsu.sArrayJ)
                    ' A "ci" record holds the centre, the radius, and start and end angles of 0
                    ' and 360 for a full circle.
                    Hairetsu.sArrayJ(iCnt) = "ci" & " " & dTx1 & " " & dTy1 & " " & dCircleR & " " & 0 & " " & 360
                    ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                End If
            Next j
            If Hairetsu.TblFlag1(I) = 0 Then
                sName = stMidashi1(I).NumStr
                dTx1 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox.NumPst.ptX) / iScale
                dTy1 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox.NumPst.ptY) / iScale
                iCnt = UBound(Hairetsu.sArrayJ)
                ' A "ch" record holds x and y, then direction components 1 0 for horizontal text,
                ' then a double quote and the text.
                Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
                ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            Else
                sName = stMidashi1(I).NumStr
                dTx1 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox2.NumPst.ptX) / iScale
                dTy1 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox2.NumPst.ptY) / iScale
                iCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
                ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            End If
            ' The first-level text position always comes from stMBox, even for headings drawn with
            ' the stMBox2 box.
            sName = stMidashi1(I).Lvl1Str
            dTx1 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox.Lvl1Pst.ptX) / iScale
            dTy1 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox.Lvl1Pst.ptY) / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            ' Second-level text is written only for the stMBox layout.
            If Hairetsu.TblFlag1(I) = 0 Then
                sName = stMidashi1(I).Lvl2Str
                dTx1 = stPolyline1(I).ptX + (stMidashi1(I).BoxPst.ptX + stMBox.Lvl2Pst.ptX) / iScale
                dTy1 = stPolyline1(I).ptY + (stMidashi1(I).BoxPst.ptY + stMBox.Lvl2Pst.ptY) / iScale
                iCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
                ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            End If
            ' "#,###" adds thousands separators, so a length of 12345 becomes "12,345".
            sName = Format(stTrape1(I).Lngth, "#,###")
            dTx1 = stLine1(I).StPoint.ptX
            dTy1 = stLine1(I).StPoint.ptY
            dTx2 = stLine1(I).EnPoint.ptX
            dTy2 = stLine1(I).EnPoint.ptY
            ' dTW and dTH become the direction written into this label's "ch" record, and dCx and
            ' dCy start at the segment's midpoint.
            dTW = dTx2 - dTx1
            dTH = dTy2 - dTy1
            dCx = (dTx1 + dTx2) / 2
            dCy = (dTy1 + dTy2) / 2
            ' AxisToUnitC is called twice with the same points, once for each component that
            ' scales the centre shift.
            dCalW = MyCal.AxisToUnitC(dTx1, dTy1, dTx2, dTy2).amtX
            dCalH = MyCal.AxisToUnitC(dTx1, dTy1, dTx2, dTy2).amtY
            ' The direction is reversed for lines pointing down-left, steeply down-right or
            ' shallowly up-left. Lines pointing up-right, shallowly down-right or steeply up-left
            ' keep their direction. The reversing branches add the offset and the others subtract
            ' it, so relative to the final direction the centre always shifts the same way, by a
            ' quarter of the estimated text length.
            If (dTW <= 0) And (dTH < 0) Then
                dTW = dTW * -1
                dTH = dTH * -1
                ' Example: (0,0) to (-4,1) gives dTW -4 and dTH 1, a ratio of 0.25, so it is
                ' reversed to 4, -1. For "12,345" (length 6), siTxtTypeW 3 and iScale 100, the
                ' shift is 6 × 3 / 100 / 4 = 0.045 times dCalW and dCalH.
                dCx = dCx + (dCalW * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2
                dCy = dCy + (dCalH * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2
            ElseIf (dTW > 0) And (dTH < 0) Then
                If (Math.Abs(dTH / dTW)) > 1 Then
                    dTW = dTW * -1
                    dTH = dTH * -1
                    dCx = dCx + (dCalW * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2
                    dCy = dCy + (dCalH * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2
                Else
                    dCx = dCx + (dCalW * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2 * -1
                    dCy = dCy + (dCalH * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2 * -1
                End If
            ElseIf (dTW < 0) And (dTH >= 0) Then
                If (Math.Abs(dTH / dTW)) < 1 Then
                    dTW = dTW * -1
                    dTH = dTH * -1
                    dCx = dCx + (dCalW * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2
                    dCy = dCy + (dCalH * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2
                Else
                    dCx = dCx + (dCalW * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2 * -1
                    dCy = dCy + (dCalH * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2 * -1
                End If
            Else
                dCx = dCx + (dCalW * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2 * -1
                dCy = dCy + (dCalH * ((Len(sName) * siTxtTypeW) / iScale) / 2) / 2 * -1
            End If
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dCx & " " & dCy & " " & dTW & " " & dTH & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next
        ' Every polyline point adds to the sums, and all but a point at (0, 0) add to iCntr. The centre "①" is written only when there is more than one heading.
        dTx2 = 0
        dTy2 = 0
        iCntr = 0
        ' Points at the origin add nothing to the sums either, so the centre is the mean of the
        ' non-origin points. Example: (10,0), (20,30) and (0,0) give sums 30 and 30 over iCntr 2,
        ' so the centre is (15,15).
        For I = 0 To UBound(Hairetsu.stMidashi1)
            dTx1 = stPolyline1(I).ptX
            dTy1 = stPolyline1(I).ptY
            dTx2 = dTx2 + dTx1
            dTy2 = dTy2 + dTy1
            If (dTx1 = 0) And (dTy1 = 0) Then

            Else
                iCntr = iCntr + 1
            End If
        Next I
        If UBound(Hairetsu.stMidashi1) > 0 Then
            dCx = dTx2 / iCntr
            dCy = dTy2 / iCntr
            sName = "①"
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dCx & " " & dCy & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        End If
        ' Each projection's coordinates are used as stored, not divided by iScale. Its GL line is
        ' drawn in line type 5, and later records switch back to type 1.
        For I = 0 To UBound(Hairetsu.stTouei1)
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "lt" & 5
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            dTx1 = stTouei1(I).GL_Line.StPoint.ptX
            dTy1 = stTouei1(I).GL_Line.StPoint.ptY
            dTx2 = stTouei1(I).GL_Line.EnPoint.ptX
            dTy2 = stTouei1(I).GL_Line.EnPoint.ptY
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            sName = "▽設計GL"
            ' The GL label starts a quarter text width to the right of the line's start.
            dYoko = ((siTxtTypeW * 1.0) * 0.25) / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 + dYoko & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            ' Only the first projection gets a "①", placed at the GL start X plus that quarter
            ' width. Its Y is the higher of the end Ys of Square edges 0 and 1, or the GL start Y
            ' plus 1000 when both are below 1000. Example: ends at 800 and 1200 give 1200, and
            ' ends at 500 and 700 give GL Y + 1000.
            If I = 0 Then
                If (stTouei1(0).Square(0).EnPoint.ptY < 1000) And (stTouei1(0).Square(1).EnPoint.ptY < 1000) Then
                    dTy1 = stTouei1(0).GL_Line.StPoint.ptY + 1000
                ElseIf stTouei1(0).Square(0).EnPoint.ptY < stTouei1(0).Square(1).EnPoint.ptY Then
                    dTy1 = stTouei1(0).Square(1).EnPoint.ptY
                Else
                    dTy1 = stTouei1(0).Square(0).EnPoint.ptY
                End If
                sName = "①"
                iCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 + dYoko & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
                ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            End If
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "lt" & 1
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            ' Radius for the dimension-line end dots, half that of the leader dot. It is set here
            ' and used after the square loop.
            dCircleR = ((siTxtTypeH / 10) / iScale)
            For j = 0 To 3
                dTx1 = stTouei1(I).Square(j).StPoint.ptX
                dTy1 = stTouei1(I).Square(j).StPoint.ptY
                dTx2 = stTouei1(I).Square(j).EnPoint.ptX
                dTy2 = stTouei1(I).Square(j).EnPoint.ptY
                iCnt = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
                ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                ' Edge 0 is labelled with the start height and edge 1 with the end height, divided
                ' by 1000 and shown with three decimals (1250 gives "1.250"). They are written
                ' with direction 0 1 and lowered from the edge midpoint by siTxtTypeW × length / 4
                ' / iScale; for "1.250" with width 3 at iScale 100 that is 0.0375.
                If j = 0 Then
                    dCx = (dTx1 + dTx2) / 2
                    dCy = (dTy1 + dTy2) / 2
                    sName = Format(stTrape1(I).StHgt / 1000, "0.000")
                    dTate = (((siTxtTypeW * sName.Length) * 0.5) * 0.5) / iScale
                    iCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(iCnt) = "ch" & " " & dCx & " " & dCy - dTate & " " & 0 & " " & 1 & " " & """" & sName
                    ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                End If
                If j = 1 Then
                    dCx = (dTx1 + dTx2) / 2
                    dCy = (dTy1 + dTy2) / 2
                    sName = Format((stTrape1(I).EnHgt) / 1000, "0.000")
                    ' The end-height label is also moved right by 1.05 text widths.
                    dYoko = ((siTxtTypeW * 1.05) / iScale)
                    dTate = (((siTxtTypeW * sName.Length) * 0.5) * 0.5) / iScale
                    iCnt = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(iCnt) = "ch" & " " & dCx + dYoko & " " & dCy - dTate & " " & 0 & " " & 1 & " " & """" & sName
                    ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
                End If
            Next
            ' The main dimension line gets a dot at each end. Its length label is formatted as in
            ' the heading loop, sits on the start point's Y, and starts a quarter of its estimated
            ' width left of the midpoint.
            dTx1 = stTouei1(I).SunpMain.StPoint.ptX
            dTy1 = stTouei1(I).SunpMain.StPoint.ptY
            dTx2 = stTouei1(I).SunpMain.EnPoint.ptX
            dTy2 = stTouei1(I).SunpMain.EnPoint.ptY
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ci" & " " & dTx1 & " " & dTy1 & " " & dCircleR & " " & 0 & " " & 360
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ci" & " " & dTx2 & " " & dTy2 & " " & dCircleR & " " & 0 & " " & 360
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            iCnt = UBound(Hairetsu.sArrayJ)
            sName = Format(stTrape1(I).Lngth, "#,###")
            dYoko = ((siTxtTypeW * sName.Length) * 0.5) * 0.5 / iScale
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & (dTx1 + dTx2) / 2 - dYoko & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            dTx1 = stTouei1(I).SunpSubS.StPoint.ptX
            dTy1 = stTouei1(I).SunpSubS.StPoint.ptY
            dTx2 = stTouei1(I).SunpSubS.EnPoint.ptX
            dTy2 = stTouei1(I).SunpSubS.EnPoint.ptY
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            sName = stMidashi1(I).NumStr
            ' The number sits half a text width left of and 1.25 text heights below the tick's
            ' start point.
            dYoko = ((siTxtTypeW * 1.0) * 0.5) / iScale
            dTate = ((siTxtTypeH * 1.0) * 1.25) / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 - dYoko & " " & dTy1 - dTate & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            dTx1 = stTouei1(I).SunpSubE.StPoint.ptX
            dTy1 = stTouei1(I).SunpSubE.StPoint.ptY
            dTx2 = stTouei1(I).SunpSubE.EnPoint.ptX
            dTy2 = stTouei1(I).SunpSubE.EnPoint.ptY
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            If I = UBound(Hairetsu.stTouei1) Then
                sName = stMidashi1(0).NumStr
            Else
                sName = stMidashi1(I + 1).NumStr
            End If
            dYoko = ((siTxtTypeW * 1.0) * 0.5) / iScale
            dTate = ((siTxtTypeH * 1.0) * 1.25) / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 - dYoko & " " & dTy1 - dTate & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next
        ' Horizontal shift for the whole table: Hairetsu.dMaxLng plus three times the first GL
        ' line's end X. For example, 50 and 20 give 50 + 120 = 170. Table points are divided by
        ' iScale before this shift is added.
        dMaxLng = Hairetsu.dMaxLng + stTouei1(0).GL_Line.EnPoint.ptX * 2 * 1.5
        ' The "1" is placed half a text height right of and a third of a text width above the
        ' first row's start. The circle around it is centred a quarter character width to the
        ' right and 1.07 half-heights up, with a radius of 0.6 text heights.
        dTx1 = stTable1.Rows(0).StPoint.ptX / iScale + dMaxLng + (siTxtTypeH / iScale) / 2
        dTy1 = stTable1.Rows(0).StPoint.ptY / iScale + (siTxtTypeW / iScale) / 3
        dCx = dTx1
        dCy = dTy1
        sName = "1"
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dCx & " " & dCy & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ci" & " " & dCx + sName.ToString.Length * siTxtTypeW / iScale / 4 & " " & dCy + (siTxtTypeH / iScale) / 2 * 1.07 & " " & (siTxtTypeH / iScale * 1.2) / 2
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        ' Horizontal rules come from Rows and vertical rules from Columns, all shifted by dMaxLng.
        For I = 0 To UBound(Hairetsu.stTable1.Rows)
            dTx1 = stTable1.Rows(I).StPoint.ptX / iScale + dMaxLng
            dTy1 = stTable1.Rows(I).StPoint.ptY / iScale
            dTx2 = stTable1.Rows(I).EnPoint.ptX / iScale + dMaxLng
            dTy2 = stTable1.Rows(I).EnPoint.ptY / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next I
        For I = 0 To UBound(Hairetsu.stTable1.Columns)
            dTx1 = stTable1.Columns(I).StPoint.ptX / iScale + dMaxLng
            dTy1 = stTable1.Columns(I).StPoint.ptY / iScale
            dTx2 = stTable1.Columns(I).EnPoint.ptX / iScale + dMaxLng
            dTy2 = stTable1.Columns(I).EnPoint.ptY / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next I
        ' The three column headers sit at TopMdsPst(0), (1) and (2).
        sName = "範囲"
        dTx1 = stTable1.TopMdsPst(0).ptX / iScale + dMaxLng
        dTy1 = stTable1.TopMdsPst(0).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        sName = "周長(m)"
        dTx1 = stTable1.TopMdsPst(1).ptX / iScale + dMaxLng
        dTy1 = stTable1.TopMdsPst(1).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        sName = "面積(㎡)"
        dTx1 = stTable1.TopMdsPst(2).ptX / iScale + dMaxLng
        dTy1 = stTable1.TopMdsPst(2).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        ' Five content columns are filled from five string arrays, each loop bounded by its own
        ' array. CntnsPst therefore needs at least that many rows for each column index from 0 to
        ' 4.
        For I = 0 To UBound(Hairetsu.sEachRng1)
            sName = Hairetsu.sEachRng1(I)
            dTx1 = stTable1.CntnsPst(I, 0).ptX / iScale + dMaxLng
            dTy1 = stTable1.CntnsPst(I, 0).ptY / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next
        For I = 0 To UBound(Hairetsu.sEachLngth1)
            sName = Hairetsu.sEachLngth1(I)
            dTx1 = stTable1.CntnsPst(I, 1).ptX / iScale + dMaxLng
            dTy1 = stTable1.CntnsPst(I, 1).ptY / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next
        For I = 0 To UBound(Hairetsu.sEachCal1_1)
            sName = Hairetsu.sEachCal1_1(I)
            dTx1 = stTable1.CntnsPst(I, 2).ptX / iScale + dMaxLng
            dTy1 = stTable1.CntnsPst(I, 2).ptY / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next
        For I = 0 To UBound(Hairetsu.sEachCal1_2)
            sName = Hairetsu.sEachCal1_2(I)
            dTx1 = stTable1.CntnsPst(I, 3).ptX / iScale + dMaxLng
            dTy1 = stTable1.CntnsPst(I, 3).ptY / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next
        For I = 0 To UBound(Hairetsu.sEachSum1)
            sName = Hairetsu.sEachSum1(I)
            dTx1 = stTable1.CntnsPst(I, 4).ptX / iScale + dMaxLng
            dTy1 = stTable1.CntnsPst(I, 4).ptY / iScale
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next
        ' The total row uses BtmSum1Pst and the ratio row uses BtmSum2Pst. After the last one,
        ' dTx1 and dTy1 still hold the BtmSum2Pst(2) position, which anchors all the strokes
        ' below.
        sName = "合計"
        dTx1 = stTable1.BtmSum1Pst(0).ptX / iScale + dMaxLng
        dTy1 = stTable1.BtmSum1Pst(0).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        sName = sTotalLng1
        dTx1 = stTable1.BtmSum1Pst(1).ptX / iScale + dMaxLng
        dTy1 = stTable1.BtmSum1Pst(1).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        sName = sTotalSum1
        dTx1 = stTable1.BtmSum1Pst(2).ptX / iScale + dMaxLng
        dTy1 = stTable1.BtmSum1Pst(2).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        sName = "面積／周長"
        dTx1 = stTable1.BtmSum2Pst(0).ptX / iScale + dMaxLng
        dTy1 = stTable1.BtmSum2Pst(0).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        sName = sLastCal1
        dTx1 = stTable1.BtmSum2Pst(1).ptX / iScale + dMaxLng
        dTy1 = stTable1.BtmSum2Pst(1).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        sName = sAverage1
        dTx1 = stTable1.BtmSum2Pst(2).ptX / iScale + dMaxLng
        dTy1 = stTable1.BtmSum2Pst(2).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        ' iShosu is 1 when the average text ends in "000". Every conditional stroke block below
        ' requires it to be 0.
        If Right(sName, 3) = "000" Then
            iShosu = 1
        Else
            iShosu = 0
        End If
        ' Double.Parse throws a FormatException for non-numeric text, while Val returns 0. Floor
        ' rounds toward negative infinity, so "-1234.5" gives "-1235".
        sGouKei = Math.Floor(Double.Parse(sName)).ToString
        ' iKeta is the integer-part length, raised by one when it has 4 to 6 digits; for negatives
        ' the minus sign counts toward the length. Examples: "1234.567" gives "1234", iKeta 5;
        ' "-1234.5" gives "-1235", iKeta 6; "123.4" gives iKeta 3.
        If Val(sName) < 0 Then
            If sGouKei.Length = 0 Then
                iKeta = 0
            ElseIf sGouKei.Length = 5 Then
                iKeta = 6
            ElseIf sGouKei.Length = 6 Then
                iKeta = 7
            ElseIf sGouKei.Length = 7 Then
                iKeta = 8
            Else
                iKeta = sGouKei.Length
            End If
        Else
            If sGouKei.Length = 0 Then
                iKeta = 0
            ElseIf sGouKei.Length = 4 Then
                iKeta = 5
            ElseIf sGouKei.Length = 5 Then
                iKeta = 6
            ElseIf sGouKei.Length = 6 Then
                iKeta = 7
            Else
                iKeta = sGouKei.Length
            End If
        End If

        ' Each stroke runs from the top of a character cell at position iKeta + 4 + n down to the
        ' baseline at the next cell edge, minus half a spacing. The cell width is (siTxtTypeW +
        ' siTxtTypeD) / iScale / 2. For negative values, n = -3 needs both the 4th and 5th
        ' characters from the right of sAverage1 to be "9" and writes the 5th character from the
        ' right of sAvrGL1, 1.25 text heights below.
        If (Val(sName) < 0) And (iShosu = 0) And (Left(Right(sAverage1, 4), 1) = "9") And (Left(Right(sAverage1, 5), 1) = "9") Then
            dCx = dTx1 + ((iKeta + 3 + 1) + siOffset - 3.0F) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            dCy = dTy1 + siTxtTypeH / iScale
            dCalW = dTx1 + ((iKeta + 3 + 1) + siOffset - 3.0F + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - (siTxtTypeD / iScale) / 2
            dCalH = dTy1
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = dCx & " " & dCy & " " & dCalW & " " & dCalH
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            dCx = dTx1 + ((iKeta + 3 + 1) + siOffset - 3.0F) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            dCy = dTy1 - (siTxtTypeH / iScale) * 1.25
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dCx & " " & dCy & " " & 1 & " " & 0 & " " & """" & Left(Right(sAvrGL1, 5), 1)
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        End If
        ' n = -2 needs only the 4th character from the right to be "9" and writes sAvrGL1's 4th
        ' character from the right.
        If (Val(sName) < 0) And (iShosu = 0) And (Left(Right(sAverage1, 4), 1) = "9") Then
            dCx = dTx1 + ((iKeta + 3 + 1) + siOffset - 2.0F) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            dCy = dTy1 + siTxtTypeH / iScale
            dCalW = dTx1 + ((iKeta + 3 + 1) + siOffset - 2.0F + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - (siTxtTypeD / iScale) / 2
            dCalH = dTy1
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = dCx & " " & dCy & " " & dCalW & " " & dCalH
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            dCx = dTx1 + ((iKeta + 3 + 1) + siOffset - 2.0F) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            dCy = dTy1 - (siTxtTypeH / iScale) * 1.25
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dCx & " " & dCy & " " & 1 & " " & 0 & " " & """" & Left(Right(sAvrGL1, 4), 1)
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        End If
        ' n = -1 needs only a negative value not ending in "000" and writes sAvrGL1's 3rd
        ' character from the right.
        If (Val(sName) < 0) And (iShosu = 0) Then
            dCx = dTx1 + ((iKeta + 3 + 1) + siOffset - 1.0F) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            dCy = dTy1 + siTxtTypeH / iScale
            dCalW = dTx1 + ((iKeta + 3 + 1) + siOffset - 1.0F + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - (siTxtTypeD / iScale) / 2
            dCalH = dTy1
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = dCx & " " & dCy & " " & dCalW & " " & dCalH
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
            dCx = dTx1 + ((iKeta + 3 + 1) + siOffset - 1.0F) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            dCy = dTy1 - (siTxtTypeH / iScale) * 1.25
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "ch" & " " & dCx & " " & dCy & " " & 1 & " " & 0 & " " & """" & Left(Right(sAvrGL1, 3), 1)
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        End If
        ' Strokes at n = 0, 1 and 2 are written whatever the value. Example: iKeta 5, siTxtTypeW
        ' 3, siTxtTypeD 0.5 and iScale 100 give a cell of 0.0175, so this stroke runs from dTx1 +
        ' 0.1575 at the top to dTx1 + 0.1725 at the baseline.
        dCx = dTx1 + ((iKeta + 3 + 1) + siOffset) * (siTxtTypeW + siTxtTypeD) / iScale / 2
        dCy = dTy1 + siTxtTypeH / iScale
        dCalW = dTx1 + ((iKeta + 3 + 1) + siOffset + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - (siTxtTypeD / iScale) / 2
        dCalH = dTy1
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = dCx & " " & dCy & " " & dCalW & " " & dCalH
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        dCx = dTx1 + ((iKeta + 3 + 1) + siOffset + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
        dCy = dTy1 + siTxtTypeH / iScale
        dCalW = dTx1 + ((iKeta + 3 + 1) + siOffset + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - (siTxtTypeD / iScale) / 2
        dCalH = dTy1
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = dCx & " " & dCy & " " & dCalW & " " & dCalH
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        dCx = dTx1 + ((iKeta + 3 + 1) + siOffset + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
        dCy = dTy1 + siTxtTypeH / iScale
        dCalW = dTx1 + ((iKeta + 3 + 1) + siOffset + 1 + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - (siTxtTypeD / iScale) / 2
        dCalH = dTy1
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = dCx & " " & dCy & " " & dCalW & " " & dCalH
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        ' The ground-level caption and the sAvrGL1 value sit at BtmSum3Pst(0) and (1).
        sName = "地盤面①"
        dTx1 = stTable1.BtmSum3Pst(0).ptX / iScale + dMaxLng
        dTy1 = stTable1.BtmSum3Pst(0).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        sName = sAvrGL1
        dTx1 = stTable1.BtmSum3Pst(1).ptX / iScale + dMaxLng
        dTy1 = stTable1.BtmSum3Pst(1).ptY / iScale
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "ch" & " " & dTx1 & " " & dTy1 & " " & 1 & " " & 0 & " " & """" & sName
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)

        ' 項目色の指定
        If Hairetsu.iColor = 1 Then
            ' iColor values 1 to 10 pick grey levels from 77 up to 242. Any other value leaves
            ' iColorCode at its initial 0.
            iColorCode = 77
        ElseIf Hairetsu.iColor = 2 Then
            iColorCode = 103
        ElseIf Hairetsu.iColor = 3 Then
            iColorCode = 128
        ElseIf Hairetsu.iColor = 4 Then
            iColorCode = 166
        ElseIf Hairetsu.iColor = 5 Then
            iColorCode = 179
        ElseIf Hairetsu.iColor = 6 Then
            iColorCode = 191
        ElseIf Hairetsu.iColor = 7 Then
            iColorCode = 204
        ElseIf Hairetsu.iColor = 8 Then
            iColorCode = 217
        ElseIf Hairetsu.iColor = 9 Then
            iColorCode = 229
        ElseIf Hairetsu.iColor = 10 Then
            iColorCode = 242
        End If
        iLngR = iColorCode : iLngG = iColorCode : iLngB = iColorCode
        ' Equal red, green and blue are packed as R + G×256 + B×65536. Example: 77 gives 77 +
        ' 19712 + 5046272 = 5066061, which is written in the "lc10" record.
        iColorCode = iLngR + (iLngG * 256) + (iLngB * 256 * 256)
        s1 = iColorCode.ToString
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "lc10" & " " & s1
        ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        ' One "sl" fill per projection, with corners in the order Square(0) start, Square(0) end,
        ' Square(1) end, Square(1) start. Taking edge 1 end-first keeps the outline from crossing
        ' itself when edges 0 and 1 point the same way.
        For I = 0 To UBound(Hairetsu.stTouei1)
            dTx1 = stTouei1(I).Square(0).StPoint.ptX
            dTy1 = stTouei1(I).Square(0).StPoint.ptY
            dTx2 = stTouei1(I).Square(0).EnPoint.ptX
            dTy2 = stTouei1(I).Square(0).EnPoint.ptY
            dTx3 = stTouei1(I).Square(1).EnPoint.ptX
            dTy3 = stTouei1(I).Square(1).EnPoint.ptY
            dTx4 = stTouei1(I).Square(1).StPoint.ptX
            dTy4 = stTouei1(I).Square(1).StPoint.ptY
            iCnt = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iCnt) = "sl" & " " & dTx1 & " " & dTy1 & " " & dTx2 & " " & dTy2 & " " & dTx3 & " " & dTy3 & " " & dTx4 & " " & dTy4
            ReDim Preserve Hairetsu.sArrayJ(iCnt + 1)
        Next
        ' The "#" fills the spare slot without growing the array, so it becomes the file's last
        ' line. It uses the same "#" prefix the cut near the start searches for.
        iCnt = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iCnt) = "#"

        ' WriteAllLines replaces any existing file. Encoding.Default is the system ANSI code page
        ' on .NET Framework and UTF-8 on .NET Core and later, which decides how the Japanese
        ' labels are encoded.
        System.IO.File.WriteAllLines(sFilePathJ, Hairetsu.sArrayJ, System.Text.Encoding.Default)
    End Sub

End Class
