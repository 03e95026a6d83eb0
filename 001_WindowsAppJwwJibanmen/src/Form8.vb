''' <summary>
''' Drawing settings for AutoCAD. Cancelflg is 0 when confirmed and 1 when cancelled.
''' </summary>
Public Class Form8

    Public Cancelflg As Integer

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Cancelflg = 0
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Cancelflg = 1
        Me.Close()
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        TextBox7.Enabled = CheckBox2.Checked
        Label13.Visible = CheckBox2.Checked
    End Sub

End Class
