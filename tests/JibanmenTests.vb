Imports System.Reflection
Imports WindowsAppJwwJibanmen

''' <summary>
''' 001: the ground level of a lot, each job through Form1 as the program starts it.
''' </summary>
Public Class JibanmenTests

    ''' <summary>
    ''' A form's default instance, My.Forms.FormN, as the program's own code reaches it.
    ''' </summary>
    Private Shared Function DefaultInstance(name As String) As Object
        ' Form1's default instance lives in the program's My.MyProject type, whose Forms property
        ' is not public, so it is reached by reflection: the type is found by its full name, then
        ' the static nonpublic Forms property. The returned object has one property per form, read
        ' here by the form's name, so the instance is the same one the program's own code gets as
        ' My.Forms.FormN.
        Dim myProject As Type = GetType(Form1).Assembly.GetType("WindowsAppJwwJibanmen.My.MyProject")
        Dim forms As Object = myProject.GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        Return forms.GetType().GetProperty(name).GetValue(forms)
    End Function

    ''' <summary>
    ''' The program's main form, its default instance.
    ''' </summary>
    Private Shared Function MainForm() As Form1
        ' The Object from DefaultInstance is converted to Form1 on return. Settings made on it are
        ' therefore seen by the program's code that reaches Form1 through its default instance.
        Return DefaultInstance("Form1")
    End Function

    ''' <summary>
    ''' A new start in the working folder: the sample outline (or the given lines), the shipped
    ''' empty data files, and the module as a new process has it.
    ''' </summary>
    Private Shared Sub NewStart(Optional jwc As String() = Nothing)
        ' The module's static fields are reset first, so nothing an earlier test left in them
        ' carries over. Only then are the outline and the data files laid in Folder.
        FreshModule(GetType(Hairetsu))
        ' When jwc is Nothing, the stubs sample jwc_temp_001.txt is laid; otherwise the given
        ' lines are laid as they stand.
        LayJwcTemp(If(jwc, SampleLines("jwc_temp_001.txt")))
        ' Each file is written empty rather than deleted, so heights saved to DATA2.ini by an
        ' earlier test are gone while the file still exists.
        For Each name In {"LicenseKey.ini", "Frequency.ini", "Initialize.ini", "DATA2.ini"}
            File.WriteAllText(Path.Combine(Folder, name), "")
        Next
    End Sub

    ''' <summary>
    ''' Starts behind the licence gate: the outline is read as Form1_Load reads it once the
    ''' licence passes, and the form is shown.
    ''' </summary>
    Private Shared Function StartBehindGate(Optional jwc As String() = Nothing) As Form1
        NewStart(jwc)
        Dim form As Form1 = MainForm()
        ' The outline is read before Show. ACADflg is True only while Show runs and is cleared
        ' once the form is up, so every later click in the tests runs with it False.
        form.MyTextWork.TextIn()
        form.ACADflg = True
        form.Show()
        form.ACADflg = False
        Return form
    End Function

    ''' <summary>
    ''' Form4's OpenFileDialog1 is a nonpublic instance property, so it is read by reflection.
    ''' AnswerFile must get this very dialog object, because it writes into that dialog's own
    ''' fields.
    ''' </summary>
    Private Shared Function DefaultForm4OpenFileDialog() As OpenFileDialog
        Dim form4 As Object = DefaultInstance("Form4")
        Return form4.GetType().GetProperty("OpenFileDialog1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form4)
    End Function

    ''' <summary>
    ''' Heights entered and 完了 answered with the Excel box of the settings form (Form3, or Form8
    ''' for AutoCAD) ticked and the given Form4 choice.
    ''' </summary>
    Private Shared Sub CompleteWithExport(d As DialogDriver, form As Form1, settingsForm As String, exportChoice As String, ParamArray heights() As String)
        ' All answers are queued before Button2 is clicked, because the click opens each form
        ' modally and does not return until the whole chain is done; the driver's timer answers
        ' them in the order they appear. Form10 and Form11 get Button1, the settings form gets
        ' CheckBox1 ticked and then Button1, and Form4 gets the given radio button and Button1.
        EnterHeights(form, heights)
        d.Answer("Form10", Sub(f) DialogDriver.Click(f, "Button1"))
        d.Answer("Form11", Sub(f) DialogDriver.Click(f, "Button1"))
        d.Answer(settingsForm, Sub(f)
                                   DialogDriver.Check(f, "CheckBox1")
                                   DialogDriver.Click(f, "Button1")
                               End Sub)
        d.Answer("Form4", Sub(f)
                              DialogDriver.Check(f, exportChoice)
                              DialogDriver.Click(f, "Button1")
                          End Sub)
        DialogDriver.Click(form, "Button2")
        ' This is checked only after the click returns, since every dialog of the job has opened
        ' and closed inside that click.
        Assert.Empty(d.Unexpected)
    End Sub

    ''' <summary>
    ''' Heights entered and 完了 answered to split where Form11 says (at the given level for
    ''' RadioButton3), with the settings form confirmed.
    ''' </summary>
    Private Shared Sub CompleteSplit(d As DialogDriver, form As Form1, choice As String, level As String, ParamArray heights() As String)
        ' The answers are queued in the same order as in CompleteWithExport, but Form11 is given
        ' the choice and has the level typed into TextBox1 whatever the choice is, and Form3 is
        ' confirmed with its check box left as it is. Unexpected is not checked here, so each
        ' caller decides.
        EnterHeights(form, heights)
        d.Answer("Form10", Sub(f) DialogDriver.Click(f, "Button1"))
        d.Answer("Form11", Sub(f)
                               DialogDriver.Check(f, choice)
                               DialogDriver.SetText(f, "TextBox1", level)
                               DialogDriver.Click(f, "Button1")
                           End Sub)
        d.Answer("Form3", Sub(f) DialogDriver.Click(f, "Button1"))
        DialogDriver.Click(form, "Button2")
    End Sub

    Private Shared Function List(form As Form1) As ListBox
        ' Find searches nested controls as well, because its second argument is True, and the
        ' first match is taken; the Control it finds is converted to ListBox on return.
        Return form.Controls.Find("ListBox1", True)(0)
    End Function

    ''' <summary>
    ''' Enters heights point by point as a user would: select, type, 入力.
    ''' </summary>
    Private Shared Sub EnterHeights(form As Form1, ParamArray heights() As String)
        ' Entry i goes to point i+1, and each entry is either "h1" or "h1/h2". For example,
        ' "1.5/2" types 1.5 into TextBox1 and 2 into TextBox2, while "1000" clears TextBox2. Each
        ' call starts again at index 0, so separate calls all enter point 01.
        For i = 0 To heights.Length - 1
            List(form).SelectedIndex = i
            Dim h() As String = heights(i).Split("/"c)
            DialogDriver.SetText(form, "TextBox1", h(0))
            DialogDriver.SetText(form, "TextBox2", If(h.Length > 1, h(1), ""))
            DialogDriver.Click(form, "Button1")
        Next
    End Sub

    <Fact>
    Public Sub StartWithNoLicenceShowsTrialOverAndRefusesAWrongKey()
        ' The licence files are empty after NewStart, so Show goes through the gate. Form6 gets
        ' Button2, and the two Form7 answers are used in queue order: the first types a wrong key,
        ' and the second runs when Form7 is shown again.
        NewStart()
        Dim shownAgain As String = Nothing
        Using d As New DialogDriver
            d.Answer("Form6", Sub(f) DialogDriver.Click(f, "Button2"))
            d.Answer("Form7", Sub(f)
                                  DialogDriver.SetText(f, "TextBox1", "not the key")
                                  DialogDriver.Click(f, "Button1")
                              End Sub)
            d.Answer("Form7", Sub(f)
                                  ' Label4 is read inside the answer, while the form is still
                                  ' open. The assertion itself waits until after the Using block.
                                  shownAgain = f.Controls.Find("Label4", True)(0).Text
                                  DialogDriver.Click(f, "Button2")
                              End Sub)
            Dim form As Form1 = MainForm()
            form.Show()
            Assert.Empty(d.Unexpected)
            Assert.True(form.IsDisposed)
        End Using
        Assert.Equal("ライセンスキーが異なります。", shownAgain)
    End Sub

    <Fact>
    Public Sub LoadListsThePointsAndDrawsTheOutline()
        Dim form As Form1 = StartBehindGate()
        Assert.Equal({" No.01", " No.02", " No.03", " No.04"}, List(form).Items.Cast(Of String).ToArray())
        ' A non-null Image shows that the outline was drawn into the picture box during Show.
        Assert.NotNull(CType(form.Controls.Find("PictureBox1", True)(0), PictureBox).Image)
        form.Close()
    End Sub

    <Fact>
    Public Sub AnOutlineOfFewerThanThreePointsEndsTheProgram()
        ' Dropping the hp3 and hp4 lines leaves two points. TextIn then raises the message box,
        ' which the driver records and closes.
        NewStart(SampleLines("jwc_temp_001.txt").Where(Function(l) Not l.StartsWith("hp3") AndAlso Not l.StartsWith("hp4")).ToArray())
        Using d As New DialogDriver
            MainForm().MyTextWork.TextIn()
            Assert.Equal({"ポイントは３点以上入力して下さい。" & vbCrLf & "作業を終了します。"}, d.Messages)
        End Using
        ' Pending window messages are processed after the driver is disposed, before the next test
        ' starts.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub HeightsAreEnteredWithTheCodesOwnMessages()
        Dim form As Form1 = StartBehindGate()
        Using d As New DialogDriver
            ' All three calls select point 01. The empty entry and 1000 each give one message, in
            ' that order, and "1.5/2" is accepted, after which the selection has moved on to index
            ' 1.
            EnterHeights(form, "")
            EnterHeights(form, "1000")
            EnterHeights(form, "1.5/2")
            Assert.Equal({"高さ①を入力して下さい。", "1000以上は入力できません。" & vbCrLf & "（ｍ単位で入力して下さい。）"}, d.Messages)
        End Using
        Assert.Equal("01 : ① 1.500  ② 2.000", List(form).Items(0))
        Assert.Equal(1, List(form).SelectedIndex)
        form.Close()
    End Sub

    <Fact>
    Public Sub CompleteOneRegionWritesTheDrawingIntoJwcTemp()
        Dim form As Form1 = StartBehindGate()
        Using d As New DialogDriver
            EnterHeights(form, "1")
            ' With only point 01 entered, Button2 gives just the message naming the missing
            ' points, and no form is opened.
            DialogDriver.Click(form, "Button2")
            Assert.Equal({"No.02,03,04が未入力です。"}, d.Messages)
            EnterHeights(form, "1", "2", "2", "1")
            ' For heights 1, 2, 2, 1 only Form3 is answered. If Form10 or Form11 appeared, it
            ' would be closed and land in Unexpected, which is asserted empty.
            d.Answer("Form3", Sub(f) DialogDriver.Click(f, "Button1"))
            DialogDriver.Click(form, "Button2")
            Assert.Empty(d.Unexpected)
        End Using
        Assert.True(form.IsDisposed)
        ' The drawing can be read once the form has closed. The checked totals agree with each
        ' other: 105 / 70 = 1.5, which is the +1.500 m on the GL line.
        Dim out As String() = JwcTemp()
        Assert.Contains("ch 23450 -760 1 0 ""01-02", out)
        Assert.Contains(out, Function(l) l.EndsWith(""" ( 1.000 + 2.000 ）× 20.000"))
        Assert.Contains(out, Function(l) l.EndsWith("""70.000"))
        Assert.Contains(out, Function(l) l.EndsWith("""105.000000"))
        Assert.Contains(out, Function(l) l.EndsWith("""設計GL + 1.500 m"))
        ' DATA2.ini keeps two lines per point, in point order. A point with no second height has
        ' its first height written twice, so 1, 2, 2, 1 becomes eight lines.
        Assert.Equal({"1", "1", "2", "2", "2", "2", "1", "1"}, File.ReadAllLines(Path.Combine(Folder, "DATA2.ini")))
    End Sub

    ''' <summary>
    ''' Heights more than 3 m apart, split where Form11 says: from the lowest point, from the
    ''' highest, or at a typed level.
    ''' </summary>
    <Theory>
    <InlineData("RadioButton1", "0", "5", "5", "0", 2)>
    <InlineData("RadioButton2", "0", "5", "5", "0", 2)>
    <InlineData("RadioButton3", "0", "5", "5", "0", 2)>
    <InlineData("RadioButton1", "0", "7", "7", "0", 3)>
    Public Sub CompleteSplitWritesEachBand(choice As String, h1 As String, h2 As String, h3 As String, h4 As String, bands As Integer)
        ' Every row uses level "2", but only RadioButton3 makes Form11 use the typed level.
        Dim form As Form1 = StartBehindGate()
        Using d As New DialogDriver
            CompleteSplit(d, form, choice, "2", h1, h2, h3, h4)
            Assert.Empty(d.Unexpected)
        End Using
        Dim out As String() = JwcTemp()
        ' A band counts when some line of the output ends with its label after the quote. For
        ' example, 0, 5, 5, 0 gives bands ① and ②, and 0, 7, 7, 0 with RadioButton1 gives all
        ' three.
        Assert.Equal(bands, {"地盤面①", "地盤面②", "地盤面③"}.Count(Function(b) out.Any(Function(l) l.EndsWith(""""c & b))))
    End Sub

    ''' <summary>
    ''' The cut where it falls: on a point that lies on the level to the millimetre, above a
    ''' fractional lowest point (band ① starts with side 01-02 whole, no sliver), inside a side
    ''' that falls through the level to a stepped corner (band ① starts at the level), and at
    ''' both ends of the first cut on band ② (its far end at 7500,15000 gets its ② mark).
    ''' </summary>
    <Theory>
    <InlineData("RadioButton1", "", "1.1", "4.1", "5.1", "1.1", "ch 27775 -760 1 0 "" ( 1.100 + 4.100 ）× 20.000")>
    <InlineData("RadioButton3", "4.1", "1.1", "4.1", "5.1", "1.1", "ch 27775 -760 1 0 "" ( 1.100 + 4.100 ）× 20.000")>
    <InlineData("RadioButton3", "3", "0/5", "2/4", "0", "0", "ch 27775 -760 1 0 "" ( 3.000 + 2.000 ）× 6.667")>
    <InlineData("RadioButton1", "", "0", "2/7", "8", "0", "ch 4500 17875 1 0 ""②")>
    Public Sub CompleteSplitWritesTheCutWhereItFalls(choice As String, level As String, h1 As String, h2 As String, h3 As String, h4 As String, line As String)
        Dim form As Form1 = StartBehindGate()
        Using d As New DialogDriver
            CompleteSplit(d, form, choice, level, h1, h2, h3, h4)
            Assert.Empty(d.Unexpected)
        End Using
        ' The expected output line is matched whole, including its coordinates and its formula
        ' text.
        Assert.Contains(line, JwcTemp())
    End Sub

    ''' <summary>
    ''' Two peaks above the second cut: the second cut can't split the lot, which the code says,
    ''' and it ends there.
    ''' </summary>
    <Theory>
    <InlineData("RadioButton1", "0", "7", "5", "7")>
    <InlineData("RadioButton2", "7", "0", "2", "0")>
    <InlineData("RadioButton3", "0", "7", "5", "7")>
    Public Sub CompleteSplitWhoseSecondCutFailsOnlySaysSo(choice As String, h1 As String, h2 As String, h3 As String, h4 As String)
        Dim form As Form1 = StartBehindGate()
        Using d As New DialogDriver
            ' Every row types level "3", but only the RadioButton3 row uses it. The error message
            ' must be the only message recorded, and the form is disposed without any further
            ' check of the output.
            CompleteSplit(d, form, choice, "3", h1, h2, h3, h4)
            Assert.Equal({"領域を正しく分割できません。" & vbCrLf & "起点の選択を変更して下さい。"}, d.Messages)
        End Using
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub CompleteOverNineMetresOnlySaysSo()
        Dim form As Form1 = StartBehindGate()
        Using d As New DialogDriver
            ' A rise from 0 to 10 is more than 9 m, so after Form10 and Form11 the job only shows
            ' the message. The form stays open, so the test closes it.
            EnterHeights(form, "0", "10", "10", "0")
            d.Answer("Form10", Sub(f) DialogDriver.Click(f, "Button1"))
            d.Answer("Form11", Sub(f) DialogDriver.Click(f, "Button1"))
            DialogDriver.Click(form, "Button2")
            Assert.Equal({"高低差が９ｍを超えるため本ソフトでは算出できません。"}, d.Messages)
        End Using
        Assert.False(form.IsDisposed)
        form.Close()
    End Sub

    <Fact>
    Public Sub ReloadTakesTheLastHeightsFromData2()
        Dim form As Form1 = StartBehindGate()
        Using d As New DialogDriver
            ' DATA2.ini was laid empty by NewStart, so Button5 finds nothing to reload.
            DialogDriver.Click(form, "Button5")
            Assert.Equal({"有効なデータはありません。"}, d.Messages)
        End Using
        ' The eight lines are read as pairs, one pair per point. For example, "2", "2.5" shows as
        ' ① 2.000 ② 2.500, and an equal pair such as "1", "1" shows a single height.
        File.WriteAllLines(Path.Combine(Folder, "DATA2.ini"), {"1", "1", "2", "2.5", "2", "2", "1", "1"})
        DialogDriver.Click(form, "Button5")
        Assert.Equal({"01 : ① 1.000", "02 : ① 2.000  ② 2.500", "03 : ① 2.000", "04 : ① 1.000"}, List(form).Items.Cast(Of String).ToArray())
        form.Close()
    End Sub

    <Fact>
    Public Sub HelpOpensForm2AndCancelCloses()
        Dim form As Form1 = StartBehindGate()
        Dim shown As String = Nothing
        Using d As New DialogDriver
            d.Answer("Form2", Sub(f)
                                  shown = f.Text
                                  DialogDriver.Click(f, "Button1")
                              End Sub)
            ' Button3 opens Form2 modally. Its title is read inside the answer, and Button1 closes
            ' it before the click returns.
            DialogDriver.Click(form, "Button3")
        End Using
        Assert.Equal("入力方法", shown)
        DialogDriver.Click(form, "Button4")
        Assert.True(form.IsDisposed)
    End Sub

    <Theory>
    <InlineData("1", "2", "2", "1", "平均地盤面", "設計GL + 1.500 m", 8)>
    <InlineData("0", "5", "5", "0", "地盤面②", "設計GL + 4.000 m", 17)>
    Public Sub ExportToANewWorkbookSavesTheTable(h1 As String, h2 As String, h3 As String, h4 As String, lastLabel As String, lastGL As String, lastRow As Integer)
        ' The file name includes lastRow, so the two rows write different workbooks in the shared
        ' Folder.
        Dim book As String = Path.Combine(Folder, "new" & lastRow & ".xlsx")
        Dim form As Form1 = StartBehindGate()
        Using d As New DialogDriver
            ' The file answer is queued under DialogForm. The driver keeps a separate queue for
            ' each form name, so this can be queued before the Form answers that come earlier in
            ' the job.
            d.AnswerFile(form.SaveFileDialog1, book)
            CompleteWithExport(d, form, "Form3", "RadioButton1", h1, h2, h3, h4)
            Assert.Contains("書き出しが完了しました。", d.Messages)
        End Using
        Using wb As New ClosedXML.Excel.XLWorkbook(book)
            Dim ws = wb.Worksheet(1)
            Assert.Equal("地盤面算定表", ws.Name)
            Assert.Equal("範囲", ws.Cell(1, 1).GetString())
            Assert.Equal("01-02", ws.Cell(2, 1).GetString())
            Assert.Equal("合計", ws.Cell(6, 1).GetString())
            Assert.Equal("面積／周長", ws.Cell(7, 1).GetString())
            Assert.Equal(lastLabel, ws.Cell(lastRow, 1).GetString())
            Assert.Equal(lastGL, ws.Cell(lastRow, 3).GetString())
            ' The last row holds the final result. For 1, 2, 2, 1 that is the average in row 8,
            ' and for 0, 5, 5, 0 it is band ② in row 17; its GL cell in column 3 is merged.
            Assert.True(ws.Cell(lastRow, 3).IsMerged())
        End Using
    End Sub

    <Fact>
    Public Sub ExportToAnExistingWorkbookWritesAtTheGivenCellAndKeepsTheRest()
        Dim book As String = Path.Combine(Folder, "existing.xlsx")
        ' The workbook is made first with two sheets, so the test can show that the cover sheet's
        ' cell survives the export.
        Using wb As New ClosedXML.Excel.XLWorkbook
            wb.AddWorksheet("表紙").Cell(1, 1).SetValue("keep")
            wb.AddWorksheet("算定")
            wb.SaveAs(book)
        End Using
        Dim form As Form1 = StartBehindGate()
        Using d As New DialogDriver
            ' This answers Form4's open-file dialog, not Form1's save dialog, because RadioButton2
            ' exports to an existing workbook.
            d.AnswerFile(DefaultForm4OpenFileDialog(), book)
            d.Answer("Form5", Sub(f)
                                  DialogDriver.SetText(f, "TextBox1", "算定")
                                  DialogDriver.SetText(f, "TextBox2", "C5")
                                  DialogDriver.Click(f, "Button1")
                              End Sub)
            CompleteWithExport(d, form, "Form3", "RadioButton2", "1", "2", "2", "1")
        End Using
        Using wb As New ClosedXML.Excel.XLWorkbook(book)
            Assert.Equal("keep", wb.Worksheet("表紙").Cell(1, 1).GetString())
            Dim ws = wb.Worksheet("算定")
            ' Form5 gave C5 as the top-left cell, so the table is shifted 4 rows down and 2
            ' columns right from the new-workbook layout. 範囲 moves from A1 to C5, and the GL cell
            ' moves from row 8, column 3 to row 12, column 5.
            Assert.Equal("範囲", ws.Cell(5, 3).GetString())
            Assert.Equal(20.0, ws.Cell(6, 4).GetDouble())
            Assert.Equal("設計GL + 1.500 m", ws.Cell(12, 5).GetString())
        End Using
    End Sub

    ''' <summary>
    ''' Form1 as the AutoCAD add-in hands it the sample outline, with the add-in's data folder.
    ''' </summary>
    Private Shared Function AcadForm() As Form1
        ' This makes a new Form1 rather than using the default instance. DATA8.ini is laid empty
        ' in Things\Keisoku under Folder, and ACAD_DataPath points at Folder.
        NewStart()
        Dim keisoku As String = Path.Combine(Folder, "Things", "Keisoku")
        Directory.CreateDirectory(keisoku)
        File.WriteAllText(Path.Combine(keisoku, "DATA8.ini"), "")
        Dim form As New Form1 With {.ACADflg = True, .ACAD_DataPath = Folder, .LineNum = 3}
        form.DnACADPath()
        form.LineBoundary()
        ' The four sides of a 20000 by 15000 rectangle are handed in with indexes 0 to 3. The last
        ' index matches LineNum = 3.
        form.DnLine(0, 0, 20000, 0, 0)
        form.DnLine(20000, 0, 20000, 15000, 1)
        form.DnLine(20000, 15000, 0, 15000, 2)
        form.DnLine(0, 15000, 0, 0, 3)
        Return form
    End Function

    <Fact>
    Public Sub AutocadModeDrawsIntoAutocad()
        Dim form As Form1 = AcadForm()
        ' In this mode the drawing is written to standard output, so it is captured as text. The
        ' driver lives inside the captured action, so its answers run while output is being
        ' captured.
        Dim drawn As String = Captured(Sub()
                                           Using d As New DialogDriver
                                               form.Show()
                                               EnterHeights(form, "1", "2", "2", "1")
                                               d.Answer("Form8", Sub(f) DialogDriver.Click(f, "Button1"))
                                               DialogDriver.Click(form, "Button2")
                                               Assert.Empty(d.Unexpected)
                                           End Using
                                       End Sub)
        Assert.True(form.IsDisposed)
        Dim lines As String() = drawn.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Contains(lines, Function(l) l.StartsWith("TEXT") AndAlso l.EndsWith(" 500 01"))
        Assert.Contains(lines, Function(l) l.StartsWith("TEXT") AndAlso l.EndsWith(" 500 20,000"))
        Assert.Contains(lines, Function(l) l.StartsWith("TEXT") AndAlso l.EndsWith(" 500 設計GL + 1.500 m"))
        Assert.True(lines.Count(Function(l) l.StartsWith("LINE")) > 20)
        ' After the job, DATA7.ini in Things\Keisoku holds these four lines.
        Assert.Equal({"500", "False", "1", "False"}, File.ReadAllLines(Path.Combine(Folder, "Things", "Keisoku", "DATA7.ini")))
    End Sub

    <Fact>
    Public Sub AutocadModeSplitBuildsTheBandsAndExportsThemOnly()
        Dim book As String = Path.Combine(Folder, "acad.xlsx")
        Dim form As Form1 = AcadForm()
        Dim drawn As String = Captured(Sub()
                                           Using d As New DialogDriver
                                               form.Show()
                                               ' The save dialog answered here belongs to the
                                               ' default instance from MainForm, not to the new
                                               ' form made by AcadForm.
                                               d.AnswerFile(MainForm().SaveFileDialog1, book)
                                               CompleteWithExport(d, form, "Form8", "RadioButton1", "0", "5", "5", "0")
                                           End Using
                                       End Sub)
        Assert.True(form.IsDisposed)
        ' With a split in this mode, no TEXT command appears in the output. The bands reach only
        ' the workbook, in the same rows, 8 and 17, as the Jw_cad export of 0, 5, 5, 0.
        Assert.DoesNotContain("TEXT", drawn)
        Using wb As New ClosedXML.Excel.XLWorkbook(book)
            Assert.Equal("地盤面①", wb.Worksheet(1).Cell(8, 1).GetString())
            Assert.Equal("地盤面②", wb.Worksheet(1).Cell(17, 1).GetString())
        End Using
    End Sub

End Class
