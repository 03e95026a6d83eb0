' Builds the per-segment calculation text, totals and average level for two boundary polylines,
' plus a third when Tm is 3, and then hands them to the label, drawing, table and text routines.
' ACADflg chooses between two paths. The frmDialog3 path takes group, layer, line, text, scale and
' colour settings. The frmDialog8 path takes only a text height and scale. Both paths save their
' settings to sFilePathD and then run the same steps: vertex labelling, segment rows, totals,
' MBoxMake, the Touei and Table calls, and an optional Excel export. The work flows through
' Form1-wide arrays such as stPolyline, stMidashi, stTrape and the sEach arrays, so each set must
' be sized and filled before the routine that reads it. Every exit, whether cancel, finish or
' export, calls Purge and then closes the form.
Option Strict Off
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tm is a String compared with the number 3 under Option Strict Off, so only a Tm that
    ''' converts to 3 adds the third polyline; any other value handles just the first two.
    ''' </summary>
    Private Sub MakeJibanSep(ByVal Tm As String)

        Dim sGL As String
        ' Passed to each MidashiMake call; it is 1 for ordinary vertices and 2 only for the
        ' selected right-side vertices in the frmDialog3 path.
        Dim iDirFlg As Integer

        Dim BasePos As String
        ' Holds the value returned by VecDirection from the focus point to a vertex, which then
        ' picks one of four label positions.
        Dim DirectionRad As Single
        Dim i As Integer
        Dim VertCnt1 As Integer    'ポリライン上の座標数（左側）-1
        Dim VertCnt2 As Integer    'ポリライン上の座標数（右側）-1

        Dim VertCnt3 As Integer    '道路基本ポリライン上の座標数（右側）-1

        ' UBound gives the last index, so VertCnt1 is the vertex count minus one; the loops below
        ' index stPolyline1 and stTrape1 up to this value, so both need at least VertCnt1 + 1
        ' entries.
        VertCnt1 = UBound(stLine1)
        VertCnt2 = UBound(stLine2)
        ' VertCnt3 is set only here; otherwise it stays 0, and every later use of it sits under
        ' the same Tm = 3 test.
        If Tm = 3 Then VertCnt3 = UBound(stLine3)

        ' ACADflg 0 takes the frmDialog3 path; any other value takes the frmDialog8 path further
        ' down.
        If ACADflg = 0 Then

            ' These controls are reset before every show, so a check or text left from an earlier
            ' run cannot carry into this one.
            frmDialog3.CheckBox2.Checked = False
            frmDialog3.Label13.Visible = False
            frmDialog3.CheckBox2.Enabled = False
            frmDialog3.TextBox7.Text = ""
            frmDialog3.TextBox7.Enabled = False

            ' iBldNum is zeroed here and again after the settings file is written.
            iBldNum = 0
            frmDialog3.ShowDialog()

            ' A nonzero Cancelflg skips everything below, including the settings file, and goes
            ' straight to Purge and Close.
            If frmDialog3.Cancelflg = 0 Then


                ' Empty text falls back to the current group sLayerG, with a notice.
                If frmDialog3.TextBox1.Text = "" Then
                    MessageBox.Show("描画グループは現グループとします。", "注意")
                    sCngLayerG = sLayerG
                Else
                    ' Only a single character 0–9 or A–F is accepted, and letters may be typed in
                    ' either case. The text is stored as typed, so "a" stays lowercase. Text such
                    ' as "10" or "G" falls back to sLayerG.
                    If frmDialog3.TextBox1.Text = "0" Or frmDialog3.TextBox1.Text = "1" Or frmDialog3.TextBox1.Text = "2" Or frmDialog3.TextBox1.Text = "3" Or frmDialog3.TextBox1.Text = "4" Or frmDialog3.TextBox1.Text = "5" Or frmDialog3.TextBox1.Text = "6" Or frmDialog3.TextBox1.Text = "7" Or frmDialog3.TextBox1.Text = "8" Or frmDialog3.TextBox1.Text = "9" Or frmDialog3.TextBox1.Text.ToUpper = "A" Or frmDialog3.TextBox1.Text.ToUpper = "B" Or frmDialog3.TextBox1.Text.ToUpper = "C" Or frmDialog3.TextBox1.Text.ToUpper = "D" Or frmDialog3.TextBox1.Text.ToUpper = "E" Or frmDialog3.TextBox1.Text.ToUpper = "F" Then
                        sCngLayerG = frmDialog3.TextBox1.Text
                    Else
                        MessageBox.Show("描画グループは現グループとします。", "注意")
                        sCngLayerG = sLayerG
                    End If
                End If

                If frmDialog3.TextBox2.Text = "" Then
                    MessageBox.Show("描画レイヤーは現レイヤーとします。", "注意")
                    sCngLayerY = sLayerY
                Else
                    ' Same one-character rule for the layer, with sLayerY as the fallback.
                    If frmDialog3.TextBox2.Text = "0" Or frmDialog3.TextBox2.Text = "1" Or frmDialog3.TextBox2.Text = "2" Or frmDialog3.TextBox2.Text = "3" Or frmDialog3.TextBox2.Text = "4" Or frmDialog3.TextBox2.Text = "5" Or frmDialog3.TextBox2.Text = "6" Or frmDialog3.TextBox2.Text = "7" Or frmDialog3.TextBox2.Text = "8" Or frmDialog3.TextBox2.Text = "9" Or frmDialog3.TextBox2.Text.ToUpper = "A" Or frmDialog3.TextBox2.Text.ToUpper = "B" Or frmDialog3.TextBox2.Text.ToUpper = "C" Or frmDialog3.TextBox2.Text.ToUpper = "D" Or frmDialog3.TextBox2.Text.ToUpper = "E" Or frmDialog3.TextBox2.Text.ToUpper = "F" Then
                        sCngLayerY = frmDialog3.TextBox2.Text
                    Else
                        MessageBox.Show("描画レイヤーは現レイヤーとします。", "注意")
                        sCngLayerY = sLayerY
                    End If
                End If

                ' Val reads only a leading number, so empty or non-numeric text gives 0, which
                ' then fails the range test.
                iCngLnType = Val(frmDialog3.TextBox3.Text)

                ' Numbers 1–9 and 101–356 are kept, so 5 and 120 pass, while 0, 50 and 400 are
                ' replaced by the current iLnType.
                If iCngLnType < 1 Or (iCngLnType > 9 And iCngLnType < 101) Or iCngLnType > 356 Then
                    MessageBox.Show("線(色)番号は現在の設定とします。", "注意")
                    iCngLnType = iLnType
                End If

                iCngTxtType = Val(frmDialog3.TextBox4.Text)

                ' An out-of-range text type becomes 0 rather than a stored current value, and that
                ' 0 goes on to TextOprtn and into the settings file.
                If iCngTxtType < 1 Or iCngTxtType > 10 Then
                    MessageBox.Show("文字種は現在の設定とします。", "注意")
                    iCngTxtType = 0

                End If

                ' CInt rounds halves to even, so "2.5" gives 2, and it raises an exception for
                ' empty or non-numeric text, unlike Val above.
                HghtScale = CInt(frmDialog3.TextBox5.Text)
                iColor = CInt(frmDialog3.TextBox6.Text)

                ' This runs after the text type is settled, and sets siTxtTypeW, H and D from it.
                Call MyTextWork.TextOprtn()

                ' The file gets eight lines in this order: group, layer, line type, text type,
                ' CheckBox1, HghtScale, iColor and a constant False. Each value is identified only
                ' by its line position.
                ReDim sArrayD(7)
                sArrayD(0) = sCngLayerG
                sArrayD(1) = sCngLayerY
                sArrayD(2) = CStr(iCngLnType)
                sArrayD(3) = CStr(iCngTxtType)
                ' CStr of a Boolean writes the text "True" or "False".
                If frmDialog3.CheckBox1.Checked = True Then
                    sArrayD(4) = CStr(True)
                Else
                    sArrayD(4) = CStr(False)
                End If
                sArrayD(5) = CStr(HghtScale)
                sArrayD(6) = CStr(iColor)
                sArrayD(7) = CStr(False)

                iBldNum = 0

                ' WriteAllLines replaces any existing file at sFilePathD, using the platform's
                ' Encoding.Default.
                System.IO.File.WriteAllLines(sFilePathD, sArrayD, System.Text.Encoding.Default)

                ' datTextStart is set to each polyline's FocusPntMake point in turn and serves as
                ' the origin for every direction measured in that polyline's loop.
                Dim datTextStart As Point
                Dim dLstPtch1 As Double
                Dim dLstPtch2 As Double

                '左側分割線========================================================================================

                datTextStart.ptX = FocusPntMake(stPolyline1).ptX
                datTextStart.ptY = FocusPntMake(stPolyline1).ptY


                ' ReDim without Preserve discards earlier contents and gives one entry per vertex,
                ' which MidashiMake1 fills by index i.
                ReDim stMidashi1(VertCnt1)
                ReDim TblFlag1(VertCnt1)

                For i = 0 To VertCnt1

                    ' The direction runs from the focus point to vertex i, so the label position
                    ' depends on where the vertex lies around that point.
                    DirectionRad = MyCal.VecDirection(datTextStart.ptX, datTextStart.ptY, stPolyline1(i).ptX, stPolyline1(i).ptY)

                    ' The ranges overlap, and the first match wins. In effect (0,2) gives TR,
                    ' [2,3) gives TL and [3,4) gives BL, while 0, negatives and 4 or more give BR.
                    ' For example, 1.8 gives TR, 2.2 gives TL, 3.5 gives BL and 4.5 gives BR.
                    If DirectionRad > 0 And DirectionRad < 2 Then
                        BasePos = "TR"
                    ElseIf DirectionRad > 1.5 And DirectionRad < 3 Then
                        BasePos = "TL"
                    ElseIf DirectionRad > 2.5 And DirectionRad < 4 Then
                        BasePos = "BL"
                    Else
                        BasePos = "BR"
                    End If

                    iDirFlg = 1
                    ' MidashiMake1 receives the position, vertex index and flag; the NumStr it
                    ' leaves in stMidashi1(i) is read when the segment ranges are built below.
                    Call ModelWork.MidashiMake1(BasePos, i, iDirFlg)
                Next

                '右側分割線========================================================================================

                datTextStart.ptX = FocusPntMake(stPolyline2).ptX
                datTextStart.ptY = FocusPntMake(stPolyline2).ptY


                ReDim stMidashi2(VertCnt2)
                ReDim TblFlag2(VertCnt2)

                For i = 0 To VertCnt2

                    DirectionRad = MyCal.VecDirection(datTextStart.ptX, datTextStart.ptY, stPolyline2(i).ptX, stPolyline2(i).ptY)

                    If DirectionRad > 0 And DirectionRad < 2 Then
                        BasePos = "TR"
                    ElseIf DirectionRad > 1.5 And DirectionRad < 3 Then
                        BasePos = "TL"
                    ElseIf DirectionRad > 2.5 And DirectionRad < 4 Then
                        BasePos = "BL"
                    Else
                        BasePos = "BR"
                    End If

                    ' Flag 2 marks vertices iFrstNumbr and iScndNumbr and the vertex after each.
                    ' The last clause wraps the successor. For example, with VertCnt2 = 5 and
                    ' iScndNumbr = 5, vertices 5 and 0 both get 2.
                    If i = iFrstNumbr Or i = iFrstNumbr + 1 Or i = iScndNumbr Or i = iScndNumbr + 1 Or (iScndNumbr = VertCnt2 And i = 0) Then
                        iDirFlg = 2

                    Else
                        iDirFlg = 1
                    End If
                    Call ModelWork.MidashiMake2(BasePos, i, iDirFlg)
                Next

                '道路中央線========================================================================================

                If Tm = 3 Then

                    ' The third polyline uses its own focus point, taken from stPolyline3.
                    datTextStart.ptX = FocusPntMake(stPolyline3).ptX
                    datTextStart.ptY = FocusPntMake(stPolyline3).ptY


                    ReDim stMidashi3(VertCnt3)
                    ReDim TblFlag3(VertCnt3)

                    For i = 0 To VertCnt3

                        DirectionRad = MyCal.VecDirection(datTextStart.ptX, datTextStart.ptY, stPolyline3(i).ptX, stPolyline3(i).ptY)

                        If DirectionRad > 0 And DirectionRad < 2 Then
                            BasePos = "TR"
                        ElseIf DirectionRad > 1.5 And DirectionRad < 3 Then
                            BasePos = "TL"
                        ElseIf DirectionRad > 2.5 And DirectionRad < 4 Then
                            BasePos = "BL"
                        Else
                            BasePos = "BR"
                        End If

                        iDirFlg = 1
                        Call ModelWork.MidashiMake3(BasePos, i, iDirFlg)
                    Next


                End If

                ' Each row array gets one slot per vertex, because segment i runs from vertex i to
                ' the next vertex and the last segment closes back to vertex 0.
                ReDim sEachRng1(VertCnt1)
                ReDim sEachLngth1(VertCnt1)
                ReDim sEachCal1_1(VertCnt1)
                ReDim sEachCal1_2(VertCnt1)
                ReDim sEachSum1(VertCnt1)

                ReDim sEachRng2(VertCnt2)
                ReDim sEachLngth2(VertCnt2)
                ReDim sEachCal2_1(VertCnt2)
                ReDim sEachCal2_2(VertCnt2)
                ReDim sEachSum2(VertCnt2)

                If Tm = 3 Then
                    ReDim sEachRng3(VertCnt3)
                    ReDim sEachLngth3(VertCnt3)
                    ReDim sEachCal3_1(VertCnt3)
                    ReDim sEachCal3_2(VertCnt3)
                    ReDim sEachSum3(VertCnt3)
                End If

                '敷地境界線の台形単位で面積を求める-------------------------------------------
                '配列数は座標数-1だが中間項目を求めるために1つ増やす

                For i = 0 To VertCnt1

                    ' The last segment wraps. With four vertices (VertCnt1 = 3), index 3 joins the
                    ' labels of vertex 3 and vertex 0.
                    If i <> VertCnt1 Then
                        sEachRng1(i) = stMidashi1(i).NumStr & "-" & stMidashi1(i + 1).NumStr
                    Else
                        sEachRng1(VertCnt1) = stMidashi1(VertCnt1).NumStr & "-" & stMidashi1(0).NumStr
                    End If

                    ' The length is divided by 1000 and shown with three decimals, so a Lngth of
                    ' 12345.6 appears as "12.346".
                    sEachLngth1(i) = Format(stTrape1(i).Lngth / 1000, "0.000")
                    ' This is display text only. Together with sEachCal1_2 and sEachSum1 it forms
                    ' the row "(start + end) × length / 2 = area" for segment i.
                    sEachCal1_1(i) = " ( " & Format(stTrape1(i).StHgt / 1000, "0.000") & " + " & Format(stTrape1(i).EnHgt / 1000, "0.000") & " ）× " & Format(stTrape1(i).Lngth / 1000, "0.000")
                    sEachCal1_2(i) = "　/ 2　＝ "
                    ' SqrSum is divided by 1,000,000 and shown with six decimals, so 2500000
                    ' appears as "2.500000".
                    sEachSum1(i) = Format(stTrape1(i).SqrSum / 1000000, "0.000000")

                    ' The totals add the rounded, printed values read back with Val, so they equal
                    ' the sum of the printed column. These totals are never cleared in this
                    ' method, so the results assume they hold zero on entry.
                    dTotalLng1 = dTotalLng1 + Val(Format(stTrape1(i).Lngth / 1000, "0.000"))
                    dTotalSum1 = dTotalSum1 + Val(Format(stTrape1(i).SqrSum / 1000000, "0.000000"))

                    ' The average is recomputed on every pass, and only the last pass keeps a
                    ' value, which is the full area sum divided by the full length.
                    dAverage1 = dTotalSum1 / dTotalLng1
                    sTotalLng1 = Format(dTotalLng1, "0.000")
                    sTotalSum1 = Format(dTotalSum1, "0.000000")

                    sAverage1 = Format(dAverage1, "0.000000")

                    ' The sign is chosen here because the number below is printed through Abs.
                    If dAverage1 < 0 Then
                        sGL = "- "
                    Else
                        sGL = "+ "
                    End If

                    ' Floor keeps three decimals by rounding down. An average of 1.23456 becomes
                    ' floor(1234.56) = 1234, shown as "+ 1.234 m". An average of -0.12345 becomes
                    ' floor(-123.45) = -124, shown as "- 0.124 m". The added 0.0000001 keeps a
                    ' product that lands just under a whole number from dropping a step.
                    sAvrGL1 = "設計GL " & sGL & Format(System.Math.Abs(Math.Floor(dAverage1 * 1000 + 0.0000001) / 1000), "0.000") & " m"
                    ' Builds the "sum / length =" text of the final line; sAverage supplies its
                    ' result.
                    sLastCal1 = sTotalSum1 & "　/　" & sTotalLng1 & "　＝ "

                Next

                '敷地境界線の台形単位で面積を求める-------------------------------------------
                '配列数は座標数-1だが中間項目を求めるために1つ増やす

                For i = 0 To VertCnt2

                    ' Right-side rows follow the same wrap rule, closing back to stMidashi2(0).
                    If i <> VertCnt2 Then
                        sEachRng2(i) = stMidashi2(i).NumStr & "-" & stMidashi2(i + 1).NumStr
                    Else
                        sEachRng2(VertCnt2) = stMidashi2(VertCnt2).NumStr & "-" & stMidashi2(0).NumStr
                    End If

                    sEachLngth2(i) = Format(stTrape2(i).Lngth / 1000, "0.000")
                    sEachCal2_1(i) = " ( " & Format(stTrape2(i).StHgt / 1000, "0.000") & " + " & Format(stTrape2(i).EnHgt / 1000, "0.000") & " ）× " & Format(stTrape2(i).Lngth / 1000, "0.000")
                    sEachCal2_2(i) = "　/ 2　＝ "
                    sEachSum2(i) = Format(stTrape2(i).SqrSum / 1000000, "0.000000")

                    ' Same rounded-value accumulation for the right side; dTotalLng2 and
                    ' dTotalSum2 are also not cleared here.
                    dTotalLng2 = dTotalLng2 + Val(Format(stTrape2(i).Lngth / 1000, "0.000"))
                    dTotalSum2 = dTotalSum2 + Val(Format(stTrape2(i).SqrSum / 1000000, "0.000000"))

                    dAverage2 = dTotalSum2 / dTotalLng2
                    sTotalLng2 = Format(dTotalLng2, "0.000")
                    sTotalSum2 = Format(dTotalSum2, "0.000000")

                    sAverage2 = Format(dAverage2, "0.000000")

                    If dAverage2 < 0 Then
                        sGL = "- "
                    Else
                        sGL = "+ "
                    End If

                    ' Same floor-to-three-decimals and separate-sign rule as the left side.
                    sAvrGL2 = "設計GL " & sGL & Format(System.Math.Abs(Math.Floor(dAverage2 * 1000 + 0.0000001) / 1000), "0.000") & " m"
                    sLastCal2 = sTotalSum2 & "　/　" & sTotalLng2 & "　＝ "

                Next

                ' Third-polyline rows exist only when Tm is 3; their arrays were sized under the
                ' same test.
                If Tm = 3 Then

                    '敷地境界線の台形単位で面積を求める-------------------------------------------
                    '配列数は座標数-1だが中間項目を求めるために1つ増やす

                    For i = 0 To VertCnt3

                        If i <> VertCnt3 Then
                            sEachRng3(i) = stMidashi3(i).NumStr & "-" & stMidashi3(i + 1).NumStr
                        Else
                            sEachRng3(VertCnt3) = stMidashi3(VertCnt3).NumStr & "-" & stMidashi3(0).NumStr
                        End If

                        sEachLngth3(i) = Format(stTrape3(i).Lngth / 1000, "0.000")
                        sEachCal3_1(i) = " ( " & Format(stTrape3(i).StHgt / 1000, "0.000") & " + " & Format(stTrape3(i).EnHgt / 1000, "0.000") & " ）× " & Format(stTrape3(i).Lngth / 1000, "0.000")
                        sEachCal3_2(i) = "　/ 2　＝ "
                        sEachSum3(i) = Format(stTrape3(i).SqrSum / 1000000, "0.000000")

                        dTotalLng3 = dTotalLng3 + Val(Format(stTrape3(i).Lngth / 1000, "0.000"))
                        dTotalSum3 = dTotalSum3 + Val(Format(stTrape3(i).SqrSum / 1000000, "0.000000"))

                        ' Same running average and formatting as the other two sides.
                        dAverage3 = dTotalSum3 / dTotalLng3
                        sTotalLng3 = Format(dTotalLng3, "0.000")
                        sTotalSum3 = Format(dTotalSum3, "0.000000")
                        sAverage3 = Format(dAverage3, "0.000000")

                        If dAverage3 < 0 Then
                            sGL = "- "
                        Else
                            sGL = "+ "
                        End If

                        sAvrGL3 = "設計GL " & sGL & Format(System.Math.Abs(Math.Floor(dAverage3 * 1000 + 0.0000001) / 1000), "0.000") & " m"
                        sLastCal3 = sTotalSum3 & "　/　" & sTotalLng3 & "　＝ "

                    Next

                End If

                '見出し文字の読込み、配列に格納させて定尺(1500mm)ごとに折り返し

                Call MBoxMake()


                ' dLstPtch1 and dLstPtch2 start at 0 and are handed from one call to the next, so
                ' these calls must keep this order. The same holds for the table calls below.
                Call ToueiMake1(dLstPtch1)
                Call ToueiMake2(dLstPtch1, dLstPtch2)
                ' The third projection runs only for Tm = 3 and takes dLstPtch2 as left by
                ' ToueiMake2.
                If Tm = 3 Then Call ToueiMake3(dLstPtch2)

                '定尺=1800mmごとに区切って表を作成

                Call TableMake1()
                ' The table calls reuse the same dLstPtch1 and dLstPtch2 variables in the same
                ' order.
                Call TableMake2(dLstPtch1)
                If Tm = 3 Then Call TableMake3(dLstPtch2)

                ' Only this path calls the TextOut routines; the frmDialog8 path ends its drawing
                ' at the table calls.
                Call MyTextWork.TextOut1()
                Call MyTextWork.TextOut2()
                If Tm = 3 Then Call MyTextWork.TextOut3()

                ' CheckBox1 both went into the settings file and decides here whether the export
                ' dialogs appear.
                If frmDialog3.CheckBox1.Checked = True Then
                    '書出し指定ダイアログ呼出し
                    frmDialog4.ShowDialog()

                    Dim iFlag As Integer
                    '選択状態を得る
                    frmDialog4.GetFlg(iFlag)
                    ' In GetFlg, 1 means a new workbook, 2 means an existing file and 3 means
                    ' finish with a notice. Any other value falls through to the normal Purge and
                    ' Close.
                    If iFlag = 1 Then
                        Dim xls As New ExcelWork()
                        xls.ExcelNew()
                    ElseIf iFlag = 2 Then
                        ' Cancelling the file dialog shows Form4 again and reads the new choice;
                        ' a second cancel of the file dialog skips the export.
                        If Form4.OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Dim Sheet As String
                            Dim TopCell As String
                            ' filename is a form-wide field, and the chosen path is passed to
                            ' ExcelWork together with the sheet and top cell.
                            filename = Form4.OpenFileDialog1.FileName
                            'Sheet名とTopCell指定フォーム表示
                            frmDialog5.ShowDialog()
                            Sheet = frmDialog5.TextBox1.Text
                            TopCell = frmDialog5.TextBox2.Text
                            ' The sheet name and top cell are passed as typed in frmDialog5, with
                            ' no check here.
                            Dim xls As New ExcelWork() With {.sPath = filename, .SheetName = Sheet, .TopCellName = TopCell}
                            xls.ExcelOpen()
                        Else
                            Form4.ShowDialog()
                            Form4.GetFlg(iFlag)
                            If iFlag = 1 Then
                                Dim xls As New ExcelWork()
                                xls.ExcelNew()
                            ElseIf iFlag = 2 Then
                                If Form4.OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                    Dim Sheet As String
                                    Dim TopCell As String
                                    filename = Form4.OpenFileDialog1.FileName
                                    'Sheet名とTopCell指定フォーム表示
                                    frmDialog5.ShowDialog()
                                    Sheet = frmDialog5.TextBox1.Text
                                    TopCell = frmDialog5.TextBox2.Text
                                    Dim xls As New ExcelWork() With {.sPath = filename, .SheetName = Sheet, .TopCellName = TopCell}
                                    xls.ExcelOpen()
                                End If
                            End If
                        End If
                    ElseIf iFlag = 3 Then
                        ' Flag 3 does the same cleanup as the normal end but shows a notice first
                        ' and exits directly.
                        Call Purge()
                        MessageBox.Show("算定図（表）の書き出しは完了しています。", _
                           "注意", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Close()
                        Exit Sub
                    End If

                End If

                ' Purge runs before Close on every exit of this path.
                Call Purge()

                Me.Close()

            Else
                ' The cancel branch cleans up and closes without writing the settings file or
                ' drawing anything.
                Call Purge()

                Me.Close()
            End If

        Else
            ''桁数と単位を指定
            frmDialog8.CheckBox2.Checked = False
            ' Same control reset as for frmDialog3, done before each show.
            frmDialog8.Label13.Visible = False
            frmDialog8.CheckBox2.Enabled = False
            frmDialog8.TextBox7.Text = ""
            frmDialog8.TextBox7.Enabled = False
            frmDialog8.ShowDialog()

            ' Here iBldNum is zeroed after the dialog returns, not before it as in the frmDialog3
            ' path.
            iBldNum = 0

            Dim dLstPtch1 As Double
            Dim dLstPtch2 As Double

            ' A nonzero Cancelflg skips to Purge and Close with nothing written.
            If frmDialog8.Cancelflg = 0 Then

                ' Same CInt reading as the other path; empty or non-numeric text raises an
                ' exception.
                HghtScale = CInt(frmDialog8.TextBox5.Text)


                '1.3 = 2.6 / 2 文字高さの基準は半角文字幅

                ReDim sArrayD(3)

                ' Val returns 0 for empty, zero or non-numeric text, which selects the default of
                ' 500. Other text is read by Val too, so "500mm" gives 500.
                If Val(frmDialog8.TextBox3.Text) = 0 Then
                    MessageBox.Show("文字の高さは規定値の500とします。", "注意")
                    sTextH = 500
                    sArrayD(0) = CStr(sTextH)
                Else
                    ' sTextH is kept and then sets the three text sizes below.
                    sTextH = Val(frmDialog8.TextBox3.Text)
                    sArrayD(0) = CStr(sTextH)
                End If

                If frmDialog8.CheckBox1.Checked = True Then
                    ' This file has four lines: text height, CheckBox1, HghtScale and a constant
                    ' False. It goes to the same sFilePathD as the eight-line layout.
                    sArrayD(1) = CStr(True)
                Else
                    sArrayD(1) = CStr(False)
                End If

                sArrayD(2) = CStr(HghtScale)
                sArrayD(3) = CStr(False)

                iBldNum = 0

                ' This overwrites any settings file written by the other path.
                System.IO.File.WriteAllLines(sFilePathD, sArrayD, System.Text.Encoding.Default)


                '1/Mは別途求める
                iScale = 1
                ' These lines set the sizes directly instead of calling TextOprtn. A height of 500
                ' gives 650 for H and W and 100 for D.
                siTxtTypeH = sTextH * 1.3
                siTxtTypeW = sTextH * 1.3
                siTxtTypeD = sTextH * 0.2

                '-------------------------------------------------------'

                Dim datTextStart As Point

                '左側分割線========================================================================================

                datTextStart.ptX = FocusPntMake(stPolyline1).ptX
                datTextStart.ptY = FocusPntMake(stPolyline1).ptY


                ' Vertex labelling from here on matches the frmDialog3 path.
                ReDim stMidashi1(VertCnt1)
                ReDim TblFlag1(VertCnt1)

                For i = 0 To VertCnt1

                    DirectionRad = MyCal.VecDirection(datTextStart.ptX, datTextStart.ptY, stPolyline1(i).ptX, stPolyline1(i).ptY)

                    If DirectionRad > 0 And DirectionRad < 2 Then
                        BasePos = "TR"
                    ElseIf DirectionRad > 1.5 And DirectionRad < 3 Then
                        BasePos = "TL"
                    ElseIf DirectionRad > 2.5 And DirectionRad < 4 Then
                        BasePos = "BL"
                    Else
                        BasePos = "BR"
                    End If

                    iDirFlg = 1
                    Call ModelWork.MidashiMake1(BasePos, i, iDirFlg)
                Next

                '右側分割線========================================================================================

                datTextStart.ptX = FocusPntMake(stPolyline2).ptX
                datTextStart.ptY = FocusPntMake(stPolyline2).ptY


                ReDim stMidashi2(VertCnt2)
                ReDim TblFlag2(VertCnt2)

                For i = 0 To VertCnt2

                    DirectionRad = MyCal.VecDirection(datTextStart.ptX, datTextStart.ptY, stPolyline2(i).ptX, stPolyline2(i).ptY)

                    If DirectionRad > 0 And DirectionRad < 2 Then
                        BasePos = "TR"
                    ElseIf DirectionRad > 1.5 And DirectionRad < 3 Then
                        BasePos = "TL"
                    ElseIf DirectionRad > 2.5 And DirectionRad < 4 Then
                        BasePos = "BL"
                    Else
                        BasePos = "BR"
                    End If

                    ' In this path every right-side vertex gets flag 1; iFrstNumbr and iScndNumbr
                    ' are not consulted.
                    iDirFlg = 1
                    Call ModelWork.MidashiMake2(BasePos, i, iDirFlg)
                Next

                '道路中央線========================================================================================

                If Tm = 3 Then

                    datTextStart.ptX = FocusPntMake(stPolyline3).ptX
                    datTextStart.ptY = FocusPntMake(stPolyline3).ptY


                    ReDim stMidashi3(VertCnt3)
                    ReDim TblFlag3(VertCnt3)

                    For i = 0 To VertCnt3

                        DirectionRad = MyCal.VecDirection(datTextStart.ptX, datTextStart.ptY, stPolyline3(i).ptX, stPolyline3(i).ptY)

                        If DirectionRad > 0 And DirectionRad < 2 Then
                            BasePos = "TR"
                        ElseIf DirectionRad > 1.5 And DirectionRad < 3 Then
                            BasePos = "TL"
                        ElseIf DirectionRad > 2.5 And DirectionRad < 4 Then
                            BasePos = "BL"
                        Else
                            BasePos = "BR"
                        End If

                        iDirFlg = 1
                        Call ModelWork.MidashiMake3(BasePos, i, iDirFlg)
                    Next

                End If


                ' Row arrays are sized as in the other path, one slot per vertex.
                ReDim sEachRng1(VertCnt1)
                ReDim sEachLngth1(VertCnt1)
                ReDim sEachCal1_1(VertCnt1)
                ReDim sEachCal1_2(VertCnt1)
                ReDim sEachSum1(VertCnt1)

                ReDim sEachRng2(VertCnt2)
                ReDim sEachLngth2(VertCnt2)
                ReDim sEachCal2_1(VertCnt2)
                ReDim sEachCal2_2(VertCnt2)
                ReDim sEachSum2(VertCnt2)

                If Tm = 3 Then
                    ReDim sEachRng3(VertCnt3)
                    ReDim sEachLngth3(VertCnt3)
                    ReDim sEachCal3_1(VertCnt3)
                    ReDim sEachCal3_2(VertCnt3)
                    ReDim sEachSum3(VertCnt3)
                End If

                '敷地境界線の台形単位で面積を求める-------------------------------------------
                '配列数は座標数-1だが中間項目を求めるために1つ増やす

                For i = 0 To VertCnt1

                    If i <> VertCnt1 Then
                        sEachRng1(i) = stMidashi1(i).NumStr & "-" & stMidashi1(i + 1).NumStr
                    Else
                        sEachRng1(VertCnt1) = stMidashi1(VertCnt1).NumStr & "-" & stMidashi1(0).NumStr
                    End If

                    sEachLngth1(i) = Format(stTrape1(i).Lngth / 1000, "0.000")
                    sEachCal1_1(i) = " ( " & Format(stTrape1(i).StHgt / 1000, "0.000") & " + " & Format(stTrape1(i).EnHgt / 1000, "0.000") & " ）× " & Format(stTrape1(i).Lngth / 1000, "0.000")
                    sEachCal1_2(i) = "　/ 2　＝ "
                    sEachSum1(i) = Format(stTrape1(i).SqrSum / 1000000, "0.000000")

                    ' Same rounded-value totals, again added onto whatever the totals hold on
                    ' entry.
                    dTotalLng1 = dTotalLng1 + Val(Format(stTrape1(i).Lngth / 1000, "0.000"))
                    dTotalSum1 = dTotalSum1 + Val(Format(stTrape1(i).SqrSum / 1000000, "0.000000"))

                    dAverage1 = dTotalSum1 / dTotalLng1
                    sTotalLng1 = Format(dTotalLng1, "0.000")
                    sTotalSum1 = Format(dTotalSum1, "0.000000")

                    sAverage1 = Format(dAverage1, "0.000000")

                    If dAverage1 < 0 Then
                        sGL = "- "
                    Else
                        sGL = "+ "
                    End If

                    ' Same floor-to-three-decimals and separate-sign rule for the average level.
                    sAvrGL1 = "設計GL " & sGL & Format(System.Math.Abs(Math.Floor(dAverage1 * 1000 + 0.0000001) / 1000), "0.000") & " m"
                    sLastCal1 = sTotalSum1 & "　/　" & sTotalLng1 & "　＝ "

                Next

                '敷地境界線の台形単位で面積を求める-------------------------------------------
                '配列数は座標数-1だが中間項目を求めるために1つ増やす

                For i = 0 To VertCnt2

                    If i <> VertCnt2 Then
                        sEachRng2(i) = stMidashi2(i).NumStr & "-" & stMidashi2(i + 1).NumStr
                    Else
                        sEachRng2(VertCnt2) = stMidashi2(VertCnt2).NumStr & "-" & stMidashi2(0).NumStr
                    End If

                    sEachLngth2(i) = Format(stTrape2(i).Lngth / 1000, "0.000")
                    sEachCal2_1(i) = " ( " & Format(stTrape2(i).StHgt / 1000, "0.000") & " + " & Format(stTrape2(i).EnHgt / 1000, "0.000") & " ）× " & Format(stTrape2(i).Lngth / 1000, "0.000")
                    sEachCal2_2(i) = "　/ 2　＝ "
                    sEachSum2(i) = Format(stTrape2(i).SqrSum / 1000000, "0.000000")

                    dTotalLng2 = dTotalLng2 + Val(Format(stTrape2(i).Lngth / 1000, "0.000"))
                    dTotalSum2 = dTotalSum2 + Val(Format(stTrape2(i).SqrSum / 1000000, "0.000000"))

                    dAverage2 = dTotalSum2 / dTotalLng2
                    sTotalLng2 = Format(dTotalLng2, "0.000")
                    sTotalSum2 = Format(dTotalSum2, "0.000000")

                    sAverage2 = Format(dAverage2, "0.000000")

                    If dAverage2 < 0 Then
                        sGL = "- "
                    Else
                        sGL = "+ "
                    End If

                    sAvrGL2 = "設計GL " & sGL & Format(System.Math.Abs(Math.Floor(dAverage2 * 1000 + 0.0000001) / 1000), "0.000") & " m"
                    sLastCal2 = sTotalSum2 & "　/　" & sTotalLng2 & "　＝ "

                Next

                If Tm = 3 Then

                    '敷地境界線の台形単位で面積を求める-------------------------------------------
                    '配列数は座標数-1だが中間項目を求めるために1つ増やす

                    For i = 0 To VertCnt3

                        If i <> VertCnt3 Then
                            sEachRng3(i) = stMidashi3(i).NumStr & "-" & stMidashi3(i + 1).NumStr
                        Else
                            sEachRng3(VertCnt3) = stMidashi3(VertCnt3).NumStr & "-" & stMidashi3(0).NumStr
                        End If

                        sEachLngth3(i) = Format(stTrape3(i).Lngth / 1000, "0.000")
                        sEachCal3_1(i) = " ( " & Format(stTrape3(i).StHgt / 1000, "0.000") & " + " & Format(stTrape3(i).EnHgt / 1000, "0.000") & " ）× " & Format(stTrape3(i).Lngth / 1000, "0.000")
                        sEachCal3_2(i) = "　/ 2　＝ "
                        sEachSum3(i) = Format(stTrape3(i).SqrSum / 1000000, "0.000000")

                        dTotalLng3 = dTotalLng3 + Val(Format(stTrape3(i).Lngth / 1000, "0.000"))
                        dTotalSum3 = dTotalSum3 + Val(Format(stTrape3(i).SqrSum / 1000000, "0.000000"))

                        dAverage3 = dTotalSum3 / dTotalLng3
                        sTotalLng3 = Format(dTotalLng3, "0.000")
                        sTotalSum3 = Format(dTotalSum3, "0.000000")
                        sAverage3 = Format(dAverage3, "0.000000")

                        If dAverage3 < 0 Then
                            sGL = "- "
                        Else
                            sGL = "+ "
                        End If

                        sAvrGL3 = "設計GL " & sGL & Format(System.Math.Abs(Math.Floor(dAverage3 * 1000 + 0.0000001) / 1000), "0.000") & " m"
                        sLastCal3 = sTotalSum3 & "　/　" & sTotalLng3 & "　＝ "

                    Next

                End If

                '見出し文字の読込み、配列に格納させて定尺(1500mm)ごとに折り返し


                Call MBoxMake()

                ' The projection and table calls keep the same order and hand-off of dLstPtch1 and
                ' dLstPtch2 as in the other path.
                Call ToueiMake1(dLstPtch1)
                Call ToueiMake2(dLstPtch1, dLstPtch2)
                If Tm = 3 Then Call ToueiMake3(dLstPtch2)

                '定尺=1800mmごとに区切って表を作成


                Call TableMake1()
                Call TableMake2(dLstPtch1)
                If Tm = 3 Then Call TableMake3(dLstPtch2)

                ' Activates Form1 after the drawing steps and before any export dialog opens.
                Me.Activate()

                ' The export choice here comes from frmDialog8's CheckBox1 and runs the same
                ' three-way branch as above.
                If frmDialog8.CheckBox1.Checked = True Then
                    '書出し指定ダイアログ呼出し
                    frmDialog4.ShowDialog()

                    Dim iFlag As Integer
                    '選択状態を得る
                    frmDialog4.GetFlg(iFlag)
                    If iFlag = 1 Then
                        Dim xls As New ExcelWork()
                        xls.ExcelNew()
                    ElseIf iFlag = 2 Then
                        ' A cancel here re-shows Form4 once and reads its new flag; a second
                        ' cancel skips the export.
                        If Form4.OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Dim Sheet As String
                            Dim TopCell As String
                            filename = Form4.OpenFileDialog1.FileName
                            'Sheet名とTopCell指定フォーム表示
                            frmDialog5.ShowDialog()
                            Sheet = frmDialog5.TextBox1.Text
                            TopCell = frmDialog5.TextBox2.Text
                            Dim xls As New ExcelWork() With {.sPath = filename, .SheetName = Sheet, .TopCellName = TopCell}
                            xls.ExcelOpen()
                        Else
                            Form4.ShowDialog()
                            Form4.GetFlg(iFlag)
                            If iFlag = 1 Then
                                Dim xls As New ExcelWork()
                                xls.ExcelNew()
                            ElseIf iFlag = 2 Then
                                If Form4.OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                    Dim Sheet As String
                                    Dim TopCell As String
                                    filename = Form4.OpenFileDialog1.FileName
                                    'Sheet名とTopCell指定フォーム表示
                                    frmDialog5.ShowDialog()
                                    Sheet = frmDialog5.TextBox1.Text
                                    TopCell = frmDialog5.TextBox2.Text
                                    Dim xls As New ExcelWork() With {.sPath = filename, .SheetName = Sheet, .TopCellName = TopCell}
                                    xls.ExcelOpen()
                                End If
                            End If
                        End If
                    ElseIf iFlag = 3 Then
                        ' Flag 3 does cleanup, shows the notice, closes the form and exits without
                        ' reaching the shared end below.
                        Call Purge()
                        MessageBox.Show("算定図（表）の書き出しは完了しています。", _
                           "注意", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Close()
                        Exit Sub
                    End If

                End If

                ' The normal end of this path, reached after any export or when none was asked
                ' for.
                Call Purge()

                Me.Close()

            Else

                ' The cancel branch of this path also writes nothing and only cleans up and
                ' closes.
                Call Purge()

                Me.Close()

            End If
            '-------------------------------------------------------'

        End If

    End Sub

End Class
