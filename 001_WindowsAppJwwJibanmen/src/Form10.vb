''' <summary>
''' Shown when the heights differ by more than 3 m: split the lot or not. Cancelflg is 0 when
''' confirmed and 1 when cancelled.
''' </summary>
Public Class Form10

    Public Cancelflg As Integer

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Cancelflg = 0
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Cancelflg = 1
        Me.Close()
    End Sub

End Class
