''' <summary>
''' Licence entry. JdgFlg is 1 when confirmed and 0 when cancelled.
''' </summary>
Public Class Form7

    Public JdgFlg As Integer

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        JdgFlg = 1
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        JdgFlg = 0
        Me.Close()
    End Sub

End Class
