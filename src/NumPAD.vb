' An on-screen keypad that types into LastControl. Each button appends its caption, backspace
' removes the last character, and Enter may change the password of the current MySQL account.
' Entrar does this only while PasswordUser is named "PasswordUser", and only after a Yes
' confirmation.
Imports MetroFramework

Public Class NumPAD
    Private vData As String = ""

    Public Sub NumericMouseUp(sender As Object, e As EventArgs) Handles cmddiv.Click, CmdMul.Click, Cmdmen.Click, Cmd7.Click, Cmd8.Click, Cmd9.Click, CmdMas.Click, Cmd4.Click, Cmd5.Click, Cmd6.Click, Cmdent.Click, Cmd1.Click, Cmd2.Click, Cmd3.Click, Cmd0.Click, Cmdpun.Click
        ' Cmdent shares this handler, so it is checked first; otherwise its caption would be
        ' typed.
        If sender Is Cmdent Then
            Entrar()
        Else
            LastControl.Text += sender.text
        End If
    End Sub

    Private Sub CmdBack_Click(sender As Object, e As EventArgs) Handles CmdBack.Click
        ' On empty text, Substring(0, -1) throws, and On Error Resume Next leaves the text
        ' unchanged.
        On Error Resume Next
        LastControl.Text = LastControl.Text.Substring(0, LastControl.Text.Length - 1)
    End Sub

    Public Sub Entrar()
        If PasswordUser.Name = "PasswordUser" Then
            ' The typed text is kept exactly as entered, escaped for the SQL string literal.
            If LastControl.Text = "" Then Exit Sub
            Dim AuxNewPass As String = Replace(Replace(LastControl.Text, "\", "\\"), "'", "''")
            If MessageBox.Show(Main, "¿Desea modificar su contraseña de todas formas?", "Confirmar cambio", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Dim ds As New DataSet
                ' The inner SUBSTRING_INDEX keeps the part of current_user() before '@'. For
                ' example, "bob@localhost" gives "bob", so every host row for that user gets the
                ' new password.
                ds = CargaDS("select user, host  from mysql.user where user=SUBSTRING_INDEX(SUBSTRING_INDEX(current_user(), '@', 1), ' ', -1)")
                If ds.Tables(0).Rows.Count > 0 Then
                    For Each olRow In ds.Tables(0).Rows
                        UpdateRegistrosS("SET PASSWORD FOR '" & Replace(Replace(CStr(olRow("user")), "\", "\\"), "'", "''") & "'@'" & Replace(Replace(CStr(olRow("host")), "\", "\\"), "'", "''") & "' = PASSWORD('" & AuxNewPass & "');")
                    Next
                End If
                ds.Dispose()
                UpdateRegistrosS("FLUSH PRIVILEGES;")
                ' This closes only after a Yes; answering No keeps the form open.
                PasswordUser.Close()
            End If
        End If
    End Sub
End Class
