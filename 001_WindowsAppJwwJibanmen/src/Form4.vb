''' <summary>
''' Where the table is exported.
''' </summary>
Public Class Form4

    ''' <summary>
    ''' 1: a new workbook, 2: an existing workbook, 3: none.
    ''' </summary>
    Public Sub GetFlg(ByRef i As Integer)
        If RadioButton1.Checked Then
            i = 1
        ElseIf RadioButton2.Checked Then
            i = 2
        Else
            i = 3
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

End Class
