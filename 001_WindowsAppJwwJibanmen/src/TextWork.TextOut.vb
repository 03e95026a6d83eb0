' Rewrites a buffer of drawing command lines held in sArrayJ and saves it to sFilePathJ. The first
' line is dropped, the last "cn" line is replaced, and everything from the first "#" line on is
' cut off. Then layer, line-type, segment, circle, text and fill commands are appended for each
' heading and segment and for a summary table. Positions come from shared class state (heading
' templates stMidashi, stMBox and stMBox2; geometry in stPolyline, stLine, stTouei and stTrape;
' the table layout stTable; and preformatted result strings), so all of it must be filled before
' TextOut runs. Each append fills the last slot and then grows the array by one, keeping a blank
' spare slot at the end until a closing "#" goes into it just before saving.
Option Explicit On

Partial Public Class TextWork

    ''' <summary>
    ''' Takes no arguments and returns nothing; every input is read from class fields and the output
    ''' goes to a file. As built here, text commands are "ch x y a b" followed by a double quote and
    ''' the text, plain four-number lines are segments, and "ci x y r 0 360" lines are circles.
    ''' </summary>
    Public Sub TextOut()

        Dim iNumEnd As Integer
        Dim iLyrCpy As Integer

        '個別
        Dim WkX1 As Double
        Dim WkY1 As Double
        Dim WkX2 As Double
        Dim WkY2 As Double
        Dim WkX3 As Double
        Dim WkY3 As Double
        Dim WkX4 As Double
        Dim WkY4 As Double
        Dim WkX5 As Double
        Dim WkY5 As Double
        Dim WkX6 As Double
        Dim WkY6 As Double
        Dim WkAngleX As Double
        Dim WkAngleY As Double
        Dim iBngflg As Integer
        Dim sAvgFloor As String
        Dim iWholeAvg As Integer

        Dim ibl As Integer '配列数を保持
        Dim TrpCmd As String
        Dim irr As Integer
        Dim I As Integer
        Dim ArrI As String
        Dim iLastRow As Integer
        Dim AveRowAdjust As Single
        Dim dCircleR As Single
        Dim dMaxLngW As Double

        ' ibl is re-read from UBound before every append, because each ReDim Preserve changes the
        ' bound.
        ibl = UBound(sArrayJ, 1)

        '設計GL計算モード　マニホール(切土高)出力表の追加
        If sCngLayerG = "a" Or sCngLayerG = "A" Then
            ' Letters a to f, in either case, map to 10 to 15 like hexadecimal digits. Anything
            ' else goes through Val, so "3" gives 3 and a non-numeric string gives 0.
            iLyrCpy = 10
        ElseIf sCngLayerG = "b" Or sCngLayerG = "B" Then
            iLyrCpy = 11
        ElseIf sCngLayerG = "c" Or sCngLayerG = "C" Then
            iLyrCpy = 12
        ElseIf sCngLayerG = "d" Or sCngLayerG = "D" Then
            iLyrCpy = 13
        ElseIf sCngLayerG = "e" Or sCngLayerG = "E" Then
            iLyrCpy = 14
        ElseIf sCngLayerG = "f" Or sCngLayerG = "F" Then
            iLyrCpy = 15
        Else
            iLyrCpy = Val(sCngLayerG)
        End If

        ' The scale is the reciprocal of the layer group's iLyrNm entry; for example, an entry of
        ' 0.01 gives 100. A mismatch with iScale only shows a warning, and every coordinate below
        ' is still divided by iScale.
        iCngScale = 1 / iLyrNm(iLyrCpy)
        If iCngScale <> iScale Then
            MessageBox.Show("レイヤグループの縮尺が異なるため正しく描画できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If



        'データーの先頭を消す
        For I = 0 To ibl - 1
            ' Moves each element down one place, discarding element 0. The ReDim below then drops
            ' the last element, which is now a duplicate.
            sArrayJ(I) = sArrayJ(I + 1)
        Next

        ReDim Preserve sArrayJ(ibl - 1) '配列の大きさを変更

        '色設定をcn〜に変更
        ibl = UBound(sArrayJ, 1)
        For I = 0 To ibl
            ArrI = sArrayJ(I)

            ' The loop does not exit on a match, so the last "cn" line is the one rewritten with
            ' iCngTxtType. If no line starts with "cn", iBngflg keeps its initial 0 and element 0
            ' is rewritten.
            If Left(ArrI, 2) = "cn" Then
                iBngflg = I

            End If

        Next

        sArrayJ(iBngflg) = "cn" & iCngTxtType

        '****************

        iBngflg = 0 '0クリア
        ibl = UBound(sArrayJ, 1)
        For I = 0 To ibl
            ArrI = sArrayJ(I)
            ' Stops at the first "#" line. The array is cut so that this line becomes its last
            ' element, and the layer group command then overwrites it, so the old "#" and
            ' everything after it are gone. With no "#" line, only element 0 survives and is
            ' overwritten.
            If Left(ArrI, 1) = "#" Then
                iBngflg = I
                Exit For

            End If

        Next

        ReDim Preserve sArrayJ(iBngflg)

        ibl = UBound(sArrayJ, 1)
        ' The layer group, layer, line color and line type settings are written in this order
        ' ahead of all geometry.
        sArrayJ(ibl) = "lg" & sCngLayerG

        ReDim Preserve sArrayJ(ibl + 1)

        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ly" & sCngLayerY

        ReDim Preserve sArrayJ(ibl + 1)

        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "lc" & iCngLnType

        ReDim Preserve sArrayJ(ibl + 1)


        '-----ここから
        ibl = UBound(sArrayJ, 1)
        ' Line type 1 is used for the heading boxes. The segment loop switches to 5 for the GL
        ' line and back to 1 afterwards.
        sArrayJ(ibl) = "lt" & 1

        ReDim Preserve sArrayJ(ibl + 1)



        '計算書有り↓
        For I = 0 To UBound(stMidashi) '見出し情報をイテレート
            ' TblFlag(I) = 0 selects the stMBox template, with four edges and two dividers; any
            ' other value selects stMBox2, with four edges and one divider. Each point is the
            ' heading origin from stPolyline plus the box offset and template point divided by
            ' iScale. For example, origin 100, offset 20, template point 5 and iScale 100 give 100
            ' + 25 / 100 = 100.25.
            If TblFlag(I) = 0 Then
                For irr = 0 To 3
                    WkX1 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox.Box(irr).StPoint.ptX) / iScale
                    WkY1 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox.Box(irr).StPoint.ptY) / iScale
                    WkX2 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox.Box(irr).EnPoint.ptX) / iScale
                    WkY2 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox.Box(irr).EnPoint.ptY) / iScale

                    ibl = UBound(sArrayJ, 1)
                    sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2
                    ReDim Preserve sArrayJ(ibl + 1)

                Next irr

                For irr = 0 To 1

                    WkX1 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox.Sikir(irr).StPoint.ptX) / iScale
                    WkY1 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox.Sikir(irr).StPoint.ptY) / iScale
                    WkX2 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox.Sikir(irr).EnPoint.ptX) / iScale
                    WkY2 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox.Sikir(irr).EnPoint.ptY) / iScale

                    ibl = UBound(sArrayJ, 1)
                    sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2
                    ReDim Preserve sArrayJ(ibl + 1)

                Next irr
            Else
                '計算書なし高欄↓

                For irr = 0 To 3
                    WkX1 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox2.Box(irr).StPoint.ptX) / iScale
                    WkY1 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox2.Box(irr).StPoint.ptY) / iScale
                    WkX2 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox2.Box(irr).EnPoint.ptX) / iScale
                    WkY2 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox2.Box(irr).EnPoint.ptY) / iScale

                    ibl = UBound(sArrayJ, 1)
                    sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2
                    ReDim Preserve sArrayJ(ibl + 1)

                Next irr

                For irr = 0 To 0

                    WkX1 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox2.Sikir(irr).StPoint.ptX) / iScale
                    WkY1 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox2.Sikir(irr).StPoint.ptY) / iScale
                    WkX2 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox2.Sikir(irr).EnPoint.ptX) / iScale
                    WkY2 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox2.Sikir(irr).EnPoint.ptY) / iScale

                    ibl = UBound(sArrayJ, 1)
                    sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2
                    ReDim Preserve sArrayJ(ibl + 1)

                Next irr


            End If

            ' The two leader segments are scaled the same way but without BoxPst, so they are
            ' measured from the heading origin itself rather than from the box.
            For irr = 0 To 1

                'データウィンドウ間隔線　外　10ミリ
                WkX1 = stPolyline(I).ptX + stMidashi(I).Hikid(irr).StPoint.ptX / iScale
                WkY1 = stPolyline(I).ptY + stMidashi(I).Hikid(irr).StPoint.ptY / iScale
                WkX2 = stPolyline(I).ptX + stMidashi(I).Hikid(irr).EnPoint.ptX / iScale
                WkY2 = stPolyline(I).ptY + stMidashi(I).Hikid(irr).EnPoint.ptY / iScale

                ibl = UBound(sArrayJ, 1)
                sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2

                ReDim Preserve sArrayJ(ibl + 1)

                ' Only the first leader gets a circle, at its start point, with a radius of one
                ' fifth of the text height in drawing units; for example, height 3 at scale 100
                ' gives 0.006.
                If irr = 0 Then
                    '塗りつぶし追加
                    dCircleR = siTxtTypeH / 5 / iScale

                    ibl = UBound(sArrayJ, 1)
                    sArrayJ(ibl) = "ci " & WkX1 & " " & WkY1 & " " & dCircleR & " " & 0 & " " & 360
                    ReDim Preserve sArrayJ(ibl + 1)


                End If


            Next irr

            '計算書あり↓
            If TblFlag(I) = 0 Then
                ' The heading number goes at the NumPst of the same template used for the box, so
                ' the number lines up with the box that was drawn.
                TrpCmd = stMidashi(I).NumStr
                WkX1 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox.NumPst.ptX) / iScale
                WkY1 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox.NumPst.ptY) / iScale
                ibl = UBound(sArrayJ, 1)
                sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd

                ReDim Preserve sArrayJ(ibl + 1)
            Else
                '計算書なし↓
                TrpCmd = stMidashi(I).NumStr
                WkX1 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox2.NumPst.ptX) / iScale
                WkY1 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox2.NumPst.ptY) / iScale
                ibl = UBound(sArrayJ, 1)
                sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
                ReDim Preserve sArrayJ(ibl + 1)

            End If

            ' Level 1 text is placed from stMBox.Lvl1Pst for both templates, while level 2 text is
            ' written only for headings drawn with stMBox.
            TrpCmd = stMidashi(I).Lvl1Str
            WkX1 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox.Lvl1Pst.ptX) / iScale
            WkY1 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox.Lvl1Pst.ptY) / iScale
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
            ReDim Preserve sArrayJ(ibl + 1)


            If TblFlag(I) = 0 Then
                TrpCmd = stMidashi(I).Lvl2Str
                WkX1 = stPolyline(I).ptX + (stMidashi(I).BoxPst.ptX + stMBox.Lvl2Pst.ptX) / iScale
                WkY1 = stPolyline(I).ptY + (stMidashi(I).BoxPst.ptY + stMBox.Lvl2Pst.ptY) / iScale
                ibl = UBound(sArrayJ, 1)
                sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
                ReDim Preserve sArrayJ(ibl + 1)

            End If

            '下の段（距離の数値）

            TrpCmd = Format(stTrape(I).Lngth, "#,###")

            ' The segment length was formatted with thousands separators and no decimals, so
            ' 12345.6 becomes "12,346". A zero length formats to an empty string, which makes the
            ' shift below zero.
            WkX1 = stLine(I).StPoint.ptX
            WkY1 = stLine(I).StPoint.ptY
            WkX2 = stLine(I).EnPoint.ptX
            WkY2 = stLine(I).EnPoint.ptY



            ' WkX3 and WkY3 form the segment vector, later written as the text direction; WkX4 and
            ' WkY4 are the midpoint that anchors the label. WkAngleX and WkAngleY are the amtX and
            ' amtY returned by MyCal.AxisToUnitC for the same two points, which is called twice
            ' with identical arguments.
            WkX3 = WkX2 - WkX1
            WkY3 = WkY2 - WkY1
            WkX4 = (WkX1 + WkX2) / 2
            WkY4 = (WkY1 + WkY2) / 2
            WkAngleX = MyCal.AxisToUnitC(WkX1, WkY1, WkX2, WkY2).amtX
            WkAngleY = MyCal.AxisToUnitC(WkX1, WkY1, WkX2, WkY2).amtY

            ' The branches reverse the vector for segments pointing straight or steeply down, and
            ' for shallow up-left ones, so the written vector ends with either a positive x part
            ' or a rise of 45 degrees or more. Example: (0,0) to (-10,2) is up-left with |2 / -10|
            ' = 0.2 < 1, so the vector becomes (10,-2).
            If WkX3 <= 0 And WkY3 < 0 Then '向き↑↓
                WkX3 = WkX3 * -1
                WkY3 = WkY3 * -1
                ' Every branch moves the anchor from the midpoint by a quarter of the label width
                ' (characters × siTxtTypeW / iScale, halved twice): + when the vector was
                ' reversed, − when it was kept. For "1,234" with siTxtTypeW 2.5 and iScale 100,
                ' the shift is 5 × 2.5 / 100 / 4 = 0.03125.
                WkX4 = WkX4 + WkAngleX * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2
                WkY4 = WkY4 + WkAngleY * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2
            ElseIf WkX3 > 0 And WkY3 < 0 Then '向き↓→
                If Math.Abs(WkY3 / WkX3) > 1 Then
                    WkX3 = WkX3 * -1
                    WkY3 = WkY3 * -1
                    WkX4 = WkX4 + WkAngleX * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2
                    WkY4 = WkY4 + WkAngleY * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2
                Else
                    WkX4 = WkX4 + WkAngleX * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2 * -1
                    WkY4 = WkY4 + WkAngleY * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2 * -1

                End If

            ElseIf WkX3 < 0 And WkY3 >= 0 Then '向き←→
                If Math.Abs(WkY3 / WkX3) < 1 Then

                    WkX3 = WkX3 * -1
                    WkY3 = WkY3 * -1
                    WkX4 = WkX4 + WkAngleX * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2
                    WkY4 = WkY4 + WkAngleY * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2
                Else
                    WkX4 = WkX4 + WkAngleX * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2 * -1
                    WkY4 = WkY4 + WkAngleY * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2 * -1

                End If

            Else '向き←↑

                WkX4 = WkX4 + WkAngleX * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2 * -1
                WkY4 = WkY4 + WkAngleY * (Len(TrpCmd) * siTxtTypeW / iScale) / 2 / 2 * -1
            End If

            ibl = UBound(sArrayJ, 1)
            ' Unlike the other labels, this text command carries the segment vector instead of 1
            ' 0, so the number is written along the segment.
            sArrayJ(ibl) = "ch " & WkX4 & " " & WkY4 & " " & WkX3 & " " & WkY3 & " " & Chr(34) & TrpCmd
            ReDim Preserve sArrayJ(ibl + 1)
        Next

        WkX6 = 0
        WkY6 = 0

        iNumEnd = 0
        ' Every origin is added to the sums, and all but a point at (0, 0), which adds nothing,
        ' are counted. Example: (10, 20), (30, 40) and (0, 5) give sums 40 and 65, count 3,
        ' centre (13.333, 21.667).
        For I = 0 To UBound(stMidashi)

            WkX1 = stPolyline(I).ptX
            WkY1 = stPolyline(I).ptY
            WkX6 = WkX6 + WkX1
            WkY6 = WkY6 + WkY1

            If WkX1 <> 0 Or WkY1 <> 0 Then
                iNumEnd = iNumEnd + 1
            End If

        Next


        ' This needs at least two headings and a positive building number. If every origin is
        ' at (0, 0), iNumEnd is 0, and the Double division gives infinity or NaN rather than
        ' an exception.
        If UBound(stMidashi) > 0 And iBldNum > 0 Then


            WkX4 = WkX6 / iNumEnd
            WkY4 = WkY6 / iNumEnd

            '建物番号追加
            TrpCmd = iBldNum.ToString
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX4 & " " & WkY4 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
            ReDim Preserve sArrayJ(ibl + 1)

            '↓塗りつぶし追加
            ibl = UBound(sArrayJ, 1)
            ' The circle around the number is centred a quarter of the number's width to the right
            ' of the anchor and 0.535 text heights above it, with a radius of 0.6 text heights,
            ' all divided by iScale. Unlike the other circle lines, it carries no start and end
            ' angles.
            sArrayJ(ibl) = "ci " & WkX4 + TrpCmd.ToString.Length * siTxtTypeW / iScale / 4 & " " & WkY4 + siTxtTypeH / iScale / 2 * 1.07 & " " & siTxtTypeH / iScale * 1.2 / 2
            ReDim Preserve sArrayJ(ibl + 1)

        End If
        'ここまで

        For I = 0 To UBound(stTouei)


            ' The switch to line type 5 is repeated for each segment, because the previous
            ' iteration, like the heading section, ends on line type 1.
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "lt" & 5

            ReDim Preserve sArrayJ(ibl + 1)

            '--ここから
            '計算書有り↓

            WkX1 = stTouei(I).GL_Line.StPoint.ptX
            WkY1 = stTouei(I).GL_Line.StPoint.ptY
            WkX2 = stTouei(I).GL_Line.EnPoint.ptX
            WkY2 = stTouei(I).GL_Line.EnPoint.ptY


            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2

            ReDim Preserve sArrayJ(ibl + 1)

            TrpCmd = "▽設計GL"
            ' The GL label starts a quarter character width to the right of the GL line's start
            ' point, at the same y.
            WkX5 = siTxtTypeW * 0.25 / iScale
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 + WkX5 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd

            ReDim Preserve sArrayJ(ibl + 1)

            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "lt" & 1

            ReDim Preserve sArrayJ(ibl + 1)
            ' Radius of the dots at both ends of the main dimension line: one tenth of the text
            ' height in drawing units, half the radius of the leader dot.
            dCircleR = siTxtTypeH / 10 / iScale

            For irr = 0 To 3

                WkX1 = stTouei(I).Square(irr).StPoint.ptX
                WkY1 = stTouei(I).Square(irr).StPoint.ptY
                WkX2 = stTouei(I).Square(irr).EnPoint.ptX
                WkY2 = stTouei(I).Square(irr).EnPoint.ptY

                ibl = UBound(sArrayJ, 1)
                sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2

                ReDim Preserve sArrayJ(ibl + 1)

                ' Edge 0 gets the start height and edge 1 the end height, both from stTrape at the
                ' same index, so stTrape must have at least as many entries as stTouei. Heights
                ' are divided by 1000 and given three decimals, so 1234 becomes "1.234".
                If irr = 0 Then
                    '左
                    WkX3 = (WkX1 + WkX2) / 2
                    WkY3 = (WkY1 + WkY2) / 2

                    TrpCmd = Format(stTrape(I).StHgt / 1000, "0.000")
                    ' Heights are written with direction 0 1, and the anchor is lowered by a
                    ' quarter of the text width. For "1.234" with siTxtTypeW 2.5 and iScale 100,
                    ' that is 2.5 × 5 × 0.25 / 100 = 0.03125.
                    WkY5 = siTxtTypeW * TrpCmd.Length * 0.5 * 0.5 / iScale

                    ibl = UBound(sArrayJ, 1)
                    sArrayJ(ibl) = "ch " & WkX3 & " " & WkY3 - WkY5 & " " & 0 & " " & 1 & " " & Chr(34) & TrpCmd
                    ReDim Preserve sArrayJ(ibl + 1)

                End If

                If irr = 1 Then
                    '右
                    WkX3 = (WkX1 + WkX2) / 2
                    WkY3 = (WkY1 + WkY2) / 2

                    TrpCmd = Format(stTrape(I).EnHgt / 1000, "0.000")
                    WkX5 = siTxtTypeW * 1.05 / iScale  '左右が被るため微調整したもの
                    WkY5 = siTxtTypeW * TrpCmd.Length * 0.5 * 0.5 / iScale


                    ibl = UBound(sArrayJ, 1)
                    sArrayJ(ibl) = "ch " & WkX3 + WkX5 & " " & WkY3 - WkY5 & " " & 0 & " " & 1 & " " & Chr(34) & TrpCmd
                    ReDim Preserve sArrayJ(ibl + 1)

                End If



            Next

            ' The main dimension line gets a dot at each end, then its length label. The label is
            ' moved left from the midpoint x by a quarter of its width and uses the start point's
            ' y.
            WkX1 = stTouei(I).SunpMain.StPoint.ptX
            WkY1 = stTouei(I).SunpMain.StPoint.ptY
            WkX2 = stTouei(I).SunpMain.EnPoint.ptX
            WkY2 = stTouei(I).SunpMain.EnPoint.ptY


            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2

            ReDim Preserve sArrayJ(ibl + 1)

            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ci " & WkX1 & " " & WkY1 & " " & dCircleR & " " & 0 & " " & 360

            ReDim Preserve sArrayJ(ibl + 1)

            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ci " & WkX2 & " " & WkY2 & " " & dCircleR & " " & 0 & " " & 360

            ReDim Preserve sArrayJ(ibl + 1)


            'NO.追加
            ibl = UBound(sArrayJ, 1)
            TrpCmd = Format(stTrape(I).Lngth, "#,###")
            WkX5 = siTxtTypeW * TrpCmd.Length * 0.5 * 0.5 / iScale

            sArrayJ(ibl) = "ch " & (WkX1 + WkX2) / 2 - WkX5 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd

            ReDim Preserve sArrayJ(ibl + 1)


            WkX1 = stTouei(I).SunpSubS.StPoint.ptX
            WkY1 = stTouei(I).SunpSubS.StPoint.ptY
            WkX2 = stTouei(I).SunpSubS.EnPoint.ptX
            WkY2 = stTouei(I).SunpSubS.EnPoint.ptY


            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2

            ReDim Preserve sArrayJ(ibl + 1)

            ' The start tick carries this heading's number, placed half a character width to the
            ' left of the tick's start point and 1.25 text heights below it.
            TrpCmd = stMidashi(I).NumStr
            WkX5 = siTxtTypeW * 0.5 / iScale
            WkY5 = siTxtTypeH * 1.25 / iScale

            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 - WkX5 & " " & WkY1 - WkY5 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd

            ReDim Preserve sArrayJ(ibl + 1)
            'ここから
            WkX1 = stTouei(I).SunpSubE.StPoint.ptX
            WkY1 = stTouei(I).SunpSubE.StPoint.ptY
            WkX2 = stTouei(I).SunpSubE.EnPoint.ptX
            WkY2 = stTouei(I).SunpSubE.EnPoint.ptY


            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2

            ReDim Preserve sArrayJ(ibl + 1)


            ' The end tick carries the next heading's number, and the last segment wraps to
            ' heading 0 so the labels close the loop. stMidashi therefore needs at least
            ' UBound(stTouei) + 1 entries.
            If I = UBound(stTouei) Then
                TrpCmd = stMidashi(0).NumStr
            Else
                TrpCmd = stMidashi(I + 1).NumStr
            End If

            WkX5 = siTxtTypeW * 0.5 / iScale
            WkY5 = siTxtTypeH * 1.25 / iScale

            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 - WkX5 & " " & WkY1 - WkY5 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd

            ReDim Preserve sArrayJ(ibl + 1)
            'ここまで
        Next


        '右横　測点幅

        dMaxLngW = dMaxLng + stTouei(0).GL_Line.EnPoint.ptX * 2
        '追加2017.09.16

        '建物番号　追加

        If iBldNum > 0 Then


            ' dMaxLngW is dMaxLng plus twice the x of the first segment's GL line end. It is added
            ' to every table x below and reads stTouei(0), so at least one segment must exist. The
            ' building number sits half a text height right of the first row's start and a third
            ' of a text width above it.
            WkX1 = stTable.Rows(0).StPoint.ptX / iScale + dMaxLngW + siTxtTypeH / iScale / 2
            WkY1 = stTable.Rows(0).StPoint.ptY / iScale + siTxtTypeW / iScale / 3
            ' Assigning the Integer to the String TrpCmd converts it implicitly. The circle that
            ' follows uses the same offsets as the one drawn at the averaged origin.
            TrpCmd = iBldNum
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
            ReDim Preserve sArrayJ(ibl + 1)

            '↓塗りつぶし追加
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ci " & WkX1 + TrpCmd.ToString.Length * siTxtTypeW / iScale / 4 & " " & WkY1 + siTxtTypeH / iScale / 2 * 1.07 & " " & siTxtTypeH / iScale * 1.2 / 2
            ReDim Preserve sArrayJ(ibl + 1)


        End If

        ' Row and column lines come straight from the stTable layout, divided by iScale and
        ' shifted by dMaxLngW; none of the heading or segment geometry above is shifted this way.
        For I = 0 To UBound(stTable.Rows)
            WkX1 = stTable.Rows(I).StPoint.ptX / iScale + dMaxLngW
            WkY1 = stTable.Rows(I).StPoint.ptY / iScale
            WkX2 = stTable.Rows(I).EnPoint.ptX / iScale + dMaxLngW
            WkY2 = stTable.Rows(I).EnPoint.ptY / iScale

            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2
            ReDim Preserve sArrayJ(ibl + 1)
        Next


        For I = 0 To UBound(stTable.Columns)
            WkX1 = stTable.Columns(I).StPoint.ptX / iScale + dMaxLngW
            WkY1 = stTable.Columns(I).StPoint.ptY / iScale
            WkX2 = stTable.Columns(I).EnPoint.ptX / iScale + dMaxLngW
            WkY2 = stTable.Columns(I).EnPoint.ptY / iScale

            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2
            ReDim Preserve sArrayJ(ibl + 1)

        Next

        TrpCmd = "範囲"
        WkX1 = stTable.TopMdsPst(0).ptX / iScale + dMaxLngW
        WkY1 = stTable.TopMdsPst(0).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)

        TrpCmd = "周長(m)"
        WkX1 = stTable.TopMdsPst(1).ptX / iScale + dMaxLngW
        WkY1 = stTable.TopMdsPst(1).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)


        TrpCmd = "面積(㎡)"
        WkX1 = stTable.TopMdsPst(2).ptX / iScale + dMaxLngW
        WkY1 = stTable.TopMdsPst(2).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)

        ' Each result array fills one column of CntnsPst: ranges in column 0, lengths in 1, the
        ' two calculation columns in 2 and 3, and sums in 4. Each loop runs to its own array's
        ' bound, so every array must fit within the first dimension of CntnsPst.
        For I = 0 To UBound(sEachRng)

            TrpCmd = sEachRng(I)
            WkX1 = stTable.CntnsPst(I, 0).ptX / iScale + dMaxLngW
            WkY1 = stTable.CntnsPst(I, 0).ptY / iScale
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
            ReDim Preserve sArrayJ(ibl + 1)

        Next

        For I = 0 To UBound(sEachLngth)

            TrpCmd = sEachLngth(I)
            WkX1 = stTable.CntnsPst(I, 1).ptX / iScale + dMaxLngW
            WkY1 = stTable.CntnsPst(I, 1).ptY / iScale
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
            ReDim Preserve sArrayJ(ibl + 1)



        Next

        For I = 0 To UBound(sEachCal1)

            TrpCmd = sEachCal1(I)
            WkX1 = stTable.CntnsPst(I, 2).ptX / iScale + dMaxLngW
            WkY1 = stTable.CntnsPst(I, 2).ptY / iScale
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
            ReDim Preserve sArrayJ(ibl + 1)

        Next

        For I = 0 To UBound(sEachCal2)

            TrpCmd = sEachCal2(I)
            WkX1 = stTable.CntnsPst(I, 3).ptX / iScale + dMaxLngW
            WkY1 = stTable.CntnsPst(I, 3).ptY / iScale
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
            ReDim Preserve sArrayJ(ibl + 1)

        Next

        For I = 0 To UBound(sEachSum)

            TrpCmd = sEachSum(I)
            WkX1 = stTable.CntnsPst(I, 4).ptX / iScale + dMaxLngW
            WkY1 = stTable.CntnsPst(I, 4).ptY / iScale
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
            ReDim Preserve sArrayJ(ibl + 1)


        Next

        ' Two bottom rows follow. BtmSum1Pst holds the label, sTotalLng and sTotalSum; BtmSum2Pst
        ' holds the label, sLastCal and sAverage.
        TrpCmd = "合計"
        WkX1 = stTable.BtmSum1Pst(0).ptX / iScale + dMaxLngW
        WkY1 = stTable.BtmSum1Pst(0).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)


        TrpCmd = sTotalLng
        WkX1 = stTable.BtmSum1Pst(1).ptX / iScale + dMaxLngW
        WkY1 = stTable.BtmSum1Pst(1).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)


        TrpCmd = sTotalSum
        WkX1 = stTable.BtmSum1Pst(2).ptX / iScale + dMaxLngW
        WkY1 = stTable.BtmSum1Pst(2).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)

        TrpCmd = "面積／周長"
        WkX1 = stTable.BtmSum2Pst(0).ptX / iScale + dMaxLngW
        WkY1 = stTable.BtmSum2Pst(0).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)

        TrpCmd = sLastCal
        WkX1 = stTable.BtmSum2Pst(1).ptX / iScale + dMaxLngW
        WkY1 = stTable.BtmSum2Pst(1).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)


        ' WkX1 and WkY1 keep this cell's position after the append. The strokes below are measured
        ' from it, so nothing may reassign them before the BtmSum3Pst labels.
        TrpCmd = sAverage
        WkX1 = stTable.BtmSum2Pst(2).ptX / iScale + dMaxLngW
        WkY1 = stTable.BtmSum2Pst(2).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)

        ' An average ending in "000" sets iWholeAvg to 1, which suppresses all three optional
        ' cells; the three fixed strokes are drawn either way.
        If Right(TrpCmd, 3) = "000" Then
            iWholeAvg = 1
        Else
            iWholeAvg = 0
        End If

        Dim dAvgFloor As Double
        ' Double.Parse throws if sAverage is not numeric text, which ends the method before the
        ' file is written. Math.Floor rounds toward minus infinity, so 12.34 gives "12" and -12.34
        ' gives "-13".
        dAvgFloor = Math.Floor(Double.Parse(TrpCmd))

        sAvgFloor = dAvgFloor.ToString

        '整数部分の桁数が0または負の場合の分岐処理ではなく”0”を出力する部分の修正

        If Val(TrpCmd) < 0 Then
            ' iLastRow is the character count of the floored value, raised by one when the integer
            ' part has four to six digits; for negatives the count includes the minus sign, hence
            ' limits of 5 to 7. Example: 1234.56 gives "1234", length 4, so iLastRow is 5; -12.34
            ' gives "-13", so it is 3.
            If sAvgFloor.Length = 0 Then
                iLastRow = 0
            ElseIf sAvgFloor.Length = 5 Then
                iLastRow = 6
            ElseIf sAvgFloor.Length = 6 Then
                iLastRow = 7
            ElseIf sAvgFloor.Length = 7 Then
                iLastRow = 8
            Else
                iLastRow = sAvgFloor.Length
            End If
        Else
            If sAvgFloor.Length = 0 Then
                iLastRow = 0
            ElseIf sAvgFloor.Length = 4 Then
                iLastRow = 5
            ElseIf sAvgFloor.Length = 5 Then
                iLastRow = 6
            ElseIf sAvgFloor.Length = 6 Then
                iLastRow = 7
            Else
                iLastRow = sAvgFloor.Length
            End If
        End If

        ' AveRowAdjust stays 0 throughout, so it adds nothing to the stroke positions.
        AveRowAdjust = 0 '平均地盤面用調整数値
        ' The three optional strokes need a negative average that does not end in "000". This
        ' first one also needs the fourth and fifth characters from the end of sAverage to be "9",
        ' the second needs only the fourth, and the third needs nothing more. Each draws a
        ' diagonal over one character cell and writes one character of sAvrGL beneath it.
        If Val(TrpCmd) < 0 And iWholeAvg = 0 And Left(Right(sAverage, 4), 1) = "9" And Left(Right(sAverage, 5), 1) = "9" Then
            '下段地盤の平均が10代の場合
            WkX2 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 3) * (siTxtTypeW + siTxtTypeD) / iScale / 2 '・ここ修正
            WkY2 = WkY1 + siTxtTypeH / iScale
            WkX3 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 3 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 '・ここ修正
            WkY3 = WkY1
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = WkX2 & " " & WkY2 & " " & WkX3 & " " & WkY3
            ReDim Preserve sArrayJ(ibl + 1)

            '▽数字
            WkX2 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 3) * (siTxtTypeW + siTxtTypeD) / iScale / 2 '・ここ修正
            WkY2 = WkY1 - siTxtTypeH / iScale * 1.25
            'ここでの数字をAvrGLに合わせるかGLに合わせるかで調整する
            ibl = UBound(sArrayJ, 1)
            ' The character is the fifth from the end of sAvrGL, set 1.25 text heights below WkY1.
            ' The next two blocks take the fourth and third from the end, each one cell further
            ' right.
            sArrayJ(ibl) = "ch " & WkX2 & " " & WkY2 & " " & 1 & " " & 0 & " " & Chr(34) & Left(Right(sAvrGL, 5), 1)
            ReDim Preserve sArrayJ(ibl + 1)

        End If

        If Val(TrpCmd) < 0 And iWholeAvg = 0 And Left(Right(sAverage, 4), 1) = "9" Then
            '下段地盤の平均（小数点第一位）が10代の場合
            WkX2 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2 '・ここ修正
            WkY2 = WkY1 + siTxtTypeH / iScale
            WkX3 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 2 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 '・ここ修正
            WkY3 = WkY1
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = WkX2 & " " & WkY2 & " " & WkX3 & " " & WkY3
            ReDim Preserve sArrayJ(ibl + 1)

            WkX2 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2 '・ここ修正
            WkY2 = WkY1 - siTxtTypeH / iScale * 1.25
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX2 & " " & WkY2 & " " & 1 & " " & 0 & " " & Chr(34) & Left(Right(sAvrGL, 4), 1)
            ReDim Preserve sArrayJ(ibl + 1)

        End If


        If Val(TrpCmd) < 0 And iWholeAvg = 0 Then
            '下段地盤の平均（小数点第二位）が10代の場合
            WkX2 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 '・ここ修正
            WkY2 = WkY1 + siTxtTypeH / iScale
            WkX3 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 '・ここ修正
            WkY3 = WkY1
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = WkX2 & " " & WkY2 & " " & WkX3 & " " & WkY3
            ReDim Preserve sArrayJ(ibl + 1)


            WkX2 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 '・ここ修正
            WkY2 = WkY1 - siTxtTypeH / iScale * 1.25
            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "ch " & WkX2 & " " & WkY2 & " " & 1 & " " & 0 & " " & Chr(34) & Left(Right(sAvrGL, 3), 1)
            ReDim Preserve sArrayJ(ibl + 1)
            '整数部分の桁数が0の場合の分岐処理の修正
        End If


        ' Each stroke runs from one text height above WkY1 down to WkY1, and from WkX1 + k ×
        ' (siTxtTypeW + siTxtTypeD) / iScale / 2 to the next cell's start minus half the gap. The
        ' fixed strokes use k = iLastRow + 4, + 5 and + 6; the optional ones use + 1, + 2 and + 3.
        ' Example: iLastRow 2, siTxtTypeW 2.5, siTxtTypeD 0.5 and iScale 100 give a pitch of
        ' 0.015, so the first fixed stroke spans WkX1 + 0.09 to WkX1 + 0.1025.
        WkX2 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust - 0) * (siTxtTypeW + siTxtTypeD) / iScale / 2 '・ここ修正
        WkY2 = WkY1 + siTxtTypeH / iScale
        WkX3 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 '・ここ修正
        WkY3 = WkY1
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = WkX2 & " " & WkY2 & " " & WkX3 & " " & WkY3
        ReDim Preserve sArrayJ(ibl + 1)

        WkX2 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 '・ここ修正
        WkY2 = WkY1 + siTxtTypeH / iScale
        WkX3 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 '・ここ修正
        WkY3 = WkY1
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = WkX2 & " " & WkY2 & " " & WkX3 & " " & WkY3
        ReDim Preserve sArrayJ(ibl + 1)

        WkX2 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 '・ここ修正
        WkY2 = WkY1 + siTxtTypeH / iScale
        WkX3 = WkX1 + (iLastRow + 3 + 1 + AveRowAdjust + 1 + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2 '・ここ修正
        WkY3 = WkY1
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = WkX2 & " " & WkY2 & " " & WkX3 & " " & WkY3
        ReDim Preserve sArrayJ(ibl + 1)

        TrpCmd = "平均地盤面"
        ' Only here are WkX1 and WkY1 moved to the BtmSum3Pst cells, after every stroke has been
        ' placed.
        WkX1 = stTable.BtmSum3Pst(0).ptX / iScale + dMaxLngW
        WkY1 = stTable.BtmSum3Pst(0).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)


        TrpCmd = sAvrGL
        WkX1 = stTable.BtmSum3Pst(1).ptX / iScale + dMaxLngW
        WkY1 = stTable.BtmSum3Pst(1).ptY / iScale
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "ch " & WkX1 & " " & WkY1 & " " & 1 & " " & 0 & " " & Chr(34) & TrpCmd
        ReDim Preserve sArrayJ(ibl + 1)

        '測点の線の色の決定
        Dim Txt_Col As Integer

        ' iColor 1 to 10 picks a grey level from 77 to 242; any other value leaves Txt_Col at its
        ' initial 0.
        If iColor = 1 Then
            Txt_Col = 77

        ElseIf iColor = 2 Then
            Txt_Col = 103

        ElseIf iColor = 3 Then
            Txt_Col = 128

        ElseIf iColor = 4 Then
            Txt_Col = 166

        ElseIf iColor = 5 Then
            Txt_Col = 179

        ElseIf iColor = 6 Then
            Txt_Col = 191

        ElseIf iColor = 7 Then
            Txt_Col = 204

        ElseIf iColor = 8 Then
            Txt_Col = 217

        ElseIf iColor = 9 Then
            Txt_Col = 229

        ElseIf iColor = 10 Then
            Txt_Col = 242
        End If

        Dim iRed As Integer
        Dim iGreen As Integer
        Dim iBlue As Integer
        Dim sRGB As String


        iRed = Txt_Col
        iGreen = Txt_Col
        iBlue = Txt_Col

        ' Packs red, green and blue into one number as red + green × 256 + blue × 65536. For
        ' iColor 1 this gives 77 × 65793 = 5066061, written as "lc10 5066061".
        sRGB = (iRed + iGreen * 256 + iBlue * 256 * 256).ToString

        '④線色設定
        TrpCmd = sRGB
        ibl = UBound(sArrayJ, 1)
        sArrayJ(ibl) = "lc10" & " " & TrpCmd

        ReDim Preserve sArrayJ(ibl + 1)



        '追加200828
        For I = 0 To UBound(stTouei)

            ' Each segment adds an "sl" command with four corners from Square edges 0 and 1: edge
            ' 0 start then end, followed by edge 1 end then start, so edge 1 is taken in reverse.
            ' These lines come after the lc10 line.
            WkX1 = stTouei(I).Square(0).StPoint.ptX
            WkY1 = stTouei(I).Square(0).StPoint.ptY
            WkX2 = stTouei(I).Square(0).EnPoint.ptX
            WkY2 = stTouei(I).Square(0).EnPoint.ptY
            WkX3 = stTouei(I).Square(1).EnPoint.ptX
            WkY3 = stTouei(I).Square(1).EnPoint.ptY
            WkX4 = stTouei(I).Square(1).StPoint.ptX
            WkY4 = stTouei(I).Square(1).StPoint.ptY

            ibl = UBound(sArrayJ, 1)
            sArrayJ(ibl) = "sl" & " " & WkX1 & " " & WkY1 & " " & WkX2 & " " & WkY2 & " " & WkX3 & " " & WkY3 & " " & WkX4 & " " & WkY4

            ReDim Preserve sArrayJ(ibl + 1)

        Next

        ibl = UBound(sArrayJ, 1)
        ' The spare slot left by the last append receives the closing "#", so the array ends
        ' without a blank element. WriteAllLines creates or overwrites sFilePathJ, writing each
        ' element as one line in Encoding.Default.
        sArrayJ(ibl) = "#"
        System.IO.File.WriteAllLines(sFilePathJ, sArrayJ, System.Text.Encoding.Default)
    End Sub

End Class
