' Exports the ground-level calculation results to Excel through COM interop, either into a new
' workbook that the user names in a save dialog (ExcelNew) or into an existing workbook at sPath,
' at a given sheet and top-left cell (ExcelOpen). Both entry points hand a worksheet and a
' zero-based row and column offset to WriteTables. When bJbnMode is False, WriteTables draws one
' table from stTable, sEachRng, sEachLngth, stTrape and the matching totals. When bJbnMode is
' True, it stacks up to three tables from the fields ending in 1, 2 and 3. All data is read from
' ExcelWork fields filled elsewhere, so those fields must hold results before either entry point
' runs. Each entry point releases every COM object it takes with Marshal.ReleaseComObject and
' quits Excel on its normal path.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Partial Public Class ExcelWork

    ''' <summary>
    ''' Builds a fresh workbook, adds a sheet named 地盤面算定表 and writes the table or tables with their
    ''' top-left at A1. It then asks for a file name through Form1.SaveFileDialog1 and, whether or
    ''' not the book was saved, closes it and quits Excel.
    ''' </summary>
    Public Sub ExcelNew()

        ' Each COM object is held in its own variable, including intermediates such as Workbooks
        ' and Sheets, so that each one can be handed to Marshal.ReleaseComObject later instead of
        ' being left unreferenced inside a chained call.
        Dim xlApp As Excel.Application = Nothing
        Dim xlBooks As Excel.Workbooks = Nothing
        Dim xlBook As Excel.Workbook
        Dim xlSheets As Excel.Sheets = Nothing
        Dim xlSheet As Excel.Worksheet
        Dim xlRange As Excel.Range = Nothing
        ' i and nHgt are passed to WriteTables as the row and column offsets; left at 0, the
        ' header's first cell is Cells(1 + 0, 1 + 0), which is A1.
        Dim i As Integer = 0
        ' nHgt is used only as the column offset here; it is never changed before the call.
        Dim nHgt As Integer = 0

        'Excel起動
        xlApp = New Excel.Application
        ' With DisplayAlerts True, Excel's own prompts and warnings are not suppressed for this
        ' session.
        xlApp.DisplayAlerts = True

        'Workbookの新規作成のためWorkbooksオブジェクト取得
        xlBooks = xlApp.Workbooks
        'Workbook新規作成
        xlBook = xlBooks.Add()

        'Worksheet作成のため、Sheetsオブジェクト取得
        xlSheets = xlBook.Sheets

        'Worksheet作成
        xlSheet = xlSheets.Add
        ' Sheets.Add inserts a new sheet next to the ones the new book starts with; only this
        ' sheet is named and written, and the others stay empty.
        xlSheet.Name = "地盤面算定表"

        'Worksheetオブジェクト取得
        xlRange = xlSheet.Cells

        ' WriteTables receives the sheet itself; xlRange, the sheet's Cells, is taken only so it
        ' can be released below.
        WriteTables(xlSheet, i, nHgt)

        ' The range, the sheet and the Sheets collection are released as soon as writing ends;
        ' xlBook and xlBooks stay because SaveAs, Close and the release order below still need
        ' them.
        Marshal.ReleaseComObject(xlRange)
        Marshal.ReleaseComObject(xlSheet)
        Marshal.ReleaseComObject(xlSheets)

        '保存確認
        On Error GoTo err_exit
        '名前を付けて保存
        If Form1.SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' Reached when the first showing of the dialog returns OK; the book is written under
            ' the chosen file name.
            xlBook.SaveAs(Form1.SaveFileDialog1.FileName)
        ElseIf Form1.SaveFileDialog1.ShowDialog() = DialogResult.No Then
            ' The ElseIf condition shows the dialog a second time. This branch runs only when that
            ' showing returned DialogResult.No; the dialog then appears a third time, and the book
            ' is saved only if that showing returns OK.
            If Form1.SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                xlBook.SaveAs(Form1.SaveFileDialog1.FileName)
            End If
        Else
            ' Reached when the first showing was not OK and the second showing returned something
            ' other than No; nothing is written to disk on this path.
            MessageBox.Show("データは保存されませんでした。", "注意")

        End If
' Normal flow falls through to this label as well, so the cleanup below runs whether or not saving
' raised an error. Only statements after the On Error line are routed here.
err_exit:

        ' Close(False) discards changes that were not saved, so an unsaved book is dropped without
        ' Excel asking, and a book already written by SaveAs is not written again.
        xlBook.Close(False)
        ' Release order is the book, then Workbooks, then Quit, and the Application last, because
        ' Quit is still called through xlApp.
        Marshal.ReleaseComObject(xlBook)
        Marshal.ReleaseComObject(xlBooks)

        ' Quit ends the Excel instance started by New Excel.Application at the top; releasing
        ' xlApp afterwards drops the last reference this method holds.
        xlApp.Quit()

        Marshal.ReleaseComObject(xlApp)

    End Sub

    ''' <summary>
    ''' Opens the workbook at sPath and writes the same table or tables on the sheet SheetName, with
    ''' their top-left cell at TopCellName; the book's other content stays. It then saves and closes
    ''' the workbook and quits Excel.
    ''' </summary>
    Public Sub ExcelOpen()

        ' sPath, SheetName and TopCellName are fields of ExcelWork and must be set before the
        ' call. Workbooks.Open reads the file at sPath, so that file has to exist.
        Dim xlApp As Excel.Application = Nothing
        Dim xlBooks As Excel.Workbooks = Nothing
        Dim xlBook As Excel.Workbook
        Dim xlSheet As Excel.Worksheet
        Dim xlRange As Excel.Range = Nothing

        'Excel起動
        xlApp = New Excel.Application
        ' Alerts stay on, so prompts that Excel raises while opening or saving this existing book
        ' can reach the user.
        xlApp.DisplayAlerts = True

        ' Workbooks is kept in its own variable so it can be released after the book.
        xlBooks = xlApp.Workbooks
        'Workbookを開く
        xlBook = xlBooks.Open(sPath)
        ' The sheet is looked up by the name in SheetName, and a name that is not in the book
        ' makes this lookup fail. The table is written onto this sheet without clearing anything
        ' else on it.
        xlSheet = xlBook.Sheets(SheetName)
        '表の左上のセル
        xlRange = xlSheet.Range(TopCellName)

        ' Row and Column are 1-based, while WriteTables adds 1 to its offsets, hence the -1. For
        ' TopCellName "C5", Row 5 and Column 3 give offsets 4 and 2, and the header's first cell
        ' Cells(1 + 4, 1 + 2) lands back on C5.
        WriteTables(xlSheet, xlRange.Row - 1, xlRange.Column - 1)

        ' The range and the sheet are released before saving; xlBook is still needed for Save and
        ' Close.
        Marshal.ReleaseComObject(xlRange)
        Marshal.ReleaseComObject(xlSheet)

        ' Save writes back to sPath in place, so the file keeps its name and format; the
        ' Close(False) that follows has nothing left to discard.
        xlBook.Save()
        xlBook.Close(False)
        Marshal.ReleaseComObject(xlBook)
        Marshal.ReleaseComObject(xlBooks)

        ' As in ExcelNew, the Application is quit before it is released, because Quit is called
        ' through xlApp.
        xlApp.Quit()

        Marshal.ReleaseComObject(xlApp)

    End Sub

    ''' <summary>
    ''' Writes the ground-level table or tables on xlSheet, their top-left cell i rows below and
    ''' nHgt columns right of A1.
    ''' </summary>
    Private Sub WriteTables(xlSheet As Excel.Worksheet, i As Integer, nHgt As Integer)
        ' j is the upper bound of the current table's Rows array and also the sheet row, relative
        ' to i, of that table's last row. It is declared outside the branches because the True
        ' branch uses the previous table's j to place the next table, and it starts at 0.
        Dim j As Integer
        ' bJbnMode picks the layout. False writes one table from stTable, sEachRng, sEachLngth,
        ' stTrape, dTotalLng, dTotalSum, sLastCal, dAverage and sAvrGL; True writes up to three
        ' tables from the same names ending in 1, 2 or 3.
        If bJbnMode = False Then
            'データ処理部
            j = UBound(stTable.Rows)

            ' UnMerge clears merges in rows 1+i to j+i and columns 1+nHgt to 13+nHgt. Merges left
            ' there, for example by an earlier export into the same sheet through ExcelOpen, then
            ' don't clash with the cells this method writes and merges again below.
            xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).UnMerge()

            ' Widths are set on whole sheet columns, not only on the table block, so in ExcelOpen
            ' they also resize any other content in these 13 columns. Widths 2 and 3 suit columns
            ' that hold a single symbol such as "(", "+", "×" or "＝"; width 7 suits the numbers
            ' inside the formula, and width 12 suits the area column.
            xlSheet.Range(xlSheet.Cells.Columns(1 + nHgt), xlSheet.Cells.Columns(1 + nHgt)).EntireColumn.ColumnWidth = 8
            xlSheet.Range(xlSheet.Cells.Columns(2 + nHgt), xlSheet.Cells.Columns(2 + nHgt)).EntireColumn.ColumnWidth = 9
            xlSheet.Range(xlSheet.Cells.Columns(3 + nHgt), xlSheet.Cells.Columns(3 + nHgt)).EntireColumn.ColumnWidth = 3
            xlSheet.Range(xlSheet.Cells.Columns(4 + nHgt), xlSheet.Cells.Columns(4 + nHgt)).EntireColumn.ColumnWidth = 7
            xlSheet.Range(xlSheet.Cells.Columns(5 + nHgt), xlSheet.Cells.Columns(5 + nHgt)).EntireColumn.ColumnWidth = 2
            xlSheet.Range(xlSheet.Cells.Columns(6 + nHgt), xlSheet.Cells.Columns(6 + nHgt)).EntireColumn.ColumnWidth = 7
            xlSheet.Range(xlSheet.Cells.Columns(7 + nHgt), xlSheet.Cells.Columns(7 + nHgt)).EntireColumn.ColumnWidth = 3
            xlSheet.Range(xlSheet.Cells.Columns(8 + nHgt), xlSheet.Cells.Columns(8 + nHgt)).EntireColumn.ColumnWidth = 2
            xlSheet.Range(xlSheet.Cells.Columns(9 + nHgt), xlSheet.Cells.Columns(9 + nHgt)).EntireColumn.ColumnWidth = 7
            xlSheet.Range(xlSheet.Cells.Columns(10 + nHgt), xlSheet.Cells.Columns(10 + nHgt)).EntireColumn.ColumnWidth = 3
            xlSheet.Range(xlSheet.Cells.Columns(11 + nHgt), xlSheet.Cells.Columns(11 + nHgt)).EntireColumn.ColumnWidth = 2
            xlSheet.Range(xlSheet.Cells.Columns(12 + nHgt), xlSheet.Cells.Columns(12 + nHgt)).EntireColumn.ColumnWidth = 2
            xlSheet.Range(xlSheet.Cells.Columns(13 + nHgt), xlSheet.Cells.Columns(13 + nHgt)).EntireColumn.ColumnWidth = 12
            ' The With target is the whole block, rows 1+i to j+i and columns 1+nHgt to 13+nHgt.
            ' Only the dotted members (border reset, alignment and ShrinkToFit) act on it; the
            ' other lines inside the block name their own ranges.
            With xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt))
                '線の設定
                .Borders.LineStyle = Excel.XlLineStyle.xlLineStyleNone
                '内枠を罫線
                xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(1 + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                ' Borders are first cleared on the whole block and then drawn on the header row in
                ' full and on columns 1–2 and column 13 for every row. The formula columns 3–12 of
                ' the data rows get no grid here; the loop gives each of those rows only a bottom
                ' edge.
                xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 2 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                xlSheet.Range(xlSheet.Cells(1 + i, 13 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                ' Rows j-2 to j get a full grid across all 13 columns, so the footer is boxed even
                ' where the merges below join cells.
                xlSheet.Range(xlSheet.Cells(j - 2 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous

                'インデント及び配置の設定‘１列目と２列目の値を設定
                .HorizontalAlignment = Excel.Constants.xlLeft
                ' Like the widths, IndentLevel is set on entire sheet columns; it shows with the
                ' left alignment set just above, which covers only the block. Indent is 0 for
                ' columns 5, 8, 11 and 12, which hold "+", "×", the divisor 2 and "＝" in columns
                ' two characters wide.
                xlSheet.Range(xlSheet.Cells.Columns(1 + nHgt), xlSheet.Cells.Columns(1 + nHgt)).IndentLevel = 1
                xlSheet.Range(xlSheet.Cells.Columns(2 + nHgt), xlSheet.Cells.Columns(2 + nHgt)).IndentLevel = 1
                xlSheet.Range(xlSheet.Cells.Columns(3 + nHgt), xlSheet.Cells.Columns(3 + nHgt)).IndentLevel = 1
                xlSheet.Range(xlSheet.Cells.Columns(4 + nHgt), xlSheet.Cells.Columns(4 + nHgt)).IndentLevel = 1
                xlSheet.Range(xlSheet.Cells.Columns(5 + nHgt), xlSheet.Cells.Columns(5 + nHgt)).IndentLevel = 0
                xlSheet.Range(xlSheet.Cells.Columns(6 + nHgt), xlSheet.Cells.Columns(6 + nHgt)).IndentLevel = 1
                xlSheet.Range(xlSheet.Cells.Columns(7 + nHgt), xlSheet.Cells.Columns(7 + nHgt)).IndentLevel = 1
                xlSheet.Range(xlSheet.Cells.Columns(8 + nHgt), xlSheet.Cells.Columns(8 + nHgt)).IndentLevel = 0
                xlSheet.Range(xlSheet.Cells.Columns(9 + nHgt), xlSheet.Cells.Columns(9 + nHgt)).IndentLevel = 1
                xlSheet.Range(xlSheet.Cells.Columns(10 + nHgt), xlSheet.Cells.Columns(10 + nHgt)).IndentLevel = 1
                xlSheet.Range(xlSheet.Cells.Columns(11 + nHgt), xlSheet.Cells.Columns(11 + nHgt)).IndentLevel = 0
                xlSheet.Range(xlSheet.Cells.Columns(12 + nHgt), xlSheet.Cells.Columns(12 + nHgt)).IndentLevel = 0
                xlSheet.Range(xlSheet.Cells.Columns(13 + nHgt), xlSheet.Cells.Columns(13 + nHgt)).IndentLevel = 1
                '縮小して全体を表示しない
                .ShrinkToFit = False
                ' Columns 2 (lengths) and 13 (areas) are formatted through row j-1+i, so the
                ' formats also cover the total row and the area/perimeter row. Columns 4, 6, 9 and
                ' 11 stop at j-2+i. With i=0 and j=7, column 2 is formatted on rows 2–6 and column
                ' 4 on rows 2–5, and "0.000" shows 1.5 as 1.500.
                xlSheet.Range(xlSheet.Cells(2 + i, 2 + nHgt), xlSheet.Cells(j - 1 + i, 2 + nHgt)).NumberFormatLocal = "0.000"
                xlSheet.Range(xlSheet.Cells(2 + i, 4 + nHgt), xlSheet.Cells(j - 2 + i, 4 + nHgt)).NumberFormatLocal = "0.000"
                xlSheet.Range(xlSheet.Cells(2 + i, 6 + nHgt), xlSheet.Cells(j - 2 + i, 6 + nHgt)).NumberFormatLocal = "0.000"
                xlSheet.Range(xlSheet.Cells(2 + i, 9 + nHgt), xlSheet.Cells(j - 2 + i, 9 + nHgt)).NumberFormatLocal = "0.000"
                xlSheet.Range(xlSheet.Cells(2 + i, 11 + nHgt), xlSheet.Cells(j - 2 + i, 11 + nHgt)).NumberFormatLocal = "0"
                ' Six decimals suit the division of SqrSum by 1,000,000: an SqrSum of 1,234,567 is
                ' shown as 1.234567.
                xlSheet.Range(xlSheet.Cells(2 + i, 13 + nHgt), xlSheet.Cells(j - 1 + i, 13 + nHgt)).NumberFormatLocal = "0.000000"
                'セルを結合の設定（必要なし）
                xlSheet.Range(xlSheet.Cells(1 + i, 3 + nHgt), xlSheet.Cells(1 + i, 12 + nHgt)).Merge()
                ' The header merge over columns 3–12 holds 計算式(㎡). In rows j-1 and j the label
                ' columns 1–2 merge, while row j-2 keeps column 2 separate for dTotalLng.
                xlSheet.Range(xlSheet.Cells(j - 1 + i, 1 + nHgt), xlSheet.Cells(j - 1 + i, 2 + nHgt)).Merge()
                xlSheet.Range(xlSheet.Cells(j + i, 1 + nHgt), xlSheet.Cells(j + i, 2 + nHgt)).Merge()

                ' Columns 3–12 merge in rows j-2 and j-1. In row j the merge reaches column 13, so
                ' sAvrGL runs to the table's right edge. A value written to the first cell of a
                ' merge shows across the whole merge.
                xlSheet.Range(xlSheet.Cells(j - 2 + i, 3 + nHgt), xlSheet.Cells(j - 2 + i, 12 + nHgt)).Merge()
                xlSheet.Range(xlSheet.Cells(j - 1 + i, 3 + nHgt), xlSheet.Cells(j - 1 + i, 12 + nHgt)).Merge()
                xlSheet.Range(xlSheet.Cells(j + i, 3 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Merge()

                ' Every address adds i and nHgt, so the same code serves A1 in ExcelNew and
                ' TopCellName in ExcelOpen.
                xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(1 + i, 1 + nHgt)).Value = "範囲"
                xlSheet.Range(xlSheet.Cells(1 + i, 2 + nHgt), xlSheet.Cells(1 + i, 2 + nHgt)).Value = "周長(m)"
                xlSheet.Range(xlSheet.Cells(1 + i, 3 + nHgt), xlSheet.Cells(1 + i, 3 + nHgt)).Value = "計算式(㎡)"
                xlSheet.Range(xlSheet.Cells(1 + i, 13 + nHgt), xlSheet.Cells(1 + i, 13 + nHgt)).Value = "面積(㎡)"

                ' Each element of sEachRng gets one sheet row, at row 2+k+i. sEachLngth(k) and
                ' stTrape(k) are read at the same index, so those arrays need at least as many
                ' elements as sEachRng. The footer is written afterwards to rows j-2+i to j+i, so
                ' any data row that reaches those rows is overwritten: with i=0 and j=7 the data
                ' can fill rows 2–4, which means UBound(sEachRng) can be at most 2.
                For k As Integer = 0 To UBound(sEachRng)
                    ' The leading apostrophe makes Excel keep sEachRng(k) as text instead of
                    ' converting it to a number or a date; the apostrophe itself is not shown in
                    ' the cell.
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 1 + nHgt), xlSheet.Cells(2 + k + i, 1 + nHgt)).Value = "'" & sEachRng(k)
                    ' sEachLngth(k) is written as it is, with no division, under the 周長(m)
                    ' heading.
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 2 + nHgt), xlSheet.Cells(2 + k + i, 2 + nHgt)).Value = sEachLngth(k)
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 3 + nHgt), xlSheet.Cells(2 + k + i, 3 + nHgt)).Value = "("
                    ' Columns 3–12 spell out "( StHgt + EnHgt ) × Lngth / 2 ＝" as separate cells.
                    ' They are display values, not an Excel formula, so nothing on the sheet
                    ' recomputes column 13. StHgt, EnHgt and Lngth are divided by 1000: values of
                    ' 1500, 500 and 4000 appear as 1.500, 0.500 and 4.000.
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 4 + nHgt), xlSheet.Cells(2 + k + i, 4 + nHgt)).Value = stTrape(k).StHgt / 1000
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 5 + nHgt), xlSheet.Cells(2 + k + i, 5 + nHgt)).Value = "+"
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 6 + nHgt), xlSheet.Cells(2 + k + i, 6 + nHgt)).Value = stTrape(k).EnHgt / 1000
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 7 + nHgt), xlSheet.Cells(2 + k + i, 7 + nHgt)).Value = ")"
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 8 + nHgt), xlSheet.Cells(2 + k + i, 8 + nHgt)).Value = "×"
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 9 + nHgt), xlSheet.Cells(2 + k + i, 9 + nHgt)).Value = stTrape(k).Lngth / 1000
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 10 + nHgt), xlSheet.Cells(2 + k + i, 10 + nHgt)).Value = "/"
                    ' The divisor is written as the number 2 and shown through the "0" format set
                    ' for column 11.
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 11 + nHgt), xlSheet.Cells(2 + k + i, 11 + nHgt)).Value = 2
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 12 + nHgt), xlSheet.Cells(2 + k + i, 12 + nHgt)).Value = "＝"
                    ' SqrSum is divided by 1,000,000, the square of the 1000 used for the lengths.
                    ' With the figures above, an SqrSum of 4,000,000 shows as 4.000000, which
                    ' matches (1.5 + 0.5) × 4 / 2 under the 面積(㎡) heading.
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 13 + nHgt), xlSheet.Cells(2 + k + i, 13 + nHgt)).Value = stTrape(k).SqrSum / 1000000
                    ' This bottom edge under columns 3–12 is the only line those cells of a data
                    ' row get after the block's borders were cleared.
                    xlSheet.Range(xlSheet.Cells(2 + k + i, 3 + nHgt), xlSheet.Cells(2 + k + i, 12 + nHgt)).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlContinuous
                Next

                ' The footer row j-2 holds the totals, and the values are written as given; the
                ' sheet does not sum the rows above.
                xlSheet.Range(xlSheet.Cells(j - 2 + i, 1 + nHgt), xlSheet.Cells(j - 2 + i, 1 + nHgt)).Value = "合計"
                xlSheet.Range(xlSheet.Cells(j - 2 + i, 2 + nHgt), xlSheet.Cells(j - 2 + i, 2 + nHgt)).Value = dTotalLng
                ' dTotalSum falls in column 13's six-decimal format. Unlike each row's SqrSum, it
                ' is not divided by 1,000,000 here, so it is written in whatever unit it already
                ' holds.
                xlSheet.Range(xlSheet.Cells(j - 2 + i, 13 + nHgt), xlSheet.Cells(j - 2 + i, 13 + nHgt)).Value = dTotalSum
                xlSheet.Range(xlSheet.Cells(j - 1 + i, 1 + nHgt), xlSheet.Cells(j - 1 + i, 1 + nHgt)).Value = "面積／周長"
                xlSheet.Range(xlSheet.Cells(j - 1 + i, 3 + nHgt), xlSheet.Cells(j - 1 + i, 3 + nHgt)).Value = sLastCal
                ' dAverage also gets column 13's six-decimal format, while sLastCal is prepared
                ' text placed in the merged columns 3–12 of the same row.
                xlSheet.Range(xlSheet.Cells(j - 1 + i, 13 + nHgt), xlSheet.Cells(j - 1 + i, 13 + nHgt)).Value = dAverage
                xlSheet.Range(xlSheet.Cells(j + i, 1 + nHgt), xlSheet.Cells(j + i, 1 + nHgt)).Value = "平均地盤面"
                ' sAvrGL fills the merge across columns 3–13 of the last row; no number format was
                ' set for that row.
                xlSheet.Range(xlSheet.Cells(j + i, 3 + nHgt), xlSheet.Cells(j + i, 3 + nHgt)).Value = sAvrGL

            End With
            ' This runs before the caller saves, so in ExcelNew the message appears before the
            ' save dialog.
            MessageBox.Show("書き出しが完了しました。", "確認")

        ElseIf bJbnMode = True Then

            ' Each of the three tables is drawn only when its stLine field IsNot Nothing. A
            ' skipped table leaves whatever the sheet already holds at its place. Table 1 starts
            ' at the offset i passed in.
            If stLine1 IsNot Nothing Then
                'データ処理部
                j = UBound(stTable1.Rows)

                ' The UnMerge, widths, borders, formats and merges are the same as in the
                ' single-table branch, with the block size taken from table 1's j.
                xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).UnMerge()

                xlSheet.Range(xlSheet.Cells.Columns(1 + nHgt), xlSheet.Cells.Columns(1 + nHgt)).EntireColumn.ColumnWidth = 8
                xlSheet.Range(xlSheet.Cells.Columns(2 + nHgt), xlSheet.Cells.Columns(2 + nHgt)).EntireColumn.ColumnWidth = 9
                xlSheet.Range(xlSheet.Cells.Columns(3 + nHgt), xlSheet.Cells.Columns(3 + nHgt)).EntireColumn.ColumnWidth = 3
                xlSheet.Range(xlSheet.Cells.Columns(4 + nHgt), xlSheet.Cells.Columns(4 + nHgt)).EntireColumn.ColumnWidth = 7
                xlSheet.Range(xlSheet.Cells.Columns(5 + nHgt), xlSheet.Cells.Columns(5 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(6 + nHgt), xlSheet.Cells.Columns(6 + nHgt)).EntireColumn.ColumnWidth = 7
                xlSheet.Range(xlSheet.Cells.Columns(7 + nHgt), xlSheet.Cells.Columns(7 + nHgt)).EntireColumn.ColumnWidth = 3
                xlSheet.Range(xlSheet.Cells.Columns(8 + nHgt), xlSheet.Cells.Columns(8 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(9 + nHgt), xlSheet.Cells.Columns(9 + nHgt)).EntireColumn.ColumnWidth = 7
                xlSheet.Range(xlSheet.Cells.Columns(10 + nHgt), xlSheet.Cells.Columns(10 + nHgt)).EntireColumn.ColumnWidth = 3
                xlSheet.Range(xlSheet.Cells.Columns(11 + nHgt), xlSheet.Cells.Columns(11 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(12 + nHgt), xlSheet.Cells.Columns(12 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(13 + nHgt), xlSheet.Cells.Columns(13 + nHgt)).EntireColumn.ColumnWidth = 12
                With xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt))
                    '線の設定
                    .Borders.LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    '内枠を罫線
                    xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(1 + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 2 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    xlSheet.Range(xlSheet.Cells(1 + i, 13 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous

                    'インデント及び配置の設定‘１列目と２列目の値を設定
                    .HorizontalAlignment = Excel.Constants.xlLeft
                    xlSheet.Range(xlSheet.Cells.Columns(1 + nHgt), xlSheet.Cells.Columns(1 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(2 + nHgt), xlSheet.Cells.Columns(2 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(3 + nHgt), xlSheet.Cells.Columns(3 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(4 + nHgt), xlSheet.Cells.Columns(4 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(5 + nHgt), xlSheet.Cells.Columns(5 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(6 + nHgt), xlSheet.Cells.Columns(6 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(7 + nHgt), xlSheet.Cells.Columns(7 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(8 + nHgt), xlSheet.Cells.Columns(8 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(9 + nHgt), xlSheet.Cells.Columns(9 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(10 + nHgt), xlSheet.Cells.Columns(10 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(11 + nHgt), xlSheet.Cells.Columns(11 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(12 + nHgt), xlSheet.Cells.Columns(12 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(13 + nHgt), xlSheet.Cells.Columns(13 + nHgt)).IndentLevel = 1
                    '縮小して全体を表示しない
                    .ShrinkToFit = False
                    xlSheet.Range(xlSheet.Cells(2 + i, 2 + nHgt), xlSheet.Cells(j - 1 + i, 2 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 4 + nHgt), xlSheet.Cells(j - 2 + i, 4 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 6 + nHgt), xlSheet.Cells(j - 2 + i, 6 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 9 + nHgt), xlSheet.Cells(j - 2 + i, 9 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 11 + nHgt), xlSheet.Cells(j - 2 + i, 11 + nHgt)).NumberFormatLocal = "0"
                    xlSheet.Range(xlSheet.Cells(2 + i, 13 + nHgt), xlSheet.Cells(j - 1 + i, 13 + nHgt)).NumberFormatLocal = "0.000000"
                    'セルを結合の設定（必要なし）
                    xlSheet.Range(xlSheet.Cells(1 + i, 3 + nHgt), xlSheet.Cells(1 + i, 12 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 1 + nHgt), xlSheet.Cells(j - 1 + i, 2 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j + i, 1 + nHgt), xlSheet.Cells(j + i, 2 + nHgt)).Merge()

                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 3 + nHgt), xlSheet.Cells(j - 2 + i, 12 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 3 + nHgt), xlSheet.Cells(j - 1 + i, 12 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j + i, 3 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Merge()

                    xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(1 + i, 1 + nHgt)).Value = "範囲"
                    xlSheet.Range(xlSheet.Cells(1 + i, 2 + nHgt), xlSheet.Cells(1 + i, 2 + nHgt)).Value = "周長(m)"
                    xlSheet.Range(xlSheet.Cells(1 + i, 3 + nHgt), xlSheet.Cells(1 + i, 3 + nHgt)).Value = "計算式(㎡)"
                    xlSheet.Range(xlSheet.Cells(1 + i, 13 + nHgt), xlSheet.Cells(1 + i, 13 + nHgt)).Value = "面積(㎡)"

                    ' The loop reads sEachRng1, sEachLngth1 and stTrape1 at the same index, with
                    ' the same column pattern and the same divisions by 1000 and 1,000,000 as the
                    ' single-table branch.
                    For k As Integer = 0 To UBound(sEachRng1)
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 1 + nHgt), xlSheet.Cells(2 + k + i, 1 + nHgt)).Value = "'" & sEachRng1(k)
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 2 + nHgt), xlSheet.Cells(2 + k + i, 2 + nHgt)).Value = sEachLngth1(k)
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 3 + nHgt), xlSheet.Cells(2 + k + i, 3 + nHgt)).Value = "("
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 4 + nHgt), xlSheet.Cells(2 + k + i, 4 + nHgt)).Value = stTrape1(k).StHgt / 1000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 5 + nHgt), xlSheet.Cells(2 + k + i, 5 + nHgt)).Value = "+"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 6 + nHgt), xlSheet.Cells(2 + k + i, 6 + nHgt)).Value = stTrape1(k).EnHgt / 1000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 7 + nHgt), xlSheet.Cells(2 + k + i, 7 + nHgt)).Value = ")"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 8 + nHgt), xlSheet.Cells(2 + k + i, 8 + nHgt)).Value = "×"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 9 + nHgt), xlSheet.Cells(2 + k + i, 9 + nHgt)).Value = stTrape1(k).Lngth / 1000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 10 + nHgt), xlSheet.Cells(2 + k + i, 10 + nHgt)).Value = "/"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 11 + nHgt), xlSheet.Cells(2 + k + i, 11 + nHgt)).Value = 2
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 12 + nHgt), xlSheet.Cells(2 + k + i, 12 + nHgt)).Value = "＝"
                        ' The same row-overlap rule applies: the loop must end above row j-2+i, or
                        ' the footer below overwrites its last rows.
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 13 + nHgt), xlSheet.Cells(2 + k + i, 13 + nHgt)).Value = stTrape1(k).SqrSum / 1000000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 3 + nHgt), xlSheet.Cells(2 + k + i, 12 + nHgt)).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlContinuous
                    Next

                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 1 + nHgt), xlSheet.Cells(j - 2 + i, 1 + nHgt)).Value = "合計"
                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 2 + nHgt), xlSheet.Cells(j - 2 + i, 2 + nHgt)).Value = dTotalLng1
                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 13 + nHgt), xlSheet.Cells(j - 2 + i, 13 + nHgt)).Value = dTotalSum1
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 1 + nHgt), xlSheet.Cells(j - 1 + i, 1 + nHgt)).Value = "面積／周長"
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 3 + nHgt), xlSheet.Cells(j - 1 + i, 3 + nHgt)).Value = sLastCal1
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 13 + nHgt), xlSheet.Cells(j - 1 + i, 13 + nHgt)).Value = dAverage1
                    ' The label 地盤面① takes the place of 平均地盤面 in the last row, and sAvrGL1 fills
                    ' the merged columns 3–13.
                    xlSheet.Range(xlSheet.Cells(j + i, 1 + nHgt), xlSheet.Cells(j + i, 1 + nHgt)).Value = "地盤面①"
                    xlSheet.Range(xlSheet.Cells(j + i, 3 + nHgt), xlSheet.Cells(j + i, 3 + nHgt)).Value = sAvrGL1

                End With
            End If

            '地盤面②
            If stLine2 IsNot Nothing Then
                'データ処理部
                i = i + j + 1
                ' The line above moved i past the previous table plus one empty row. With i=0 and
                ' table 1's j=7, table 1 covers rows 1–7, i becomes 8, and table 2 starts at row
                ' 9, leaving row 8 blank. If stLine1 was Nothing, j is still 0 here, so i grows
                ' only by 1 and table 2 starts at row 2 when i began at 0.
                j = UBound(stTable2.Rows)

                ' The block limits are recomputed from the new i and table 2's j.
                xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).UnMerge()

                ' The widths and indents are set again on the same whole columns; because every
                ' table uses columns 1+nHgt to 13+nHgt, they repeat table 1's values.
                xlSheet.Range(xlSheet.Cells.Columns(1 + nHgt), xlSheet.Cells.Columns(1 + nHgt)).EntireColumn.ColumnWidth = 8
                xlSheet.Range(xlSheet.Cells.Columns(2 + nHgt), xlSheet.Cells.Columns(2 + nHgt)).EntireColumn.ColumnWidth = 9
                xlSheet.Range(xlSheet.Cells.Columns(3 + nHgt), xlSheet.Cells.Columns(3 + nHgt)).EntireColumn.ColumnWidth = 3
                xlSheet.Range(xlSheet.Cells.Columns(4 + nHgt), xlSheet.Cells.Columns(4 + nHgt)).EntireColumn.ColumnWidth = 7
                xlSheet.Range(xlSheet.Cells.Columns(5 + nHgt), xlSheet.Cells.Columns(5 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(6 + nHgt), xlSheet.Cells.Columns(6 + nHgt)).EntireColumn.ColumnWidth = 7
                xlSheet.Range(xlSheet.Cells.Columns(7 + nHgt), xlSheet.Cells.Columns(7 + nHgt)).EntireColumn.ColumnWidth = 3
                xlSheet.Range(xlSheet.Cells.Columns(8 + nHgt), xlSheet.Cells.Columns(8 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(9 + nHgt), xlSheet.Cells.Columns(9 + nHgt)).EntireColumn.ColumnWidth = 7
                xlSheet.Range(xlSheet.Cells.Columns(10 + nHgt), xlSheet.Cells.Columns(10 + nHgt)).EntireColumn.ColumnWidth = 3
                xlSheet.Range(xlSheet.Cells.Columns(11 + nHgt), xlSheet.Cells.Columns(11 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(12 + nHgt), xlSheet.Cells.Columns(12 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(13 + nHgt), xlSheet.Cells.Columns(13 + nHgt)).EntireColumn.ColumnWidth = 12
                With xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt))
                    '線の設定
                    .Borders.LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    '内枠を罫線
                    xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(1 + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 2 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    xlSheet.Range(xlSheet.Cells(1 + i, 13 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous

                    'インデント及び配置の設定‘１列目と２列目の値を設定
                    .HorizontalAlignment = Excel.Constants.xlLeft
                    xlSheet.Range(xlSheet.Cells.Columns(1 + nHgt), xlSheet.Cells.Columns(1 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(2 + nHgt), xlSheet.Cells.Columns(2 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(3 + nHgt), xlSheet.Cells.Columns(3 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(4 + nHgt), xlSheet.Cells.Columns(4 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(5 + nHgt), xlSheet.Cells.Columns(5 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(6 + nHgt), xlSheet.Cells.Columns(6 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(7 + nHgt), xlSheet.Cells.Columns(7 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(8 + nHgt), xlSheet.Cells.Columns(8 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(9 + nHgt), xlSheet.Cells.Columns(9 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(10 + nHgt), xlSheet.Cells.Columns(10 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(11 + nHgt), xlSheet.Cells.Columns(11 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(12 + nHgt), xlSheet.Cells.Columns(12 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(13 + nHgt), xlSheet.Cells.Columns(13 + nHgt)).IndentLevel = 1
                    '縮小して全体を表示しない
                    .ShrinkToFit = False
                    xlSheet.Range(xlSheet.Cells(2 + i, 2 + nHgt), xlSheet.Cells(j - 1 + i, 2 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 4 + nHgt), xlSheet.Cells(j - 2 + i, 4 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 6 + nHgt), xlSheet.Cells(j - 2 + i, 6 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 9 + nHgt), xlSheet.Cells(j - 2 + i, 9 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 11 + nHgt), xlSheet.Cells(j - 2 + i, 11 + nHgt)).NumberFormatLocal = "0"
                    xlSheet.Range(xlSheet.Cells(2 + i, 13 + nHgt), xlSheet.Cells(j - 1 + i, 13 + nHgt)).NumberFormatLocal = "0.000000"
                    'セルを結合の設定（必要なし）
                    xlSheet.Range(xlSheet.Cells(1 + i, 3 + nHgt), xlSheet.Cells(1 + i, 12 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 1 + nHgt), xlSheet.Cells(j - 1 + i, 2 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j + i, 1 + nHgt), xlSheet.Cells(j + i, 2 + nHgt)).Merge()

                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 3 + nHgt), xlSheet.Cells(j - 2 + i, 12 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 3 + nHgt), xlSheet.Cells(j - 1 + i, 12 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j + i, 3 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Merge()

                    xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(1 + i, 1 + nHgt)).Value = "範囲"
                    xlSheet.Range(xlSheet.Cells(1 + i, 2 + nHgt), xlSheet.Cells(1 + i, 2 + nHgt)).Value = "周長(m)"
                    xlSheet.Range(xlSheet.Cells(1 + i, 3 + nHgt), xlSheet.Cells(1 + i, 3 + nHgt)).Value = "計算式(㎡)"
                    xlSheet.Range(xlSheet.Cells(1 + i, 13 + nHgt), xlSheet.Cells(1 + i, 13 + nHgt)).Value = "面積(㎡)"

                    For k As Integer = 0 To UBound(sEachRng2)
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 1 + nHgt), xlSheet.Cells(2 + k + i, 1 + nHgt)).Value = "'" & sEachRng2(k)
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 2 + nHgt), xlSheet.Cells(2 + k + i, 2 + nHgt)).Value = sEachLngth2(k)
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 3 + nHgt), xlSheet.Cells(2 + k + i, 3 + nHgt)).Value = "("
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 4 + nHgt), xlSheet.Cells(2 + k + i, 4 + nHgt)).Value = stTrape2(k).StHgt / 1000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 5 + nHgt), xlSheet.Cells(2 + k + i, 5 + nHgt)).Value = "+"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 6 + nHgt), xlSheet.Cells(2 + k + i, 6 + nHgt)).Value = stTrape2(k).EnHgt / 1000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 7 + nHgt), xlSheet.Cells(2 + k + i, 7 + nHgt)).Value = ")"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 8 + nHgt), xlSheet.Cells(2 + k + i, 8 + nHgt)).Value = "×"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 9 + nHgt), xlSheet.Cells(2 + k + i, 9 + nHgt)).Value = stTrape2(k).Lngth / 1000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 10 + nHgt), xlSheet.Cells(2 + k + i, 10 + nHgt)).Value = "/"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 11 + nHgt), xlSheet.Cells(2 + k + i, 11 + nHgt)).Value = 2
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 12 + nHgt), xlSheet.Cells(2 + k + i, 12 + nHgt)).Value = "＝"
                        ' Column 13 again receives SqrSum divided by 1,000,000, here from
                        ' stTrape2.
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 13 + nHgt), xlSheet.Cells(2 + k + i, 13 + nHgt)).Value = stTrape2(k).SqrSum / 1000000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 3 + nHgt), xlSheet.Cells(2 + k + i, 12 + nHgt)).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlContinuous
                    Next

                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 1 + nHgt), xlSheet.Cells(j - 2 + i, 1 + nHgt)).Value = "合計"
                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 2 + nHgt), xlSheet.Cells(j - 2 + i, 2 + nHgt)).Value = dTotalLng2
                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 13 + nHgt), xlSheet.Cells(j - 2 + i, 13 + nHgt)).Value = dTotalSum2
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 1 + nHgt), xlSheet.Cells(j - 1 + i, 1 + nHgt)).Value = "面積／周長"
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 3 + nHgt), xlSheet.Cells(j - 1 + i, 3 + nHgt)).Value = sLastCal2
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 13 + nHgt), xlSheet.Cells(j - 1 + i, 13 + nHgt)).Value = dAverage2
                    ' 地盤面② labels the last row of the second table.
                    xlSheet.Range(xlSheet.Cells(j + i, 1 + nHgt), xlSheet.Cells(j + i, 1 + nHgt)).Value = "地盤面②"
                    xlSheet.Range(xlSheet.Cells(j + i, 3 + nHgt), xlSheet.Cells(j + i, 3 + nHgt)).Value = sAvrGL2

                End With
            End If

            '地盤面③
            If stLine3 IsNot Nothing Then
                'データ処理部
                i = i + j + 1
                ' Table 3 is shifted the same way, by the j that was last set. When stLine2 is
                ' Nothing, i and j still belong to table 1, so table 3 starts where table 2 would
                ' have started.
                j = UBound(stTable3.Rows)

                xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).UnMerge()

                xlSheet.Range(xlSheet.Cells.Columns(1 + nHgt), xlSheet.Cells.Columns(1 + nHgt)).EntireColumn.ColumnWidth = 8
                xlSheet.Range(xlSheet.Cells.Columns(2 + nHgt), xlSheet.Cells.Columns(2 + nHgt)).EntireColumn.ColumnWidth = 9
                xlSheet.Range(xlSheet.Cells.Columns(3 + nHgt), xlSheet.Cells.Columns(3 + nHgt)).EntireColumn.ColumnWidth = 3
                xlSheet.Range(xlSheet.Cells.Columns(4 + nHgt), xlSheet.Cells.Columns(4 + nHgt)).EntireColumn.ColumnWidth = 7
                xlSheet.Range(xlSheet.Cells.Columns(5 + nHgt), xlSheet.Cells.Columns(5 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(6 + nHgt), xlSheet.Cells.Columns(6 + nHgt)).EntireColumn.ColumnWidth = 7
                xlSheet.Range(xlSheet.Cells.Columns(7 + nHgt), xlSheet.Cells.Columns(7 + nHgt)).EntireColumn.ColumnWidth = 3
                xlSheet.Range(xlSheet.Cells.Columns(8 + nHgt), xlSheet.Cells.Columns(8 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(9 + nHgt), xlSheet.Cells.Columns(9 + nHgt)).EntireColumn.ColumnWidth = 7
                xlSheet.Range(xlSheet.Cells.Columns(10 + nHgt), xlSheet.Cells.Columns(10 + nHgt)).EntireColumn.ColumnWidth = 3
                xlSheet.Range(xlSheet.Cells.Columns(11 + nHgt), xlSheet.Cells.Columns(11 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(12 + nHgt), xlSheet.Cells.Columns(12 + nHgt)).EntireColumn.ColumnWidth = 2
                xlSheet.Range(xlSheet.Cells.Columns(13 + nHgt), xlSheet.Cells.Columns(13 + nHgt)).EntireColumn.ColumnWidth = 12
                With xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt))
                    '線の設定
                    .Borders.LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    '内枠を罫線
                    xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(1 + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(j + i, 2 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    xlSheet.Range(xlSheet.Cells(1 + i, 13 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 1 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous

                    'インデント及び配置の設定‘１列目と２列目の値を設定
                    .HorizontalAlignment = Excel.Constants.xlLeft
                    xlSheet.Range(xlSheet.Cells.Columns(1 + nHgt), xlSheet.Cells.Columns(1 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(2 + nHgt), xlSheet.Cells.Columns(2 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(3 + nHgt), xlSheet.Cells.Columns(3 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(4 + nHgt), xlSheet.Cells.Columns(4 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(5 + nHgt), xlSheet.Cells.Columns(5 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(6 + nHgt), xlSheet.Cells.Columns(6 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(7 + nHgt), xlSheet.Cells.Columns(7 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(8 + nHgt), xlSheet.Cells.Columns(8 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(9 + nHgt), xlSheet.Cells.Columns(9 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(10 + nHgt), xlSheet.Cells.Columns(10 + nHgt)).IndentLevel = 1
                    xlSheet.Range(xlSheet.Cells.Columns(11 + nHgt), xlSheet.Cells.Columns(11 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(12 + nHgt), xlSheet.Cells.Columns(12 + nHgt)).IndentLevel = 0
                    xlSheet.Range(xlSheet.Cells.Columns(13 + nHgt), xlSheet.Cells.Columns(13 + nHgt)).IndentLevel = 1
                    '縮小して全体を表示しない
                    .ShrinkToFit = False
                    xlSheet.Range(xlSheet.Cells(2 + i, 2 + nHgt), xlSheet.Cells(j - 1 + i, 2 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 4 + nHgt), xlSheet.Cells(j - 2 + i, 4 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 6 + nHgt), xlSheet.Cells(j - 2 + i, 6 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 9 + nHgt), xlSheet.Cells(j - 2 + i, 9 + nHgt)).NumberFormatLocal = "0.000"
                    xlSheet.Range(xlSheet.Cells(2 + i, 11 + nHgt), xlSheet.Cells(j - 2 + i, 11 + nHgt)).NumberFormatLocal = "0"
                    xlSheet.Range(xlSheet.Cells(2 + i, 13 + nHgt), xlSheet.Cells(j - 1 + i, 13 + nHgt)).NumberFormatLocal = "0.000000"
                    'セルを結合の設定（必要なし）
                    xlSheet.Range(xlSheet.Cells(1 + i, 3 + nHgt), xlSheet.Cells(1 + i, 12 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 1 + nHgt), xlSheet.Cells(j - 1 + i, 2 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j + i, 1 + nHgt), xlSheet.Cells(j + i, 2 + nHgt)).Merge()

                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 3 + nHgt), xlSheet.Cells(j - 2 + i, 12 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 3 + nHgt), xlSheet.Cells(j - 1 + i, 12 + nHgt)).Merge()
                    xlSheet.Range(xlSheet.Cells(j + i, 3 + nHgt), xlSheet.Cells(j + i, 13 + nHgt)).Merge()

                    xlSheet.Range(xlSheet.Cells(1 + i, 1 + nHgt), xlSheet.Cells(1 + i, 1 + nHgt)).Value = "範囲"
                    xlSheet.Range(xlSheet.Cells(1 + i, 2 + nHgt), xlSheet.Cells(1 + i, 2 + nHgt)).Value = "周長(m)"
                    xlSheet.Range(xlSheet.Cells(1 + i, 3 + nHgt), xlSheet.Cells(1 + i, 3 + nHgt)).Value = "計算式(㎡)"
                    xlSheet.Range(xlSheet.Cells(1 + i, 13 + nHgt), xlSheet.Cells(1 + i, 13 + nHgt)).Value = "面積(㎡)"

                    For k As Integer = 0 To UBound(sEachRng3)
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 1 + nHgt), xlSheet.Cells(2 + k + i, 1 + nHgt)).Value = "'" & sEachRng3(k)
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 2 + nHgt), xlSheet.Cells(2 + k + i, 2 + nHgt)).Value = sEachLngth3(k)
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 3 + nHgt), xlSheet.Cells(2 + k + i, 3 + nHgt)).Value = "("
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 4 + nHgt), xlSheet.Cells(2 + k + i, 4 + nHgt)).Value = stTrape3(k).StHgt / 1000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 5 + nHgt), xlSheet.Cells(2 + k + i, 5 + nHgt)).Value = "+"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 6 + nHgt), xlSheet.Cells(2 + k + i, 6 + nHgt)).Value = stTrape3(k).EnHgt / 1000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 7 + nHgt), xlSheet.Cells(2 + k + i, 7 + nHgt)).Value = ")"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 8 + nHgt), xlSheet.Cells(2 + k + i, 8 + nHgt)).Value = "×"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 9 + nHgt), xlSheet.Cells(2 + k + i, 9 + nHgt)).Value = stTrape3(k).Lngth / 1000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 10 + nHgt), xlSheet.Cells(2 + k + i, 10 + nHgt)).Value = "/"
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 11 + nHgt), xlSheet.Cells(2 + k + i, 11 + nHgt)).Value = 2
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 12 + nHgt), xlSheet.Cells(2 + k + i, 12 + nHgt)).Value = "＝"
                        ' The last row written by this loop is 2+UBound(sEachRng3)+i, which must
                        ' stay above row j-2+i, where 合計 is written.
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 13 + nHgt), xlSheet.Cells(2 + k + i, 13 + nHgt)).Value = stTrape3(k).SqrSum / 1000000
                        xlSheet.Range(xlSheet.Cells(2 + k + i, 3 + nHgt), xlSheet.Cells(2 + k + i, 12 + nHgt)).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlContinuous
                    Next

                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 1 + nHgt), xlSheet.Cells(j - 2 + i, 1 + nHgt)).Value = "合計"
                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 2 + nHgt), xlSheet.Cells(j - 2 + i, 2 + nHgt)).Value = dTotalLng3
                    xlSheet.Range(xlSheet.Cells(j - 2 + i, 13 + nHgt), xlSheet.Cells(j - 2 + i, 13 + nHgt)).Value = dTotalSum3
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 1 + nHgt), xlSheet.Cells(j - 1 + i, 1 + nHgt)).Value = "面積／周長"
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 3 + nHgt), xlSheet.Cells(j - 1 + i, 3 + nHgt)).Value = sLastCal3
                    xlSheet.Range(xlSheet.Cells(j - 1 + i, 13 + nHgt), xlSheet.Cells(j - 1 + i, 13 + nHgt)).Value = dAverage3
                    ' 地盤面③ labels the last row of the third table.
                    xlSheet.Range(xlSheet.Cells(j + i, 1 + nHgt), xlSheet.Cells(j + i, 1 + nHgt)).Value = "地盤面③"
                    xlSheet.Range(xlSheet.Cells(j + i, 3 + nHgt), xlSheet.Cells(j + i, 3 + nHgt)).Value = sAvrGL3
                End With

            End If
            ' The message is shown once after the three optional tables, including when none of
            ' stLine1, stLine2 and stLine3 is set and nothing was written.
            MessageBox.Show("書き出しが完了しました。", "確認")

        End If

    End Sub

End Class
