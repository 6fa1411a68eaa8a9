''' <summary>
''' Disposes itself when closed; the Password1 load handler does nothing.
''' </summary>
Public Class PasswordUser
    Private Sub PasswordUser_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    Private Sub Password1_Load(sender As Object, e As EventArgs) Handles Password1.Load

    End Sub
End Class
