''' <summary>
''' Lets the logged-in user change their password, checking the current one first through a MySQL
''' login and then against a central hash. On load, the form shows the user name, and it closes with
''' Cancel if MenuSecurityHelper refuses the change. While the user types, ActualizarIndicador
''' colours the two new-password boxes. Saving validates the fields and verifies the current
''' password. It runs SET PASSWORD on the shared BDTools.cnMySQL only when the MySQL check passed,
''' and then always calls SincronizarHashCentral. Errors in the MySQL step and in the PIN step are
''' logged and do not stop the flow or keep the form open.
''' </summary>
Public Class CambiarPassword

    Private Sub CambiarPassword_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call HtmlString.FormBaccolor(Me)
        LblUserName.Text = BDTools._usuarioLogueado.ToUpper()

        If Not MenuSecurityHelper.PuedeModificarPassword(Nothing) Then
            MessageBox.Show(Me,
                            "El usuario '" & BDTools._usuarioLogueado &
                            "' no tiene privilegios suficientes para modificar su contraseña." & Environment.NewLine &
                            "Contacte al administrador del sistema.",
                            "Acceso denegado",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Setting DialogResult before Close lets a caller using ShowDialog see Cancel, and
            ' Return skips focusing a box on a form that is already closing.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Return
        End If

        TxtActual.Focus()
    End Sub

    Private Sub TxtNueva_TextChanged(sender As Object, e As EventArgs) Handles TxtNueva.TextChanged
        ' Both boxes call the same refresh, because whether they match depends on either text.
        ActualizarIndicador()
    End Sub

    Private Sub TxtConfirma_TextChanged(sender As Object, e As EventArgs) Handles TxtConfirma.TextChanged
        ActualizarIndicador()
    End Sub

    Private Sub ActualizarIndicador()
        ' The checks run in priority order, and the first true branch wins: empty clears
        ' everything, under six characters flags only the new box, a mismatch flags both, and
        ' otherwise both turn green. For example, "abc12" shows the minimum warning, while
        ' "abc123" against "abc12" shows the mismatch.
        If TxtNueva.Text.Length = 0 Then
            LblIndicador.Text = ""
            TxtNueva.BackColor = SystemColors.Window
            TxtConfirma.BackColor = SystemColors.Window
        ElseIf TxtNueva.Text.Length < 6 Then
            LblIndicador.Text = "Mínimo 6 caracteres"
            LblIndicador.ForeColor = Color.OrangeRed
            TxtNueva.BackColor = Color.MistyRose
            TxtConfirma.BackColor = SystemColors.Window
        ElseIf TxtNueva.Text <> TxtConfirma.Text Then
            LblIndicador.Text = "Las contraseñas no coinciden"
            LblIndicador.ForeColor = Color.OrangeRed
            TxtNueva.BackColor = Color.MistyRose
            TxtConfirma.BackColor = Color.MistyRose
        Else
            LblIndicador.Text = "Las contraseñas coinciden ✓"
            LblIndicador.ForeColor = Color.SeaGreen
            TxtNueva.BackColor = Color.Honeydew
            TxtConfirma.BackColor = Color.Honeydew
        End If
    End Sub

    Private Sub CmdGuardar_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        ' --- Validaciones de formulario ---
        If String.IsNullOrWhiteSpace(TxtActual.Text) Then
            MessageBox.Show(Me, "Ingrese su contraseña actual.", "Validación",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TxtActual.Focus()
            Return
        End If

        If TxtNueva.Text.Length < 6 Then
            MessageBox.Show(Me, "La nueva contraseña debe tener al menos 6 caracteres.", "Validación",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TxtNueva.Focus()
            Return
        End If

        If TxtNueva.Text <> TxtConfirma.Text Then
            MessageBox.Show(Me, "Las contraseñas no coinciden.", "Validación",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TxtConfirma.Focus()
            Return
        End If

        If TxtNueva.Text = TxtActual.Text Then
            MessageBox.Show(Me, "La nueva contraseña no puede ser igual a la actual.", "Validación",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TxtNueva.Focus()
            Return
        End If

        ' --- Verificar contraseña actual ---
        Dim cnPrevia = BDTools.cnMySQL, cadenaPrevia As String = BDTools.DBconnSTR
        ' The typed current password is tested by logging in to MySQL with it. Val turns a
        ' non-numeric port text into 0. The resulting flag also decides later whether SET PASSWORD
        ' runs.
        Dim claveActualOk As Boolean = BDTools.Conectar(Declaraciones.ServerIPBD, BDTools._usuarioLogueado, TxtActual.Text, Declaraciones.BDNom, CInt(Val(Declaraciones.Puerto)), False)
        ' Conectar deja cnMySQL en la conexión que no abrió: la sesión sigue en la que tenía.
        If Not claveActualOk Then BDTools.cnMySQL = cnPrevia : BDTools.DBconnSTR = cadenaPrevia

        ' Fallback: hash central, no depende de MySQL.
        If Not claveActualOk AndAlso Not LoginCentral.ValidarClaveCentral(BDTools._usuarioLogueado, TxtActual.Text) Then
            ' This is reached only when both checks reject the password, because AndAlso skips the
            ' central check once MySQL has accepted it.
            MessageBox.Show(Me, "La contraseña actual es incorrecta.", "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            TxtActual.Clear()
            TxtActual.Focus()
            Return
        End If

        ' --- Cambiar contraseña ---
        Try
            Dim nuevaPass As String = TxtNueva.Text
            Dim actualPass As String = TxtActual.Text

            ' 1) MySQL (solo si la sesión está conectada a la BD).
            If claveActualOk Then
                ' The inner Try keeps a MySQL failure from reaching the outer Catch, so the
                ' central hash is still updated and the success message is still shown.
                Try
                    Using comm As New MySql.Data.MySqlClient.MySqlCommand()
                        comm.Connection = BDTools.cnMySQL
                        ' SET PASSWORD with no FOR clause changes the account of the connection it
                        ' runs on, here the session's BDTools.cnMySQL.
                        comm.CommandText = "SET PASSWORD = PASSWORD(@nueva)"
                        comm.Parameters.AddWithValue("@nueva", nuevaPass)
                        comm.ExecuteNonQuery()
                    End Using

                    ' The saved connection string is updated so that later reconnects use the new
                    ' password. Replace changes something only if the exact text "Password=<old>;"
                    ' appears; otherwise the string stays as it was.
                    BDTools.DBconnSTR = BDTools.DBconnSTR.Replace("Password=" & actualPass & ";", "Password=" & nuevaPass & ";")
                Catch exMySql As Exception
                    ' No bloqueamos el cambio: se registra el error y se sigue con el hash central.
                    EventLogHelper.LogError("CambiarPassword: no se pudo cambiar la clave de MySQL", exMySql,
                                            $"usuario={BDTools._usuarioLogueado}")
                End Try
            End If

            ' 2) Hash centralizado.
            Dim advertencia As String = SincronizarHashCentral(nuevaPass)

            ' advertencia is empty unless the central update threw, so only then does the success
            ' text get the warning added.
            MessageBox.Show(Me, "Contraseña actualizada correctamente." & advertencia, "Listo",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' 3) PIN de acceso rápido (opcional).
            Try
                ' The PIN offer has its own Try so that a failure there is only logged, and the
                ' form still closes after a password change that succeeded.
                If MessageBox.Show(Me,
                                   "¿Desea crear un PIN de acceso rápido para entrar sin escribir usuario y contraseña?",
                                   "PIN de acceso rápido",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Using fPin As New frmAsignarPin(BDTools._usuarioLogueado, LblUserName.Text)
                        fPin.ShowDialog(Me)
                    End Using
                End If
            Catch ex As Exception
                EventLogHelper.LogError("CambiarPassword: no se pudo abrir la asignación de PIN", ex, BDTools._usuarioLogueado)
            End Try

            ' An exception that escapes the steps above goes to the Catch below instead, which
            ' shows the error and leaves the form open for another try.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(Me, "Error al cambiar la contraseña: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza el hash SHA-256 del usuario en la BD central para que el
    ''' acceso quede sincronizado con la contraseña nueva. Devuelve un mensaje
    ''' de advertencia (vacío si todo salió bien) para mostrárselo al usuario.
    ''' No detiene el flujo: el local cambió bien aunque el central falle.
    ''' </summary>
    Private Function SincronizarHashCentral(ByVal nuevaPass As String) As String
        Try
            ' With no user name there is no row to match, so this returns the same empty text as a
            ' success.
            If String.IsNullOrWhiteSpace(BDTools._usuarioLogueado) Then Return ""

            Dim hashNuevo As String = LoginCentral.Sha256Hex(nuevaPass)
            ' This connection uses fixed credentials against the sociedades database rather than
            ' the user's own, so it works whether or not the MySQL check passed. Connection
            ' Timeout=5 limits how long an unreachable server can delay the save.
            Dim cs As String = $"Server={Declaraciones.ServerIPBD};Database=sociedades;Port={CInt(Val(Declaraciones.Puerto))};" &
                               $"UserID=nanouser;Password={CredencialesBD.ClaveBD};SslMode=Required;" &
                               "Connection Timeout=5;Charset=utf8mb4;"

            Using cn As New MySql.Data.MySqlClient.MySqlConnection(cs)
                cn.Open()
                Dim af As Integer
                ' The UPDATE finds the global user through tbl_accesos by local user name. Along
                ' with the new hash, it clears login attempts and the lockout and resets the
                ' must-change flag.
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "UPDATE tbl_usuarios_globales g " &
                    "  JOIN tbl_accesos a ON a.id_usuario_global = g.id " &
                    "   SET g.password_hash = @h, g.login_attempts = 0, g.lockout_time = NULL, " &
                    "       g.debe_cambiar_password = 0 " &
                    " WHERE a.id_usuario_local = @u", cn)
                    cmd.Parameters.AddWithValue("@h", hashNuevo)
                    cmd.Parameters.AddWithValue("@u", BDTools._usuarioLogueado)
                    af = cmd.ExecuteNonQuery()
                End Using

                ' Sin fila vinculada: el usuario entra solo por MySQL, nada que sincronizar.
                If af = 0 Then Return ""
            End Using
            ' Zero and non-zero affected rows both end in empty text; only an exception produces a
            ' warning.
            Return ""

        Catch ex As Exception
            EventLogHelper.LogError("CambiarPassword: no se pudo sincronizar el hash central", ex,
                                    $"usuario={BDTools._usuarioLogueado}")
            ' The two line breaks leave a blank line between the success text and this warning.
            Return vbCrLf & vbCrLf &
                   "ATENCIÓN: se cambió la contraseña de la base de datos, pero no se pudo actualizar la del acceso centralizado. " &
                   "Avise a soporte antes de cerrar sesión."
        End Try
    End Function

    Private Sub CmdCancelar_Click(sender As Object, e As EventArgs) Handles CmdCancelar.Click
        Me.Close()
    End Sub

    Private Sub CambiarPassword_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Close does not dispose a form shown with ShowDialog, so disposing here releases it after
        ' every way of closing.
        Me.Dispose()
    End Sub
End Class
