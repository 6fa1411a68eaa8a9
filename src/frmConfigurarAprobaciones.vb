' Keeps the purchase-approval rules table in MySQL (purchase type, level, amount range, approver
' role and user, active flag). The user can list, filter, create, edit, delete and copy rules to
' another approver. Each change uses a short-lived connection and, on success, calls
' CargarConfiguraciones. That reloads the whole table into dtConfiguraciones and hands it to
' AplicarFiltros, which binds the filtered view to the grid. Toolbar items reuse the button
' handlers, grid selection decides which actions are enabled, and errors are logged and shown in
' the main form's status label instead of being thrown.
Imports MySql.Data.MySqlClient

Public Class frmConfigurarAprobaciones

    ''' <summary>
    ''' Holds the last full load. Filtering only changes its DefaultView, so changing the filter
    ''' never queries again. It stays Nothing until the first successful load.
    ''' </summary>
    Private dtConfiguraciones As DataTable

    Public Sub New()
        InitializeComponent()
        ' A styling failure is swallowed so the form still opens.
        Try : OCStandards.AplicarEstandarToolbar(tsAcciones) : Catch : End Try
        cmbFiltroTipo.Items.Clear()
        cmbFiltroTipo.Items.AddRange(New String() {"TODOS", "LOCAL", "IMPORTADA"})
        ' Setting the index raises SelectedIndexChanged, but AplicarFiltros returns early because
        ' no data is loaded yet. The load at the end of the constructor applies the filter.
        cmbFiltroTipo.SelectedIndex = 0
        ' These toolbar items share handlers with the form buttons wired through Handles. The
        ' duplicate action is reachable only from the toolbar.
        AddHandler tsNueva.Click, AddressOf BtnNuevaConfig_Click
        AddHandler tsEditar.Click, AddressOf BtnEditar_Click
        AddHandler tsEliminar.Click, AddressOf BtnEliminar_Click
        AddHandler tsRefrescar.Click, Sub(_s As Object, _e As EventArgs) CargarConfiguraciones()
        AddHandler tsDuplicar.Click, AddressOf BtnDuplicar_Click
        CargarConfiguraciones()
    End Sub

    Private Sub CargarConfiguraciones()
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()

                ' Sorting by type, then range start, then level keeps all levels of one amount
                ' tier together in the grid.
                Dim query As String = "
                    SELECT 
                        id_configuracion,
                        tipo_compra,
                        nivel_aprobacion,
                        monto_minimo,
                        monto_maximo,
                        rol_aprobador,
                        usuario_aprobador,
                        activo,
                        usuario_creacion,
                        fecha_creacion
                    FROM tbl_oc_config_aprobaciones 
                    ORDER BY tipo_compra, monto_minimo, nivel_aprobacion"

                Using da As New MySqlDataAdapter(query, cn)
                    ' A fresh table replaces the previous one. Its new default view has no filter,
                    ' which is why AplicarFiltros runs right after the fill.
                    dtConfiguraciones = New DataTable()
                    da.Fill(dtConfiguraciones)
                    AplicarFiltros()
                End Using
            End Using

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar configuraciones de aprobación", ex)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar configuraciones: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub DgvConfiguraciones_SelectionChanged(sender As Object, e As EventArgs) Handles dgvConfiguraciones.SelectionChanged
        ' Only whole selected rows count. All five actions toggle together, so editing, deleting
        ' and duplicating are never offered without a row.
        Dim haySeleccion = dgvConfiguraciones.SelectedRows.Count > 0
        btnEditar.Enabled = haySeleccion
        btnEliminar.Enabled = haySeleccion
        tsEditar.Enabled = haySeleccion
        tsEliminar.Enabled = haySeleccion
        tsDuplicar.Enabled = haySeleccion
    End Sub

    Private Sub BtnNuevaConfig_Click(sender As Object, e As EventArgs) Handles btnNuevaConfig.Click
        ' Nothing tells the editor to create a new rule rather than load an existing one.
        AbrirEditorModal(Nothing)
    End Sub

    ' Abre el editor de configuracion como ventana modal.
    Private Sub AbrirEditorModal(configId As Integer?)
        Using frm As New frmEditarConfiguracion(configId)
            ' The grid is reloaded only when the editor reports OK; cancelling leaves the current
            ' data and filter untouched.
            If frm.ShowDialog() = DialogResult.OK Then
                CargarConfiguraciones()
            End If
        End Using
    End Sub

    Private Sub BtnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        If dgvConfiguraciones.SelectedRows.Count = 0 Then Return
        Dim idConfig As Integer = ObtenerIdConfigSeleccionada()
        ' ObtenerIdConfigSeleccionada returns 0 when no id can be read, so nothing opens in that
        ' case.
        If idConfig > 0 Then
            AbrirEditorModal(idConfig)
        End If
    End Sub

    Private Sub BtnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If dgvConfiguraciones.SelectedRows.Count = 0 Then Return
        Dim idConfig As Integer = ObtenerIdConfigSeleccionada()
        ' The null-conditional yields Nothing for an empty cell, which leaves a blank in the
        ' confirmation text.
        Dim tipoCompra = dgvConfiguraciones.SelectedRows(0).Cells("colTipoCompra").Value?.ToString()
        Dim nivel = dgvConfiguraciones.SelectedRows(0).Cells("colNivel").Value?.ToString()

        If MessageBox.Show($"¿Está seguro de eliminar la configuración para {tipoCompra} - Nivel {nivel}?",
                          "Confirmar Eliminación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            EliminarConfiguracion(idConfig)
        End If
    End Sub

    ' ---------- Duplicar (reasignar) para otro usuario ----------
    Private Sub BtnDuplicar_Click(sender As Object, e As EventArgs)
        If dgvConfiguraciones.SelectedRows.Count = 0 Then Return
        Dim idOrigen As Integer = ObtenerIdConfigSeleccionada()
        If idOrigen <= 0 Then Return
        ' Nothing or an empty string means the dialog was cancelled or no user was picked.
        Dim destino As String = PedirUsuarioDestino()
        If String.IsNullOrEmpty(destino) Then Return
        DuplicarConfiguracion(idOrigen, destino)
    End Sub

    Private Function PedirUsuarioDestino() As String
        ' The dialog is built in code. Using disposes it and its child controls once the chosen
        ' value has been read.
        Using f As New Form()
            f.Text = "Duplicar para otro usuario"
            f.FormBorderStyle = FormBorderStyle.FixedDialog
            f.StartPosition = FormStartPosition.CenterParent
            f.ClientSize = New Size(380, 116)
            f.MaximizeBox = False : f.MinimizeBox = False : f.ShowInTaskbar = False

            Dim lbl As New Label() With {.Text = "Nuevo usuario aprobador:", .Left = 14, .Top = 16, .AutoSize = True}
            Dim cmb As New ComboBox() With {.Left = 14, .Top = 40, .Width = 352, .DropDownStyle = ComboBoxStyle.DropDownList}
            AprobacionHelper.CargarComboUsuarios(cmb, False)

            Dim btnOk As New Button() With {.Text = "Duplicar", .Left = 196, .Top = 78, .Width = 82, .DialogResult = DialogResult.OK}
            Dim btnCancel As New Button() With {.Text = "Cancelar", .Left = 284, .Top = 78, .Width = 82, .DialogResult = DialogResult.Cancel}
            f.Controls.AddRange({lbl, cmb, btnOk, btnCancel})
            f.AcceptButton = btnOk
            f.CancelButton = btnCancel

            ' SelectedValue is read before disposal. Pressing OK with no user selected still
            ' returns Nothing.
            If f.ShowDialog(Me) = DialogResult.OK AndAlso cmb.SelectedValue IsNot Nothing Then
                Return Convert.ToString(cmb.SelectedValue)
            End If
        End Using
        Return Nothing
    End Function

    ' Crea una copia de la regla origen asignada al usuario destino.
    ' No duplica si el destino ya tiene una regla igual (tipo+nivel+tramos).
    Private Sub DuplicarConfiguracion(idOrigen As Integer, usuarioDestino As String)
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()

                ' Evitar duplicados: regla del destino con mismo tipo, nivel y tramos
                Dim qValid As String = "SELECT COUNT(*) FROM tbl_oc_config_aprobaciones o " &
                    " JOIN tbl_oc_config_aprobaciones src ON src.id_configuracion = @id " &
                    " WHERE o.tipo_compra = src.tipo_compra AND o.nivel_aprobacion = src.nivel_aprobacion " &
                    "   AND o.monto_minimo = src.monto_minimo AND o.monto_maximo = src.monto_maximo " &
                    "   AND o.usuario_aprobador = @dest"
                Using cmdV As New MySqlCommand(qValid, cn)
                    cmdV.Parameters.AddWithValue("@id", idOrigen)
                    cmdV.Parameters.AddWithValue("@dest", usuarioDestino)
                    ' The join takes type, level and both amounts from the source row and counts
                    ' rules of the destination user that match all four. For example, copying a
                    ' LOCAL level 2 rule for 1000–5000 back to its own approver counts the source
                    ' itself, so the count is 1 and nothing is inserted. If the source id no
                    ' longer exists, the join finds nothing, the count is 0, and the INSERT below
                    ' copies no row.
                    If Convert.ToInt32(cmdV.ExecuteScalar()) > 0 Then
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"'{usuarioDestino}' ya tiene una regla igual (mismo tipo, nivel y tramo). No se duplicó.", MessageBoxEffects.MessageType.Warning)
                        Return
                    End If
                End Using

                ' A single INSERT…SELECT copies the source row on the server. Only the approver,
                ' creator and creation time are new; the active flag and role are carried over as
                ' stored.
                Dim qIns As String = "INSERT INTO tbl_oc_config_aprobaciones " &
                    " (tipo_compra, nivel_aprobacion, monto_minimo, monto_maximo, rol_aprobador, " &
                    "  usuario_aprobador, activo, usuario_creacion, fecha_creacion) " &
                    "SELECT tipo_compra, nivel_aprobacion, monto_minimo, monto_maximo, rol_aprobador, " &
                    "       @dest, activo, @creador, NOW() FROM tbl_oc_config_aprobaciones WHERE id_configuracion = @id"
                Using cmdI As New MySqlCommand(qIns, cn)
                    cmdI.Parameters.AddWithValue("@dest", usuarioDestino)
                    cmdI.Parameters.AddWithValue("@creador", BDTools._usuarioLogueado)
                    cmdI.Parameters.AddWithValue("@id", idOrigen)
                    cmdI.ExecuteNonQuery()
                End Using
            End Using

            ' Reached only when no exception occurred; the early Return for an existing rule skips
            ' the reload and the success message.
            CargarConfiguraciones()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Configuración duplicada para '{usuarioDestino}'.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("frmConfigurarAprobaciones.DuplicarConfiguracion", ex, $"origen={idOrigen} destino={usuarioDestino}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo duplicar: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub CmbFiltroTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFiltroTipo.SelectedIndexChanged
        AplicarFiltros()
    End Sub

    Private Sub AplicarFiltros()
        If dtConfiguraciones Is Nothing Then Return

        Dim dv As DataView = dtConfiguraciones.DefaultView

        ' Aplicar filtro por tipo
        If cmbFiltroTipo.SelectedIndex > 0 Then
            Dim tipoSeleccionado = cmbFiltroTipo.SelectedItem.ToString().ToUpperInvariant()
            If tipoSeleccionado = "TODOS" Then
                dv.RowFilter = "tipo_compra = 'TODOS'"
            Else
                dv.RowFilter = $"tipo_compra = '{tipoSeleccionado}' OR tipo_compra = 'TODOS'"
            End If
        Else
            dv.RowFilter = ""
        End If

        ' Rebinding the view makes the grid reflect the new RowFilter and, after a reload, the new
        ' table.
        dgvConfiguraciones.DataSource = dv
    End Sub

    ''' <summary>
    ''' Returns 0 when there is no selection or the id cell cannot be converted, such as an empty
    ''' cell. Callers treat any value of 0 or below as no id.
    ''' </summary>
    Private Function ObtenerIdConfigSeleccionada() As Integer
        If dgvConfiguraciones.SelectedRows.Count = 0 Then Return 0

        Try
            Dim row = dgvConfiguraciones.SelectedRows(0)
            Return Convert.ToInt32(row.Cells("colIdConfig").Value)
        Catch
            Return 0
        End Try
    End Function

    Private Sub EliminarConfiguracion(idConfig As Integer)
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()

                Dim query As String = "DELETE FROM tbl_oc_config_aprobaciones WHERE id_configuracion = @id_configuracion"

                Using cmd As New MySqlCommand(query, cn)
                    cmd.Parameters.AddWithValue("@id_configuracion", idConfig)
                    ' The affected-row count is not checked, so deleting an id that no longer
                    ' exists still reports success.
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' The message is shown before the reload. A reload error then replaces it with the
            ' load error text.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Configuración eliminada correctamente", MessageBoxEffects.MessageType.Hability)
            CargarConfiguraciones()

        Catch ex As Exception
            EventLogHelper.LogError("Error al eliminar configuración de aprobación", ex, $"id_config={idConfig}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al eliminar configuración: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

End Class
