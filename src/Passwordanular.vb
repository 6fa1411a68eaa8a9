''' <summary>
''' A password-change form that checks the current password on every keystroke. Each change in
''' TxtPassact queries mysql.user for the logged-in user with that password. A match turns the box
''' green, keeps the CURRENT_USER() value in UsuarioPass and enables the new-password boxes.
''' Otherwise the box turns red, UsuarioPass is cleared and those boxes are disabled. The new and
''' repeat boxes share one comparison handler, and each GotFocus handler records the focused box in
''' LastControl.
''' </summary>
Public Class Passwordanular
    Private Sub TxtPassact_GotFocus(sender As Object, e As EventArgs) Handles TxtPassact.GotFocus
        LastControl = TxtPassact
    End Sub

    Private Sub TxtPassnew_GotFocus(sender As Object, e As EventArgs) Handles TxtPassnew.GotFocus
        LastControl = TxtPassnew
    End Sub

    Private Sub TxtRepePas_GotFocus(sender As Object, e As EventArgs) Handles TxtRepePas.GotFocus
        LastControl = TxtRepePas
    End Sub

    ''' <summary>
    ''' Any nonzero estado enables both boxes, and zero disables them.
    ''' </summary>
    Private Sub Textos(ByVal estado As Integer)
        TxtPassnew.Enabled = estado <> 0
        TxtRepePas.Enabled = estado <> 0
    End Sub

    Private Shared Function TextoSql(ByVal valor As String) As String
        ' Nothing becomes an empty string, and backslashes are doubled before quotes, so a\'b
        ' becomes a\\''b.
        Return If(valor, "").Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub TxtPassact_TextChanged(sender As Object, e As EventArgs) Handles TxtPassact.TextChanged
        Dim dsuser As New DataSet
        dsuser = CargaDS("select CURRENT_USER()  from mysql.user where user='" & TextoSql(_usuarioLogueado) & "' and password=Password('" & TextoSql(TxtPassact.Text) & "')")
        ' Any returned row counts as a match, and only the first column of the first row is kept.
        If dsuser.Tables(0).Rows.Count > 0 Then
            TxtPassact.BackColor = Color.Green
            UsuarioPass = dsuser.Tables(0).Rows(0).Item(0).ToString()
            Textos(1)
        Else
            TxtPassact.BackColor = Color.Red
            UsuarioPass = ""
            Textos(0)
        End If
    End Sub

    Private Sub TxtRepePas_TextChanged(sender As Object, e As EventArgs) Handles TxtRepePas.TextChanged
        ' Two empty boxes also count as equal and turn green.
        If TxtPassnew.Text = TxtRepePas.Text Then
            TxtPassnew.BackColor = Color.GreenYellow
            TxtRepePas.BackColor = Color.GreenYellow
        Else
            TxtPassnew.BackColor = Color.Red
            TxtRepePas.BackColor = Color.Red
        End If
    End Sub

    Private Sub TxtPassnew_TextChanged(sender As Object, e As EventArgs) Handles TxtPassnew.TextChanged
        ' Reusing the comparison means that editing either box refreshes the colours of both.
        TxtRepePas_TextChanged(sender, e)

    End Sub
End Class
