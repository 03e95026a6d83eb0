' Holds a path, sheet name and top cell name as read-write strings, with no checks on what is
' assigned.
Partial Public Class ExcelWork

#Region "汎用変数"
    Property sPath As String
    Property SheetName As String
    Property TopCellName As String

#End Region
End Class
