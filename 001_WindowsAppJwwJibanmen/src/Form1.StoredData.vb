' Form1's handlers here load stored heights into the list box, close the form after clearing
' shared state, and read and write three files whose first lines carry single characters at fixed
' positions. Button5_Click reads alternating height lines from sFilePathD2 into Hght1 and Hght2,
' builds NumList from them and shows it in ListBox1. IntputDate reads the first line of the files
' at sFilePathL, sFilePathF and sFilePathI and returns three strings. OutputDate and
' InitializeDate overwrite those same three files, so what IntputDate extracts comes from
' whichever writer ran last. Purge shrinks every shared array to one element and is run by
' Button4_Click before the form closes.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each pair of lines in the file is one point: the even line goes to Hght1 and the odd line to
    ''' Hght2, so six lines give three points.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Dim i, j As Integer

        ListBox1.Items.Clear()
        'ListBox
        sArrayD2 = System.IO.File.ReadAllLines(sFilePathD2, System.Text.Encoding.Default)
        ' ReadAllLines returns an empty array for an empty file, so UBound gives -1 and the error
        ' path below is taken.
        j = UBound(sArrayD2)
        '前回得られた高さの数をセット

        If j = -1 Then
            MessageBox.Show("有効なデータはありません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Turns the last line index into the last point index: with six lines UBound is 5, so (5 +
        ' 1) / 2 - 1 = 2.
        j = (j + 1) / 2 - 1 'ポイント数-1をセット

        ' Keeps the point count within stLine, so the loop below never fills more points than
        ' there are line ends.
        If j > UBound(stLine) Then j = UBound(stLine)
        'もし前回の高さの数が足場の端点数より大きい場合はその上限を足場の端点数とする

        Dim Num As String
        '前回得られた高さをセット
        For i = 0 To j * 2 + 1
            ' i = 0 is already even; for i = 4 the value goes to Hght1(2), and for i = 5 it goes
            ' to Hght2((5 + 1) / 2 - 1) = Hght2(2).
            If i = 0 Or (i Mod 2 = 0) Then
                Hght1(i / 2) = sArrayD2(i)
            Else
                Hght2((i + 1) / 2 - 1) = sArrayD2(i)
            End If
        Next

        OldList.Clear()
        For i = 0 To j
            ' A point with two different heights is listed as "03 : ① h1  ② h2", while equal
            ' heights show only the first value; both branches add the index to OldList.
            If Hght1(i) <> Hght2(i) Then
                Num = Format(i + 1, "00")

                NumList(i) = Num & " : ① " & Format(Hght1(i), "0.000") & "  ② " & Format(Hght2(i), "0.000")
                OldList.Add(i)
            Else
                Num = Format(i + 1, "00")

                NumList(i) = Num & " : ① " & Format(Hght1(i), "0.000")
                OldList.Add(i)
            End If
        Next
        ' Lists every entry of NumList, not only the first j + 1 written above.
        For Each s As String In NumList
            ListBox1.Items.Add(s)
        Next
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Purge runs before Close so the shared arrays and the dialog flag do not keep this
        ' session's data.
        Purge()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns three strings: "0" each when the first line of sFilePathL is empty, "1" each when
    ''' all three character checks match, otherwise a year, month and day rebuilt from single
    ''' characters of that line; the entries stay Nothing if only the sFilePathL check matched.
    ''' </summary>
    Private Function IntputDate() As String()
        Dim sLine(2) As String
        Dim Num0, Num1, Num2 As Integer

        Num0 = 0
        Num1 = 0
        Num2 = 0

        sArrayL = System.IO.File.ReadAllLines(sFilePathL, System.Text.Encoding.Default)   'J
        ' Keeps only the first line; an empty file leaves one Nothing element, which compares
        ' equal to "" in Visual Basic, so the empty branch is taken.
        ReDim Preserve sArrayL(0 To 0)
        If sArrayL(0) = "" Then
            sLine(0) = 0
            sLine(1) = 0
            sLine(2) = 0
            GoTo Label2
        End If
        ' Left(s, 3) followed by Right(…, 1) picks the third character; a match sets Num0 and
        ' skips the date reading, leaving sLine unfilled.
        If Strings.Right(Strings.Left(sArrayL(0), 3), 1) = 1 Then
            Num0 = 1
            GoTo Label2
        End If
        Dim uYear As String = Strings.Right(Strings.Left(sArrayL(0), 3), 1)
        Dim kYear As String = Strings.Right(Strings.Left(sArrayL(0), 18), 1)
        Dim uMonth As String = Strings.Right(Strings.Left(sArrayL(0), 42), 1)
        Dim uDate As String = Strings.Right(Strings.Left(sArrayL(0), 53), 1)
        Dim kMonth As String = Strings.Right(Strings.Left(sArrayL(0), 9), 1)
        Dim kDate As String = Strings.Right(Strings.Left(sArrayL(0), 25), 1)
        Dim uHour As String = Strings.Right(Strings.Left(sArrayL(0), 38), 1)
        Dim kHour As String = Strings.Right(Strings.Left(sArrayL(0), 63), 1)

        Dim Year As String
        Dim Month As String
        Dim Dates As String
        ' Each part falls back to a constant when its leading character is out of range: year
        ' "2002", month "02", day "02"; for example, characters "2", "0", "2" and "4" give the
        ' year "2024".
        If uYear = "2" And (kYear = "1" Or kYear = "0") Then
            Year = uYear & kYear & uMonth & uDate
        Else
            Year = "2002"
        End If
        If kMonth = "0" Or kMonth = "1" Then
            Month = kMonth & kDate
        Else
            Month = "02"
        End If

        If uHour = "0" Or uHour = "1" Or uHour = "2" Or uHour = "3" Then
            Dates = uHour & kHour
        Else
            Dates = "02"
        End If

        sLine(0) = Year
        sLine(1) = Month
        sLine(2) = Dates
Label2:
        '===========================================================
        sArrayF = System.IO.File.ReadAllLines(sFilePathF, System.Text.Encoding.Default)   'J
        ReDim Preserve sArrayF(0 To 0)

        If sArrayF(0) = "" Then
            Num1 = 0
            GoTo Label3
        End If
        ' Applies the same single-character test to the fifth character of sFilePathF; the GoTo
        ' and the fall-through both reach Label3.
        If Strings.Right(Strings.Left(sArrayF(0), 5), 1) = 5 Then
            Num1 = 1
            GoTo Label3
        End If

Label3:
        '===========================================================
        sArrayI = System.IO.File.ReadAllLines(sFilePathI, System.Text.Encoding.Default)   'J
        ReDim Preserve sArrayI(0 To 0)

        If sArrayI(0) = "" Then
            Num2 = 0
            GoTo Label4
        End If
        ' Tests the seventh character of sFilePathI to set Num2.
        If Strings.Right(Strings.Left(sArrayI(0), 7), 1) = 7 Then
            Num2 = 1
            GoTo Label4
        End If
Label4:
        ' The "1" result needs all three checks to match; any other combination keeps sLine as set
        ' above.
        If Num0 = 1 And Num1 = 1 And Num2 = 1 Then
            sLine(0) = 1
            sLine(1) = 1
            sLine(2) = 1
        End If
        Return sLine
    End Function
    ''' <summary>
    ''' Writes characters of today's date into sFilePathL and random digits into sFilePathF and
    ''' sFilePathI, each file as a single line.
    ''' </summary>
    Private Sub OutputDate()

        Dim Year, Month, Dates As String
        Dim TargetDate As DateTime
        TargetDate = DateTime.Today

        ' Strings.Left converts the DateTime to text using the current culture, so which date part
        ' sits at each position depends on that format; the variable names need not match what is
        ' taken.
        Year = Strings.Left(TargetDate, 1)
        Month = Strings.Right(Strings.Left(TargetDate, 2), 1)
        Dates = Strings.Right(Strings.Left(TargetDate, 3), 1)
        Dim hh = Strings.Right(Strings.Left(TargetDate, 4), 1)
        Dim mm = Strings.Right(Strings.Left(TargetDate, 6), 1)
        Dim ss = Strings.Right(Strings.Left(TargetDate, 7), 1)

        Dim Hours = Strings.Right(Strings.Left(TargetDate, 9), 1)
        Dim Minutes = Strings.Right(Strings.Left(TargetDate, 10), 1)

        ' The picked characters are interleaved with fixed digit runs, and the file is then
        ' overwritten with this one line.
        sArrayL = New String(0) {}
        sArrayL(0) = "32" & Year & "46580" & mm & "02153457" & Month & "600417" & ss & "763565863173" & Hours & "214" & Dates & "8058414566" & hh & "714358629" & Minutes & "58943858021751434198703341465073821468058560351432"

        System.IO.File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)

        ' Next(0, 10) returns 0 to 9, so each Num is one digit.
        Dim dice As New System.Random()
        Dim Num1 As String = dice.Next(0, 10)
        Dim Num2 As String = dice.Next(0, 10)
        Dim Num3 As String = dice.Next(0, 10)
        Dim Num4 As String = dice.Next(0, 10)
        Dim Num5 As String = dice.Next(0, 10)
        Dim Num6 As String = dice.Next(0, 10)
        Dim Num7 As String = dice.Next(0, 10)
        Dim Num8 As String = dice.Next(0, 10)

        '===========================================================
        sArrayF = New String(0) {}
        sArrayF(0) = "5358" & Num1 & "35410582055802" & Num2 & "2721300485704739" & Num3 & "2096384295623408610" & Num4 & "39005725603" & Num5 & "396" & Num6 & "931723918480502348" & Num7 & "0257123985" & Num8 & "418951924656623479"

        System.IO.File.WriteAllLines(sFilePathF, sArrayF, System.Text.Encoding.Default)
        '===========================================================
        sArrayI = New String(0) {}
        ' Reuses seven of the eight digits written to sFilePathF in another order, with Num8 twice
        ' and Num6 left out.
        sArrayI(0) = "755206" & Num4 & "91057234552" & Num8 & "02058634576123757203985" & Num3 & "107520399" & Num2 & "020150670245" & Num7 & "1289927123048505" & Num1 & "0410567" & Num5 & "92507621274567236" & Num8 & "094157902342"

        System.IO.File.WriteAllLines(sFilePathI, sArrayI, System.Text.Encoding.Default)

    End Sub
    ''' <summary>
    ''' Writes the same three files as OutputDate, but with constant characters in place of the date
    ''' parts and Num3 fixed at "1".
    ''' </summary>
    Private Sub InitializeDate()
        '----------------------------------------------------------------------------------------
        'セキュリティー時計
        Dim dice As New System.Random()
        Dim yRnd As String = 1
        Dim MRnd As String = 0
        Dim dRnd As String = 2
        Dim hRnd As String = 1
        Dim minRnd As String = 0
        Dim sRnd As String = 5
        Dim hhRnd As String = 0
        Dim CRnd As String = 1
        Dim ddRnd As String = 1
        Dim Num1 As String = dice.Next(0, 10)
        Dim Num2 As String = dice.Next(0, 10)
        Dim Num3 As String = 1
        Dim Num4 As String = dice.Next(0, 10)
        Dim Num5 As String = dice.Next(0, 10)
        Dim Num6 As String = dice.Next(0, 10)
        Dim Num7 As String = dice.Next(0, 10)
        '----------------------------------------------------------------------------------------
        sArrayL = New String(0) {}
        sArrayL(0) = "32" & yRnd & "46580" & minRnd & "02153457" & MRnd & "600417" & sRnd & "763565863173" & hhRnd & "214" & dRnd & "8058414566" & hRnd & "714358629" & CRnd & "58943858021751434198703341465073821468058560351432"

        System.IO.File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)
        '===========================================================
        sArrayF = New String(0) {}
        sArrayF(0) = "5358" & ddRnd & "35410582055802" & Num1 & "2721300485704739" & Num2 & "2096384295623408610" & Num3 & "39005725603" & Num4 & "396" & Num5 & "931723918480502348" & Num6 & "0257123985" & Num7 & "418951924656623479"

        System.IO.File.WriteAllLines(sFilePathF, sArrayF, System.Text.Encoding.Default)
        sArrayI = New String(0) {}
        ' As in OutputDate, reuses most of the characters placed in sFilePathF, with Num7 twice
        ' and Num5 left out.
        sArrayI(0) = "755206" & Num3 & "91057234552" & Num7 & "02058634576123757203985" & Num2 & "107520399" & Num1 & "020150670245" & Num6 & "1289927123048505" & ddRnd & "0410567" & Num4 & "92507621274567236" & Num7 & "094157902342"
        System.IO.File.WriteAllLines(sFilePathI, sArrayI, System.Text.Encoding.Default)

    End Sub
    ''' <summary>
    ''' ReDim without Preserve discards the contents, so each shared array is left with one default
    ''' element rather than being empty.
    ''' </summary>
    Private Sub Purge()
        ReDim sArrayD(0 To 0)
        ReDim sArrayD2(0 To 0)
        ReDim sArrayL(0 To 0)
        ReDim sArrayF(0 To 0)
        ReDim sArrayI(0 To 0)
        ReDim stTrape(0 To 0)
        ReDim stLine(0 To 0)
        ReDim stPolyline(0 To 0)
        ReDim Hght1(0 To 0)
        ReDim Hght2(0 To 0)
        ReDim stMidashi(0 To 0)
        ReDim stTouei(0 To 0)
        ReDim sEachRng(0 To 0)
        ReDim sEachLngth(0 To 0)
        ReDim sEachCal1(0 To 0)
        ReDim sEachCal2(0 To 0)
        ReDim sEachSum(0 To 0)
        ReDim TblFlag(0 To 0)
        frmDialog8.Cancelflg = 0
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

    End Sub
End Class
