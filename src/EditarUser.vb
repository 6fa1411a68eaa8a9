''' <summary>
''' Points LastControl at TxtMonto when the form loads and again whenever TxtMonto receives focus.
''' </summary>
Public Class EditarUser
    Private Sub TxtMonto_GotFocus(sender As Object, e As EventArgs) Handles TxtMonto.GotFocus
        LastControl = TxtMonto
    End Sub

    Private Sub EditarUser_Load(sender As Object, e As EventArgs) Handles Me.Load
        LastControl = TxtMonto
    End Sub
End Class
