' Builds the ground-height calculation output from the polyline held in the form's shared arrays.
' It reads drawing settings from a dialog and saves them to the settings file at sFilePathD. It
' then labels each vertex by its direction from a focus point and builds per-edge trapezoid table
' strings, plus a running average that becomes the design GL text. When ACADflg is False the
' settings come from frmDialog3 and MyTextWork.TextOut writes the text; otherwise frmDialog8
' supplies a text height and MyTextWork.AcadOut is used, with the geometry and table steps the
' same in both. Every path ends with Purge and closing the form, after an optional Excel export.
Imports System.IO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '＜＜＜＜算定での作業＞＞＞＞

    Private Sub MakeJiban()
        Dim j As Integer
        Dim UBnd As Integer
        Dim sGL As String

        ' UBnd is taken from stLine but is used to index stPolyline, stMidashi and stTrape, so
        ' each of those must have at least UBnd + 1 elements.
        UBnd = UBound(stLine)

        '==================================================
        '青線をフォーカスポイントに合わせて方向を調べる
        '==================================================
        Dim DirectNum As Integer
        Dim SouthNorth As String
        Dim LineDirect As Single
        ' Holds the focus point that every vertex direction below is measured from.
        Dim ptFocus As Hairetsu.Point          '中心点とのオフセット

        ' False selects the frmDialog3 settings path with TextOut; True selects the frmDialog8
        ' path with AcadOut.
        If ACADflg = False Then

            frmDialog3.ShowDialog()

            ' Any nonzero Cancelflg skips all drawing and goes straight to Purge and closing the
            ' form.
            If frmDialog3.Cancelflg = 0 Then
                With frmDialog3
                    ' The group must be one character from 0–9 or A–F. An empty or any other entry
                    ' falls back to the current group sLayerG. The comparison uses ToUpper, but
                    ' the text is stored as typed, so "a" is accepted and kept lowercase.
                    If .TextBox1.Text = "" Then
                        MessageBox.Show("描画グループは現グループとします。", "注意")
                        sCngLayerG = sLayerG
                    ElseIf .TextBox1.Text = "0" Or _
                    .TextBox1.Text = "1" Or
                    .TextBox1.Text = "2" Or
                    .TextBox1.Text = "3" Or
                    .TextBox1.Text = "4" Or
                    .TextBox1.Text = "5" Or
                    .TextBox1.Text = "6" Or
                    .TextBox1.Text = "7" Or
                    .TextBox1.Text = "8" Or
                    .TextBox1.Text = "9" Or
                    .TextBox1.Text.ToUpper = "A" Or
                    .TextBox1.Text.ToUpper = "B" Or
                    .TextBox1.Text.ToUpper = "C" Or
                    .TextBox1.Text.ToUpper = "D" Or
                    .TextBox1.Text.ToUpper = "E" Or
                    .TextBox1.Text.ToUpper = "F" Then
                        sCngLayerG = .TextBox1.Text
                    Else
                        MessageBox.Show("描画グループは現グループとします。", "注意")
                        sCngLayerG = sLayerG
                    End If

                    ' Same single hex-character rule as the group, falling back to the current
                    ' layer sLayerY.
                    If .TextBox2.Text = "" Then
                        MessageBox.Show("描画レイヤーは現レイヤーとします。", "注意")
                        sCngLayerY = sLayerY
                    ElseIf .TextBox2.Text = "0" Or
                    .TextBox2.Text = "1" Or
                    .TextBox2.Text = "2" Or
                    .TextBox2.Text = "3" Or
                    .TextBox2.Text = "4" Or
                    .TextBox2.Text = "5" Or
                    .TextBox2.Text = "6" Or
                    .TextBox2.Text = "7" Or
                    .TextBox2.Text = "8" Or
                    .TextBox2.Text = "9" Or
                    .TextBox2.Text.ToUpper = "A" Or
                    .TextBox2.Text.ToUpper = "B" Or
                    .TextBox2.Text.ToUpper = "C" Or
                    .TextBox2.Text.ToUpper = "D" Or
                    .TextBox2.Text.ToUpper = "E" Or
                    .TextBox2.Text.ToUpper = "F" Then
                        sCngLayerY = .TextBox2.Text
                    Else
                        MessageBox.Show("描画レイヤーは現レイヤーとします。", "注意")
                        sCngLayerY = sLayerY
                    End If

                    iCngLnType = Val(.TextBox3.Text)
                    ' And binds tighter than Or, so this reads as "< 1, or between 9 and 101
                    ' exclusive, or > 356". Only 1–9 and 101–356 are kept: 120 is accepted, while
                    ' 50 or 400 revert to iLnType.
                    If iCngLnType < 1 Or iCngLnType > 9 And iCngLnType < 101 Or iCngLnType > 356 Then
                        MessageBox.Show("線(色)番号は現在の設定とします。", "注意")
                        iCngLnType = iLnType
                    End If
                    iCngTxtType = Val(.TextBox4.Text)
                    ' A text type outside 1–10 is stored as 0, not as the current setting.
                    If iCngTxtType < 1 Or iCngTxtType > 10 Then
                        MessageBox.Show("文字種は現在の設定とします。", "注意")
                        iCngTxtType = 0
                    End If
                    ' Height scale and colour are taken from the boxes without the range checks
                    ' applied above.
                    HghtScale = .TextBox5.Text
                    iColor = .TextBox6.Text
                    '------------------------文字属性設定--------------------
                    MyTextWork.TextOprtn()
                    '===================================================================
                    ' 書式データファイルに書込処理
                    '==================================================================
                    sArrayD = New String(7) {}

                    sArrayD(0) = sCngLayerG
                    sArrayD(1) = sCngLayerY
                    sArrayD(2) = iCngLnType
                    sArrayD(3) = iCngTxtType
                    If .CheckBox1.Checked Then
                        sArrayD(4) = True
                    Else
                        sArrayD(4) = False
                    End If
                    '文字サイズ高さと色
                    sArrayD(5) = HghtScale
                    sArrayD(6) = iColor

                    ' When CheckBox2 is unchecked, sArrayD(7) is left unassigned and iBldNum keeps
                    ' the value it already had.
                    If .CheckBox2.Checked Then
                        sArrayD(7) = True
                        iBldNum = .TextBox7.Text
                    End If

                    ' The settings file is overwritten on every run, using the system default
                    ' encoding.
                    File.WriteAllLines(sFilePathD, sArrayD, System.Text.Encoding.Default)
                End With
                '=====================
                'パラレル軸作成
                '=====================
                ptFocus.ptX = FocusPntMake(stPolyline).ptX
                ptFocus.ptY = FocusPntMake(stPolyline).ptY

                For j = 0 To UBnd
                    '線方向のベクトルを求める
                    LineDirect = MyCal.VecDirection(ptFocus.ptX, ptFocus.ptY, stPolyline(j).ptX, stPolyline(j).ptY)

                    ' The ranges overlap, and the first matching test wins. For example, 1.7 gives
                    ' TR, 2.7 gives TL and 3.5 gives BL, while 0 or anything at or above 4 falls
                    ' to BR.
                    If LineDirect > 0# And LineDirect < 2 Then
                        SouthNorth = "TR"
                    ElseIf LineDirect > 1.5 And LineDirect < 3 Then
                        SouthNorth = "TL"
                    ElseIf LineDirect > 2.5 And LineDirect < 4 Then
                        SouthNorth = "BL"
                    Else
                        SouthNorth = "BR"
                    End If
                    ' DirectNum is always 1 here.
                    DirectNum = 1

                    MidashiMake(SouthNorth, j, DirectNum)
                Next
                '==========================================
                '台形事用の計算表を作成
                '==========================================
                sEachRng = New String(UBnd) {}      'B列　（2-3）地番区分範囲
                sEachLngth = New String(UBnd) {}    'D列　長さ
                sEachCal1 = New String(UBnd) {}     'F列　公式
                sEachCal2 = New String(UBnd) {}     'G列　÷２
                sEachSum = New String(UBnd) {}      'H列　数式総和

                ' Builds one row per polygon edge, with the last edge wrapping back to vertex 0.
                ' With UBnd = 3, the ranges are n0-n1, n1-n2, n2-n3 and n3-n0, where nk is
                ' stMidashi(k).NumStr.
                For j = 0 To UBnd
                    If j <> UBnd Then
                        sEachRng(j) = stMidashi(j).NumStr & "-" & stMidashi(j + 1).NumStr
                    Else
                        sEachRng(UBnd) = stMidashi(UBnd).NumStr & "-" & stMidashi(0).NumStr
                    End If
                    ' Stored values are scaled down for display: a length of 12345 shows as
                    ' "12.345", and a SqrSum of 2500000 shows as "2.500000".
                    sEachLngth(j) = Format(stTrape(j).Lngth / 1000#, "0.000")
                    '地盤高を合わせる
                    sEachCal1(j) = " ( " & Format(stTrape(j).StHgt / 1000, "0.000") & " + " & Format(stTrape(j).EnHgt / 1000, "0.000") & " ）× " & Format(stTrape(j).Lngth / 1000, "0.000")
                    sEachCal2(j) = "　/ 2　＝ "
                    sEachSum(j) = Format(stTrape(j).SqrSum / 1000000#, "0.000000")

                    ' Totals add the rounded, formatted row values rather than the raw ones, so
                    ' the totals match the sum of the printed rows. They are added to and not
                    ' reset here, so they include whatever dTotalLng and dTotalSum held on entry.
                    dTotalLng += Val(Format(stTrape(j).Lngth / 1000, "0.000"))           '累積
                    dTotalSum += Val(Format(stTrape(j).SqrSum / 1000000, "0.000000"))    '累積

                    ' The average and the total strings are recomputed on each pass; only the
                    ' values from the last pass describe the whole polygon.
                    dAverage = dTotalSum / dTotalLng
                    sTotalLng = Format(dTotalLng, "0.000")
                    sTotalSum = Format(dTotalSum, "0.000000")

                    sAverage = Format(dAverage, "0.000000")

                    If dAverage < 0 Then sGL = "- " Else sGL = "+ "

                    ' Truncates the average to three decimals toward minus infinity, then prints
                    ' its magnitude after the sign. For example, 1.23456 gives "+ 1.234" and
                    ' -1.23456 gives "- 1.235". The 0.0000001 keeps a value such as 1234.9999999
                    ' from flooring to 1234.
                    sAvrGL = "設計GL " & sGL & Format(Math.Abs(Math.Floor(dAverage * 1000 + 0.0000001) / 1000), "0.000") & " m"
                    '中央付近１点通過っていうこと
                    sLastCal = sTotalSum & "　/　" & sTotalLng & "　＝ "
                Next

                '枠を作ってから文字出力
                '-----------------
                '｢見出し補助線｣枠作成
                '-----------------
                MBoxMake()

                '-----------------
                '青線投影
                '-----------------
                ToueiMake()

                '計算表作成
                TableMake()
                '=============================================================================================
                '文字の高さは、Form1.FcsPolylineMakeで指定した計算結果を利用してセットしている。
                '=============================================================================================
                MyTextWork.TextOut()

                ' Optional Excel export. Flag 1 creates a new workbook; flag 2 opens a chosen file
                ' at the sheet and top cell entered in frmDialog5; flag 3 finishes immediately.
                ' Any other flag value skips the export.
                If frmDialog3.CheckBox1.Checked Then
                    Dim i As Integer
                    frmDialog4.ShowDialog()
                    frmDialog4.GetFlg(i)
                    If i = 1 Then
                        Dim xls As New ExcelWork
                        xls.ExcelNew()
                    ElseIf i = 2 Then
                        ' If the file dialog is cancelled, Form4 asks again, and its flag is read
                        ' with the same 1/2 meaning.
                        If Form4.OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                            filename = Form4.OpenFileDialog1.FileName
                            frmDialog5.ShowDialog()
                            Dim shtnm, tpcellnm As String
                            shtnm = frmDialog5.TextBox1.Text
                            tpcellnm = frmDialog5.TextBox2.Text
                            ' Path, sheet name and top cell are set through the initializer before
                            ' ExcelOpen runs.
                            Dim xls As New ExcelWork With {.sPath = filename, .SheetName = shtnm, .TopCellName = tpcellnm}
                            xls.ExcelOpen()
                        Else
                            Form4.ShowDialog()
                            Form4.GetFlg(i)
                            If i = 1 Then
                                Dim xls As New ExcelWork
                                xls.ExcelNew()
                            ElseIf i = 2 Then
                                If Form4.OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                                    filename = Form4.OpenFileDialog1.FileName
                                    frmDialog5.ShowDialog()
                                    Dim shtnm, tpcellnm As String
                                    shtnm = frmDialog5.TextBox1.Text
                                    tpcellnm = frmDialog5.TextBox2.Text
                                    Dim xls As New ExcelWork With {.sPath = filename, .SheetName = shtnm, .TopCellName = tpcellnm}
                                    xls.ExcelOpen()
                                End If
                            End If
                        End If
                    ElseIf i = 3 Then
                        ' Flag 3 purges and closes before the shared Purge below, with a message
                        ' that output is already done.
                        Purge()
                        MessageBox.Show("算定図（表）の書き出しは完了しています。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Close()
                        Exit Sub
                    End If
                End If

                ' Reached after any export choice other than 3, so Purge and closing the form
                ' happen on this path too.
                Purge()
                Me.Close()
                Exit Sub
            Else
                Purge()
                Me.Close()
                Exit Sub
            End If
        Else
            '=======================================================================
            frmDialog8.ShowDialog()
            ' These run after the modal dialog has returned. Unchecking CheckBox2 here makes the
            ' building check below false, so sArrayD(3) is False and iBldNum is 0 when bJbnMode is
            ' set.
            If bJbnMode = True Then
                frmDialog8.CheckBox2.Checked = False
                frmDialog8.Label13.Visible = False
                frmDialog8.CheckBox2.Enabled = False
                frmDialog8.TextBox7.Text = ""
                frmDialog8.TextBox7.Enabled = False
                iBldNum = 0
            End If

            ' As in the other branch, a nonzero Cancelflg only purges and closes.
            If frmDialog8.Cancelflg = 0 Then
                HghtScale = frmDialog8.TextBox5.Text
                ' This branch writes four settings: text height, table flag, height scale and
                ' building flag.
                sArrayD = New String(3) {}

                ' Val returns 0 for empty or non-numeric text, so any of those also gets the
                ' default height of 500.
                If Val(frmDialog8.TextBox3.Text) = 0 Then '文字の高さが0だったら　規定値　500
                    MessageBox.Show("文字の高さは規定値の500とします。", "注意")
                    sTextH = 500
                    sArrayD(0) = sTextH
                Else
                    sTextH = Val(frmDialog8.TextBox3.Text)
                    sArrayD(0) = sTextH
                End If
                If frmDialog8.CheckBox1.Checked Then
                    sArrayD(1) = True
                Else
                    sArrayD(1) = False
                End If
                '文字の高さスケール
                sArrayD(2) = HghtScale
                If bJbnMode = False And frmDialog8.CheckBox2.Checked = True Then
                    sArrayD(3) = True
                    ' The building number is taken only when the box is checked and bJbnMode is
                    ' False; every other case stores 0.
                    iBldNum = frmDialog8.TextBox7.Text
                Else
                    sArrayD(3) = False
                    iBldNum = 0
                End If
                File.WriteAllLines(sFilePathD, sArrayD, System.Text.Encoding.Default)

                'すでにダイアログで　スケールと文字サイズを計算していると仮定して
                'それに合わせたサイズで、図を書くことにする。
                '今回は　iScale=1が基本とする
                iScale = 1
                '文字サイズ定数をここでセット
                'ダイアログのテキストから読み込む
                siTxtTypeH = sTextH * 1.3
                siTxtTypeW = sTextH * 1.3
                siTxtTypeD = sTextH * 0.2

                '=====================
                'パラレル軸作成
                '=====================
                ptFocus.ptX = FocusPntMake(stPolyline).ptX
                ptFocus.ptY = FocusPntMake(stPolyline).ptY
                '-------------------------------------------


                '-----------------------------------------------
                For j = 0 To UBnd
                    '線方向のベクトルを求める
                    LineDirect = MyCal.VecDirection(ptFocus.ptX, ptFocus.ptY, stPolyline(j).ptX, stPolyline(j).ptY)

                    If LineDirect > 0# And LineDirect < 2 Then
                        SouthNorth = "TR"
                    ElseIf LineDirect > 1.5 And LineDirect < 3 Then
                        SouthNorth = "TL"
                    ElseIf LineDirect > 2.5 And LineDirect < 4 Then
                        SouthNorth = "BL"
                    Else
                        SouthNorth = "BR"
                    End If
                    DirectNum = 1

                    MidashiMake(SouthNorth, j, DirectNum)
                Next
                '==========================================
                '台形事用の計算表を作成
                '==========================================
                sEachRng = New String(UBnd) {}      'B列　（2-3）地番区分範囲
                sEachLngth = New String(UBnd) {}    'D列　長さ
                sEachCal1 = New String(UBnd) {}     'F列　公式
                sEachCal2 = New String(UBnd) {}     'G列　÷２
                sEachSum = New String(UBnd) {}      'H列　数式総和

                For j = 0 To UBnd
                    If j <> UBnd Then
                        sEachRng(j) = stMidashi(j).NumStr & "-" & stMidashi(j + 1).NumStr
                    Else
                        sEachRng(UBnd) = stMidashi(UBnd).NumStr & "-" & stMidashi(0).NumStr
                    End If
                    sEachLngth(j) = Format(stTrape(j).Lngth / 1000#, "0.000")
                    '地盤高を合わせる
                    sEachCal1(j) = " ( " & Format(stTrape(j).StHgt / 1000, "0.000") & " + " & Format(stTrape(j).EnHgt / 1000, "0.000") & " ）× " & Format(stTrape(j).Lngth / 1000, "0.000")
                    sEachCal2(j) = "　/ 2　＝ "
                    sEachSum(j) = Format(stTrape(j).SqrSum / 1000000#, "0.000000")

                    dTotalLng += Val(Format(stTrape(j).Lngth / 1000, "0.000"))           '累積
                    dTotalSum += Val(Format(stTrape(j).SqrSum / 1000000, "0.000000"))    '累積

                    dAverage = dTotalSum / dTotalLng
                    sTotalLng = Format(dTotalLng, "0.000")
                    sTotalSum = Format(dTotalSum, "0.000000")

                    sAverage = Format(dAverage, "0.000000")

                    If dAverage < 0 Then sGL = "- " Else sGL = "+ "

                    sAvrGL = "設計GL " & sGL & Format(Math.Abs(Math.Floor(dAverage * 1000 + 0.0000001) / 1000), "0.000") & " m"
                    '中央付近１点通過っていうこと
                    sLastCal = sTotalSum & "　/　" & sTotalLng & "　＝ "
                Next
                '==========================================
                '-----------------
                '｢見出し補助線｣枠作成
                '-----------------
                MBoxMake()

                '-----------------
                '青線投影
                '-----------------
                ToueiMake()

                '計算表作成
                TableMake()

                '文字列の高さは、Form1.FcsPolylineMake内で図面の大きさに合わせて計算するものとする
                Me.Activate()
                ' This branch writes text through AcadOut, where the other branch uses TextOut.
                MyTextWork.AcadOut()

                ' Same export choices as the other branch, driven by frmDialog8's CheckBox1.
                If frmDialog8.CheckBox1.Checked Then
                    Dim i As Integer
                    frmDialog4.ShowDialog()
                    frmDialog4.GetFlg(i)
                    If i = 1 Then
                        Dim xls As New ExcelWork
                        xls.ExcelNew()
                    ElseIf i = 2 Then
                        If Form4.OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                            filename = Form4.OpenFileDialog1.FileName
                            frmDialog5.ShowDialog()
                            Dim shtnm, tpcellnm As String
                            shtnm = frmDialog5.TextBox1.Text
                            tpcellnm = frmDialog5.TextBox2.Text
                            Dim xls As New ExcelWork With {.sPath = filename, .SheetName = shtnm, .TopCellName = tpcellnm}
                            xls.ExcelOpen()
                        Else
                            Form4.ShowDialog()
                            Form4.GetFlg(i)
                            If i = 1 Then
                                Dim xls As New ExcelWork
                                xls.ExcelNew()
                            ElseIf i = 2 Then
                                If Form4.OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                                    filename = Form4.OpenFileDialog1.FileName
                                    frmDialog5.ShowDialog()
                                    Dim shtnm, tpcellnm As String
                                    shtnm = frmDialog5.TextBox1.Text
                                    tpcellnm = frmDialog5.TextBox2.Text
                                    Dim xls As New ExcelWork With {.sPath = filename, .SheetName = shtnm, .TopCellName = tpcellnm}
                                    xls.ExcelOpen()
                                End If
                            End If
                        End If
                    ElseIf i = 3 Then
                        ' Flag 3 ends here; other flags fall through to the Purge and close that
                        ' follow.
                        Purge()
                        MessageBox.Show("算定図（表）の書き出しは完了しています。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Close()
                        Exit Sub
                    End If
                End If
                Purge()
                Me.Close()
            Else
                Purge()
                Me.Close()
                Exit Sub
            End If
        End If
    End Sub
End Class
