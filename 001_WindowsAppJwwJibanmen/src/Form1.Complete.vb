' Handles the button that turns the entered boundary segments and their corner heights into
' trapezoid records, then builds the result as one region or as two or three regions split by
' height level. It first checks that every segment index appears in OldList. It then fills stTrape
' and stPolyline from stLine, Hght1 and Hght2, tracks the height range, and writes all heights to
' sFilePathD2. If the range exceeds 3, dialogs choose whether to split and which reference level
' (lowest, highest or typed) to use; each split's output is read back, checked, copied into the
' stLine1..3 and stTrape1..3 sets, and passed to MaxLng and MakeJibanSep. A cancel or a failed
' check ends in Purge followed by closing the form.
Imports System.IO
Imports System.Text
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim i, iUbound As Integer
        Dim dStPntX, dStPntY, dEnPntX, dEnPntY As Double
        Dim sMsg As String = ""
        Dim iFlag As Integer = 0

        iUbound = UBound(stLine)

        ' Collects every segment index not yet in OldList as a 1-based, two-digit number followed
        ' by a comma; for example, missing indices 2 and 4 give "03,05,".
        For i = 0 To iUbound
            If OldList.Contains(i) = False Then
                iFlag = 1
                sMsg = sMsg & Format(i + 1, "00") & ","
            End If
        Next i

        ' ReDim without Preserve discards the old contents, and it runs before the validation
        ' exit, so a failed check still leaves these arrays freshly emptied and dMaxLng reset.
        ' sArrayD2 gets two slots per segment: with iUbound = 3 its upper bound is 7, which holds
        ' eight heights.
        ReDim stTrape(iUbound), stPolyline(iUbound), stMidashi(iUbound), TblFlag(iUbound), sArrayD2(iUbound * 2 + 1)
        dMaxLng = 0

        If iFlag = 1 Then
            ' The trailing comma is cut off, so the example above becomes "No.03,05" followed by
            ' the warning text.
            sMsg = "No." & sMsg.Substring(0, sMsg.Length - 1) & "が未入力です。"
            MessageBox.Show(sMsg, "注意", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Start values for the min/max scan; any height between -1000 and 1000 replaces them on
        ' the first comparison.
        Dim sngMin As Single = 1000.0
        Dim sngMax As Single = -1000.0

        ' Segment i runs from stLine(i).StPoint to stLine(i).EnPoint; stPolyline keeps only each
        ' start point, so the polygon closes back to index 0 without a repeated point.
        For i = 0 To iUbound
            dStPntX = stLine(i).StPoint.ptX
            dStPntY = stLine(i).StPoint.ptY
            dEnPntX = stLine(i).EnPoint.ptX
            dEnPntY = stLine(i).EnPoint.ptY

            stPolyline(i).ptX = dStPntX
            stPolyline(i).ptY = dStPntY

            ' Rounds the segment length to a whole unit by going through three decimals of a
            ' thousandth: 12345.6789 / 1000 formats as "12.346", Val gives 12.346, and multiplying
            ' back yields 12346.
            stTrape(i).Lngth = Val(Format(Math.Sqrt((dEnPntX - dStPntX) ^ 2 + (dEnPntY - dStPntY) ^ 2) / 1000#, "0.000")) * 1000#

            ' dMaxLng ends as the longest rounded segment length.
            If dMaxLng < stTrape(i).Lngth Then
                dMaxLng = stTrape(i).Lngth
            End If

            ' Each vertex k carries two heights, Hght1(k) and Hght2(k). Segment i takes its start
            ' height from Hght2(i) and its end height from Hght1(i + 1), with the other height at
            ' each end stored as SameStHgt and SameEnHgt. PreHgt is the previous segment's start
            ' height and AftHgt the next segment's end height. The four branches differ only in
            ' how these indexes wrap around the closed ring.
            If i = 0 Then
                ' Heights are rounded to three decimals and scaled by 1000; a height of 1.2346
                ' becomes "1.235" and then 1235.
                stTrape(i).StHgt = Val(Format(Hght2(i), "0.000")) * 1000#
                stTrape(i).SameStHgt = Val(Format(Hght1(i), "0.000")) * 1000#
                stTrape(i).EnHgt = Val(Format(Hght1(i + 1), "0.000")) * 1000#
                stTrape(i).SameEnHgt = Val(Format(Hght2(i + 1), "0.000")) * 1000#
                ' The first segment's predecessor is the last one, so PreHgt wraps to
                ' Hght2(iUbound).
                stTrape(i).PreHgt = Val(Format(Hght2(iUbound), "0.000")) * 1000#
                stTrape(i).AftHgt = Val(Format(Hght1(i + 2), "0.000")) * 1000#
                ' SqrSum is a trapezoid area: the mean of the start and end heights times the
                ' length. For StHgt 1000, EnHgt 2000 and Lngth 5000 it is 1500 × 5000 = 7,500,000.
                stTrape(i).SqrSum = (stTrape(i).StHgt + stTrape(i).EnHgt) / 2 * stTrape(i).Lngth
            ElseIf i < iUbound - 1 Then
                stTrape(i).StHgt = Val(Format(Hght2(i), "0.000")) * 1000#
                stTrape(i).SameStHgt = Val(Format(Hght1(i), "0.000")) * 1000#
                stTrape(i).EnHgt = Val(Format(Hght1(i + 1), "0.000")) * 1000#
                stTrape(i).SameEnHgt = Val(Format(Hght2(i + 1), "0.000")) * 1000#
                stTrape(i).PreHgt = Val(Format(Hght2(i - 1), "0.000")) * 1000#
                stTrape(i).AftHgt = Val(Format(Hght1(i + 2), "0.000")) * 1000#
                stTrape(i).SqrSum = (stTrape(i).StHgt + stTrape(i).EnHgt) / 2 * stTrape(i).Lngth
            ElseIf i = iUbound - 1 Then
                stTrape(i).StHgt = Val(Format(Hght2(i), "0.000")) * 1000#
                stTrape(i).SameStHgt = Val(Format(Hght1(i), "0.000")) * 1000#
                stTrape(i).EnHgt = Val(Format(Hght1(i + 1), "0.000")) * 1000#
                stTrape(i).SameEnHgt = Val(Format(Hght2(i + 1), "0.000")) * 1000#
                stTrape(i).PreHgt = Val(Format(Hght2(i - 1), "0.000")) * 1000#
                stTrape(i).AftHgt = Val(Format(Hght1(0), "0.000")) * 1000#
                stTrape(i).SqrSum = (stTrape(i).StHgt + stTrape(i).EnHgt) / 2 * stTrape(i).Lngth
            ElseIf i = iUbound Then
                stTrape(iUbound).StHgt = Val(Format(Hght2(iUbound), "0.000")) * 1000#
                stTrape(i).SameStHgt = Val(Format(Hght1(i), "0.000")) * 1000#
                stTrape(iUbound).EnHgt = Val(Format(Hght1(0), "0.000")) * 1000#
                stTrape(i).SameEnHgt = Val(Format(Hght2(0), "0.000")) * 1000#
                stTrape(iUbound).PreHgt = Val(Format(Hght2(iUbound - 1), "0.000")) * 1000#
                stTrape(iUbound).AftHgt = Val(Format(Hght1(1), "0.000")) * 1000#
                stTrape(iUbound).SqrSum = (stTrape(iUbound).StHgt + stTrape(iUbound).EnHgt) / 2 * stTrape(iUbound).Lngth
            End If

            ' After the loop sngMin holds the lowest corner height and sngMax the highest, so
            ' sngMax - sngMin is the lot's height range.
            If sngMin > Hght1(i) Then
                sngMin = Hght1(i)
            End If
            If sngMin > Hght2(i) Then
                sngMin = Hght2(i)
            End If
            If sngMax < Hght1(i) Then
                sngMax = Hght1(i)
            End If
            If sngMax < Hght2(i) Then
                sngMax = Hght2(i)
            End If

            ' Heights are stored as consecutive pairs, Hght1 then Hght2 for each vertex, which is
            ' the line order written to sFilePathD2.
            sArrayD2(i * 2) = Hght1(i)
            sArrayD2(i * 2 + 1) = Hght2(i)
        Next i

        ' The file is written before any split decision, so it is produced even if the user later
        ' cancels.
        File.WriteAllLines(sFilePathD2, sArrayD2, Encoding.Default)

        ' A height range of 3 or less skips the dialogs and goes straight to MakeJiban. Above
        ' that, in the lowest and highest level modes, ranges up to 6 give two parts and ranges up
        ' to 9 give three.
        If sngMax - sngMin > 3 Then
            frmDialog10.ShowDialog()
            Dim iFrstNum As Integer
            ' Cancelflg = 0 means the dialog was confirmed; any other value ends with Purge and
            ' closing the form.
            If frmDialog10.Cancelflg = 0 Then
                ' RadioButton1 selects the split workflow; the other choice builds a single region
                ' with MakeJiban.
                If frmDialog10.RadioButton1.Checked = True Then
                    bJbnMode = True
                    frmDialog11.ShowDialog()
                    If frmDialog11.Cancelflg = 0 Then
                        ' The level choice falls back to the lowest-level mode when no radio
                        ' button is checked.
                        If frmDialog11.RadioButton1.Checked = True Then
                            iLblSet = LEBEL_SET.MIMLBL
                        ElseIf frmDialog11.RadioButton2.Checked = True Then
                            iLblSet = LEBEL_SET.MAXLBL
                        ElseIf frmDialog11.RadioButton3.Checked = True Then
                            iLblSet = LEBEL_SET.ANYLBL
                            ' Val reads the leading number of the text, and text that does not
                            ' start with a number gives 0; the range check below then judges that
                            ' value.
                            dAnyLbl = Val(frmDialog11.TextBox1.Text)
                        Else
                            iLblSet = LEBEL_SET.MIMLBL
                        End If
                        If iLblSet = LEBEL_SET.MIMLBL Then
                            ' Range over 3 up to 6: one split at the lowest height gives two
                            ' parts.
                            If sngMax - sngMin > 3 And sngMax - sngMin <= 6 Then
                                ' The split's output is read back from stLIneSp1_1, stLIneSp1_2,
                                ' stTrape1_1 and stTrape1_2, so those are what get checked and
                                ' copied below.
                                SepFrmMnmlbl(stLine, stTrape, sngMin, iFrstNum)
                                iFrstNumbr = 0
                                If ChckSep(stTrape1_1, 0) And ChckSep(stTrape1_2, 0) Then
                                    stLine1 = stLIneSp1_1
                                    stLine2 = stLIneSp1_2
                                    stTrape1 = stTrape1_1
                                    stTrape2 = stTrape1_2
                                    Call MaxLng(stLine1, 1)
                                    Call MaxLng(stLine2, 2)
                                    ' MaxLng is called once per part with its part number, and
                                    ' MakeJibanSep gets the total part count.
                                    Call MakeJibanSep(2)
                                Else
                                    MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Call Purge()
                                    Me.Close()
                                End If
                            ElseIf sngMax - sngMin > 6 And sngMax - sngMin <= 9 Then
                                SepFrmMnmlbl(stLine, stTrape, sngMin, iFrstNum)
                                ' Only part 1 is checked here; the remainder goes through ChckSep2
                                ' before it is split again.
                                If ChckSep(stTrape1_1, 0) Then
                                    stLine1 = stLIneSp1_1
                                    ' The remainder is copied out before the second split, because
                                    ' that split's results are read from the same stLIneSp1_* and
                                    ' stTrape1_* variables.
                                    stLineTmp = stLIneSp1_2
                                    stTrape1 = stTrape1_1
                                    stTrapeTmp = stTrape1_2
                                    Call MaxLng(stLine1, 1)
                                    If ChckSep2(stTrapeTmp) Then
                                        ' The remainder has different neighbors than the original
                                        ' ring, so its neighbor heights are rebuilt from its own
                                        ' StHgt and EnHgt, wrapping the first and last entries.
                                        ' This keeps the mapping of the first loop, where a
                                        ' segment's SameStHgt equals the previous segment's EnHgt
                                        ' and its AftHgt equals the next segment's EnHgt.
                                        Dim ubDefTrp As Integer = UBound(stTrapeTmp)
                                        For i = 0 To ubDefTrp
                                            If i = 0 Then
                                                stTrapeTmp(i).SameStHgt = stTrapeTmp(ubDefTrp).EnHgt
                                                stTrapeTmp(i).SameEnHgt = stTrapeTmp(i + 1).StHgt
                                                stTrapeTmp(i).PreHgt = stTrapeTmp(ubDefTrp).StHgt
                                                stTrapeTmp(i).AftHgt = stTrapeTmp(i + 1).EnHgt
                                            ElseIf i < ubDefTrp Then
                                                stTrapeTmp(i).SameStHgt = stTrapeTmp(i - 1).EnHgt
                                                stTrapeTmp(i).SameEnHgt = stTrapeTmp(i + 1).StHgt
                                                stTrapeTmp(i).PreHgt = stTrapeTmp(i - 1).StHgt
                                                stTrapeTmp(i).AftHgt = stTrapeTmp(i + 1).EnHgt
                                            ElseIf i = ubDefTrp Then
                                                stTrapeTmp(i).SameStHgt = stTrapeTmp(i - 1).EnHgt
                                                stTrapeTmp(i).SameEnHgt = stTrapeTmp(0).StHgt
                                                stTrapeTmp(i).PreHgt = stTrapeTmp(i - 1).StHgt
                                                stTrapeTmp(i).AftHgt = stTrapeTmp(0).EnHgt
                                            End If
                                        Next i
                                        ' The second split level is sngMin + 3; for sngMin 10 the
                                        ' remainder is cut at 13.
                                        SepFrmMnmlbl(stLineTmp, stTrapeTmp, sngMin + 3, iFrstNum)
                                        iFrstNumbr = 1
                                        ' iScndNumbr takes whatever iFrstNum holds after the
                                        ' second split, while iFrstNumbr is set to 1 for the
                                        ' three-part result instead of the 0 used for two parts.
                                        iScndNumbr = iFrstNum
                                        If ChckSep(stTrape1_1, 0) And ChckSep(stTrape1_2, 0) Then
                                            stLine2 = stLIneSp1_1
                                            stLine3 = stLIneSp1_2
                                            stTrape2 = stTrape1_1
                                            stTrape3 = stTrape1_2
                                        Else
                                            MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            Call Purge()
                                            Me.Close()
                                            ' Exit Sub is needed here because the MaxLng and
                                            ' MakeJibanSep calls below follow this If block and
                                            ' would otherwise run after the form is closed.
                                            Exit Sub
                                        End If
                                        Call MaxLng(stLine2, 2)
                                        Call MaxLng(stLine3, 3)
                                        Call MakeJibanSep(3)
                                    Else
                                        MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Call Purge()
                                        Me.Close()
                                    End If
                                Else
                                    MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Call Purge()
                                    Me.Close()
                                End If
                            Else
                                ' A range over 9 is only reported; this path neither purges nor
                                ' closes the form.
                                MessageBox.Show("高低差が９ｍを超えるため本ソフトでは算出できません。", "利用規定")
                            End If
                        ElseIf iLblSet = LEBEL_SET.MAXLBL Then
                            ' Mirrors the lowest-level branch with the highest height as
                            ' reference: the first cut uses sngMax and, for three parts, the
                            ' second uses sngMax - 3.
                            If sngMax - sngMin > 3 And sngMax - sngMin <= 6 Then
                                SepFrmMaxlbl(stLine, stTrape, sngMax, iFrstNum)
                                iFrstNumbr = 0
                                If ChckSep(stTrape1_1, 0) And ChckSep(stTrape1_2, 0) Then
                                    stLine1 = stLIneSp1_1
                                    stLine2 = stLIneSp1_2
                                    stTrape1 = stTrape1_1
                                    stTrape2 = stTrape1_2
                                    Call MaxLng(stLine1, 1)
                                    Call MaxLng(stLine2, 2)
                                    Call MakeJibanSep(2)
                                Else
                                    MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Call Purge()
                                    Me.Close()
                                End If
                            ElseIf sngMax - sngMin > 6 And sngMax - sngMin <= 9 Then
                                SepFrmMaxlbl(stLine, stTrape, sngMax, iFrstNum)
                                If ChckSep(stTrape1_1, 0) Then
                                    stLine1 = stLIneSp1_1
                                    stLineTmp = stLIneSp1_2
                                    stTrape1 = stTrape1_1
                                    stTrapeTmp = stTrape1_2
                                    Call MaxLng(stLine1, 1)
                                    If ChckSep2(stTrapeTmp) Then
                                        Dim ubDefTrp As Integer = UBound(stTrapeTmp)
                                        For i = 0 To ubDefTrp
                                            If i = 0 Then
                                                stTrapeTmp(i).SameStHgt = stTrapeTmp(ubDefTrp).EnHgt
                                                stTrapeTmp(i).SameEnHgt = stTrapeTmp(i + 1).StHgt
                                                stTrapeTmp(i).PreHgt = stTrapeTmp(ubDefTrp).StHgt
                                                stTrapeTmp(i).AftHgt = stTrapeTmp(i + 1).EnHgt
                                            ElseIf i < ubDefTrp Then
                                                stTrapeTmp(i).SameStHgt = stTrapeTmp(i - 1).EnHgt
                                                stTrapeTmp(i).SameEnHgt = stTrapeTmp(i + 1).StHgt
                                                stTrapeTmp(i).PreHgt = stTrapeTmp(i - 1).StHgt
                                                stTrapeTmp(i).AftHgt = stTrapeTmp(i + 1).EnHgt
                                            ElseIf i = ubDefTrp Then
                                                stTrapeTmp(i).SameStHgt = stTrapeTmp(i - 1).EnHgt
                                                stTrapeTmp(i).SameEnHgt = stTrapeTmp(0).StHgt
                                                stTrapeTmp(i).PreHgt = stTrapeTmp(i - 1).StHgt
                                                stTrapeTmp(i).AftHgt = stTrapeTmp(0).EnHgt
                                            End If
                                        Next i
                                        ' For sngMax 18 the remainder is cut at 15.
                                        SepFrmMaxlbl(stLineTmp, stTrapeTmp, sngMax - 3, iFrstNum)
                                        iFrstNumbr = 1
                                        iScndNumbr = iFrstNum
                                        If ChckSep(stTrape1_1, 0) And ChckSep(stTrape1_2, 0) Then
                                            stLine2 = stLIneSp1_1
                                            stLine3 = stLIneSp1_2
                                            stTrape2 = stTrape1_1
                                            stTrape3 = stTrape1_2
                                        Else
                                            MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            Call Purge()
                                            Me.Close()
                                            Exit Sub
                                        End If
                                        Call MaxLng(stLine2, 2)
                                        Call MaxLng(stLine3, 3)
                                        Call MakeJibanSep(3)
                                    Else
                                        MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Call Purge()
                                        Me.Close()
                                    End If
                                Else
                                    MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Call Purge()
                                    Me.Close()
                                End If
                            Else
                                MessageBox.Show("高低差が９ｍを超えるため本ソフトでは算出できません。", "利用規定")
                            End If
                        ElseIf iLblSet = LEBEL_SET.ANYLBL Then
                            ' The typed level must lie between the lowest and highest heights,
                            ' inclusive, or the form is purged and closed.
                            If dAnyLbl < sngMin Or sngMax < dAnyLbl Then
                                MessageBox.Show("基点は最低点から最高点の間で設定する必要があります。", "注意")
                                Call Purge()
                                Me.Close()
                            ElseIf dAnyLbl - sngMin <= 3 And sngMax - dAnyLbl <= 3 Then
                                SepFrmAnylbl(stLine, stTrape, sngMin, iFrstNum)
                                iFrstNumbr = 0
                                If ChckSep(stTrape1_1, 1) And ChckSep(stTrape1_2, 2) Then
                                    stLine1 = stLIneSp1_1
                                    stLine2 = stLIneSp1_2
                                    stTrape1 = stTrape1_1
                                    stTrape2 = stTrape1_2
                                    Call MaxLng(stLine1, 1)
                                    Call MaxLng(stLine2, 2)
                                    Call MakeJibanSep(2)
                                Else
                                    MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Call Purge()
                                    Me.Close()
                                End If
                            ElseIf dAnyLbl - sngMin < 6 And sngMax - dAnyLbl = 0 Then
                                dAnyLbl = dAnyLbl - 3
                                SepFrmAnylbl(stLine, stTrape, sngMin, iFrstNum)
                                iFrstNumbr = 0
                                If ChckSep(stTrape1_1, 1) And ChckSep(stTrape1_2, 2) Then
                                    stLine1 = stLIneSp1_1
                                    stLine2 = stLIneSp1_2
                                    stTrape1 = stTrape1_1
                                    stTrape2 = stTrape1_2
                                    Call MaxLng(stLine1, 1)
                                    Call MaxLng(stLine2, 2)
                                    Call MakeJibanSep(2)
                                Else
                                    MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Call Purge()
                                    Me.Close()
                                End If
                            ElseIf (dAnyLbl - sngMin <= 3 And sngMax - dAnyLbl <= 6) Or (dAnyLbl - sngMin <= 6 And sngMax - dAnyLbl <= 3) Then
                                If dAnyLbl - sngMin <= 3 And sngMax - dAnyLbl <= 6 Then
                                Else
                                    If dAnyLbl - sngMin <= 6 And sngMax - dAnyLbl <= 3 Then
                                        dAnyLbl = dAnyLbl - 3
                                    End If
                                End If
                                ' Example: min 10, max 16, typed 12 keeps dAnyLbl at 12; min 10,
                                ' max 17, typed 15 lowers it to 12.
                                SepFrmAnylbl(stLine, stTrape, sngMin, iFrstNum)
                                If ChckSep(stTrape1_1, 1) Then
                                    stLine1 = stLIneSp1_1
                                    stLineTmp = stLIneSp1_2
                                    stTrape1 = stTrape1_1
                                    stTrapeTmp = stTrape1_2
                                    Call MaxLng(stLine1, 1)
                                    If ChckSep2(stTrapeTmp) Then
                                        Dim ubDefTrp As Integer = UBound(stTrapeTmp)
                                        For i = 0 To ubDefTrp
                                            If i = 0 Then
                                                stTrapeTmp(i).SameStHgt = stTrapeTmp(ubDefTrp).EnHgt
                                                stTrapeTmp(i).SameEnHgt = stTrapeTmp(i + 1).StHgt
                                                stTrapeTmp(i).PreHgt = stTrapeTmp(ubDefTrp).StHgt
                                                stTrapeTmp(i).AftHgt = stTrapeTmp(i + 1).EnHgt
                                            ElseIf i < ubDefTrp Then
                                                stTrapeTmp(i).SameStHgt = stTrapeTmp(i - 1).EnHgt
                                                stTrapeTmp(i).SameEnHgt = stTrapeTmp(i + 1).StHgt
                                                stTrapeTmp(i).PreHgt = stTrapeTmp(i - 1).StHgt
                                                stTrapeTmp(i).AftHgt = stTrapeTmp(i + 1).EnHgt
                                            ElseIf i = ubDefTrp Then
                                                stTrapeTmp(i).SameStHgt = stTrapeTmp(i - 1).EnHgt
                                                stTrapeTmp(i).SameEnHgt = stTrapeTmp(0).StHgt
                                                stTrapeTmp(i).PreHgt = stTrapeTmp(i - 1).StHgt
                                                stTrapeTmp(i).AftHgt = stTrapeTmp(0).EnHgt
                                            End If
                                        Next i
                                        ' dAnyLbl is raised by 3 and the level passed is dAnyLbl -
                                        ' 3, the value before this addition; in both examples
                                        ' above the call receives 12 while dAnyLbl now holds 15.
                                        dAnyLbl = dAnyLbl + 3
                                        SepFrmAnylbl(stLineTmp, stTrapeTmp, dAnyLbl - 3, iFrstNum)
                                        iFrstNumbr = 1
                                        iScndNumbr = iFrstNum
                                        If ChckSep(stTrape1_1, 1) And ChckSep(stTrape1_2, 2) Then
                                            stLine2 = stLIneSp1_1
                                            stLine3 = stLIneSp1_2
                                            stTrape2 = stTrape1_1
                                            stTrape3 = stTrape1_2
                                        Else
                                            MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            Call Purge()
                                            Me.Close()
                                            Exit Sub
                                        End If
                                        Call MaxLng(stLine2, 2)
                                        Call MaxLng(stLine3, 3)
                                        Call MakeJibanSep(3)
                                    Else
                                        MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Call Purge()
                                        Me.Close()
                                    End If
                                Else
                                    MessageBox.Show("領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Call Purge()
                                    Me.Close()
                                End If
                            Else
                                ' Any remaining combination is reported as needing three or more
                                ' dividing lines, and the form stays open.
                                MessageBox.Show("分割線が３本以上となるため本ソフトでは算出できません。", "利用規定")
                            End If
                        End If
                    Else
                        ' Cancelling the level dialog discards the work and closes the form.
                        Call Purge()
                        Me.Close()
                    End If
                Else
                    ' Choosing not to split builds a single region with MakeJiban.
                    Call MakeJiban()
                End If
            Else
                Call Purge()
                Me.Close()
            End If
        Else
            Call MakeJiban()
        End If
    End Sub
End Class
