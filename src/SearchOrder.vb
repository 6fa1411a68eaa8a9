''' <summary>
''' Passes the client box text to BDTools.OrdenesLoad on every edit, so results refresh as the user
''' types, and closes the form when Escape reaches its KeyDown handler.
''' </summary>
Public Class SearchOrder
    Private Sub TxtCliente_TextChanged(sender As Object, e As EventArgs) Handles TxtCliente.TextChanged
        BDTools.OrdenesLoad(TxtCliente.Text)
    End Sub

    Private Sub SearchOrder_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub SearchOrder_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        MyBase.Dispose()
    End Sub

    Private Sub SearchOrder_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
End Class
