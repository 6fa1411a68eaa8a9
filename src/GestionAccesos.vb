' Lets an administrator or manager link global users to per-company local accounts in the central
' database and maintain those links. After the manager check on load, the form fills the role and
' company combos and the user grid. Selecting a user stores its id in _idGlobalSel and loads that
' user's access rows. Selecting an access row copies its channel and role into the combos. The
' save, revoke, reactivate and add buttons each pass a parameterized statement to Ejecutar, which
' runs it and reloads the access grid for the user still held in _idGlobalSel.
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

Public Class GestionAccesos
    ''' <summary>
    ''' Zero means no user is selected: btnAgregar_Click refuses to insert and Ejecutar skips the
    ''' reload while it is zero.
    ''' </summary>
    Private _idGlobalSel As Integer = 0   ' id_global del U/S actualmente seleccionado

    Private Sub GestionAccesos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not Edocument.AcesoGerente() Then
            MessageBox.Show("Solo Administrador/Gerencia puede gestionar los accesos.",
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' BeginInvoke queues the close to run after Load finishes, and the Return skips all
            ' data loading for a user without access.
            BeginInvoke(Sub() Me.Close())
            Return
        End If
        CargarCombos()
        CargarUsuarios()
    End Sub

    Private Function NuevaConexion() As MySqlConnection
        ' Each call builds a new, unopened connection from LoginCentral.CadenaSociedades; every
        ' caller opens it and disposes it through Using.
        Return New MySqlConnection(LoginCentral.CadenaSociedades())
    End Function

    Private Sub CargarCombos()
        cboCanal.Items.Clear()
        ' btnGuardar_Click sends cboCanal.Text, so these three items are only the offered choices,
        ' not a restriction on what gets written.
        cboCanal.Items.AddRange({"POS", "WEB", "AMBOS"})

        Dim dtRoles As New DataTable()
        Dim dtEmp As New DataTable()
        ' Errors here are only logged, with no message to the user; the combos are then built from
        ' whatever rows were read, so an empty role table leaves only the "(sin rol)" entry.
        Try
            Using cn = NuevaConexion()
                cn.Open()
                Using da As New MySqlDataAdapter(
                        "SELECT nombre FROM tbl_roles WHERE estado=1 ORDER BY nombre", cn)
                    da.Fill(dtRoles)
                End Using
                Using da As New MySqlDataAdapter(
                        "SELECT id, IFNULL(Nombre,id) AS nom FROM tbl_empresas WHERE estado=1 ORDER BY nom", cn)
                    da.Fill(dtEmp)
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("GestionAccesos.CargarCombos", ex, Nothing)
        End Try

        cboRol.Items.Clear()
        ' Index 0 is the placeholder, which RolSeleccionado turns into a database NULL.
        cboRol.Items.Add("(sin rol)")
        For Each r As DataRow In dtRoles.Rows
            cboRol.Items.Add(r("nombre").ToString())
        Next
        cboRol.SelectedIndex = 0

        ' cboEmpresa muestra "Nombre (id_empresa)" pero el valor interno (SelectedValue)
        ' sigue siendo id_empresa, que es lo que viaja a la BD y al LEFT JOIN.
        dtEmp.Columns.Add("display", GetType(String))
        For Each r As DataRow In dtEmp.Rows
            ' For example, a row with nom "Norte" and id "E01" is shown as "Norte  (E01)".
            r("display") = String.Format("{0}  ({1})", r("nom"), r("id"))
        Next
        cboEmpresa.DataSource = dtEmp
        cboEmpresa.DisplayMember = "display"
        cboEmpresa.ValueMember = "id"
        ' With no selection, SelectedValue is Nothing, which btnAgregar_Click treats as no company
        ' chosen.
        cboEmpresa.SelectedIndex = -1
    End Sub

    Private Sub CargarUsuarios()
        Dim dt As New DataTable()
        ' Wrapping the trimmed text in % matches it anywhere in the email or name; an empty box
        ' gives "%%", which returns every user with a non-null email or name, up to the 500-row
        ' limit.
        Dim filtro As String = "%" & txtBuscar.Text.Trim() & "%"
        Try
            Using cn = NuevaConexion()
                cn.Open()
                ' Lista maestra de usuarios de la BD central: admins y no-admins, activos e inactivos.
                Using da As New MySqlDataAdapter(
                        "SELECT id, email, nombre, is_admin AS admin, estado " &
                        "FROM tbl_usuarios_globales " &
                        "WHERE email LIKE @f OR nombre LIKE @f " &
                        "ORDER BY nombre LIMIT 500", cn)
                    da.SelectCommand.Parameters.AddWithValue("@f", filtro)
                    da.Fill(dt)
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("GestionAccesos.CargarUsuarios", ex, Nothing)
            MessageBox.Show("No se pudo leer sociedades: " & ex.Message, "NANO Invoice",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The Return leaves the previous grid contents in place when the read fails.
            Return
        End Try
        dgvUsuarios.DataSource = dt
        ' Each column tweak is guarded with Contains because the grid's columns are generated from
        ' the query result.
        If dgvUsuarios.Columns.Contains("id") Then dgvUsuarios.Columns("id").Visible = False
        If dgvUsuarios.Columns.Contains("email") Then dgvUsuarios.Columns("email").HeaderText = "Correo"
        If dgvUsuarios.Columns.Contains("nombre") Then dgvUsuarios.Columns("nombre").HeaderText = "Nombre"
        If dgvUsuarios.Columns.Contains("admin") Then dgvUsuarios.Columns("admin").Width = 55
    End Sub

    ''' <summary>
    ''' Unlike CargarUsuarios, a failed read still binds the empty table, so the grid is cleared
    ''' rather than left showing another user's accesses.
    ''' </summary>
    Private Sub CargarAccesos(idGlobal As Integer)
        Dim dt As New DataTable()
        Try
            Using cn = NuevaConexion()
                cn.Open()
                Using da As New MySqlDataAdapter(
                        "SELECT a.id_empresa, IFNULL(e.Nombre, a.id_empresa) AS empresa, e.BDNom, " &
                        "       a.id_usuario_local, a.canal, IFNULL(a.rol,'') AS rol, a.estado " &
                        "FROM tbl_accesos a " &
                        "LEFT JOIN tbl_empresas e ON e.id = a.id_empresa " &
                        "WHERE a.id_usuario_global = @id ORDER BY empresa", cn)
                    da.SelectCommand.Parameters.AddWithValue("@id", idGlobal)
                    da.Fill(dt)
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("GestionAccesos.CargarAccesos", ex, idGlobal.ToString())
            MessageBox.Show("No se pudo leer los accesos: " & ex.Message, "NANO Invoice",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        dgvAccesos.DataSource = dt
        If dgvAccesos.Columns.Contains("id_empresa") Then dgvAccesos.Columns("id_empresa").Visible = False
        If dgvAccesos.Columns.Contains("empresa") Then dgvAccesos.Columns("empresa").HeaderText = "Empresa"
        If dgvAccesos.Columns.Contains("id_usuario_local") Then dgvAccesos.Columns("id_usuario_local").HeaderText = "Usuario local"
        If dgvAccesos.Columns.Contains("estado") Then dgvAccesos.Columns("estado").Width = 60
        ColorearAccesos()
    End Sub

    ' estado=1 → normal; estado=0 (revocado) → gris, para detectar de un vistazo el rastro dejado.
    Private Sub ColorearAccesos()
        For Each r As DataGridViewRow In dgvAccesos.Rows
            ' Only an estado of exactly 1 counts as active; any other value gets the pale red
            ' background and grey text.
            Dim activo As Boolean = Convert.ToInt32(r.Cells("estado").Value) = 1
            r.DefaultCellStyle.BackColor = If(activo, Color.FromArgb(232, 245, 233), Color.FromArgb(245, 235, 235))
            r.DefaultCellStyle.ForeColor = If(activo, Color.Black, Color.Gray)
        Next
    End Sub

    Private Sub dgvUsuarios_SelectionChanged(sender As Object, e As EventArgs) Handles dgvUsuarios.SelectionChanged
        If dgvUsuarios.CurrentRow Is Nothing Then
            _idGlobalSel = 0
            ' With no current user, the access grid is emptied and the id is reset, which blocks
            ' btnAgregar_Click until a user is chosen again.
            dgvAccesos.DataSource = Nothing
            Return
        End If
        ' The hidden id column supplies the global id, which the add action and the reload after
        ' each write then use.
        _idGlobalSel = Convert.ToInt32(dgvUsuarios.CurrentRow.Cells("id").Value)
        CargarAccesos(_idGlobalSel)
    End Sub

    Private Sub dgvAccesos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvAccesos.SelectionChanged
        Dim fila As DataGridViewRow = FilaAcceso()
        If fila Is Nothing Then
            lblSel.Text = "(sin acceso seleccionado)"
            Return
        End If
        lblSel.Text = $"{fila.Cells("empresa").Value}  ·  {fila.Cells("id_usuario_local").Value}"
        ' The combo shows the stored channel, so Save writes it back unchanged unless the user
        ' picks another one.
        cboCanal.SelectedItem = Convert.ToString(fila.Cells("canal").Value)
        Dim rol As String = Convert.ToString(fila.Cells("rol").Value)
        ' Only roles with estado=1 are loaded, so a stored role outside that set is added here.
        If Not String.IsNullOrEmpty(rol) AndAlso Not cboRol.Items.Contains(rol) Then cboRol.Items.Add(rol)
        ' An empty stored role maps to the placeholder; the next line falls back to index 0 if
        ' this assignment leaves nothing selected.
        cboRol.SelectedItem = If(String.IsNullOrEmpty(rol), "(sin rol)", rol)
        If cboRol.SelectedItem Is Nothing Then cboRol.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Uses the current row first and falls back to the first selected row; Nothing means no access
    ''' is targeted, and each action then returns without doing anything.
    ''' </summary>
    Private Function FilaAcceso() As DataGridViewRow
        If dgvAccesos.CurrentRow IsNot Nothing Then Return dgvAccesos.CurrentRow
        If dgvAccesos.SelectedRows.Count > 0 Then Return dgvAccesos.SelectedRows(0)
        Return Nothing
    End Function

    Private Sub btnRefrescar_Click(sender As Object, e As EventArgs) Handles btnRefrescar.Click
        CargarUsuarios()
    End Sub

    Private Sub txtBuscar_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBuscar.KeyDown
        If e.KeyCode = Keys.Enter Then
            CargarUsuarios()
            ' SuppressKeyPress keeps the Enter key from reaching the text box once the search has
            ' run.
            e.SuppressKeyPress = True
        End If
    End Sub

    ' ── Modificar canal / rol de un acceso ya existente
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim fila As DataGridViewRow = FilaAcceso()
        If fila Is Nothing Then Return
        ' The role is resolved once before the lambda, so the command receives either the role
        ' name or DBNull.
        Dim rolSel As Object = RolSeleccionado()
        ' The row is matched on company and local user only, so the change hits that access row
        ' whichever global user it belongs to.
        Ejecutar("UPDATE tbl_accesos SET canal=@canal, rol=@rol " &
                 "WHERE id_empresa=@emp AND id_usuario_local=@loc",
                 Sub(cmd)
                     cmd.Parameters.AddWithValue("@canal", cboCanal.Text)
                     cmd.Parameters.AddWithValue("@rol", rolSel)
                     cmd.Parameters.AddWithValue("@emp", fila.Cells("id_empresa").Value)
                     cmd.Parameters.AddWithValue("@loc", fila.Cells("id_usuario_local").Value)
                 End Sub, "Acceso actualizado.")
    End Sub

    ' ── Revocar / reactivar (conserva la fila: quién y cuándo, sin perder el rastro)
    Private Sub btnRevocar_Click(sender As Object, e As EventArgs) Handles btnRevocar.Click
        CambiarEstado(0)
    End Sub

    Private Sub btnReactivar_Click(sender As Object, e As EventArgs) Handles btnReactivar.Click
        CambiarEstado(1)
    End Sub

    Private Sub CambiarEstado(nuevo As Integer)
        Dim fila As DataGridViewRow = FilaAcceso()
        If fila Is Nothing Then Return
        ' Revoking stamps fecha_revocacion with the server's current time; reactivating sets it
        ' back to NULL, and in both cases the row itself is kept.
        Dim sql As String = If(nuevo = 0,
            "UPDATE tbl_accesos SET estado=0, fecha_revocacion=NOW() WHERE id_empresa=@emp AND id_usuario_local=@loc",
            "UPDATE tbl_accesos SET estado=1, fecha_revocacion=NULL WHERE id_empresa=@emp AND id_usuario_local=@loc")
        Ejecutar(sql,
                 Sub(cmd)
                     cmd.Parameters.AddWithValue("@emp", fila.Cells("id_empresa").Value)
                     cmd.Parameters.AddWithValue("@loc", fila.Cells("id_usuario_local").Value)
                 End Sub, If(nuevo = 0, "Acceso revocado.", "Acceso reactivado."))
    End Sub

    ' ── Registrar el vínculo local↔central. El canal POS/WEB hoy es obligatorio en la tabla,
    '    se envía 'POS' por defecto; se podrá ajustar después sin tocar la BD central.
    Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
        ' A global user must be selected first, because its id is what links the new access row.
        If _idGlobalSel = 0 Then
            MessageBox.Show("Seleccione primero un usuario en la lista de la izquierda.",
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If cboEmpresa.SelectedValue Is Nothing OrElse txtLocal.Text.Trim().Length = 0 Then
            MessageBox.Show("Elija la empresa y escriba el usuario local que tendrá esa persona en esa empresa.",
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim empresa As String = Convert.ToString(cboEmpresa.SelectedValue)
        Dim local As String = txtLocal.Text.Trim()
        ' The local user name goes into both id_usuario and id_usuario_local, and id gets an empty
        ' string. If a duplicate key is hit, the existing row is reactivated instead, and its
        ' canal, rol and global user are left as they were.
        Ejecutar("INSERT INTO tbl_accesos (id, id_usuario, id_usuario_global, id_empresa, id_usuario_local, canal, rol, estado, fecha_creacion) " &
                 "VALUES ('', @loc, @idg, @emp, @loc, 'POS', NULL, 1, NOW()) " &
                 "ON DUPLICATE KEY UPDATE estado=1, fecha_revocacion=NULL",
                 Sub(cmd)
                     cmd.Parameters.AddWithValue("@loc", local)
                     cmd.Parameters.AddWithValue("@idg", _idGlobalSel)
                     cmd.Parameters.AddWithValue("@emp", empresa)
                 End Sub, "Acceso agregado.")
        ' The box is cleared even when the insert failed, because Ejecutar reports the error
        ' itself and does not rethrow.
        txtLocal.Clear()
    End Sub

    Private Function RolSeleccionado() As Object
        ' Convert.ToString of a null SelectedItem gives an empty string, which maps to DBNull just
        ' like the placeholder, so the rol column is set to NULL.
        Dim s As String = Convert.ToString(cboRol.SelectedItem)
        If String.IsNullOrEmpty(s) OrElse s = "(sin rol)" Then Return DBNull.Value
        Return s
    End Function

    ''' <summary>
    ''' Runs every write on its own connection: the caller adds parameters, the statement executes,
    ''' then the access grid reloads and okMsg appears on the main form's status label. On failure
    ''' it logs the SQL text and shows the error without rethrowing, so callers always continue.
    ''' </summary>
    Private Sub Ejecutar(sql As String, aplicarParametros As Action(Of MySqlCommand), okMsg As String)
        Try
            Using cn = NuevaConexion()
                cn.Open()
                Using cmd As New MySqlCommand(sql, cn)
                    aplicarParametros(cmd)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' The reload happens before the success message, so the grid already reflects the
            ' write when the message appears.
            If _idGlobalSel > 0 Then CargarAccesos(_idGlobalSel)
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, okMsg, MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("GestionAccesos.Ejecutar", ex, sql)
            MessageBox.Show("No se pudo aplicar el cambio: " & ex.Message, "NANO Invoice",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
