''' <summary>
''' Lets a manager-level user grant and deactivate purchase-order approval roles stored in
''' tbl_usuarios_roles. On load it checks the logged-in user against a fixed list of admin names or
''' an active GERENCIA/ADMIN/ADMINISTRADOR row, and closes the form when both checks fail. Otherwise
''' it fills the role combo, styles both grids and loads active users into the left grid and every
''' assignment into the right one. The full user list stays in _usuariosOriginales, so the live
''' filter repaints the left grid without querying again. Assigning or deactivating writes to the
''' table and then reloads the assignments grid, while the Shown, splitter and resize events re-run
''' column sizing on both grids.
''' </summary>
Public Class frmRolesAprobacionOC

    Private ReadOnly _helper As New DatabaseHelper

    ''' <summary>
    ''' Only these roles can be assigned from this form, and the first one is preselected on load.
    ''' The access check also accepts ADMIN, which is not offered here.
    ''' </summary>
    Private ReadOnly _roles() As String = {"APROBADOR_OC", "COMPRAS", "FINANZAS", "GERENCIA", "GERENTE_AREA", "DIRECTOR_FINANCIERO", "GERENTE_GENERAL", "ADMINISTRADOR"}

    ''' <summary>
    ''' Unfiltered list of active user ids, replaced on every CargarUsuarios call. The filter always
    ''' reads from this list, never from the grid.
    ''' </summary>
    Private _usuariosOriginales As New List(Of String)

    Private Sub frmRolesAprobacionOC_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any failure during load is logged and shown on the main status label instead of
        ' propagating.
        Try
            ' Estandarizar toolbar
            If tsAcciones IsNot Nothing Then
                OCStandards.AplicarEstandarToolbar(tsAcciones)
            End If

            ' Suscribir eventos de toolbar
            If tsAsignar IsNot Nothing Then AddHandler tsAsignar.Click, AddressOf btnAsignar_Click
            If tsDesactivar IsNot Nothing Then AddHandler tsDesactivar.Click, AddressOf btnDesactivar_Click
            If tsRefrescar IsNot Nothing Then AddHandler tsRefrescar.Click, AddressOf btnRefrescar_Click
            ' Filtro de búsqueda de usuario en vivo
            If txtFiltroUsr IsNot Nothing Then
                ' Each keystroke repaints the user grid from the stored list.
                AddHandler txtFiltroUsr.TextChanged, Sub(_s, _e) AplicarFiltroUsuarios()
            End If

            ' Validación UAC — solo Gerencia (o admin de BD)
            If Not UsuarioEsGerencia() Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No tiene permiso para administrar roles de aprobación.", MessageBoxEffects.MessageType.ErrorType)
                ' Close is queued with BeginInvoke so it runs after the Load handler returns. Any
                ' error raised while closing is swallowed.
                BeginInvoke(New Action(Sub()
                                           Try : Me.Close() : Catch : End Try
                                       End Sub))
                Exit Sub
            End If

            ' Cargar roles en el combo
            cboRoles.Items.AddRange(_roles)
            If cboRoles.Items.Count > 0 Then cboRoles.SelectedIndex = 0

            ' Configurar grids con estilo estándar
            ConfigurarGrid(gridRoles)
            ConfigurarGrid(gridUsuarios)

            ' Users and assignments load independently, each with its own query.
            CargarUsuarios()
            CargarAsignaciones()
        Catch ex As Exception
            EventLogHelper.LogError("Error en frmRolesAprobacionOC_Load", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al cargar Roles de Aprobación: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>Aplica el filtro de texto del buscador contra la lista completa guardada.</summary>
    Private Sub AplicarFiltroUsuarios()
        Try
            ' With no users loaded there is nothing to filter, so the grid keeps its current
            ' contents.
            If _usuariosOriginales.Count = 0 Then Exit Sub
            ' Matching is a case-insensitive substring test on both sides: the filter "ana"
            ' matches "Mariana" and "ANA01".
            Dim filtro As String = txtFiltroUsr.Text.Trim().ToLower()
            Dim listado As List(Of String)
            ' An empty filter paints the stored list itself rather than a filtered copy.
            If filtro.Length = 0 Then
                listado = _usuariosOriginales
            Else
                listado = _usuariosOriginales.Where(Function(u) u.ToLower().Contains(filtro)).ToList()
            End If
            PintarUsuariosEnGrid(listado)
        Catch
        End Try
    End Sub

    ''' <summary>Verifica UAC: Gerencia o administrador de BD.</summary>
    Private Function UsuarioEsGerencia() As Boolean
        Try
            ' A null logged-in user becomes an empty string and is denied.
            Dim usr As String = If(BDTools._usuarioLogueado, "").Trim()
            If usr.Length = 0 Then Return False
            ' These names pass without a database query, compared ignoring case, so "ROOT" is
            ' accepted too.
            Dim admins As String() = {"admin", "root", "administrador", "system"}
            For Each a In admins
                If String.Equals(usr, a, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            ' Only active role rows count, so a deactivated GERENCIA assignment no longer grants
            ' access.
            Dim sql As String = "SELECT COUNT(*) FROM tbl_usuarios_roles WHERE id_usuario = @usuario " &
                                "  AND rol IN ('GERENCIA', 'ADMIN', 'ADMINISTRADOR') AND activo = 1"
            Dim pars() As MySql.Data.MySqlClient.MySqlParameter = {New MySql.Data.MySqlClient.MySqlParameter("@usuario", usr)}
            Dim cnt As Integer = Convert.ToInt32(DatabaseHelper.ExecuteScalar(sql, pars))
            Return cnt > 0
        Catch ex As Exception
            EventLogHelper.LogError("frmRolesAprobacionOC.UsuarioEsGerencia", ex, BDTools._usuarioLogueado)
            ' Any query or conversion error denies access.
            Return False
        End Try
    End Function

    Private Sub CargarUsuarios()
        ' Only users with Estado = 1 are listed, sorted by id.
        Dim sql As String = "SELECT id FROM tbl_usuarios WHERE Estado = 1 ORDER BY id"

        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(sql)

        _usuariosOriginales = dt.Rows.Cast(Of DataRow)().Select(Function(r) r("id").ToString()).ToList()
        PintarUsuariosEnGrid(_usuariosOriginales)
    End Sub

    ''' <summary>Pinta la lista dada en el grid de usuarios.</summary>
    Private Sub PintarUsuariosEnGrid(usuarios As List(Of String))
        ' Row 0 holds the header and each user gets one row below it, so 3 users give 4 rows.
        gridUsuarios.Redim(usuarios.Count + 1, 1)
        gridUsuarios.FixedRows = 1
        Dim headerView = SourceGridStyleHelper.ObtenerHeaderView()
        Dim hdr As New SourceGrid.Cells.ColumnHeader("Usuario")
        hdr.View = headerView
        gridUsuarios(0, 0) = hdr
        For i = 0 To usuarios.Count - 1
            Dim cell As New SourceGrid.Cells.Cell(usuarios(i))
            cell.View = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleLeft)
            gridUsuarios(i + 1, 0) = cell
        Next
        ' This fixed width is overridden by ReajustarColumnas once the form is shown or resized.
        gridUsuarios.Columns(0).Width = 220
        SourceGridStyleHelper.AplicarBanding(gridUsuarios)
    End Sub

    Private Sub ConfigurarGrid(grid As SourceGrid.Grid)
        ' Resets the grid to a header-only shape before data arrives and enables row selection and
        ' sorting.
        grid.Redim(1, 1)
        grid.SelectionMode = SourceGrid.GridSelectionMode.Row
        grid.EnableSort = True
        SourceGridStyleHelper.AplicarEstiloListado(grid)
    End Sub

    ''' <summary>
    ''' Fills gridUsuarios directly from a table's id column, like PintarUsuariosEnGrid but without
    ''' updating _usuariosOriginales, so the live filter keeps using the previously stored list.
    ''' </summary>
    Private Sub CargarGridUsuarios(dt As DataTable)
        Dim headers As String() = {"Usuario"}
        Dim columns As String() = {"id"}

        gridUsuarios.Redim(dt.Rows.Count + 1, headers.Length)
        gridUsuarios.FixedRows = 1

        Dim headerView = SourceGridStyleHelper.ObtenerHeaderView()

        Dim hdr As New SourceGrid.Cells.ColumnHeader(headers(0))
        hdr.View = headerView
        gridUsuarios(0, 0) = hdr

        For i As Integer = 0 To dt.Rows.Count - 1
            Dim value = dt.Rows(i)(columns(0))
            Dim cell As New SourceGrid.Cells.Cell(value.ToString())
            cell.View = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleLeft)
            gridUsuarios(i + 1, 0) = cell
        Next

        gridUsuarios.Columns(0).Width = 200

        SourceGridStyleHelper.AplicarBanding(gridUsuarios)
    End Sub

    Private Sub CargarAsignaciones()
        ' Loads inactive rows as well, ordered by user and then role, so deactivated assignments
        ' remain visible with "No" in the Activo column.
        Dim sql As String = "SELECT id_usuario, rol, activo, fecha_asignacion, usuario_asignacion FROM tbl_usuarios_roles ORDER BY id_usuario, rol"

        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(sql)

        Dim headers As String() = {"Usuario", "Rol", "Activo", "Fecha", "Asignado por"}
        ' The column order matters: btnDesactivar_Click reads the user from column 0 and the role
        ' from column 1.
        Dim columns As String() = {"id_usuario", "rol", "activo", "fecha_asignacion", "usuario_asignacion"}

        gridRoles.Redim(dt.Rows.Count + 1, headers.Length)
        gridRoles.FixedRows = 1

        Dim headerView = SourceGridStyleHelper.ObtenerHeaderView()

        For i As Integer = 0 To headers.Length - 1
            Dim hdr As New SourceGrid.Cells.ColumnHeader(headers(i))
            hdr.View = headerView
            gridRoles(0, i) = hdr
        Next

        For i As Integer = 0 To dt.Rows.Count - 1
            Dim row As DataRow = dt.Rows(i)
            For j As Integer = 0 To columns.Length - 1
                Dim value = row(columns(j))
                ' Null database values are shown as empty text.
                Dim str As String = If(value Is DBNull.Value, String.Empty, value.ToString())

                If columns(j) = "activo" Then
                    ' An activo value of 1 shows "Sí", and any other number shows "No".
                    str = If(Convert.ToInt32(value) = 1, "Sí", "No")
                ElseIf columns(j) = "fecha_asignacion" Then
                    Dim dtFecha As DateTime
                    ' The date is read back from its text form in the current culture. Text that
                    ' fails to parse is shown unchanged.
                    If DateTime.TryParse(str, dtFecha) Then
                        str = dtFecha.ToString("dd/MM/yyyy HH:mm")
                    End If
                End If

                Dim cell As New SourceGrid.Cells.Cell(str)
                cell.View = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleLeft)

                gridRoles(i + 1, j) = cell
            Next

        Next

        '
        ' Auto-ajuste de columnas según contenido
        '
        AutoSizeGrid()

        SourceGridStyleHelper.AplicarBanding(gridRoles)
    End Sub

    Private Function ObtenerUsuarioSeleccionado() As String
        ' Returns column 0 of the selected row in the user grid, which holds the user id.
        Return SourceGridStyleHelper.ValorFilaSeleccionada(gridUsuarios, 0)
    End Function

    ''' <summary>
    ''' Ajusta el ancho de las columnas de gridRoles para que el texto quepa
    ''' completamente y distribuye el espacio sobrante proporcionalmente.
    ''' </summary>
    Private Sub AutoSizeGrid()
        ' Text is measured with a fixed 9 pt Segoe UI font, and Using disposes it on every exit,
        ' including the early Return.
        Using fontGrid As New Drawing.Font("Segoe UI", 9.0F)
        Dim padding As Integer = 20 ' 10 px padding izq + 10 px padding der
        ' Subtracting one skips the header row, and at most 200 data rows are sampled. With only a
        ' header the limit is 0 and the data loop does not run.
        Dim maxRows As Integer = Math.Min(gridRoles.RowsCount - 1, 200)
        Dim colCount As Integer = gridRoles.ColumnsCount
        If colCount = 0 Then Return

        Dim colWidths(colCount - 1) As Integer

        ' 1. Medir el ancho natural de cada columna (header + datos muestreados)
        For col = 0 To colCount - 1
            Dim maxW As Integer = 60 ' ancho mínimo absoluto

            ' Medir header
            Dim hdrCell As SourceGrid.Cells.ICell = gridRoles(0, col)
            If hdrCell IsNot Nothing AndAlso hdrCell.Value IsNot Nothing Then
                Dim s As Drawing.Size = System.Windows.Forms.TextRenderer.MeasureText(hdrCell.Value.ToString(), fontGrid)
                maxW = Math.Max(maxW, s.Width + padding)
            End If

            ' Medir filas de datos (muestra de hasta 200)
            For row = 1 To maxRows
                Dim cell As SourceGrid.Cells.ICell = gridRoles(row, col)
                If cell IsNot Nothing AndAlso cell.Value IsNot Nothing Then
                    Dim s As Drawing.Size = System.Windows.Forms.TextRenderer.MeasureText(cell.Value.ToString(), fontGrid)
                    maxW = Math.Max(maxW, s.Width + padding)
                End If
            Next

            ' Widths are capped at 350 so one long value cannot crowd out the other columns. A
            ' value measuring 400 px plus 20 px padding gives 420, which is cut to 350.
            colWidths(col) = Math.Min(maxW, 350)
        Next

        ' 2. Distribuir espacio sobrante proporcionalmente
        Dim totalNeeded As Integer = colWidths.Sum()
        Dim availWidth As Integer = Math.Max(0, gridRoles.ClientSize.Width - 4) ' margen para evitar HScroll

        ' Leftover width is split evenly, for example a 804 px client gives 800 available. If 500
        ' px are needed, the 300 px extra gives 60 more to each of 5 columns, and any remainder
        ' from integer division stays unused.
        If availWidth > totalNeeded AndAlso totalNeeded > 0 Then
            Dim extra As Integer = availWidth - totalNeeded
            Dim perCol As Integer = extra \ colCount
            For col = 0 To colCount - 1
                gridRoles.Columns(col).Width = colWidths(col) + perCol
            Next
        Else
            For col = 0 To colCount - 1
                gridRoles.Columns(col).Width = colWidths(col)
            Next
        End If
        End Using
    End Sub

    Private Sub frmRolesAprobacionOC_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            '
            ' SplitContainer: dar tamaño mínimo al panel izquierdo para que
            ' no quede colapsado
            '
            If splitListado IsNot Nothing AndAlso splitListado.Width > 250 Then
                Try
                    splitListado.Panel1MinSize = 140
                    splitListado.SplitterDistance = 200
                Catch
                End Try
            End If

            ' Sizing runs again here because the widths depend on ClientSize, which changes once
            ' the form is shown and the splitter has moved.
            ReajustarColumnas()

            If splitListado IsNot Nothing Then
                ' These handlers are attached once, in Shown, so later splitter moves and size
                ' changes keep both grids fitted.
                AddHandler splitListado.SplitterMoved,
                    Sub(_s, _e) ReajustarColumnas()
            End If
            AddHandler Me.SizeChanged,
                Sub(_s, _e) ReajustarColumnas()
            If grpRoles IsNot Nothing Then
                AddHandler grpRoles.SizeChanged,
                    Sub(_s, _e) ReajustarColumnas()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error en frmRolesAprobacionOC_Shown", ex, Nothing)
        End Try
    End Sub

    Private Sub ReajustarColumnas()
        Try
            AutoSizeGrid()
            If gridUsuarios IsNot Nothing AndAlso gridUsuarios.ColumnsCount > 0 Then
                ' The single user column fills the grid minus a 4 px margin, with a minimum width
                ' of 120.
                gridUsuarios.Columns(0).Width = Math.Max(120, gridUsuarios.ClientSize.Width - 4)
            End If
        Catch
        End Try
    End Sub

    Private Sub btnAsignar_Click(sender As Object, e As EventArgs) Handles btnAsignar.Click
        Try
            Dim usuario As String = ObtenerUsuarioSeleccionado()
            ' A user must be selected in the left grid before a role can be assigned.
            If String.IsNullOrWhiteSpace(usuario) Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un usuario en el panel izquierdo.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            If cboRoles.SelectedItem Is Nothing Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un rol en el combo 'Rol a asignar'.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            Dim rol As String = cboRoles.SelectedItem.ToString()

            ' Usar INSERT ON DUPLICATE KEY UPDATE para reactivar una
            ' asignación ya existente.
            Dim sql As String = "INSERT INTO tbl_usuarios_roles " &
                                "(id_usuario, rol, activo, usuario_asignacion, fecha_asignacion) " &
                                "VALUES (@usuario, @rol, 1, @asignado, NOW()) " &
                                "ON DUPLICATE KEY UPDATE activo = 1, " &
                                "usuario_asignacion = @asignado, " &
                                "fecha_modificacion = NOW()"

            Dim pars() As MySql.Data.MySqlClient.MySqlParameter = {New MySql.Data.MySqlClient.MySqlParameter("@usuario", usuario), New MySql.Data.MySqlClient.MySqlParameter("@rol", rol), New MySql.Data.MySqlClient.MySqlParameter("@asignado", BDTools._usuarioLogueado)}

            DatabaseHelper.ExecuteNonQuery(sql, pars)
            ' Only the assignments grid is reloaded, because the user list does not change.
            CargarAsignaciones()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Rol '{rol}' asignado a '{usuario}'.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("Error al asignar rol", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al asignar rol: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub btnDesactivar_Click(sender As Object, e As EventArgs) Handles btnDesactivar.Click
        Try
            Dim rowIdx As Integer = SourceGridStyleHelper.FilaSeleccionada(gridRoles)
            ' Row 0 is the header, so only an index of 1 or more points to an assignment.
            If rowIdx <= 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione una asignación en el panel derecho para desactivar.", MessageBoxEffects.MessageType.Warning)
                Return
            End If
            ' Values come from the displayed text in the Usuario and Rol columns.
            Dim usuario As String = Convert.ToString(gridRoles(rowIdx, 0).Value)
            Dim rol As String = Convert.ToString(gridRoles(rowIdx, 1).Value)
            If MessageBox.Show($"¿Desactivar el rol '{rol}' del usuario '{usuario}'?", "Confirmar desactivación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

            ' This is a soft deactivation: the row stays with activo = 0, so assigning the same
            ' role later goes through the duplicate-key branch of the insert.
            Dim sql As String = "UPDATE tbl_usuarios_roles SET activo = 0, fecha_modificacion = NOW() WHERE id_usuario = @usuario AND rol = @rol"
            Dim pars() As MySql.Data.MySqlClient.MySqlParameter = {
                New MySql.Data.MySqlClient.MySqlParameter("@usuario", usuario),
                New MySql.Data.MySqlClient.MySqlParameter("@rol", rol)
            }
            DatabaseHelper.ExecuteNonQuery(sql, pars)
            CargarAsignaciones()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Rol '{rol}' desactivado para '{usuario}'.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("Error al desactivar rol", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al desactivar: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub btnRefrescar_Click(sender As Object, e As EventArgs) Handles btnRefrescar.Click
        Try
            ' CargarUsuarios paints the full list whatever text is in txtFiltroUsr, and the filter
            ' applies again on the next keystroke.
            CargarUsuarios()
            CargarAsignaciones()
        Catch ex As Exception
            ' Refresh errors are only logged, and no message is shown to the user.
            EventLogHelper.LogError("Error al refrescar listas", ex, Nothing)
        End Try
    End Sub

End Class
