''' <summary>
''' Replacement for Excel's interop, which no registry serves and whose program can't be had
''' here: only the types and members that ExcelWork calls, handing the work to ClosedXML, so
''' values, merges, borders, widths, indents, alignment and number formats land in a real .xlsx.
''' </summary>
Public Class Application
    Public Property DisplayAlerts As Boolean
    Public ReadOnly Property Workbooks As New Workbooks

    Public Sub Quit()
    End Sub
End Class

Public Class Workbooks
    ''' <summary>
    ''' A new workbook holds one sheet, as Excel's does.
    ''' </summary>
    Public Function Add() As Workbook
        Dim book As New XLWorkbook
        book.AddWorksheet("Sheet1")
        Return New Workbook(book)
    End Function

    Public Function Open(Filename As String) As Workbook
        Return New Workbook(New XLWorkbook(Filename))
    End Function
End Class

Public Class Workbook
    Private ReadOnly Book As XLWorkbook

    Friend Sub New(book As XLWorkbook)
        Me.Book = book
        Sheets = New Sheets(book)
    End Sub

    Public ReadOnly Property Sheets As Sheets

    Public Sub Save()
        Book.Save()
    End Sub

    Public Sub SaveAs(Filename As String)
        Book.SaveAs(Filename)
    End Sub

    Public Sub Close(Optional SaveChanges As Object = Nothing)
        Book.Dispose()
    End Sub
End Class

Public Class Sheets
    Private ReadOnly Book As XLWorkbook

    Friend Sub New(book As XLWorkbook)
        Me.Book = book
    End Sub

    ''' <summary>
    ''' Inserts a sheet before the first one, where Excel puts it in a new workbook.
    ''' </summary>
    Public Function Add() As Worksheet
        Dim n As Integer = Book.Worksheets.Count + 1
        While Book.Worksheets.Contains("Sheet" & n)
            n += 1
        End While
        Return New Worksheet(Book.Worksheets.Add("Sheet" & n, 1))
    End Function

    Default Public ReadOnly Property Item(Index As Object) As Worksheet
        Get
            Return New Worksheet(Book.Worksheet(CStr(Index)))
        End Get
    End Property
End Class

Public Class Worksheet
    Private ReadOnly Sheet As IXLWorksheet

    Friend Sub New(sheet As IXLWorksheet)
        Me.Sheet = sheet
    End Sub

    Public Property Name As String
        Get
            Return Sheet.Name
        End Get
        Set(value As String)
            Sheet.Name = value
        End Set
    End Property

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(Sheet, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)
        End Get
    End Property

    ''' <summary>
    ''' The range at an address such as "B3", or the range from one cell to another.
    ''' </summary>
    Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        If TypeOf Cell1 Is String Then
            Dim a As IXLRangeAddress = Sheet.Range(CStr(Cell1)).RangeAddress
            Return New Range(Sheet, a.FirstAddress.RowNumber, a.FirstAddress.ColumnNumber, a.LastAddress.RowNumber, a.LastAddress.ColumnNumber)
        End If
        Dim r1 As Range = Cell1, r2 As Range = If(Cell2, Cell1)
        Return New Range(Sheet, Math.Min(r1.Row, r2.Row), Math.Min(r1.Column, r2.Column), Math.Max(r1.LastRow, r2.LastRow), Math.Max(r1.LastColumn, r2.LastColumn))
    End Function
End Class

Public Class Range
    Private ReadOnly Sheet As IXLWorksheet
    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Column As Integer
    Friend ReadOnly LastRow As Integer
    Friend ReadOnly LastColumn As Integer

    Friend Sub New(sheet As IXLWorksheet, row As Integer, column As Integer, lastRow As Integer, lastColumn As Integer)
        Me.Sheet = sheet
        Me.Row = row
        Me.Column = column
        Me.LastRow = lastRow
        Me.LastColumn = lastColumn
    End Sub

    ''' <summary>
    ''' The cell at a row and column counted from this range's top-left cell.
    ''' </summary>
    Default Public ReadOnly Property Item(RowIndex As Object, ColumnIndex As Object) As Range
        Get
            Return New Range(Sheet, Row + RowIndex - 1, Column + ColumnIndex - 1, Row + RowIndex - 1, Column + ColumnIndex - 1)
        End Get
    End Property

    ''' <summary>
    ''' The Index-th whole column of this range.
    ''' </summary>
    Public ReadOnly Property Columns(Index As Object) As Range
        Get
            Return New Range(Sheet, Row, Column + Index - 1, LastRow, Column + Index - 1)
        End Get
    End Property

    Public ReadOnly Property EntireColumn As Range
        Get
            Return New Range(Sheet, 1, Column, XLHelper.MaxRowNumber, LastColumn)
        End Get
    End Property

    Public ReadOnly Property Borders As New Borders(Me)

    ''' <summary>
    ''' The cells' style; whole columns take it as a column style, without touching each cell.
    ''' </summary>
    Friend ReadOnly Property Style As IXLStyle
        Get
            If Row = 1 AndAlso LastRow = XLHelper.MaxRowNumber Then Return Sheet.Columns(Column, LastColumn).Style
            Return XLRange.Style
        End Get
    End Property

    Friend ReadOnly Property XLRange As IXLRange
        Get
            Return Sheet.Range(Row, Column, LastRow, LastColumn)
        End Get
    End Property

    Public WriteOnly Property ColumnWidth As Double
        Set(value As Double)
            Sheet.Columns(Column, LastColumn).Width = value
        End Set
    End Property

    Public WriteOnly Property IndentLevel As Integer
        Set(value As Integer)
            Style.Alignment.Indent = value
        End Set
    End Property

    Public WriteOnly Property HorizontalAlignment As Constants
        Set(value As Constants)
            If value = Constants.xlLeft Then Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Left
        End Set
    End Property

    Public WriteOnly Property ShrinkToFit As Boolean
        Set(value As Boolean)
            Style.Alignment.ShrinkToFit = value
        End Set
    End Property

    Public WriteOnly Property NumberFormatLocal As String
        Set(value As String)
            Style.NumberFormat.Format = value
        End Set
    End Property

    Public Sub Merge()
        XLRange.Merge()
    End Sub

    Public Sub UnMerge()
        For Each merged In Sheet.MergedRanges.Where(Function(m) m.RangeAddress.Intersects(XLRange.RangeAddress)).ToList()
            merged.Unmerge()
        Next
    End Sub

    ''' <summary>
    ''' As typed into a cell: a leading apostrophe keeps the rest as text, and text that reads as
    ''' a number becomes that number.
    ''' </summary>
    Public WriteOnly Property Value As Object
        Set(value As Object)
            Dim number As Double
            For Each cell In XLRange.Cells()
                If TypeOf value Is String AndAlso CStr(value).StartsWith("'") Then
                    cell.SetValue(CStr(value).Substring(1))
                    cell.Style.IncludeQuotePrefix = True
                ElseIf TypeOf value Is String AndAlso Not Double.TryParse(value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then
                    cell.SetValue(CStr(value))
                Else
                    cell.SetValue(CDbl(value))
                End If
            Next
        End Set
    End Property
End Class

Public Class Borders
    Private ReadOnly Owner As Range

    Friend Sub New(owner As Range)
        Me.Owner = owner
    End Sub

    ''' <summary>
    ''' Every edge and inner line of the range.
    ''' </summary>
    Public WriteOnly Property LineStyle As XlLineStyle
        Set(value As XlLineStyle)
            Owner.Style.Border.OutsideBorder = Border.ToXL(value)
            Owner.Style.Border.InsideBorder = Border.ToXL(value)
        End Set
    End Property

    Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
        Get
            Return New Border(Owner)
        End Get
    End Property
End Class

''' <summary>
''' The bottom edge of a range, the only one ExcelWork draws alone.
''' </summary>
Public Class Border
    Private ReadOnly Owner As Range

    Friend Sub New(owner As Range)
        Me.Owner = owner
    End Sub

    Public WriteOnly Property LineStyle As XlLineStyle
        Set(value As XlLineStyle)
            Owner.XLRange.LastRow().Style.Border.BottomBorder = ToXL(value)
        End Set
    End Property

    Friend Shared Function ToXL(value As XlLineStyle) As XLBorderStyleValues
        Return If(value = XlLineStyle.xlContinuous, XLBorderStyleValues.Thin, XLBorderStyleValues.None)
    End Function
End Class

Public Enum XlLineStyle
    xlContinuous = 1
    xlLineStyleNone = -4142
End Enum

Public Enum XlBordersIndex
    xlEdgeBottom = 9
End Enum

Public Enum Constants
    xlLeft = -4131
End Enum

Namespace Global
    ''' <summary>
    ''' Stands for System.Runtime.InteropServices.Marshal, whose ReleaseComObject throws under
    ''' Mono for anything that is not COM: the workbook objects here hold nothing to release.
    ''' Being in the global namespace, it is found before that import.
    ''' </summary>
    Public Class Marshal
        Public Shared Function ReleaseComObject(o As Object) As Integer
            If System.Runtime.InteropServices.Marshal.IsComObject(o) Then Return System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
            Return 0
        End Function
    End Class
End Namespace
