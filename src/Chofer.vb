' A docked WinForms editor for one row of tbl_transportistas. CargarCamionPorId fills the fields
' and lblId from the database. BtnGuardar_Click runs ValidarCampos first. It then either updates
' or inserts, depending on whether lblId holds a positive id. Both writes bind their values
' through AsignarParametros, and the form closes only after a save that did not throw. The
' KeyPress handlers filter typed characters only, so ValidarCampos still checks the final text.
Imports MySql.Data.MySqlClient
Imports System.Text.RegularExpressions

Public Class Chofer
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private Sub BtnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If ValidarCampos() Then
            Try
                Dim idActual As Integer
                ' An empty or non-numeric label, or an id of 0 or less, means a new record. For
                ' example, "15" updates row 15, while "" inserts.
                If Integer.TryParse(lblId.Text, idActual) AndAlso idActual > 0 Then
                    ActualizarTransportista(idActual)
                Else
                    InsertarTransportista()
                End If

                ' An insert whose id could not be read only shows a warning and does not throw, so
                ' this success message still appears after it.
                MessageBox.Show("Datos guardados correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Me.DialogResult = DialogResult.OK
                Me.Close()
            Catch ex As Exception
                ' Insert and update failures arrive already wrapped, so the text reads "Error al
                ' guardar: Error al insertar transportista: …". The form stays open so the user
                ' can retry.
                MessageBox.Show("Error al guardar: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub InsertarTransportista()
        Try
            Using conn As New MySqlConnection(cnString)
                conn.Open()
                ' The trailing SELECT runs on the same connection, so LAST_INSERT_ID() returns the
                ' id generated by this INSERT. The INSERT yields no result set, so ExecuteScalar
                ' reads that id.
                Dim query As String = "INSERT INTO tbl_transportistas (Nombres, Apellidos, Titulo, Licencia, Identificacion, Tipo, email, Estado) VALUES (@Nombres, @Apellidos, @Titulo, @Licencia, @Identificacion, @Tipo, @email, @Estado); SELECT LAST_INSERT_ID();"
                Using cmd As New MySqlCommand(query, conn)
                    AsignarParametros(cmd)
                    Dim insertedId As Object = cmd.ExecuteScalar()
                    If insertedId IsNot Nothing AndAlso Not IsDBNull(insertedId) Then
                        ' Storing the new id makes any later save on this form take the update
                        ' path instead of inserting a duplicate.
                        lblId.Text = Convert.ToInt32(insertedId).ToString()
                    Else
                        MessageBox.Show("No se pudo obtener el ID insertado.", "Advertencia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' The original exception is kept as the inner exception so its details survive the
            ' rethrow.
            Throw New Exception("Error al insertar transportista: " & ex.Message, ex)
        End Try
    End Sub

    Private Sub ActualizarTransportista(id As Integer)
        Try
            Using conn As New MySqlConnection(cnString)
                conn.Open()
                Dim query As String = "UPDATE tbl_transportistas SET Nombres = @Nombres, Apellidos = @Apellidos, Titulo = @Titulo, Licencia = @Licencia, Identificacion = @Identificacion, Tipo = @Tipo, email = @email, Estado = @Estado WHERE id = @id"
                Using cmd As New MySqlCommand(query, conn)
                    AsignarParametros(cmd)
                    ' The @id parameter is added after the shared parameters because only the
                    ' UPDATE uses it.
                    cmd.Parameters.AddWithValue("@id", id)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Throw New Exception("Error al actualizar transportista: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The INSERT and UPDATE both call this, so they write the same columns. Titulo and Tipo are
    ''' always fixed constants, so saving a loaded row overwrites whatever those columns held.
    ''' Estado becomes 1 or 0 from the checkbox.
    ''' </summary>
    Private Sub AsignarParametros(cmd As MySqlCommand)
        cmd.Parameters.AddWithValue("@Nombres", TxtNombres.Text.Trim())
        cmd.Parameters.AddWithValue("@Apellidos", TxtApellidos.Text.Trim())
        cmd.Parameters.AddWithValue("@Titulo", "Chofer")
        cmd.Parameters.AddWithValue("@Licencia", TxtLicencia.Text.Trim())
        ' Identificacion is not checked in ValidarCampos, so it may be saved empty.
        cmd.Parameters.AddWithValue("@Identificacion", txtDNI.Text.Trim())
        cmd.Parameters.AddWithValue("@Tipo", "1")
        cmd.Parameters.AddWithValue("@email", TxtEmail.Text.Trim())
        cmd.Parameters.AddWithValue("@Estado", If(ChkActivo.Checked, 1, 0))
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure, which shows a message and focuses
    ''' that field. The license format check is a warning the user may override, not a hard rule.
    ''' </summary>
    Private Function ValidarCampos() As Boolean
        ' Nombres obligatorio
        If String.IsNullOrWhiteSpace(TxtNombres.Text) Then
            MessageBox.Show("Los nombres son obligatorios", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            TxtNombres.Focus()
            Return False
        End If

        ' Apellidos obligatorio
        If String.IsNullOrWhiteSpace(TxtApellidos.Text) Then
            MessageBox.Show("Los apellidos son obligatorios", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            TxtApellidos.Focus()
            Return False
        End If

        ' Licencia de conducir obligatoria
        If String.IsNullOrWhiteSpace(TxtLicencia.Text) Then
            MessageBox.Show("La licencia es obligatoria", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            TxtLicencia.Focus()
            Return False
        End If

        ' Formato estandar de licencia: 1 letra + 8 digitos.
        ' Si no coincide, preguntar al usuario antes de guardar.
        Dim licNorm As String = TxtLicencia.Text.Trim().ToUpperInvariant()
        ' One letter followed by exactly eight digits. For example, " q12345678 " trims and
        ' uppercases to "Q12345678", which matches, and that normalized text is written back to
        ' the box.
        Dim LIC_PATTERN As String = "^[A-Z][0-9]{8}$"
        If Not Regex.IsMatch(licNorm, LIC_PATTERN) Then
            Dim rLic = MessageBox.Show(
                "El formato de la licencia no parece estándar peruano " &
                "(1 letra + 8 dígitos, ej: Q63410012)." & vbCrLf & vbCrLf &
                $"Valor actual: '{TxtLicencia.Text}'" & vbCrLf & vbCrLf &
                "SUNAT puede rechazar o devolver observación 4412 al " &
                "validar contra MTC." & vbCrLf &
                "¿Guardar de todas formas?",
                "Validación licencia",
                MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' If the user answers Yes, the nonstandard text is kept as typed and is only trimmed
            ' when saved.
            If rLic = DialogResult.No Then
                TxtLicencia.Focus()
                Return False
            End If
        Else
            ' Normalizar a uppercase
            TxtLicencia.Text = licNorm
        End If

        ' Validar formato email si tiene valor
        If Not String.IsNullOrWhiteSpace(TxtEmail.Text) Then
            ' Patrón básico pero efectivo para emails
            Dim pattern As String = "^\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*$"
            ' The email is tested untrimmed, so surrounding spaces make it fail even though the
            ' saved value is trimmed. A blank email is allowed.
            If Not Regex.IsMatch(TxtEmail.Text, pattern) Then
                MessageBox.Show("Formato de email inválido", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TxtEmail.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' This handler and txtDNI_KeyPress are both attached to txtDNI.KeyPress. Each one can only set
    ''' Handled to True, so the combined effect also rejects the dot and leaves digits and backspace
    ''' (Chr(8)).
    ''' </summary>
    Private Sub CamposNumericos_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtDNI.KeyPress
        ' Solo permitir números y punto decimal para campos numéricos
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "." AndAlso e.KeyChar <> Chr(8) Then
            e.Handled = True
        End If

        ' Evitar múltiples puntos decimales
        If e.KeyChar = "." AndAlso CType(sender, TextBox).Text.Contains(".") Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtDNI_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtDNI.KeyPress
        ' Solo permitir números (sin puntos)
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> Chr(8) Then
            e.Handled = True
        End If
    End Sub

    ' TxtLicencia: solo letras (auto uppercase al teclear), digitos, guion
    Private Sub TxtLicencia_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TxtLicencia.KeyPress
        ' Letters are uppercased before the filter below. Any Unicode letter passes here, but only
        ' A–Z can satisfy the pattern in ValidarCampos.
        If Char.IsLetter(e.KeyChar) Then
            e.KeyChar = Char.ToUpper(e.KeyChar)
        End If
        ' A hyphen is accepted here but is not in the standard pattern, so hyphenated licenses
        ' lead to the save-confirmation prompt.
        If Not Char.IsLetterOrDigit(e.KeyChar) AndAlso e.KeyChar <> "-" AndAlso e.KeyChar <> Chr(8) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Titulo and Tipo are not loaded into the form. If no row matches, the fields keep their
    ''' current values and lblId is unchanged.
    ''' </summary>
    Public Sub CargarCamionPorId(id As Integer)
        Using conn As New MySqlConnection(cnString)
            conn.Open()

            Dim query As String = "SELECT * FROM tbl_transportistas WHERE id = @id"

            Using cmd As New MySqlCommand(query, conn)
                cmd.Parameters.AddWithValue("@id", id)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        lblId.Text = reader("id").ToString()
                        txtDNI.Text = reader("Identificacion").ToString()
                        TxtLicencia.Text = reader("Licencia").ToString()
                        TxtNombres.Text = reader("Nombres").ToString()
                        TxtEmail.Text = reader("Email").ToString()
                        TxtApellidos.Text = reader("Apellidos").ToString()
                        ' Any Estado other than 1 unchecks the box, and a later save then stores
                        ' 0.
                        ChkActivo.Checked = Convert.ToInt32(reader("Estado")) = 1
                    Else
                        MessageBox.Show("No se encontró el chofer con ID: " & id, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End Using
            End Using
        End Using
    End Sub

End Class
