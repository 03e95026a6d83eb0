' Collects perimeter and area figures that sit beside '合計' labels in a drawing's text, sums them,
' and draws a summary table whose result is total area over total perimeter, shown as a design
' ground level. Form1_Load runs TextIn, then the table layout call, then either TextOut, which
' rewrites the drawing's transfer file, or AcadOut, which draws into a running AutoCAD session.
' The methods share module-level state: sArrayJ holds the text lines, stShukei and iTblNum the
' matched rows, stTable the cell positions, and iScale with the siTxtType sizes turns paper sizes
' into drawing units. For AutoCAD input, ACADflg, TextBoundary, DnText and DnTxtH must be set
' before the form loads.
Imports System.Text.RegularExpressions

Public Class Form1

    ''' <summary>
    ''' False (0) reads the lines from the file at sFilePathJ and writes the table back to it. True
    ''' takes the lines passed in through DnText and draws the table in AutoCAD. Form1_Load and
    ''' TextIn branch on it, so it must be set before the form loads.
    ''' </summary>
    Public Property ACADflg As Boolean

    ''' <summary>
    ''' Highest index for the incoming AutoCAD lines. TextBoundary makes TextNum + 1 slots, so for 5
    ''' lines set it to 4.
    ''' </summary>
    Public Property TextNum As Integer

    ''' <summary>
    ''' Splits an 'hs' line into 16 space-separated fields. The search starts at index 2, the space
    ''' after the two-letter tag, and each later space is found from one past the previous one.
    ''' Fields 0 to 14 lie between consecutive spaces. Field 15 runs to the end and keeps its
    ''' leading space, which Val in TextIn skips. For 'hs 1 2 …' the first space is at 2, so field 0
    ''' is '1'.
    ''' </summary>
    Public Function LayerSep(ByVal sLayerScale As String) As String()

        Dim i As Integer, Num(15) As Integer
        Dim sLayerNm(15) As String

        i = 0
        Num(0) = sLayerScale.IndexOf(" ", 2)

        For i = 1 To 15
            Num(i) = sLayerScale.IndexOf(" ", Num(i - 1) + 1)
        Next

        For i = 0 To 14
            sLayerNm(i) = sLayerScale.Substring(Num(i) + 1, Num(i + 1) - Num(i) - 1)
        Next

        i = 15
        sLayerNm(i) = sLayerScale.Substring(Num(i))

        LayerSep = sLayerNm

    End Function

    ''' <summary>
    ''' Splits a 'ch' text line into four space-separated values after the tag, followed by the text
    ''' itself. The last field starts two past the fifth space, which skips that space and the
    ''' opening double quote, so spaces inside the text are kept. For 'ch 10 20 1 0 "A B' the spaces
    ''' fall at 2, 5, 8, 10 and 12, giving '10', '20', '1', '0' and 'A B'. TextIn uses field 0 as x,
    ''' field 1 as y and field 4 as the text.
    ''' </summary>
    Public Function StrngSep(ByVal sLayerScale As String) As String()

        Dim i As Integer, Num(4) As Integer
        Dim sLayerNm(4) As String

        i = 0
        Num(0) = sLayerScale.IndexOf(" ", 2)

        For i = 1 To 4
            Num(i) = sLayerScale.IndexOf(" ", Num(i - 1) + 1)
        Next

        For i = 0 To 3
            sLayerNm(i) = sLayerScale.Substring(Num(i) + 1, Num(i + 1) - Num(i) - 1)
        Next

        i = 4
        sLayerNm(i) = sLayerScale.Substring(Num(i) + 2)

        StrngSep = sLayerNm

    End Function

    ''' <summary>
    ''' Sizes the shared input array to TextNum + 1 empty slots. It discards anything stored
    ''' earlier, so it must run before any DnText call.
    ''' </summary>
    Public Sub TextBoundary()
        ReDim Hairetsu.sArrayFrmAcad(TextNum)
    End Sub

    ''' <summary>
    ''' Stores one incoming line at index i, which must lie in 0..TextNum. TextIn uses the 'ch'
    ''' lines and the lg, ly, lc and cn settings from these.
    ''' </summary>
    Public Sub DnText(txt As String, i As Integer)
        Hairetsu.sArrayFrmAcad(i) = txt
    End Sub

    ''' <summary>
    ''' In AutoCAD mode, sTextH sets both text sizes (1.3 times it) and is the height of every text
    ''' AcadOut adds.
    ''' </summary>
    Public Sub DnTxtH(db As Double)
        Hairetsu.sTextH = db
    End Sub

    ''' <summary>
    ''' Hold the last character of the 'lg' and 'ly' lines. In file mode they become the group and
    ''' layer of the written table.
    ''' </summary>
    Dim sLayerG As String, sLayerY As String
    ''' <summary>
    ''' One third of the chosen text height and width, in paper units. Every proximity tolerance in
    ''' TextIn is a multiple of these.
    ''' </summary>
    Dim RatH As Double, RatW As Double

    ''' <summary>
    ''' Runs the whole job on load and closes the form afterwards, so the form shows no interface of
    ''' its own. The output step reads stShukei, iTblNum and stTable, so TextIn and the layout call
    ''' must run before it.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Call TextIn()

        ' With no row kept there is no table: the drawing is left as it is.
        If UBound(stShukei) < 0 Then
            Me.Close()
            Exit Sub
        End If

        If ACADflg = 0 Then
            ' The table goes to the group, layer and line colour that the file gives.
            sCngLayerG = sLayerG
            sCngLayerY = sLayerY
            iCngLnType = iLnType
            Call TableMake(0)
            Call TextOut()
        Else
            ' In AutoCAD mode no layer settings are passed on, and the table is placed at a point
            ' the user picks.
            Call TableMake(1)
            Call AcadOut()
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Loads the text lines, reads the layer, colour and text-type settings, works out the scale
    ''' and text sizes, and then matches values to each '合計' text. For each label it looks along the
    ''' same row for a perimeter just to the right and an area further right. It also looks above
    ''' the label for the nearest '範囲' text, whose neighbour supplies the number. Kept rows go into
    ''' stShukei, with iTblNum counting them.
    ''' </summary>
    Public Sub TextIn()

        Dim i As Integer, j As Integer, k As Integer, n As Integer, i2 As Integer
        Dim sSizeLine As String
        Dim sArrayX() As String, sArrayY() As String
        Dim Num As Integer, sLayerScale As String
        Dim sLayerOne As String
        Dim sLayerNmW(9) As String, sLayerNmH(9) As String, sLayerNmD(9) As String
        Dim DrwScl(15) As Double
        Dim ckNum(9) As Integer
        Dim sAreaCntnsW(4) As String, sAreaCntnsH(4) As String, sAreaCntnsD(4) As String

        If ACADflg = 0 Then
            sArrayJ = System.IO.File.ReadAllLines(sFilePathJ, System.Text.Encoding.Default)
        Else
            sArrayJ = sArrayFrmAcad
        End If

        n = UBound(sArrayJ)

        ' Each tag keeps only its last character, and a later line overwrites an earlier one. For
        ' example, 'cn10' leaves '0', which the default below turns into 10.
        For i = 0 To n
            sLayerOne = sArrayJ(i)
            If Strings.Left(sLayerOne, 2) = "lg" Then
                sLayerG = Strings.Right(sLayerOne, 1)
            End If
            If Strings.Left(sLayerOne, 2) = "ly" Then
                sLayerY = Strings.Right(sLayerOne, 1)
            End If
            If Strings.Left(sLayerOne, 2) = "lc" Then
                iLnType = Strings.Right(sLayerOne, 1)
            End If
            If Strings.Left(sLayerOne, 2) = "cn" Then
                iTxtType = Strings.Right(sLayerOne, 1)
            End If
        Next i

        ' Text type 0, from a missing cn line or from a 'cn10' line read as one character, becomes
        ' type 10, the last entry of the ten-entry size lists.
        If iTxtType = 0 Then
            iTxtType = 10
        End If

        If ACADflg = 0 Then
            n = UBound(sArrayJ)

            For i = 0 To n
                sLayerOne = sArrayJ(i)
                If Strings.Left(sLayerOne, 2) = "lg" Then
                    sLayerG = Strings.Right(sLayerOne, 1)
                End If
            Next i

            ' The layer group is a single hexadecimal digit. 'a' to 'f' map to 10 to 15, and '0'
            ' to '9' go through Val, giving an index from 0 to 15 into the 16 scale values. For
            ' example, 'b' picks DrwScl(11), the twelfth value.
            If sLayerG = "a" Then
                Num = 10
            ElseIf sLayerG = "b" Then
                Num = 11
            ElseIf sLayerG = "c" Then
                Num = 12
            ElseIf sLayerG = "d" Then
                Num = 13
            ElseIf sLayerG = "e" Then
                Num = 14
            ElseIf sLayerG = "f" Then
                Num = 15
            Else
                Num = Val(sLayerG)
            End If

            n = UBound(sArrayJ)

            ' The last 'hs' line holds the scales. Without one, sLayerScale stays Nothing and
            ' LayerSep cannot split it.
            For i = 0 To n
                sLayerOne = sArrayJ(i)
                If Strings.Left(sLayerOne, 2) = "hs" Then
                    sLayerScale = sLayerOne
                End If
            Next i

            ' 図面縮尺リストの抽出
            i = 0
            For Each tmpScl In LayerSep(sLayerScale)
                DrwScl(i) = Val(tmpScl)
                i += 1
            Next

            ' iScale is the reciprocal of the group's scale value. A value of 50 gives 0.02, so
            ' later divisions by iScale multiply paper-unit sizes by 50 to reach drawing
            ' coordinates.
            iScale = 1.0 / DrwScl(Num)

            '文字タイプリストのサイズのところの抽出
            n = UBound(sArrayJ)

            ' The 'hcw', 'hch' and 'hcd' lines are each split the same way into ten entries, one
            ' per text type. The search starts at index 3 because these tags have three letters.
            ' The last matching line wins, and a list whose line is absent keeps Nothing in every
            ' slot.
            For i = 0 To n
                sLayerOne = sArrayJ(i)
                If Strings.Left(sLayerOne, 3) = "hcw" Then
                    sSizeLine = sLayerOne

                    j = 0
                    ' Num is reused here as a search position. The group index it held is no
                    ' longer needed once iScale is set.
                    Num = sSizeLine.IndexOf(" ", 3)
                    ckNum(0) = Num

                    For j = 1 To 9
                        Num = sSizeLine.IndexOf(" ", ckNum(j - 1) + 1)
                        ckNum(j) = Num
                    Next

                    j = 0
                    For j = 1 To 9
                        sLayerNmW(j - 1) = sSizeLine.Substring(ckNum(j - 1) + 1, ckNum(j) - ckNum(j - 1) - 1)
                    Next

                    j = 10
                    ' The tenth entry runs to the end of the line and keeps its leading space.
                    sLayerNmW(9) = sSizeLine.Substring(ckNum(j - 1))

                End If
            Next i

            n = UBound(sArrayJ)

            For i = 0 To n
                sLayerOne = sArrayJ(i)
                If Strings.Left(sLayerOne, 3) = "hch" Then
                    sSizeLine = sLayerOne

                    j = 0
                    Num = sSizeLine.IndexOf(" ", 3)
                    ckNum(0) = Num

                    For j = 1 To 9
                        Num = sSizeLine.IndexOf(" ", ckNum(j - 1) + 1)
                        ckNum(j) = Num
                    Next

                    j = 0
                    For j = 1 To 9
                        sLayerNmH(j - 1) = sSizeLine.Substring(ckNum(j - 1) + 1, ckNum(j) - ckNum(j - 1) - 1)
                    Next

                    j = 10
                    sLayerNmH(9) = sSizeLine.Substring(ckNum(j - 1))

                End If
            Next i

            n = UBound(sArrayJ)

            For i = 0 To n
                sLayerOne = sArrayJ(i)
                If Strings.Left(sLayerOne, 3) = "hcd" Then
                    sSizeLine = sLayerOne

                    j = 0
                    Num = sSizeLine.IndexOf(" ", 3)
                    ckNum(0) = Num

                    For j = 1 To 9
                        Num = sSizeLine.IndexOf(" ", ckNum(j - 1) + 1)
                        ckNum(j) = Num
                    Next

                    j = 0
                    For j = 1 To 9
                        sLayerNmD(j - 1) = sSizeLine.Substring(ckNum(j - 1) + 1, ckNum(j) - ckNum(j - 1) - 1)
                    Next

                    j = 10
                    sLayerNmD(9) = sSizeLine.Substring(ckNum(j - 1))

                End If
            Next i

            ' Takes the entry for the text type, counting from 1, from each of the three lists.
            ' For example, type 10 reads index 9.
            If iTxtType = 0 Then
                siTxtTypeW = sLayerNmW(0)
            Else
                siTxtTypeW = sLayerNmW(iTxtType - 1)
            End If

            If iTxtType = 0 Then
                siTxtTypeH = sLayerNmH(0)
            Else
                siTxtTypeH = sLayerNmH(iTxtType - 1)
            End If

            If iTxtType = 0 Then
                siTxtTypeD = sLayerNmD(0)
            Else
                siTxtTypeD = sLayerNmD(iTxtType - 1)
            End If
        Else
            ReDim sArrayX(n), sArrayY(n)
            k = -1

            For i = 0 To n
                sLayerOne = sArrayJ(i)
                Dim strTmp As String = """"
                If Strings.Left(sLayerOne, 2) = "ch" Then '文字列データがある行の処理
                    k += 1
                    sArrayX(k) = sLayerOne.Remove(0, sLayerOne.IndexOf(strTmp) + 1)
                    sArrayY(k) = sLayerOne

                End If
            Next i

            ' AutoCAD coordinates are used as they come, so iScale is 1. Both text sizes are 1.3
            ' times sTextH, so a height of 2.5 gives 3.25.
            iScale = 1

            siTxtTypeH = 1.3 * sTextH
            siTxtTypeW = 1.3 * sTextH

            RatH = siTxtTypeH / 3
            RatW = siTxtTypeW / 3
            siPtch = RatH * 4

        End If

        ' Computed after both branches, so the tolerances below use the same ratios whichever
        ' source was read. A text width of 3 gives RatW = 1 and a pitch of 4 × RatH.
        RatH = siTxtTypeH / 3
        RatW = siTxtTypeW / 3
        siPtch = RatH * 4

        ' Both arrays are sized to the full line count as an upper bound. k ends as the index of
        ' the last 'ch' line found, and k = -1 means there were none.
        ReDim sArrayX(n), sArrayY(n)
        k = -1

        For i = 0 To n
            sLayerOne = sArrayJ(i)
            Dim strTmp As String = """"
            If Strings.Left(sLayerOne, 2) = "ch" Then '文字列データがある行の処理
                k += 1
                ' The displayed text is everything after the first double quote. On a line without
                ' a quote, IndexOf returns -1, so Remove(0, 0) keeps the whole line. The full line
                ' is kept alongside for StrngSep.
                sArrayX(k) = sLayerOne.Remove(0, sLayerOne.IndexOf(strTmp) + 1)
                sArrayY(k) = sLayerOne

            End If
        Next i

        ' Room for 1001 rows (indices 0 to 1000) before trimming. Kept labels must not exceed
        ' that.
        ReDim stShukei(1000)

        i2 = 0
        iTblNum = 0
        If k = -1 Then
            MessageBox.Show("有効な文字データがありません。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ' Trims both arrays to the k + 1 text lines found.
            ReDim Preserve sArrayX(k), sArrayY(k)

            For i = 0 To k
                ' Only texts containing '合計' act as row anchors. The fields of every other text
                ' are compared with this label's fields.
                If Regex.IsMatch(sArrayX(i), "合計") Then
                    Dim TotalCount As Integer = 0
                    Dim RepNum As Integer = 0
                    Dim StrngSepVal(), stTblCnsW As String
                    Dim StrngSepCnst(), stTblVal1, stTblVal2 As String
                    Dim SumNum As Integer
                    Dim HeikinBtmCheck As Integer

                    ' The label's field 0 and field 1 are its x and y for all comparisons below.
                    ' The string fields become numbers through VB's implicit conversion when they
                    ' are subtracted.
                    StrngSepVal = StrngSep(sArrayY(i))

                    For Each stTblCnsW In StrngSepVal
                        sAreaCntnsW(RepNum) = stTblCnsW
                        RepNum += 1
                    Next

                    For j = 0 To k
                        If j <> i Then

                            RepNum = 0
                            StrngSepCnst = StrngSep(sArrayY(j))

                            For Each stTblVal1 In StrngSepCnst
                                sAreaCntnsH(RepNum) = stTblVal1
                                RepNum += 1
                            Next

                            ' Same row means y within 1 unit of the label. A text to the right
                            ' within 14.4 × RatW / iScale becomes the perimeter and sets the row
                            ' position. A text further right, within 112.8 × RatW / iScale,
                            ' becomes the area. With RatW 1 and iScale 1, a text 10 units to the
                            ' right is the perimeter, one 50 units away is the area, and one 200
                            ' units away is ignored. Each hit adds to TotalCount, and a later hit
                            ' in the same band overwrites the stored value.
                            If (Math.Abs(sAreaCntnsW(1) - sAreaCntnsH(1))) < 1 Then
                                If (sAreaCntnsH(0) - sAreaCntnsW(0)) > 0 And (Math.Abs(sAreaCntnsH(0) - sAreaCntnsW(0))) < 14.4 * RatW / iScale Then
                                    stShukei(i2).Shutyou = sAreaCntnsH(4)
                                    stShukei(i2).pstnX = sAreaCntnsH(0)
                                    stShukei(i2).pstnY = sAreaCntnsH(1)

                                    TotalCount += 1

                                ElseIf (sAreaCntnsH(0) - sAreaCntnsW(0)) > 0 And (Math.Abs(sAreaCntnsH(0) - sAreaCntnsW(0))) < 112.8 * RatW / iScale Then
                                    stShukei(i2).Menseki = sAreaCntnsH(4)

                                    TotalCount += 1
                                End If

                            End If

                        End If
                    Next

                    ' Looks for '範囲' texts at the label's x (within 1) and with a larger y, and
                    ' keeps the nearest one. HeikinBtmCheck starts at 1,000,000 so the first
                    ' candidate is always nearer than that.
                    HeikinBtmCheck = 1000000
                    For j = 0 To k
                        If j <> i Then

                            RepNum = 0
                            StrngSepCnst = StrngSep(sArrayY(j))

                            For Each stTblVal1 In StrngSepCnst
                                sAreaCntnsH(RepNum) = stTblVal1
                                RepNum += 1
                            Next

                            If Regex.IsMatch(sAreaCntnsH(4), "範囲") And ((sAreaCntnsH(1) - sAreaCntnsW(1)) > 0) And (Math.Abs(sAreaCntnsH(0) - sAreaCntnsW(0))) < 1 Then

                                ' SumNum is an Integer, so the gap is rounded on assignment. The
                                ' strict comparison keeps the first of two gaps that round to the
                                ' same value.
                                SumNum = sAreaCntnsH(1) - sAreaCntnsW(1)

                                If HeikinBtmCheck > SumNum Then
                                    HeikinBtmCheck = SumNum

                                    For m = 0 To k
                                        If j <> m Then

                                            RepNum = 0
                                            StrngSepVal = StrngSep(sArrayY(m))

                                            For Each stTblVal2 In StrngSepVal
                                                sAreaCntnsD(RepNum) = stTblVal2
                                                RepNum += 1
                                            Next

                                            ' Around the chosen '範囲' text, a text with larger y
                                            ' within 5 × RatH / iScale vertically and 5 × RatW /
                                            ' iScale horizontally supplies the row's number. With
                                            ' both ratios 1 and iScale 1, that is a 5-unit box,
                                            ' and the last text found in it wins. A nearer '範囲'
                                            ' found later repeats this search, but overwrites Num
                                            ' only when that search finds a text.
                                            If (sAreaCntnsD(1) - sAreaCntnsH(1)) > 0 And Math.Abs(sAreaCntnsH(1) - sAreaCntnsD(1)) < (RatH / iScale * 5) And Math.Abs(sAreaCntnsH(0) - sAreaCntnsD(0)) < (RatW / iScale * 5) Then

                                                stShukei(i2).Num = sAreaCntnsD(4)

                                            End If

                                        End If
                                    Next

                                End If
                            End If
                        End If
                    Next

                    '本文の処理
                    If TotalCount = 2 Then
                        ' A row is kept only when exactly two texts matched. Otherwise i2 does not
                        ' move, and the slot is cleared for the next label to reuse. iTblNum and
                        ' i2 always advance together.
                        iTblNum += 1
                        i2 += 1
                    Else
                        stShukei(i2) = Nothing
                    End If

                End If
            Next i
        End If

        ' Trims stShukei to the i2 kept rows. With none kept, the bound becomes -1, which is an
        ' empty array.
        ReDim Preserve stShukei(i2 - 1)

    End Sub

    ''' <summary>
    ''' Rewrites the transfer file. It drops the first line, sets the text type, cuts everything
    ''' from the first '#' line onward, and then appends the layer settings, the table's lines,
    ''' texts and circles, and a closing '#'. Elements are written as 'x1 y1 x2 y2' segments, 'ch x
    ''' y 1 0 "text' texts and 'ci x y r' circles. All positions are table positions divided by
    ''' iScale.
    ''' </summary>
    Public Sub TextOut()

        Dim sLayerNmW(9) As String, sLayerNmH(9) As String
        Dim ckNum(9) As Integer
        Dim i As Integer, n As Integer, iEnd As Integer
        Dim sLayerOne As String
        Dim stHorLnStX As Double, stHorLnStY As Double, stHorLnEnX As Double, stHorLnEnY As Double
        Dim stVerLnStX As Double, stVerLnStY As Double, stVerLnEnX As Double, stVerLnEnY As Double
        Dim strOutPut As String, sAverageMns As String, j As Integer
        Dim stCalNumCntVal As Integer
        Dim BtmTtl As Double
        Dim sAvrInt As String
        Dim NumShift As Single = 0
        Dim CntVal2z As Integer

        n = UBound(sArrayJ)

        For i = 0 To (n - 1)
            sArrayJ(i) = sArrayJ(i + 1)
        Next
        ReDim Preserve sArrayJ(n - 1)

        n = UBound(sArrayJ)
        j = 0

        ' The last 'cn' line gets text type iCngTxtType. With no cn line, j stays 0 and the first
        ' line is overwritten.
        For i = 0 To n
            sLayerOne = sArrayJ(i)
            If Strings.Left(sLayerOne, 2) = "cn" Then
                j = i
            End If
        Next i

        sArrayJ(j) = "cn" & iCngTxtType

        iEnd = 0
        n = UBound(sArrayJ)
        ' Keeps lines up to the first '#', and that '#' slot is then reused for the 'lg' line.
        ' With no '#' line, iEnd stays 0, so only the first line is kept before being overwritten.
        For i = 0 To n
            sLayerOne = sArrayJ(i)
            If Strings.Left(sLayerOne, 1) = "#" Then
                iEnd = i
                Exit For
            End If
        Next
        ReDim Preserve sArrayJ(iEnd)

        ' Writes the layer group, layer, line colour and line type 1 lines ahead of the table
        ' elements.
        n = UBound(sArrayJ)
        sArrayJ(n) = "lg" & sCngLayerG

        ReDim Preserve sArrayJ(n + 1)
        n = UBound(sArrayJ)
        sArrayJ(n) = "ly" & sCngLayerY

        ReDim Preserve sArrayJ(n + 1)
        n = UBound(sArrayJ)
        sArrayJ(n) = "lc" & iCngLnType

        ReDim Preserve sArrayJ(n + 1)
        n = UBound(sArrayJ)
        sArrayJ(n) = "lt" & 1

        ' From here on, the array ends with one empty slot. Each element is written at the current
        ' last index and the array is then grown by one, and the final '#' fills the last slot.
        ReDim Preserve sArrayJ(n + 1)

        BtmTtl = 0

        ' Row and column lines of the table, scaled from paper to drawing units. BtmTtl is 0, so
        ' no horizontal offset is added.
        For i = 0 To UBound(stTable.Rows)
            stHorLnStX = stTable.Rows(i).StPoint.ptX / iScale + BtmTtl
            stHorLnStY = stTable.Rows(i).StPoint.ptY / iScale
            stHorLnEnX = stTable.Rows(i).EnPoint.ptX / iScale + BtmTtl
            stHorLnEnY = stTable.Rows(i).EnPoint.ptY / iScale
            n = UBound(sArrayJ)
            sArrayJ(n) = stHorLnStX & " " & stHorLnStY & " " & stHorLnEnX & " " & stHorLnEnY
            ReDim Preserve sArrayJ(n + 1)
        Next

        For i = 0 To UBound(stTable.Columns)
            stVerLnStX = stTable.Columns(i).StPoint.ptX / iScale + BtmTtl
            stVerLnStY = stTable.Columns(i).StPoint.ptY / iScale
            stVerLnEnX = stTable.Columns(i).EnPoint.ptX / iScale + BtmTtl
            stVerLnEnY = stTable.Columns(i).EnPoint.ptY / iScale
            n = UBound(sArrayJ)
            sArrayJ(n) = stVerLnStX & " " & stVerLnStY & " " & stVerLnEnX & " " & stVerLnEnY
            ReDim Preserve sArrayJ(n + 1)
        Next

        '上段テキスト
        strOutPut = "棟番号"
        stHorLnStX = stTable.TopMdsPst(0).ptX / iScale + BtmTtl
        stHorLnStY = stTable.TopMdsPst(0).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut

        ReDim Preserve sArrayJ(n + 1)

        strOutPut = "周長(m)"
        stHorLnStX = stTable.TopMdsPst(1).ptX / iScale + BtmTtl
        stHorLnStY = stTable.TopMdsPst(1).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut

        ReDim Preserve sArrayJ(n + 1)

        strOutPut = "面積(㎡)"
        stHorLnStX = stTable.TopMdsPst(2).ptX / iScale + BtmTtl
        stHorLnStY = stTable.TopMdsPst(2).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut

        ReDim Preserve sArrayJ(n + 1)
        '上段テキスト

        For i = 0 To (iTblNum - 1)
            ' In the number column, the text is shifted left by (length − 1) × width / iScale / 4
            ' and a circle is drawn around it. For '12' with width 3, height 3 and iScale 1, the
            ' text moves 0.75 left, the circle centre is 1.5 right of and 1.605 above the text
            ' point, and the radius is 1.8. Rows with an empty number get neither text nor circle.
            strOutPut = stShukei(i).Num
            If strOutPut <> "" Then
                stHorLnStX = stTable.CntnsPst(i, 0).ptX / iScale - (strOutPut.ToString.Length - 1) * siTxtTypeW / iScale / 2 / 2 + BtmTtl
                stHorLnStY = stTable.CntnsPst(i, 0).ptY / iScale
                n = UBound(sArrayJ)
                sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut
                ReDim Preserve sArrayJ(n + 1)

                n = UBound(sArrayJ)
                sArrayJ(n) = "ci " & (stHorLnStX + strOutPut.ToString.Length * siTxtTypeW / iScale / 4) & " " & (stHorLnStY + (siTxtTypeH / iScale) / 2 * 1.07) & " " & (siTxtTypeH / iScale * 1.2) / 2
                ReDim Preserve sArrayJ(n + 1)
            End If
        Next

        Dim BtmSum2 As Double

        BtmSum2 = 0

        ' Perimeter column. Each stored value is also added into BtmSum2, the total shown in the
        ' sum row.
        For i = 0 To (iTblNum - 1)
            strOutPut = stShukei(i).Shutyou
            stHorLnStX = stTable.CntnsPst(i, 1).ptX / iScale + BtmTtl
            stHorLnStY = stTable.CntnsPst(i, 1).ptY / iScale
            n = UBound(sArrayJ)
            sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut
            ReDim Preserve sArrayJ(n + 1)
            BtmSum2 += stShukei(i).Shutyou
        Next

        Dim BtmSum3 As Double

        BtmSum3 = 0

        ' Area column, summed into BtmSum3 the same way.
        For i = 0 To (iTblNum - 1)
            strOutPut = stShukei(i).Menseki
            stHorLnStX = stTable.CntnsPst(i, 2).ptX / iScale + BtmTtl
            stHorLnStY = stTable.CntnsPst(i, 2).ptY / iScale
            n = UBound(sArrayJ)
            sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut
            ReDim Preserve sArrayJ(n + 1)
            BtmSum3 += stShukei(i).Menseki
        Next

        strOutPut = "計"

        stHorLnStX = stTable.BtmSum1Pst(0).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum1Pst(0).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut
        ReDim Preserve sArrayJ(n + 1)

        strOutPut = BtmSum2.ToString

        stHorLnStX = stTable.BtmSum1Pst(1).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum1Pst(1).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut
        ReDim Preserve sArrayJ(n + 1)

        strOutPut = BtmSum3.ToString

        stHorLnStX = stTable.BtmSum1Pst(2).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum1Pst(2).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut
        ReDim Preserve sArrayJ(n + 1)

        strOutPut = "面積／周長"

        stHorLnStX = stTable.BtmSum2Pst(0).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum2Pst(0).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut
        ReDim Preserve sArrayJ(n + 1)

        ' Shows the division as 'area / perimeter ＝'. The quotient follows in the next cell with
        ' six decimals.
        strOutPut = BtmSum3.ToString & " / " & BtmSum2.ToString & " ＝ "

        stHorLnStX = stTable.BtmSum2Pst(1).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum2Pst(1).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut
        ReDim Preserve sArrayJ(n + 1)

        ' dAverage is total area over total perimeter, for example 120 / 48 = 2.5, shown as
        ' '2.500000'. Because this is Double division, a zero total perimeter yields infinity or
        ' NaN rather than an error.
        dAverage = BtmSum3 / BtmSum2
        strOutPut = Format(dAverage, "0.000000")

        stHorLnStX = stTable.BtmSum2Pst(2).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum2Pst(2).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut
        ReDim Preserve sArrayJ(n + 1)

        ' CntVal2z is 1 when the fourth to sixth decimals are all zero, as in 2.500000. In that
        ' case the negative-value digit corrections below are skipped.
        If Strings.Right(strOutPut, 3) = "000" Then
            CntVal2z = 1
        Else
            CntVal2z = 0
        End If

        ' stCalNumCntVal is a character position: the length of the floored integer part, raised
        ' by one for 4 to 6 characters when positive or 5 to 7 when negative. Strokes start at
        ' this position + 4, measured in cells of (width + third size) / iScale / 2. For 2.537800,
        ' the floor is '2', so the position is 1, and the strokes start at character 5, the fourth
        ' decimal.
        sAvrInt = Math.Floor(Double.Parse(strOutPut)).ToString

        If Val(strOutPut) < 0 Then
            If sAvrInt.Length = 0 Then
                stCalNumCntVal = 0
            ElseIf sAvrInt.Length = 5 Then
                stCalNumCntVal = 6
            ElseIf sAvrInt.Length = 6 Then
                stCalNumCntVal = 7
            ElseIf sAvrInt.Length = 7 Then
                stCalNumCntVal = 8
            Else
                stCalNumCntVal = sAvrInt.Length
            End If
        Else
            If sAvrInt.Length = 0 Then
                stCalNumCntVal = 0
            ElseIf sAvrInt.Length = 4 Then
                stCalNumCntVal = 5
            ElseIf sAvrInt.Length = 5 Then
                stCalNumCntVal = 6
            ElseIf sAvrInt.Length = 6 Then
                stCalNumCntVal = 7
            Else
                stCalNumCntVal = sAvrInt.Length
            End If
        End If

        ' For a negative mean where the fourth-last character of sAverage is '9', the second
        ' decimal is also struck out. The second-last digit of the three-decimal absolute value is
        ' written 1.25 text heights below that stroke.
        If (Val(strOutPut) < 0) And CntVal2z = 0 And Strings.Left(Strings.Right(sAverage, 4), 1) = "9" Then

            stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            stVerLnStY = stHorLnStY + siTxtTypeH / iScale

            stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 2 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
            stVerLnEnY = stHorLnStY

            n = UBound(sArrayJ)

            sArrayJ(n) = stVerLnStX & " " & stVerLnStY & " " & stVerLnEnX & " " & stVerLnEnY

            ReDim Preserve sArrayJ(n + 1)

            sAverageMns = Format(Math.Abs(Math.Floor(dAverage * 1000 + 0.0000001) / 1000), "0.000")

            stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            stVerLnStY = stHorLnStY - siTxtTypeH / iScale * 1.25

            n = UBound(sArrayJ)
            sArrayJ(n) = "ch " & stVerLnStX & " " & stVerLnStY & " " & 1 & " " & 0 & " " & Chr(34) & Strings.Left(Strings.Right(sAverageMns, 2), 1)
            ReDim Preserve sArrayJ(n + 1)

        End If

        ' For a negative mean with nonzero fourth to sixth decimals, flooring at three decimals
        ' moves away from zero and changes the third decimal. For example, -1.234500 floors to
        ' -1.235: the position is 2 ('-2'), so the stroke at 5 covers the '4', and the '5' from
        ' the end of sAverageMns is written beneath it.
        If (Val(strOutPut) < 0) And CntVal2z = 0 Then
            stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            stVerLnStY = stHorLnStY + siTxtTypeH / iScale

            stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
            stVerLnEnY = stHorLnStY

            n = UBound(sArrayJ)

            sArrayJ(n) = stVerLnStX & " " & stVerLnStY & " " & stVerLnEnX & " " & stVerLnEnY

            ReDim Preserve sArrayJ(n + 1)

            sAverageMns = Format(Math.Abs(Math.Floor(dAverage * 1000 + 0.0000001) / 1000), "0.000")

            stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            stVerLnStY = stHorLnStY - siTxtTypeH / iScale * 1.25

            n = UBound(sArrayJ)
            sArrayJ(n) = "ch " & stVerLnStX & " " & stVerLnStY & " " & 1 & " " & 0 & " " & Chr(34) & Strings.Right(sAverageMns, 1)
            ReDim Preserve sArrayJ(n + 1)

        End If

        '計数欄の記入

        stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift) * (siTxtTypeW + siTxtTypeD) / iScale / 2
        ' Three slanted strokes, each one character cell wide and one text height tall, cross the
        ' fourth, fifth and sixth decimals. For 2.537800 with position 1, they start at characters
        ' 5, 6 and 7, which are the digits 8, 0 and 0.
        stVerLnStY = stHorLnStY + siTxtTypeH / iScale

        stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
        stVerLnEnY = stHorLnStY

        n = UBound(sArrayJ)

        sArrayJ(n) = stVerLnStX & " " & stVerLnStY & " " & stVerLnEnX & " " & stVerLnEnY

        ReDim Preserve sArrayJ(n + 1)

        stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
        stVerLnStY = stHorLnStY + siTxtTypeH / iScale

        stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
        stVerLnEnY = stHorLnStY

        n = UBound(sArrayJ)

        sArrayJ(n) = stVerLnStX & " " & stVerLnStY & " " & stVerLnEnX & " " & stVerLnEnY

        ReDim Preserve sArrayJ(n + 1)

        stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
        stVerLnStY = stHorLnStY + siTxtTypeH / iScale

        stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1 + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
        stVerLnEnY = stHorLnStY

        n = UBound(sArrayJ)

        sArrayJ(n) = stVerLnStX & " " & stVerLnStY & " " & stVerLnEnX & " " & stVerLnEnY

        ReDim Preserve sArrayJ(n + 1)

        strOutPut = "平均地盤面"

        stHorLnStX = stTable.BtmSum3Pst(0).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum3Pst(0).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut

        ReDim Preserve sArrayJ(n + 1)

        If dAverage < 0 Then
            strOutPut = "- "
        Else
            strOutPut = "+ "
        End If

        ' Builds the level text with an explicit sign and the magnitude floored at three decimals.
        ' The 0.0000001 nudge stops a product such as 2536.9999999 from flooring one step low. For
        ' dAverage = 2.5378, the text reads '設計GL + 2.537 m'. It is also kept in the shared
        ' sAvrGL.
        sAvrGL = "設計GL " & strOutPut & Format(Math.Abs(Math.Floor(dAverage * 1000 + 0.0000001) / 1000), "0.000") & " m"

        strOutPut = sAvrGL

        stHorLnStX = stTable.BtmSum3Pst(1).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum3Pst(1).ptY / iScale

        n = UBound(sArrayJ)
        sArrayJ(n) = "ch " & stHorLnStX & " " & stHorLnStY & " " & 1 & " " & 0 & " " & Chr(34) & strOutPut

        ReDim Preserve sArrayJ(n + 1)

        n = UBound(sArrayJ)
        sArrayJ(n) = "#"

        ' Writes the rebuilt lines over the source file in the system default code page, the same
        ' encoding TextIn used to read it.
        System.IO.File.WriteAllLines(sFilePathJ, sArrayJ, System.Text.Encoding.Default)

    End Sub

    ''' <summary>
    ''' Draws the same table into the active AutoCAD drawing's model space, offset by a point the
    ''' user picks. The layout and strike marks follow TextOut, but every text uses height sTextH,
    ''' and the circles and strokes are lowered by fractions of sTextH.
    ''' </summary>
    Public Sub AcadOut()

        Dim AcadApp As AutoCAD.AcadApplication = Nothing
        Dim stPnt(2) As Double
        Dim enPnt(2) As Double
        Dim stPntCir(2) As Double
        Dim txtPnt(2) As Double
        Dim sLayerNmW(9) As String, sLayerNmH(9) As String
        Dim ckNum(9) As Integer

        Dim i As Integer, n As Integer
        Dim stHorLnStX As Double, stHorLnStY As Double, stHorLnEnX As Double, stHorLnEnY As Double
        Dim stVerLnStX As Double, stVerLnStY As Double, stVerLnEnX As Double, stVerLnEnY As Double
        Dim strOutPut As String, sAverageMns As String, strAddText As String
        Dim stCalNumCntVal As Integer
        Dim BtmTtl As Double
        Dim sAvrInt As String
        Dim NumShift As Single = 0
        Dim CntVal2z As Integer

        n = UBound(sArrayJ)

        ' GetObject with no path attaches to an AutoCAD instance that is already running; it does
        ' not start one.
        AcadApp = GetObject(, "AutoCAD.Application")
        AcadApp.Visible = True

        With AcadApp
            Dim frm As New Form2
            frm.Show()
            ' Form2 stays open only while GetPoint waits for the placement point. The picked
            ' point, returnPnt, is added to every coordinate drawn below.
            returnPnt = .ActiveDocument.Utility.GetPoint(, "配置点を指定: ")
            frm.Close()
        End With

        BtmTtl = 0

        For i = 0 To UBound(stTable.Rows)
            stHorLnStX = stTable.Rows(i).StPoint.ptX / iScale + BtmTtl
            stHorLnStY = stTable.Rows(i).StPoint.ptY / iScale
            stHorLnEnX = stTable.Rows(i).EnPoint.ptX / iScale + BtmTtl
            stHorLnEnY = stTable.Rows(i).EnPoint.ptY / iScale
            stPnt(0) = stHorLnStX + returnPnt(0)
            stPnt(1) = stHorLnStY + returnPnt(1)
            stPnt(2) = 0
            enPnt(0) = stHorLnEnX + returnPnt(0)
            enPnt(1) = stHorLnEnY + returnPnt(1)
            enPnt(2) = 0
            AcadApp.ActiveDocument.ModelSpace.AddLine(stPnt, enPnt)
        Next
        For i = 0 To UBound(stTable.Columns)
            stVerLnStX = stTable.Columns(i).StPoint.ptX / iScale + BtmTtl
            stVerLnStY = stTable.Columns(i).StPoint.ptY / iScale
            stVerLnEnX = stTable.Columns(i).EnPoint.ptX / iScale + BtmTtl
            stVerLnEnY = stTable.Columns(i).EnPoint.ptY / iScale
            stPnt(0) = stVerLnStX + returnPnt(0)
            stPnt(1) = stVerLnStY + returnPnt(1)
            stPnt(2) = 0
            enPnt(0) = stVerLnEnX + returnPnt(0)
            enPnt(1) = stVerLnEnY + returnPnt(1)
            enPnt(2) = 0
            AcadApp.ActiveDocument.ModelSpace.AddLine(stPnt, enPnt)
        Next

        '上段テキスト
        strOutPut = "棟番号"
        stHorLnStX = stTable.TopMdsPst(0).ptX / iScale + BtmTtl
        stHorLnStY = stTable.TopMdsPst(0).ptY / iScale
        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)
        strOutPut = "周長(m)"
        stHorLnStX = stTable.TopMdsPst(1).ptX / iScale + BtmTtl
        stHorLnStY = stTable.TopMdsPst(1).ptY / iScale
        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)
        strOutPut = "面積(㎡)"
        stHorLnStX = stTable.TopMdsPst(2).ptX / iScale + BtmTtl
        stHorLnStY = stTable.TopMdsPst(2).ptY / iScale
        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)
        '上段テキスト

        For i = 0 To (iTblNum - 1)
            strOutPut = stShukei(i).Num
            If strOutPut <> "" Then
                stHorLnStX = stTable.CntnsPst(i, 0).ptX / iScale - (strOutPut.ToString.Length - 1) * siTxtTypeW / iScale / 2 / 2 + BtmTtl
                stHorLnStY = stTable.CntnsPst(i, 0).ptY / iScale
                strAddText = strOutPut
                txtPnt(0) = stHorLnStX + returnPnt(0)
                txtPnt(1) = stHorLnStY + returnPnt(1)
                AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

                ' The circle centre is 0.15 × sTextH lower than in the file output. With sTextH
                ' 2.5 (so height 3.25) and iScale 1, the centre sits 1.625 − 0.375 = 1.25 above
                ' the text point, and the radius is 1.95.
                stPntCir(0) = stHorLnStX + (strOutPut.ToString.Length * siTxtTypeW / iScale / 4) + returnPnt(0)
                stPntCir(1) = stHorLnStY + siTxtTypeH / iScale / 2 - sTextH * 0.15 + returnPnt(1)
                stPntCir(2) = 0
                AcadApp.ActiveDocument.ModelSpace.AddCircle(stPntCir, siTxtTypeH / iScale * 1.2 / 2)
            End If

        Next

        Dim BtmSum2 As Double

        BtmSum2 = 0.0

        For i = 0 To (iTblNum - 1)
            strOutPut = stShukei(i).Shutyou
            stHorLnStX = stTable.CntnsPst(i, 1).ptX / iScale + BtmTtl
            stHorLnStY = stTable.CntnsPst(i, 1).ptY / iScale
            strAddText = strOutPut
            txtPnt(0) = stHorLnStX + returnPnt(0)
            txtPnt(1) = stHorLnStY + returnPnt(1)
            AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)
            BtmSum2 += stShukei(i).Shutyou
        Next

        Dim BtmSum3 As Double

        BtmSum3 = 0.0

        For i = 0 To (iTblNum - 1)
            strOutPut = stShukei(i).Menseki
            stHorLnStX = stTable.CntnsPst(i, 2).ptX / iScale + BtmTtl
            stHorLnStY = stTable.CntnsPst(i, 2).ptY / iScale
            strAddText = strOutPut
            txtPnt(0) = stHorLnStX + returnPnt(0)
            txtPnt(1) = stHorLnStY + returnPnt(1)
            AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)
            BtmSum3 += stShukei(i).Menseki
        Next

        strOutPut = "計"

        stHorLnStX = stTable.BtmSum1Pst(0).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum1Pst(0).ptY / iScale

        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

        strOutPut = BtmSum2.ToString

        stHorLnStX = stTable.BtmSum1Pst(1).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum1Pst(1).ptY / iScale

        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

        strOutPut = BtmSum3.ToString

        stHorLnStX = stTable.BtmSum1Pst(2).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum1Pst(2).ptY / iScale

        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

        strOutPut = "面積／周長"

        stHorLnStX = stTable.BtmSum2Pst(0).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum2Pst(0).ptY / iScale

        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

        strOutPut = BtmSum3.ToString & " / " & BtmSum2.ToString & " ＝ "

        stHorLnStX = stTable.BtmSum2Pst(1).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum2Pst(1).ptY / iScale

        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

        ' Recomputes the same average as TextOut and stores it in the shared dAverage.
        dAverage = BtmSum3 / BtmSum2
        strOutPut = Format(dAverage, "0.000000")

        stHorLnStX = stTable.BtmSum2Pst(2).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum2Pst(2).ptY / iScale

        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

        If Strings.Right(strOutPut, 3) = "000" Then
            CntVal2z = 1
        Else
            CntVal2z = 0
        End If

        sAvrInt = Math.Floor(Double.Parse(strOutPut)).ToString

        If Val(strOutPut) < 0 Then
            If sAvrInt.Length = 0 Then
                stCalNumCntVal = 0
            ElseIf sAvrInt.Length = 5 Then
                stCalNumCntVal = 6
            ElseIf sAvrInt.Length = 6 Then
                stCalNumCntVal = 7
            ElseIf sAvrInt.Length = 7 Then
                stCalNumCntVal = 8
            Else
                stCalNumCntVal = sAvrInt.Length
            End If
        Else
            If sAvrInt.Length = 0 Then
                stCalNumCntVal = 0
            ElseIf sAvrInt.Length = 4 Then
                stCalNumCntVal = 5
            ElseIf sAvrInt.Length = 5 Then
                stCalNumCntVal = 6
            ElseIf sAvrInt.Length = 6 Then
                stCalNumCntVal = 7
            Else
                stCalNumCntVal = sAvrInt.Length
            End If
        End If

        ' The strike strokes and the corrected digits below are placed 0.2 × sTextH lower than the
        ' sum cell's text point.
        stHorLnStY = stHorLnStY - (sTextH * 0.2)

        ' The same correction as in TextOut for a '9' in sAverage: strike the second decimal and
        ' write the second-last digit of sAverageMns beneath it.
        If (Val(strOutPut) < 0) And CntVal2z = 0 And Strings.Left(Strings.Right(sAverage, 4), 1) = "9" Then

            stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            stVerLnStY = stHorLnStY + siTxtTypeH / iScale

            stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 2 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
            stVerLnEnY = stHorLnStY

            stPnt(0) = stVerLnStX + returnPnt(0)
            stPnt(1) = stVerLnStY + returnPnt(1)
            stPnt(2) = 0
            enPnt(0) = stVerLnEnX + returnPnt(0)
            enPnt(1) = stVerLnEnY + returnPnt(1)
            enPnt(2) = 0

            AcadApp.ActiveDocument.ModelSpace.AddLine(stPnt, enPnt)

            sAverageMns = Format(Math.Abs(Math.Floor(dAverage * 1000 + 0.0000001) / 1000), "0.000")

            stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 2) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            stVerLnStY = stHorLnStY - siTxtTypeH / iScale * 1.25

            strAddText = Strings.Left(Strings.Right(sAverageMns, 2), 1)
            txtPnt(0) = stVerLnStX + returnPnt(0)
            txtPnt(1) = stVerLnStY + returnPnt(1)
            AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

        End If

        ' The same third-decimal correction for a negative mean as in TextOut, drawn as an AutoCAD
        ' line and text.
        If (Val(strOutPut) < 0) And CntVal2z = 0 Then
            stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            stVerLnStY = stHorLnStY + siTxtTypeH / iScale

            stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
            stVerLnEnY = stHorLnStY

            stPnt(0) = stVerLnStX + returnPnt(0)
            stPnt(1) = stVerLnStY + returnPnt(1)
            stPnt(2) = 0
            enPnt(0) = stVerLnEnX + returnPnt(0)
            enPnt(1) = stVerLnEnY + returnPnt(1)
            enPnt(2) = 0

            AcadApp.ActiveDocument.ModelSpace.AddLine(stPnt, enPnt)

            sAverageMns = Format(Math.Abs(Math.Floor(dAverage * 1000 + 0.0000001) / 1000), "0.000")

            stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift - 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
            stVerLnStY = stHorLnStY - siTxtTypeH / iScale * 1.25

            strAddText = Strings.Right(sAverageMns, 1)
            txtPnt(0) = stVerLnStX + returnPnt(0)
            txtPnt(1) = stVerLnStY + returnPnt(1)
            AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

        End If

        ' The three strokes over the fourth to sixth decimals, at the same character positions as
        ' in TextOut.
        stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift) * (siTxtTypeW + siTxtTypeD) / iScale / 2
        stVerLnStY = stHorLnStY + siTxtTypeH / iScale

        stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
        stVerLnEnY = stHorLnStY

        stPnt(0) = stVerLnStX + returnPnt(0)
        stPnt(1) = stVerLnStY + returnPnt(1)
        stPnt(2) = 0
        enPnt(0) = stVerLnEnX + returnPnt(0)
        enPnt(1) = stVerLnEnY + returnPnt(1)
        enPnt(2) = 0

        AcadApp.ActiveDocument.ModelSpace.AddLine(stPnt, enPnt)

        stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
        stVerLnStY = stHorLnStY + siTxtTypeH / iScale

        stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
        stVerLnEnY = stHorLnStY

        stPnt(0) = stVerLnStX + returnPnt(0)
        stPnt(1) = stVerLnStY + returnPnt(1)
        stPnt(2) = 0
        enPnt(0) = stVerLnEnX + returnPnt(0)
        enPnt(1) = stVerLnEnY + returnPnt(1)
        enPnt(2) = 0

        AcadApp.ActiveDocument.ModelSpace.AddLine(stPnt, enPnt)

        stVerLnStX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2
        stVerLnStY = stHorLnStY + siTxtTypeH / iScale

        stVerLnEnX = stHorLnStX + ((stCalNumCntVal + 3 + 1) + NumShift + 1 + 1 + 1) * (siTxtTypeW + siTxtTypeD) / iScale / 2 - siTxtTypeD / iScale / 2
        stVerLnEnY = stHorLnStY

        stPnt(0) = stVerLnStX + returnPnt(0)
        stPnt(1) = stVerLnStY + returnPnt(1)
        stPnt(2) = 0
        enPnt(0) = stVerLnEnX + returnPnt(0)
        enPnt(1) = stVerLnEnY + returnPnt(1)
        enPnt(2) = 0

        AcadApp.ActiveDocument.ModelSpace.AddLine(stPnt, enPnt)

        strOutPut = "平均地盤面"

        stHorLnStX = stTable.BtmSum3Pst(0).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum3Pst(0).ptY / iScale

        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

        If dAverage < 0 Then
            strOutPut = "- "
        Else
            strOutPut = "+ "
        End If

        ' Sets the shared sAvrGL exactly as TextOut does and places it in the level result cell.
        sAvrGL = "設計GL " & strOutPut & Format(Math.Abs(Math.Floor(dAverage * 1000 + 0.0000001) / 1000), "0.000") & " m"

        strOutPut = sAvrGL

        stHorLnStX = stTable.BtmSum3Pst(1).ptX / iScale + BtmTtl
        stHorLnStY = stTable.BtmSum3Pst(1).ptY / iScale

        strAddText = strOutPut
        txtPnt(0) = stHorLnStX + returnPnt(0)
        txtPnt(1) = stHorLnStY + returnPnt(1)
        AcadApp.ActiveDocument.ModelSpace.AddText(strAddText, txtPnt, sTextH)

    End Sub

End Class
