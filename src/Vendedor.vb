' Registers or edits a seller in tbl_vendedores, keyed by the digits typed into TxtDNI. Clicking
' save runs ValidarCampos, then InsertarVendedor. That method counts rows with the DNI and either
' inserts or hands off to ActualizarVendedor, which checks existence again and updates. Every
' database step opens its own connection from BDTools.cnString. CargarVendedorPorId fills the
' fields from an existing row, so a later save takes the update path because the DNI already
' exists. Each successful write closes the form.
Imports MySql.Data.MySqlClient
Imports System.Text.RegularExpressions
Public Class Vendedor

#Region "Funciones Básicas"

    ''' <summary>
    ''' Resets the fields for a new entry and turns DNI input back on.
    ''' </summary>
    Public Sub LimpiarFormulario()
        TxtDNI.Text = ""
        TxtNombres.Text = ""
        TxtEmail.Text = ""
        ChkActivo.Checked = True  ' Puedes poner false si prefieres iniciar desactivado
        TxtDNI.Enabled = True
    End Sub
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If ValidarCampos() Then
            InsertarVendedor()
        End If
    End Sub

    ''' <summary>
    ''' Works as an upsert on the typed DNI. When a row already exists, it hands off to
    ''' ActualizarVendedor, which reads the form values again.
    ''' </summary>
    Private Sub InsertarVendedor()
        ' Capturar los valores del formulario
        Dim dni As String = TxtDNI.Text.Trim()
        Dim nombres As String = TxtNombres.Text.Trim()
        Dim email As String = TxtEmail.Text.Trim()
        Dim estado As Integer = If(ChkActivo.Checked, 1, 0)

        ' ValidarCampos already rejects a blank DNI, so this check only matters when the method is
        ' reached another way.
        If dni = "" Then
            MessageBox.Show("Ingrese un DNI válido.")
            Exit Sub
        End If

        ' Abrir la conexión a la base de datos
        Using conn As New MySqlConnection(BDTools.cnString)
            conn.Open()

            ' Verificar si el vendedor ya existe
            Dim query As String = "SELECT COUNT(*) FROM tbl_vendedores WHERE id = @id"
            Using cmd As New MySqlCommand(query, conn)
                cmd.Parameters.AddWithValue("@id", dni)

                Dim existe As Integer = Convert.ToInt32(cmd.ExecuteScalar())

                If existe > 0 Then
                    ' El vendedor ya existe, se debe actualizar
                    conn.Close() ' Cerrar antes de llamar a actualizar
                    ActualizarVendedor()
                    Exit Sub
                End If
            End Using

            ' Si no existe, insertar nuevo vendedor
            Dim query1 As String = "INSERT INTO tbl_vendedores (id, Nombres, Email, Estado) VALUES (@id, @nombres, @email, @estado)"
            Using cmd As New MySqlCommand(query1, conn)
                cmd.Parameters.AddWithValue("@id", dni)
                cmd.Parameters.AddWithValue("@nombres", nombres)
                cmd.Parameters.AddWithValue("@email", email)
                cmd.Parameters.AddWithValue("@estado", estado)
                cmd.ExecuteNonQuery()
                MessageBox.Show("Vendedor registrado correctamente.")
                ' Closing inside the Using blocks is fine, since the command and connection are
                ' disposed as the blocks end.
                Me.Close() ' Cerrar la ventana después de insertar
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Checks existence again because it can run on its own. A missing row gets a message and is
    ''' never inserted here.
    ''' </summary>
    Private Sub ActualizarVendedor()
        ' Capturar los valores del formulario
        Dim dni As String = TxtDNI.Text.Trim()
        Dim nombres As String = TxtNombres.Text.Trim()
        Dim email As String = TxtEmail.Text.Trim()
        Dim estado As Integer = If(ChkActivo.Checked, 1, 0)

        If dni = "" Then
            MessageBox.Show("Ingrese un DNI válido.")
            Exit Sub
        End If

        ' Abrir la conexión a la base de datos
        Using conn As New MySqlConnection(BDTools.cnString)
            conn.Open()

            ' Verificar si el vendedor existe
            Dim query As String = "SELECT COUNT(*) FROM tbl_vendedores WHERE id = @id"
            Using cmd As New MySqlCommand(query, conn)
                cmd.Parameters.AddWithValue("@id", dni)

                Dim existe As Integer = Convert.ToInt32(cmd.ExecuteScalar())

                If existe = 0 Then
                    MessageBox.Show("El vendedor no existe. No se puede actualizar.")
                    ' Leaving here disposes the command and the connection through their Using
                    ' blocks.
                    Exit Sub
                End If
            End Using

            ' Si existe, actualizar los datos
            Dim query_2 As String = "UPDATE tbl_vendedores SET Nombres = @nombres, Email = @email, Estado = @estado WHERE id = @id"
            Using cmd As New MySqlCommand(query_2, conn)
                cmd.Parameters.AddWithValue("@id", dni)
                cmd.Parameters.AddWithValue("@nombres", nombres)
                cmd.Parameters.AddWithValue("@email", email)
                cmd.Parameters.AddWithValue("@estado", estado)
                cmd.ExecuteNonQuery()
                MessageBox.Show("Datos del vendedor actualizados correctamente.")
                Me.Close() ' Cerrar la ventana después de actualizar
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Checks DNI, then Nombres, then Email, and stops at the first failure with a warning and
    ''' focus on that field. An empty Email passes.
    ''' </summary>
    Private Function ValidarCampos() As Boolean
        ' Validación del campo DNI
        If String.IsNullOrWhiteSpace(TxtDNI.Text) Then
            MessageBox.Show("La licencia es obligatoria", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TxtDNI.Focus()
            Return False
        End If

        ' Validación del campo Nombres
        If String.IsNullOrWhiteSpace(TxtNombres.Text) Then
            MessageBox.Show("Los nombres son obligatorios", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TxtNombres.Focus()
            Return False
        End If

        ' Validación del campo Email (formato correcto de correo electrónico)
        If Not String.IsNullOrWhiteSpace(TxtEmail.Text) Then
            Dim emails As String() = TxtEmail.Text.Split(","c) ' Separar por coma
            ' Requires a local part of letters, digits and ._%+-, then "@", a domain, a dot, and
            ' at least two letters.
            Dim emailPattern As String = "^[A-Za-z0-9._%+-]+@[A-Za-z0-9.-]+\.[A-Za-z]{2,}$"
            For Each email As String In emails
                Dim trimmedEmail As String = email.Trim()
                If Not Regex.IsMatch(trimmedEmail, emailPattern) Then
                    MessageBox.Show("Formato de email inválido: " & trimmedEmail, "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    TxtEmail.Focus()
                    Return False
                End If
            Next
        End If

        ' Si todas las validaciones pasan
        Return True
    End Function


    Private Sub txtDNI_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtDNI.KeyPress
        ' Solo permitir números
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> ControlChars.Back Then
            e.Handled = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fills the fields from the row with this id. If none is found, it shows an error and leaves
    ''' the fields unchanged.
    ''' </summary>
    Public Sub CargarVendedorPorId(id As String)
        Using conn As New MySqlConnection(BDTools.cnString)
            conn.Open()
            Dim query As String = "SELECT * FROM tbl_vendedores WHERE id = @id"
            Using cmd As New MySqlCommand(query, conn)
                cmd.Parameters.AddWithValue("@id", id)

                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        TxtDNI.Text = reader("Id").ToString() ' Asigna el DNI/ID
                        TxtNombres.Text = reader("Nombres").ToString() ' Asigna los Nombres
                        TxtEmail.Text = reader("Email").ToString() ' Asigna el Email
                        ' Only a stored value of exactly 1 checks the box; any other number clears
                        ' it.
                        ChkActivo.Checked = Convert.ToInt32(reader("Estado")) = 1 ' Asigna el Estado
                    Else
                        MessageBox.Show("No se encontró el vendedor con ID: " & id, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End Using
            End Using
        End Using
    End Sub

End Class
