''' <summary>
''' Trial period over. JdgFlg is 1 to quit and 2 to enter a licence.
''' </summary>
Public Class Form6

    Public JdgFlg As Integer

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        JdgFlg = 1
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        JdgFlg = 2
        Me.Close()
    End Sub

End Class
