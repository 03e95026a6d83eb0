''' <summary>
''' The sheet and the top-left cell of the table in an existing workbook.
''' </summary>
Public Class Form5

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

End Class
