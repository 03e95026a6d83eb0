' Rebuilds the shared line array sArrayJ and writes it to sFilePathJ as a text file of drawing
' records. It first drops the array's first entry, rewrites the last "cn" entry, and cuts
' everything from the first "#" entry onward. It then appends layer and line-type settings,
' followed by line, circle ("ci"), text ("ch") and area ("sl") records built from stMidashi2,
' stPolyline2, stLine2, stTouei2, stTable2 and the summary strings. Every append writes into the
' array's spare last slot and then grows the array by one, so the slot after the last record stays
' empty until the closing "#" fills it. All of those fields must be filled before the call; only
' sArrayJ and the file are changed.
Imports System.IO

Partial Public Class TextWork
    ''' <summary>
    ''' Takes no arguments. Its input is the class state filled before the call, and its output is
    ''' the rewritten sArrayJ plus the file at sFilePathJ.
    ''' </summary>
    Public Sub TextOut2()
        Dim i, k, j As Integer

        Dim sBlkStr1(9) As String
        Dim sBlkStr2(9) As String

        Dim Lx1, Ly1, Lx2, Ly2, Lx3, Ly3 As Double
        Dim Rx, Ry As Double
        Dim iMaxNumb, iWholeAvg As Integer
        Dim IndxInt, iIndx As Integer
        Dim IntStr As String
        Dim siIntStr As Single = 0
        Dim dAveX, dAveY As Double
        Dim dCircleR As Single
        Dim [iS] As Integer


        Dim xx As Double
        Dim yy As Double

        Dim iOutLineColor As Integer
        Dim iRedData As Integer
        Dim iGreenData As Integer
        Dim iBlueData As Integer

        ' iMaxNumb is reused throughout as the current upper bound of sArrayJ. It is read again
        ' before each write because the array is resized after nearly every record.
        iMaxNumb = UBound(sArrayJ) 'sArrayJ起こし
        '========================================
        'レイヤとレイヤグループの設定処理
        'レイヤグループ
        Dim iSelectLayGrp As Integer
        ' Maps the layer-group text to an index. The letters a to f, in either case, give 10 to
        ' 15. Anything else goes through Val, so "7" gives 7, and text with no leading digits
        ' gives 0.
        If sCngLayerG = "a" Or sCngLayerG = "A" Then
            iSelectLayGrp = 10
        ElseIf sCngLayerG = "b" Or sCngLayerG = "B" Then
            iSelectLayGrp = 11
        ElseIf sCngLayerG = "c" Or sCngLayerG = "C" Then
            iSelectLayGrp = 12
        ElseIf sCngLayerG = "d" Or sCngLayerG = "D" Then
            iSelectLayGrp = 13
        ElseIf sCngLayerG = "e" Or sCngLayerG = "E" Then
            iSelectLayGrp = 14
        ElseIf sCngLayerG = "f" Or sCngLayerG = "F" Then
            iSelectLayGrp = 15
        Else
            iSelectLayGrp = Val(sCngLayerG)
        End If

        '選択されたレイヤグループのレイヤ①の縮尺を調べる
        iCngScale = 1.0# / iLyrNm(iSelectLayGrp)
        ' iCngScale is the reciprocal of the group's iLyrNm entry. When it differs from iScale the
        ' user only sees a warning, and every position below is still computed with iScale.
        If iCngScale <> iScale Then
            MessageBox.Show("レイヤグループの縮尺が異なるため正しく描画できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        'レイヤグループとレイヤ
        '変数
        Dim dCngLnType As Double

        Dim iNumbr0 As Integer


        '暫定レイヤ削除
        For j = 0 To iMaxNumb - 1
            ' Shifts every entry down by one so the array's first line is discarded; the ReDim
            ' below then drops the duplicated last slot.
            sArrayJ(j) = sArrayJ(j + 1)
        Next

        ReDim Preserve sArrayJ(iMaxNumb - 1)

        iMaxNumb = UBound(sArrayJ)
        iNumbr0 = 0
        ' Scans the whole array without stopping, so the last entry starting with "cn" is the one
        ' replaced. If none exists, iNumbr0 stays 0 and the first entry is overwritten instead.
        For IndxInt = 0 To iMaxNumb
            IntStr = sArrayJ(IndxInt)
            If Left(IntStr, 2) = "cn" Then iNumbr0 = IndxInt
        Next

        sArrayJ(iNumbr0) = "cn" & iCngTxtType


        '文字列の配列をクリア
        iNumbr0 = 0
        iMaxNumb = UBound(sArrayJ)
        ' Keeps entries up to and including the first one starting with "#". That entry becomes
        ' the slot the "lg" record is written into, so everything from the first "#" on is
        ' replaced by this method's output. With no "#" entry only entry 0 survives, and it is
        ' overwritten.
        For IndxInt = 0 To iMaxNumb
            IntStr = sArrayJ(IndxInt)
            If Left(IntStr, 1) = "#" Then
                iNumbr0 = IndxInt
                Exit For
            End If
        Next
        ReDim Preserve sArrayJ(iNumbr0)

        iMaxNumb = UBound(sArrayJ)
        ' The four setting records lg, ly, lc and lt come before all drawn records. lt is set to 1
        ' here, switched to 5 for each GL line in the stTouei2 loop, and set back to 1 after it.
        sArrayJ(iMaxNumb) = "lg" & sCngLayerG
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ly" & sCngLayerY
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "lc" & iCngLnType
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        '実線
        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "lt" & 1
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        ' One pass per heading draws the box outline, its divider lines, two leader lines with a
        ' circle, the heading texts and a length label along stLine2(i). Box parts are placed at
        ' stPolyline2(i) plus (BoxPst + template offset) / iScale. For example, point (1000,
        ' 2000), BoxPst (10, 5), template start (0, 0) and iScale 100 give (1000.1, 2000.05).
        For i = 0 To UBound(stMidashi2)
            'Box表示
            If TblFlag2(i) = 0 Then
                ' TblFlag2(i) = 0 selects the stMBox template, with four box edges and two divider
                ' lines. Any other value selects stMBox2, with four edges and one divider line.
                For k = 0 To 3

                    Lx1 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox.Box(k).StPoint.ptX) / iScale
                    Ly1 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox.Box(k).StPoint.ptY) / iScale
                    Lx2 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox.Box(k).EnPoint.ptX) / iScale
                    Ly2 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox.Box(k).EnPoint.ptY) / iScale

                    iMaxNumb = UBound(sArrayJ)
                    ' A line record is four space-separated numbers: start x y, then end x y, with
                    ' no keyword. Numbers are joined with &, so their text follows the current
                    ' culture's number formatting.
                    sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
                    ReDim Preserve sArrayJ(iMaxNumb + 1)

                    '丸つける
                    If UBound(stMidashi2) = 1 Then
                        ' With exactly two headings, both get a marker. Otherwise only the
                        ' headings at iFrstNumbr, iFrstNumbr + 1, iScndNumbr and the one after
                        ' iScndNumbr get one. The marker sits at the first box edge's start x, a
                        ' quarter text height / iScale above that edge's end y, and is written
                        ' only when k = 0.
                        If k = 0 Then
                            Rx = Lx1
                            Ry = Ly2 + (siTxtTypeH / iScale / 4)

                            sBlkStr2(1) = "②"

                            iMaxNumb = UBound(sArrayJ)
                            sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                            ReDim Preserve sArrayJ(iMaxNumb + 1)
                        End If
                    Else

                        ' Each of these tests is checked on its own. If two of the indexes are
                        ' equal, the marker is written once for each matching test.
                        If i = iFrstNumbr And k = 0 Then
                            Rx = Lx1
                            Ry = Ly2 + (siTxtTypeH / iScale / 4)

                            sBlkStr2(1) = "②"

                            iMaxNumb = UBound(sArrayJ)
                            sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                            ReDim Preserve sArrayJ(iMaxNumb + 1)
                        End If

                        If i = iFrstNumbr + 1 And k = 0 Then

                            Rx = Lx1
                            Ry = Ly2 + (siTxtTypeH / iScale / 4)

                            sBlkStr2(1) = "②"

                            iMaxNumb = UBound(sArrayJ)
                            sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                            ReDim Preserve sArrayJ(iMaxNumb + 1)
                        End If

                        If i = iScndNumbr And k = 0 Then

                            Rx = Lx1
                            Ry = Ly2 + (siTxtTypeH / iScale / 4)

                            sBlkStr2(1) = "②"

                            iMaxNumb = UBound(sArrayJ)
                            sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                            ReDim Preserve sArrayJ(iMaxNumb + 1)
                        End If

                        ' When iScndNumbr is the last heading, the heading after it wraps around
                        ' to index 0.
                        If iScndNumbr = UBound(stMidashi2) Then
                            If i = 0 And k = 0 Then

                                Rx = Lx1
                                Ry = Ly2 + (siTxtTypeH / iScale / 4)

                                sBlkStr2(1) = "②"

                                iMaxNumb = UBound(sArrayJ)
                                sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                                ReDim Preserve sArrayJ(iMaxNumb + 1)
                            End If
                        Else

                            If i = iScndNumbr + 1 And k = 0 Then

                                Rx = Lx1
                                Ry = Ly2 + (siTxtTypeH / iScale / 4)

                                sBlkStr2(1) = "②"

                                iMaxNumb = UBound(sArrayJ)
                                sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                                ReDim Preserve sArrayJ(iMaxNumb + 1)
                            End If
                        End If

                    End If

                Next

                '桝目
                For k = 0 To 1

                    ' Divider lines use the same placement rule as the box edges, with offsets
                    ' taken from the template's Sikir entries.
                    Lx1 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox.Sikir(k).StPoint.ptX) / iScale
                    Ly1 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox.Sikir(k).StPoint.ptY) / iScale
                    Lx2 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox.Sikir(k).EnPoint.ptX) / iScale
                    Ly2 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox.Sikir(k).EnPoint.ptY) / iScale

                    iMaxNumb = UBound(sArrayJ)
                    sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
                    ReDim Preserve sArrayJ(iMaxNumb + 1)

                Next

            Else
                ' Mirrors the branch above with stMBox2. The marker rules are identical; only the
                ' template changes, and a single divider line is drawn.
                For k = 0 To 3

                    Lx1 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox2.Box(k).StPoint.ptX) / iScale
                    Ly1 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox2.Box(k).StPoint.ptY) / iScale
                    Lx2 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox2.Box(k).EnPoint.ptX) / iScale
                    Ly2 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox2.Box(k).EnPoint.ptY) / iScale

                    iMaxNumb = UBound(sArrayJ)
                    sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
                    ReDim Preserve sArrayJ(iMaxNumb + 1)

                    '丸つける
                    If UBound(stMidashi2) = 1 Then
                        If k = 0 Then
                            Rx = Lx1
                            Ry = Ly2 + (siTxtTypeH / iScale / 4)

                            sBlkStr2(1) = "②"

                            iMaxNumb = UBound(sArrayJ)
                            sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                            ReDim Preserve sArrayJ(iMaxNumb + 1)
                        End If
                    Else

                        If i = iFrstNumbr And k = 0 Then
                            Rx = Lx1
                            Ry = Ly2 + (siTxtTypeH / iScale / 4)

                            sBlkStr2(1) = "②"

                            iMaxNumb = UBound(sArrayJ)
                            sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                            ReDim Preserve sArrayJ(iMaxNumb + 1)
                        End If

                        If i = iFrstNumbr + 1 And k = 0 Then

                            Rx = Lx1
                            Ry = Ly2 + (siTxtTypeH / iScale / 4)

                            sBlkStr2(1) = "②"

                            iMaxNumb = UBound(sArrayJ)
                            sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                            ReDim Preserve sArrayJ(iMaxNumb + 1)
                        End If

                        If i = iScndNumbr And k = 0 Then

                            Rx = Lx1
                            Ry = Ly2 + (siTxtTypeH / iScale / 4)

                            sBlkStr2(1) = "②"

                            iMaxNumb = UBound(sArrayJ)
                            sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                            ReDim Preserve sArrayJ(iMaxNumb + 1)
                        End If

                        If iScndNumbr = UBound(stMidashi2) Then
                            If i = 0 And k = 0 Then

                                Rx = Lx1
                                Ry = Ly2 + (siTxtTypeH / iScale / 4)

                                sBlkStr2(1) = "②"

                                iMaxNumb = UBound(sArrayJ)
                                sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                                ReDim Preserve sArrayJ(iMaxNumb + 1)
                            End If
                        Else

                            If i = iScndNumbr + 1 And k = 0 Then

                                Rx = Lx1
                                Ry = Ly2 + (siTxtTypeH / iScale / 4)

                                sBlkStr2(1) = "②"

                                iMaxNumb = UBound(sArrayJ)
                                sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1) '不具見出し 端点中央右寄

                                ReDim Preserve sArrayJ(iMaxNumb + 1)
                            End If
                        End If
                    End If

                Next

                '桝目
                For k = 0 To 0

                    Lx1 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox2.Sikir(k).StPoint.ptX) / iScale
                    Ly1 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox2.Sikir(k).StPoint.ptY) / iScale
                    Lx2 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox2.Sikir(k).EnPoint.ptX) / iScale
                    Ly2 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox2.Sikir(k).EnPoint.ptY) / iScale

                    iMaxNumb = UBound(sArrayJ)
                    sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
                    ReDim Preserve sArrayJ(iMaxNumb + 1)

                Next

            End If


            'ヒゲ
            For k = 0 To 1

                ' Leader lines are offset from stPolyline2(i) by Hikid / iScale without BoxPst, so
                ' they stay anchored to the polyline point while the box moves with BoxPst. The
                ' circle at the first leader's start has radius text height / 5 / iScale; for
                ' example, 2.5 / 5 / 1 = 0.5.
                Lx1 = stPolyline2(i).ptX + (stMidashi2(i).Hikid(k).StPoint.ptX) / iScale
                Ly1 = stPolyline2(i).ptY + (stMidashi2(i).Hikid(k).StPoint.ptY) / iScale
                Lx2 = stPolyline2(i).ptX + (stMidashi2(i).Hikid(k).EnPoint.ptX) / iScale
                Ly2 = stPolyline2(i).ptY + (stMidashi2(i).Hikid(k).EnPoint.ptY) / iScale

                iMaxNumb = UBound(sArrayJ)
                sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
                ReDim Preserve sArrayJ(iMaxNumb + 1)

                If k = 0 Then
                    dCircleR = (siTxtTypeH / 5 / iScale)
                    iMaxNumb = UBound(sArrayJ)
                    sArrayJ(iMaxNumb) = "ci " & Lx1 & " " & Ly1 & " " & dCircleR & " " & 0 & " " & 360
                    ReDim Preserve sArrayJ(iMaxNumb + 1)
                End If

            Next


            '見出し(文字)
            '不具
            If TblFlag2(i) = 0 Then
                ' NumStr goes to the NumPst of whichever template TblFlag2 selected.
                sBlkStr1(9) = stMidashi2(i).NumStr

                Lx1 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox.NumPst.ptX) / iScale
                Ly1 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox.NumPst.ptY) / iScale

                iMaxNumb = UBound(sArrayJ)
                ' In a "ch" record the pair after the coordinates is a direction. It is 1 0 for
                ' horizontal text, 0 1 for the vertical height labels, and Xrun Yrun for the
                ' length label. The text follows a single double quote, with no closing quote.
                sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(9) '不具見出し 端点中央右寄
                ReDim Preserve sArrayJ(iMaxNumb + 1)
            Else
                sBlkStr1(9) = stMidashi2(i).NumStr

                Lx1 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox2.NumPst.ptX) / iScale
                Ly1 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox2.NumPst.ptY) / iScale

                iMaxNumb = UBound(sArrayJ)
                sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(9) '不具見出し 端点中央右寄
                ReDim Preserve sArrayJ(iMaxNumb + 1)
            End If


            ' Lvl1Str always uses stMBox.Lvl1Pst, whatever TblFlag2 is, so stMBox2 headings put
            ' this text where the stMBox template has it.
            sBlkStr1(0) = stMidashi2(i).Lvl1Str
            Lx1 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox.Lvl1Pst.ptX) / iScale
            Ly1 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox.Lvl1Pst.ptY) / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0) '不具見出し 端点中央右寄
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            ' Lvl2Str is written only for headings drawn with the stMBox template.
            If TblFlag2(i) = 0 Then

                sBlkStr1(5) = stMidashi2(i).Lvl2Str
                Lx1 = stPolyline2(i).ptX + (stMidashi2(i).BoxPst.ptX + stMBox.Lvl2Pst.ptX) / iScale
                Ly1 = stPolyline2(i).ptY + (stMidashi2(i).BoxPst.ptY + stMBox.Lvl2Pst.ptY) / iScale

                iMaxNumb = UBound(sArrayJ)
                sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(5) '不具見出し 端点中央右寄
                ReDim Preserve sArrayJ(iMaxNumb + 1)
            End If

            '延長文字　縦
            sBlkStr1(4) = Format(stTrape2(i).Lngth, "#,###") '延長値テキスト化

            'X軸
            Lx1 = stLine2(i).StPoint.ptX
            ' The length label follows stLine2(i), whose coordinates are used as they are, without
            ' stPolyline2 or iScale. The "#,###" format turns 12345.6 into "12,346" and 0 into an
            ' empty string.
            Ly1 = stLine2(i).StPoint.ptY
            Lx2 = stLine2(i).EnPoint.ptX
            Ly2 = stLine2(i).EnPoint.ptY

            '②
            Dim Xrun, Yrun As Double
            Dim AmtX_, AmtY_ As Double

            '延長real値（計算用）
            Dim NewLx1, NewLy1 As Double

            ' Xrun and Yrun start as the segment's run and end as the label's direction pair. The
            ' label starts at the midpoint and moves along the AxisToUnitC pair by a quarter of
            ' the label width, Len × siTxtTypeW / iScale / 4. For "12,346" with width 3 and iScale
            ' 1, that is 6 × 3 / 4 = 4.5.
            Xrun = (Lx2 - Lx1)
            Yrun = (Ly2 - Ly1)

            NewLx1 = (Lx1 + Lx2) / 2
            NewLy1 = (Ly1 + Ly2) / 2

            ' AxisToUnitC is called twice with the same segment, once for each component.
            AmtX_ = MyCal.AxisToUnitC(Lx1, Ly1, Lx2, Ly2).amtX
            AmtY_ = MyCal.AxisToUnitC(Lx1, Ly1, Lx2, Ly2).amtY

            'この方法だと斜めの時に使用できない　③
            If Xrun <= 0 And Yrun < 0 Then
                '左上(90°以上・180°以下)　→　NG、考え方整理要す
                Xrun = -1 * Xrun
                ' A segment running down-left or straight down (Xrun <= 0, Yrun < 0) is reversed
                ' and the shift is added. Across all branches, the written pair never has both
                ' components negative.
                Yrun = -1 * Yrun

                'Lx2>Lx0>Lx1 --> Lx2<Lx0<Lx1
                'Ly2>Ly0>Ly1 --> Ly2<Ly0<Ly1
                '例)Lx0=Lx1-(L0*cos45)/2 を
                '     Lx1+(L0*cos45)/2　に変更

                NewLx1 = NewLx1 + (AmtX_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2)
                NewLy1 = NewLy1 + (AmtY_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2)

            ElseIf Xrun > 0 And Yrun < 0 Then

                ' A right-and-down segment steeper than 45 degrees (|Yrun / Xrun| > 1) is reversed
                ' to point up-left and the shift is added. Otherwise it stays right-down and the
                ' shift is subtracted. Exactly 45 degrees falls in the second case.
                If Math.Abs(Yrun / Xrun) > 1 Then
                    '斜めの時
                    Xrun = -1 * Xrun
                    Yrun = -1 * Yrun

                    NewLx1 = NewLx1 + (AmtX_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2)
                    NewLy1 = NewLy1 + (AmtY_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2)
                Else
                    '右上(正角　0°以上・90°未満)

                    NewLx1 = NewLx1 + (AmtX_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2) * -1  '①
                    NewLy1 = NewLy1 + (AmtY_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2) * -1

                End If

            ElseIf Xrun < 0 And Yrun >= 0 Then

                ' A left-and-up segment flatter than 45 degrees is reversed to point right. For
                ' example, (0, 0) to (-10, 2) gives |2 / -10| = 0.2, so Xrun, Yrun become 10, -2
                ' and the shift is added. Steeper segments, and exactly 45 degrees, keep pointing
                ' up-left with the shift subtracted.
                If Math.Abs(Yrun / Xrun) < 1 Then
                    '斜めの時
                    Xrun = -1 * Xrun
                    Yrun = -1 * Yrun

                    NewLx1 = NewLx1 + (AmtX_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2)
                    NewLy1 = NewLy1 + (AmtY_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2)
                Else
                    '左下(180°以上・270°未満)

                    NewLx1 = NewLx1 + (AmtX_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2) * -1  '①
                    NewLy1 = NewLy1 + (AmtY_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2) * -1

                End If

            Else
                '右下(270°以上・360°未満)
                NewLx1 = NewLx1 + (AmtX_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2) * -1  '①
                ' The remaining case is Xrun >= 0 and Yrun >= 0, including a vertical upward
                ' segment: the direction is kept and the shift is subtracted.
                NewLy1 = NewLy1 + (AmtY_ * (Len(sBlkStr1(4)) * siTxtTypeW / iScale) / 2 / 2) * -1

            End If

            '見出し文字生成
            iMaxNumb = UBound(sArrayJ)
            ' The direction pair here is the possibly reversed run rather than 1 0, so the length
            ' text follows the segment's slope.
            sArrayJ(iMaxNumb) = "ch " & NewLx1 & " " & NewLy1 & " " & Xrun & " " & Yrun & " " & Chr(34) & sBlkStr1(4)
            ReDim Preserve sArrayJ(iMaxNumb + 1)


        Next

        '=================================
        'レイヤとデバック　「lt」→「lt5」
        '=================================

        Dim dX As Double
        Dim dY As Double

        Dim dw As Double
        Dim dh As Double

        dX = 0
        dY = 0

        Dim iAveCount As Integer
        iAveCount = 0

        '無名をとりのぞいて平均出す
        For i = 0 To UBound(stMidashi2)

            ' Sums every polyline point but counts only those not at the origin, so origin points
            ' drop out of the average. For example, (10, 20), (30, 40) and (0, 0) give (20, 30).
            Lx1 = stPolyline2(i).ptX
            Ly1 = stPolyline2(i).ptY

            dX = dX + Lx1
            dY = dY + Ly1

            If Lx1 <> 0 Or Ly1 <> 0 Then
                iAveCount = iAveCount + 1
            End If

        Next


        ' The centre marker is written only when there are two or more headings. If every point is
        ' at the origin the count is 0, and the Double division gives NaN.
        If UBound(stMidashi2) > 0 Then

            dAveX = dX / iAveCount
            dAveY = dY / iAveCount

            sBlkStr1(4) = "②"

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & dAveX & " " & dAveY & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(4)
            ReDim Preserve sArrayJ(iMaxNumb + 1)

        End If


        '透影
        'ループ
        For i = 0 To UBound(stTouei2)
            '横断【透視図】ーーーーーーーーーーーーーーーーーーー
            '外部(左)レイヤ→透視図
            iMaxNumb = UBound(sArrayJ)
            ' Handles one stTouei2 entry per pass. In line type 5 it draws the GL line and its
            ' label. In line type 1 it draws the four Square edges with height labels, the
            ' SunpMain line with end circles and a centred length, and the SunpSubS and SunpSubE
            ' lines labelled with heading numbers. stTouei2 coordinates are written without
            ' iScale.
            sArrayJ(iMaxNumb) = "lt" & 5
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            xx = stTouei2(i).GL_Line.StPoint.ptX
            yy = stTouei2(i).GL_Line.StPoint.ptY
            Lx1 = stTouei2(i).GL_Line.EnPoint.ptX
            Ly1 = stTouei2(i).GL_Line.EnPoint.ptY

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = xx & " " & yy & " " & Lx1 & " " & Ly1 'Line
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            sBlkStr2(3) = "▽設計GL"
            dw = (siTxtTypeW / 4) / iScale
            iMaxNumb = UBound(sArrayJ)
            ' The GL label sits a quarter text width / iScale to the right of the GL line's start.
            sArrayJ(iMaxNumb) = "ch " & xx + dw & " " & yy & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(3) 'チェックの文字列
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            If i = 0 Then

                ' For the first entry only, an extra marker goes above the GL start. It is placed
                ' 1000 above when both Square(0) and Square(1) end less than 1000 above, otherwise
                ' at the higher end. For example, GL y 500 with ends 900 and 1200 gives 1500; ends
                ' 900 and 2000 give 2000. It reuses xx + dw from the GL label.
                If (stTouei2(0).Square(0).EnPoint.ptY - stTouei2(0).GL_Line.StPoint.ptY < 1000) And (stTouei2(0).Square(1).EnPoint.ptY - stTouei2(0).GL_Line.StPoint.ptY < 1000) Then
                    yy = stTouei2(0).GL_Line.StPoint.ptY + 1000
                Else

                    If stTouei2(0).Square(0).EnPoint.ptY < stTouei2(0).Square(1).EnPoint.ptY Then
                        yy = stTouei2(0).Square(1).EnPoint.ptY
                    Else
                        yy = stTouei2(0).Square(0).EnPoint.ptY
                    End If

                End If

                sBlkStr2(3) = "②"
                iMaxNumb = UBound(sArrayJ)
                sArrayJ(iMaxNumb) = "ch " & xx + dw & " " & yy & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(3) 'チェックの文字列
                ReDim Preserve sArrayJ(iMaxNumb + 1)
            End If


            '内部(実線)
            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "lt" & 1
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            dCircleR = (siTxtTypeH / 10 / iScale)
            For k = 0 To 3
                xx = stTouei2(i).Square(k).StPoint.ptX
                yy = stTouei2(i).Square(k).StPoint.ptY
                Lx1 = stTouei2(i).Square(k).EnPoint.ptX
                Ly1 = stTouei2(i).Square(k).EnPoint.ptY

                iMaxNumb = UBound(sArrayJ)
                sArrayJ(iMaxNumb) = xx & " " & yy & " " & Lx1 & " " & Ly1 'Line
                ReDim Preserve sArrayJ(iMaxNumb + 1)

                '文字列
                If k = 0 Then
                    ' Height labels are vertical (direction 0 1) at the edge midpoint, lowered by
                    ' dh, a quarter of their length in text widths / iScale. For example, StHgt
                    ' 12345 becomes "12.345", six characters, so width 2.5 and iScale 1 give dh =
                    ' 2.5 × 6 × 0.25 = 3.75.
                    Lx2 = (xx + Lx1) / 2
                    Ly2 = (yy + Ly1) / 2

                    sBlkStr2(1) = Format(stTrape2(i).StHgt / 1000, "0.000")
                    dh = siTxtTypeW * sBlkStr2(1).Length * 0.5 * 0.5 / iScale

                    iMaxNumb = UBound(sArrayJ)
                    sArrayJ(iMaxNumb) = "ch " & Lx2 & " " & Ly2 - dh & " " & 0 & " " & 1 & " " & Chr(34) & sBlkStr2(1) '縦書き
                    ReDim Preserve sArrayJ(iMaxNumb + 1)
                End If

                '文字列
                If k = 1 Then
                    Lx2 = (xx + Lx1) / 2
                    Ly2 = (yy + Ly1) / 2

                    sBlkStr2(1) = Format(stTrape2(i).EnHgt / 1000, "0.000")
                    ' The end-height label is moved a further 1.05 text widths / iScale to the
                    ' right of the edge midpoint.
                    dw = siTxtTypeW * 1.05 / iScale
                    dh = siTxtTypeW * sBlkStr2(1).Length * 0.5 * 0.5 / iScale

                    iMaxNumb = UBound(sArrayJ)
                    sArrayJ(iMaxNumb) = "ch " & Lx2 + dw & " " & Ly2 - dh & " " & 0 & " " & 1 & " " & Chr(34) & sBlkStr2(1) '縦書き
                    ReDim Preserve sArrayJ(iMaxNumb + 1)
                End If

            Next

            'メイン　法線
            Lx1 = stTouei2(i).SunpMain.StPoint.ptX
            Ly1 = stTouei2(i).SunpMain.StPoint.ptY
            Lx2 = stTouei2(i).SunpMain.EnPoint.ptX
            Ly2 = stTouei2(i).SunpMain.EnPoint.ptY

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            '現況両端
            '左端
            iMaxNumb = UBound(sArrayJ)
            ' dCircleR was set to a tenth of the text height before the loop, so these end circles
            ' are half the size of the leader circle.
            sArrayJ(iMaxNumb) = "ci " & Lx1 & " " & Ly1 & " " & dCircleR & " " & 0 & " " & 360
            ReDim Preserve sArrayJ(iMaxNumb + 1)
            '右端
            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ci " & Lx2 & " " & Ly2 & " " & dCircleR & " " & 0 & " " & 360
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            '延長距離
            iMaxNumb = UBound(sArrayJ)
            ' The length text starts left of the SunpMain midpoint by a quarter of its character
            ' count in text widths / iScale, at the start point's y.
            sBlkStr2(1) = Format(stTrape2(i).Lngth, "#,###")
            dw = (siTxtTypeW * (sBlkStr2(1).Length) * 0.5) * 0.5 / iScale
            sArrayJ(iMaxNumb) = "ch " & (Lx1 + Lx2) / 2 - dw & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1)
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            'Sunpo サブ
            Lx1 = stTouei2(i).SunpSubS.StPoint.ptX
            Ly1 = stTouei2(i).SunpSubS.StPoint.ptY
            Lx2 = stTouei2(i).SunpSubS.EnPoint.ptX
            Ly2 = stTouei2(i).SunpSubS.EnPoint.ptY

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            '計画両端
            sBlkStr2(1) = stMidashi2(i).NumStr
            ' The heading number is placed half a text width to the left of, and 1.25 text heights
            ' below, the line's start point, both divided by iScale.
            dw = siTxtTypeW * 0.5 / iScale
            dh = siTxtTypeH * 1.25 / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx1 - dw & " " & Ly1 - dh & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1)
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            Lx1 = stTouei2(i).SunpSubE.StPoint.ptX
            Ly1 = stTouei2(i).SunpSubE.StPoint.ptY
            Lx2 = stTouei2(i).SunpSubE.EnPoint.ptX
            Ly2 = stTouei2(i).SunpSubE.EnPoint.ptY

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            ' SunpSubE gets the next heading's number, wrapping to heading 0 after the last
            ' stTouei2 entry. This needs stMidashi2 to have an entry for every stTouei2 index plus
            ' one, except at the last index.
            If i = UBound(stTouei2) Then
                sBlkStr2(1) = stMidashi2(0).NumStr
            Else
                sBlkStr2(1) = stMidashi2(i + 1).NumStr
            End If

            dw = siTxtTypeW * 0.5 / iScale
            dh = siTxtTypeH * 1.25 / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx1 - dw & " " & Ly1 - dh & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr2(1)
            ReDim Preserve sArrayJ(iMaxNumb + 1)

        Next

        '外部レイヤ不明　'⑥
        dCngLnType = dMaxLng + ((stTouei2(0).GL_Line.EnPoint.ptX) * 2 * 1.5) '1.5=透視図の水平倍率


        '土量集計表の表示座標を設定する
        Lx1 = stTable2.Rows(0).StPoint.ptX / iScale + dCngLnType + siTxtTypeH / iScale / 2
        ' Table positions are stTable2 coordinates / iScale, shifted right by dCngLnType, which is
        ' dMaxLng plus three times the first GL line's end x. For example, dMaxLng 100 and end x
        ' 20 give 160. The "2" label is moved half a text height right and a third of a text width
        ' up from the first row's start.
        Ly1 = stTable2.Rows(0).StPoint.ptY / iScale + siTxtTypeW / iScale / 3
        Rx = Lx1
        Ry = Ly1

        sBlkStr1(0) = "2"

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Rx & " " & Ry & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0) ' STR　文字列
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        iMaxNumb = UBound(sArrayJ)
        ' The circle centre is moved a quarter text width per label character to the right and
        ' 0.535 text heights up from the label, with radius 0.6 text heights, all / iScale. Unlike
        ' the other circle records, it carries no angle pair.
        sArrayJ(iMaxNumb) = "ci " & Rx + sBlkStr1(0).ToString.Length * siTxtTypeW / iScale / 4 & " " & Ry + siTxtTypeH / iScale / 2 * 1.07 & " " & siTxtTypeH / iScale * 1.2 / 2 '丸形
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        'Box表示
        For i = 0 To UBound(stTable2.Rows)
            ' Row and column lines come straight from stTable2, with the same scaling and shift.
            Lx1 = stTable2.Rows(i).StPoint.ptX / iScale + dCngLnType
            Ly1 = stTable2.Rows(i).StPoint.ptY / iScale

            Lx2 = stTable2.Rows(i).EnPoint.ptX / iScale + dCngLnType
            Ly2 = stTable2.Rows(i).EnPoint.ptY / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
            ReDim Preserve sArrayJ(iMaxNumb + 1)
        Next

        For i = 0 To UBound(stTable2.Columns)
            Lx1 = stTable2.Columns(i).StPoint.ptX / iScale + dCngLnType
            Ly1 = stTable2.Columns(i).StPoint.ptY / iScale

            Lx2 = stTable2.Columns(i).EnPoint.ptX / iScale + dCngLnType
            Ly2 = stTable2.Columns(i).EnPoint.ptY / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 'Line
            ReDim Preserve sArrayJ(iMaxNumb + 1)

        Next

        sBlkStr1(0) = "範囲"
        Lx1 = stTable2.TopMdsPst(0).ptX / iScale + dCngLnType
        Ly1 = stTable2.TopMdsPst(0).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        sBlkStr1(0) = "周長(m)"
        Lx1 = stTable2.TopMdsPst(1).ptX / iScale + dCngLnType
        Ly1 = stTable2.TopMdsPst(1).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        sBlkStr1(0) = "面積(㎡)"
        Lx1 = stTable2.TopMdsPst(2).ptX / iScale + dCngLnType
        Ly1 = stTable2.TopMdsPst(2).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        ' Each summary array fills its own CntnsPst column: 0 to 4 in the order sEachRng2,
        ' sEachLngth2, sEachCal2_1, sEachCal2_2, sEachSum2. CntnsPst needs a row for every index
        ' of each array.
        For i = 0 To UBound(sEachRng2)

            sBlkStr1(0) = sEachRng2(i)
            Lx1 = stTable2.CntnsPst(i, 0).ptX / iScale + dCngLnType
            Ly1 = stTable2.CntnsPst(i, 0).ptY / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
            ReDim Preserve sArrayJ(iMaxNumb + 1)
        Next

        For i = 0 To UBound(sEachLngth2)

            sBlkStr1(0) = sEachLngth2(i)
            Lx1 = stTable2.CntnsPst(i, 1).ptX / iScale + dCngLnType
            Ly1 = stTable2.CntnsPst(i, 1).ptY / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
            ReDim Preserve sArrayJ(iMaxNumb + 1)

        Next

        For i = 0 To UBound(sEachCal2_1)

            sBlkStr1(0) = sEachCal2_1(i)
            Lx1 = stTable2.CntnsPst(i, 2).ptX / iScale + dCngLnType
            Ly1 = stTable2.CntnsPst(i, 2).ptY / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
            ReDim Preserve sArrayJ(iMaxNumb + 1)

        Next

        For i = 0 To UBound(sEachCal2_2)

            sBlkStr1(0) = sEachCal2_2(i)
            Lx1 = stTable2.CntnsPst(i, 3).ptX / iScale + dCngLnType
            Ly1 = stTable2.CntnsPst(i, 3).ptY / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
            ReDim Preserve sArrayJ(iMaxNumb + 1)

        Next

        For i = 0 To UBound(sEachSum2)

            sBlkStr1(0) = sEachSum2(i)
            Lx1 = stTable2.CntnsPst(i, 4).ptX / iScale + dCngLnType
            Ly1 = stTable2.CntnsPst(i, 4).ptY / iScale

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
            ReDim Preserve sArrayJ(iMaxNumb + 1)

        Next

        sBlkStr1(0) = "合計"
        Lx1 = stTable2.BtmSum1Pst(0).ptX / iScale + dCngLnType
        Ly1 = stTable2.BtmSum1Pst(0).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        sBlkStr1(0) = sTotalLng2
        Lx1 = stTable2.BtmSum1Pst(1).ptX / iScale + dCngLnType
        Ly1 = stTable2.BtmSum1Pst(1).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        sBlkStr1(0) = sTotalSum2
        Lx1 = stTable2.BtmSum1Pst(2).ptX / iScale + dCngLnType
        Ly1 = stTable2.BtmSum1Pst(2).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        '平均求める
        sBlkStr1(0) = "面積／周長"
        Lx1 = stTable2.BtmSum2Pst(0).ptX / iScale + dCngLnType
        Ly1 = stTable2.BtmSum2Pst(0).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        sBlkStr1(0) = sLastCal2
        Lx1 = stTable2.BtmSum2Pst(1).ptX / iScale + dCngLnType
        Ly1 = stTable2.BtmSum2Pst(1).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        sBlkStr1(0) = sAverage2
        ' Lx1 and Ly1 are left at sAverage2's position. Every slash and digit record below is
        ' measured from it, so this must stay the last assignment to them before those records.
        Lx1 = stTable2.BtmSum2Pst(2).ptX / iScale + dCngLnType
        Ly1 = stTable2.BtmSum2Pst(2).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        ' iWholeAvg is 1 only when the average text ends in "000"; the extra slashes below are
        ' then skipped.
        If Right(sBlkStr1(0), 3) = "000" Then
            iWholeAvg = 1
        Else
            iWholeAvg = 0
        End If

        Dim dAvgFloor As Double
        ' dAvgFloor is the average rounded down; "-12.3" gives -13 and "1234.5" gives 1234.
        ' Double.Parse throws on text that is not a number, such as an empty sAverage2.
        dAvgFloor = Math.Floor(Double.Parse(sBlkStr1(0)))
        sBlkStr2(1) = dAvgFloor.ToString()

        ' iIndx is the character count of the floored value, plus one when the integer part has
        ' four to six digits (five to seven characters with the minus sign). For example, 1234
        ' gives 5 and -13 gives 3.
        If Val(sBlkStr1(0)) < 0 Then
            If sBlkStr2(1).Length = 0 Then
                iIndx = 0
            ElseIf sBlkStr2(1).Length = 5 Then
                iIndx = 6
            ElseIf sBlkStr2(1).Length = 6 Then
                iIndx = 7
            ElseIf sBlkStr2(1).Length = 7 Then
                iIndx = 8
            Else
                iIndx = sBlkStr2(1).Length
            End If
        Else
            If sBlkStr2(1).Length = 0 Then
                iIndx = 0
            ElseIf sBlkStr2(1).Length = 4 Then
                iIndx = 5
            ElseIf sBlkStr2(1).Length = 5 Then
                iIndx = 6
            ElseIf sBlkStr2(1).Length = 6 Then
                iIndx = 7
            Else
                iIndx = sBlkStr2(1).Length
            End If
        End If

        '面積集計　都合３箇所に追加

        If Val(sBlkStr1(0)) < 0 And iWholeAvg = 0 And Left(Right(sAverage2, 4), 1) = "9" And Left(Right(sAverage2, 5), 1) = "9" Then

            '(1)-I
            Lx2 = Lx1 + ((iIndx + 3 + 1 + siIntStr - 3) * (siTxtTypeW + siTxtTypeD) / iScale / 2)
            Ly2 = Ly1 + (siTxtTypeH / iScale)
            Lx3 = (Lx1 + ((iIndx + 3 + 1 + siIntStr - 3 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2) - (siTxtTypeD / iScale / 2))
            Ly3 = Ly1

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = Lx2 & " " & Ly2 & " " & Lx3 & " " & Ly3 'Line
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            '次の行　①-Ⅰの手前を描く
            Lx2 = (Lx1 + ((iIndx + 3 + 1 + siIntStr - 3) * (siTxtTypeW + siTxtTypeD) / iScale / 2))
            '②
            Ly2 = (Ly1 - (siTxtTypeH / iScale * 1.25))

            ' The fifth-from-last character of sAvrGL2 is written in the same cell, 1.25 text
            ' heights / iScale below the row.
            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx2 & " " & Ly2 & " " & 1 & " " & 0 & " " & Chr(34) & Left(Right(sAvrGL2, 5), 1) '不具見出し 端点中央右寄
            ReDim Preserve sArrayJ(iMaxNumb + 1)

        End If

        '面積集計　都合３箇所に追加

        If Val(sBlkStr1(0)) < 0 And iWholeAvg = 0 And Left(Right(sAverage2, 4), 1) = "9" Then

            ' Runs for a negative, non-whole average whose fourth-from-last character is "9". It
            ' adds the cell two before the fixed cells, with sAvrGL2's fourth-from-last character
            ' below it. The block above also needs the fifth-from-last character to be "9" and
            ' reaches one cell further left.
            Lx2 = Lx1 + ((iIndx + 3 + 1 + siIntStr - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2)
            Ly2 = Ly1 + (siTxtTypeH / iScale)
            Lx3 = (Lx1 + ((iIndx + 3 + 1 + siIntStr - 2 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2) - (siTxtTypeD / iScale / 2))
            Ly3 = Ly1

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = Lx2 & " " & Ly2 & " " & Lx3 & " " & Ly3 'Line
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            '後追加'20210830
            Lx2 = Lx1 + ((iIndx + 3 + 1 + siIntStr - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2)
            Ly2 = Ly1 - (siTxtTypeH / iScale * 1.25)

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx2 & " " & Ly2 & " " & 1 & " " & 0 & " " & Chr(34) & Left(Right(sAvrGL2, 4), 1) '不具見出し 端点中央右寄  右やや上 '①
            ReDim Preserve sArrayJ(iMaxNumb + 1)
        End If

        '面積集計　都合２箇所に追加

        If Val(sBlkStr1(0)) < 0 And iWholeAvg = 0 Then

            ' Runs for any negative average not ending in "000". It slashes the cell just before
            ' the three fixed cells and writes sAvrGL2's third-from-last character below it.
            Lx2 = Lx1 + ((iIndx + 3 + 1 + siIntStr - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2)
            Ly2 = Ly1 + (siTxtTypeH / iScale)
            Lx3 = (Lx1 + ((iIndx + 3 + 1 + siIntStr - 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2) - (siTxtTypeD / iScale / 2))
            Ly3 = Ly1

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = Lx2 & " " & Ly2 & " " & Lx3 & " " & Ly3 'Line
            ReDim Preserve sArrayJ(iMaxNumb + 1)

            '後追加'20210830
            Lx2 = Lx1 + ((iIndx + 3 + 1 + siIntStr - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2)
            Ly2 = Ly1 - (siTxtTypeH / iScale * 1.25)

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "ch " & Lx2 & " " & Ly2 & " " & 1 & " " & 0 & " " & Chr(34) & Left(Right(sAvrGL2, 3), 1) '不具見出し 端点中央右寄  右やや上 '①
            ReDim Preserve sArrayJ(iMaxNumb + 1)
        End If

        '00枠
        Lx2 = Lx1 + ((iIndx + 3 + 1 + siIntStr) * (siTxtTypeW + siTxtTypeD) / iScale / 2)
        Ly2 = Ly1 + (siTxtTypeH / iScale)
        Lx3 = (Lx1 + ((iIndx + 3 + 1 + siIntStr + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2) - (siTxtTypeD / iScale / 2))
        Ly3 = Ly1

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = Lx2 & " " & Ly2 & " " & Lx3 & " " & Ly3 'Line
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        Lx2 = Lx1 + ((iIndx + 3 + 1 + siIntStr + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2)
        Ly2 = Ly1 + (siTxtTypeH / iScale)
        Lx3 = (Lx1 + ((iIndx + 3 + 1 + siIntStr + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2) - (siTxtTypeD / iScale / 2))
        Ly3 = Ly1

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = Lx2 & " " & Ly2 & " " & Lx3 & " " & Ly3 'Line
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        Lx2 = Lx1 + ((iIndx + 3 + 1 + siIntStr + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2)
        Ly2 = Ly1 + (siTxtTypeH / iScale)
        Lx3 = (Lx1 + ((iIndx + 3 + 1 + siIntStr + 1 + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2) - (siTxtTypeD / iScale / 2))
        Ly3 = Ly1

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = Lx2 & " " & Ly2 & " " & Lx3 & " " & Ly3 'Line
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        '地盤面

        sBlkStr1(0) = "地盤面②"
        ' BtmSum3Pst holds the third bottom row: a fixed label, then sAvrGL2.
        Lx1 = stTable2.BtmSum3Pst(0).ptX / iScale + dCngLnType
        Ly1 = stTable2.BtmSum3Pst(0).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        sBlkStr1(0) = sAvrGL2
        Lx1 = stTable2.BtmSum3Pst(1).ptX / iScale + dCngLnType
        Ly1 = stTable2.BtmSum3Pst(1).ptY / iScale

        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "ch " & Lx1 & " " & Ly1 & " " & 1 & " " & 0 & " " & Chr(34) & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        '色
        If iColor = 1 Then
            ' iColor 1 to 10 picks one grey level used for red, green and blue. Any other value
            ' leaves [iS] at 0.
            [iS] = 77
        ElseIf iColor = 2 Then
            [iS] = 103
        ElseIf iColor = 3 Then
            [iS] = 128
        ElseIf iColor = 4 Then
            [iS] = 166
        ElseIf iColor = 5 Then
            [iS] = 179
        ElseIf iColor = 6 Then
            [iS] = 191
        ElseIf iColor = 7 Then
            [iS] = 204
        ElseIf iColor = 8 Then
            [iS] = 217
        ElseIf iColor = 9 Then
            [iS] = 229
        ElseIf iColor = 10 Then
            [iS] = 242
        End If

        iRedData = [iS]
        iGreenData = [iS]
        iBlueData = [iS]

        ' Packs the colour as red + green × 256 + blue × 65536. Grey 128 gives 128 + 32768 +
        ' 8388608 = 8421504, written as "lc10 8421504".
        iOutLineColor = iRedData + (iGreenData * &H100) + (iBlueData * &H100 * &H100)

        sBlkStr1(0) = iOutLineColor.ToString
        iMaxNumb = UBound(sArrayJ)
        sArrayJ(iMaxNumb) = "lc10 " & sBlkStr1(0)
        ReDim Preserve sArrayJ(iMaxNumb + 1)

        For i = 0 To UBound(stTouei2)

            ' Each stTouei2 entry adds one "sl" record with four points. These are Square(0) start
            ' and end, then Square(1) end and start, so Square(1) is walked backwards after
            ' Square(0) forwards.
            xx = stTouei2(i).Square(0).StPoint.ptX
            yy = stTouei2(i).Square(0).StPoint.ptY
            Lx1 = stTouei2(i).Square(0).EnPoint.ptX
            Ly1 = stTouei2(i).Square(0).EnPoint.ptY

            Lx2 = stTouei2(i).Square(1).EnPoint.ptX
            Ly2 = stTouei2(i).Square(1).EnPoint.ptY
            Lx3 = stTouei2(i).Square(1).StPoint.ptX
            Ly3 = stTouei2(i).Square(1).StPoint.ptY

            iMaxNumb = UBound(sArrayJ)
            sArrayJ(iMaxNumb) = "sl " & xx & " " & yy & " " & Lx1 & " " & Ly1 & " " & Lx2 & " " & Ly2 & " " & Lx3 & " " & Ly3 '面
            ReDim Preserve sArrayJ(iMaxNumb + 1)
        Next
        iMaxNumb = UBound(sArrayJ)

        ' The spare last slot receives the closing "#", so the written file always ends with it.
        sArrayJ(iMaxNumb) = "#"

        ' WriteAllLines replaces any existing file. Encoding.Default is the system ANSI code page
        ' on .NET Framework and UTF-8 on .NET Core and later, which decides how the Japanese text
        ' is stored.
        File.WriteAllLines(sFilePathJ, sArrayJ, System.Text.Encoding.Default)

    End Sub

End Class
