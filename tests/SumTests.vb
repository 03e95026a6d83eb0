Imports WindowsAppJwwJibanmenSum

''' <summary>
''' 002: the summary table over several buildings' results.
''' </summary>
Public Class SumTests

    ''' <summary>
    ''' Show runs the whole summary job. Any modal form that opens has no queued answer, so it lands
    ''' in Unexpected, which must stay empty.
    ''' </summary>
    Private Shared Sub RunSum(form As Form1)
        Using d As New DialogDriver
            form.Show()
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub JwcadModeWritesSummaryTableUnderTheFilesLayer()
        FreshModule(GetType(Hairetsu))
        ' lg0, ly0 and lc1 are replaced with other values, so the test can show that the table
        ' follows the file's own settings. The four lines after the hcd line must carry the
        ' replaced values, followed by lt1.
        LayJwcTemp(SampleLines("jwc_temp_002.txt").Select(Function(l) If(l = "lg0", "lg3", If(l = "ly0", "ly5", If(l = "lc1", "lc2", l)))).ToArray())
        Dim form As New Form1
        RunSum(form)

        Dim out As String() = JwcTemp()
        Assert.True(form.IsDisposed)
        Assert.Equal(New String() {"lg3", "ly5", "lc2", "lt1"}, out.SkipWhile(Function(l) Not l.StartsWith("hcd")).Skip(1).Take(4).ToArray())
        Assert.Contains("ch 600 -760 1 0 ""1", out)
        Assert.Contains("ch 2150 -1560 1 0 ""100", out)
        Assert.Contains("ch 5000 -1560 1 0 ""130", out)
        ' The two totals 130 and 100 give 130 / 100 = 1.3, written as 1.300000 and as +1.300 m.
        Assert.Contains(out, Function(l) l.EndsWith("""1.300000"))
        Assert.Contains(out, Function(l) l.EndsWith("""設計GL + 1.300 m"))
        Assert.Equal("#", out.Last())
    End Sub

    ''' <summary>
    ''' Building 1's label has no area beside it and is left out; the row of building 2, which
    ''' has no number, takes nothing of it.
    ''' </summary>
    <Fact>
    Public Sub JwcadModeLeavesOutALabelWithoutItsTwoValues()
        FreshModule(GetType(Hairetsu))
        ' Building 1 loses its area and building 2 loses its number. Neither is listed, and no row
        ' is written at x 600, y -760.
        LayJwcTemp(SampleLines("jwc_temp_002.txt").Where(Function(l) l <> "ch 3000 0 1 0 ""150.000000" AndAlso l <> "ch 20000 5000 1 0 ""2").ToArray())
        RunSum(New Form1)

        Dim out As String() = JwcTemp()
        Assert.Contains("ch 2150 -760 1 0 ""40.000", out)
        Assert.DoesNotContain(out, Function(l) l.StartsWith("ch 600 -760 "))
        Assert.Contains(out, Function(l) l.EndsWith("""設計GL - 0.500 m"))
    End Sub

    <Fact>
    Public Sub JwcadModeWithNoTextSaysSo()
        FreshModule(GetType(Hairetsu))
        ' Removing every ch line leaves no text, so the first message recorded must be the one
        ' saying there is no valid text data.
        LayJwcTemp(SampleLines("jwc_temp_002.txt").Where(Function(l) Not l.StartsWith("ch")).ToArray())
        Using d As New DialogDriver
            Dim form As New Form1
            form.Show()
            Assert.Equal("有効な文字データがありません。", d.Messages.First())
        End Using
    End Sub

    <Fact>
    Public Sub AutocadModeDrawsTheTableAtThePickedPoint()
        FreshModule(GetType(Hairetsu))
        Dim texts As String() = SampleLines("jwc_temp_002.txt").Where(Function(l) l.StartsWith("ch")).ToArray()
        ' TextNum is the last index of texts, and DnTxtH(250) sets the text height that shows as
        ' 250 in each TEXT line. Each text is then handed in with its index after TextBoundary.
        Dim form As New Form1 With {.ACADflg = True, .TextNum = texts.Length - 1}
        form.DnTxtH(250)
        form.TextBoundary()
        For i = 0 To texts.Length - 1
            form.DnText(texts(i), i)
        Next
        Dim drawn As String = Captured(Sub() RunSum(form))
        Dim lines As String() = drawn.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Contains(lines, Function(l) l.StartsWith("TEXT") AndAlso l.EndsWith(" 250 平均地盤面"))
        Assert.Contains(lines, Function(l) l.StartsWith("TEXT") AndAlso l.EndsWith(" 250 130 / 100 ＝ "))
        Assert.Contains(lines, Function(l) l.StartsWith("TEXT") AndAlso l.EndsWith(" 250 設計GL + 1.300 m"))
        ' The drawing must contain exactly 2 CIRCLE commands and exactly 15 LINE commands.
        Assert.Equal(2, lines.Count(Function(l) l.StartsWith("CIRCLE")))
        Assert.Equal(15, lines.Count(Function(l) l.StartsWith("LINE")))
    End Sub

End Class
