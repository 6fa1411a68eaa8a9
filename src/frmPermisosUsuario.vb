''' <summary>
''' Edits the per-module permissions of one user at a time. Users go into a list, and selecting one
''' fills an unbound grid with every active catalog module and that user's four flags, grouped under
''' one header row per category. Rows are told apart only by their Tag string, "HEADER:cat" or
''' "LEAF:cat"; expand/collapse, filtering, saving, bulk apply and the profile dialog all rely on
''' it. Checkbox edits set _dirty, which guards switching users and the close button, and saving
''' writes one upsert per leaf row. Profile assignment writes to its own table immediately and does
''' not reload the grid.
''' </summary>
Public Class frmPermisosUsuario

    'Estado del form

    Private _usuarioActual As String = ""
    ''' <summary>
    ''' Set by checkbox edits and bulk apply. Cleared after a load attempt, after a save loop that
    ''' finishes, or when the user agrees to discard on switching. Only the user switch and the
    ''' close button read it.
    ''' </summary>
    Private _dirty As Boolean = False  'True si hay cambios sin guardar
    ''' <summary>
    ''' Unfiltered copy of the loaded users. The user filter always rebuilds the list from this, so
    ''' clearing the filter text restores every user.
    ''' </summary>
    Private _todosUsuarios As New List(Of String)
    ''' <summary>
    ''' Raised only while the selection handler moves the list back to the previous user, so that
    ''' programmatic change does not prompt again or load the grid.
    ''' </summary>
    Private _revirtiendo As Boolean = False  'True mientras se restaura la selección de la lista

    '========================================================================
    ' CONFIGURACIÓN DE COLUMNAS DEL GRID
    '========================================================================
    Private Sub frmPermisosUsuario_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call HtmlString.FormBaccolor(Me)

            OCStandards.AplicarEstandarToolbar(ToolStrip)

            ' Sincronizar catálogo desde el menú real (frescura)
            Try
                ' Errors from syncing the catalog are swallowed, so the form still opens with
                ' whatever catalog rows the database already holds.
                AccesoDiscoverer.SincronizarCatalogo(Main.MainMenu)
            Catch
            End Try

            ' Order matters: the grid columns must exist before CargarUsuarios, because painting
            ' the list selects the first user, and that fills cells by column name.
            ConfigurarGridPermisos()
            CargarUsuarios()
            CargarPerfilesEnCombo()

            ' Búsqueda incremental de usuarios y filtro de módulos en vivo
            AddHandler txtFiltroUsr.TextChanged, Sub() AplicarFiltroUsuarios()
            AddHandler txtFiltroMod.TextChanged, Sub() AplicarFiltroModulos()
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(
                Main.LblMensaje,
                "Error al cargar mantenedor de permisos: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub frmPermisosUsuario_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        Try
            ' The width guard keeps a SplitterDistance of 260 inside the control's bounds; the Try
            ' also covers layouts that reject the values at this point.
            If SplitMain IsNot Nothing AndAlso SplitMain.Width > 280 Then
                SplitMain.Panel1MinSize = 180
                SplitMain.SplitterDistance = 260
            End If
        Catch
            ' Fallback silencioso si el layout no soporta seteo en Shown
        End Try
    End Sub

    ''' <summary>
    ''' Reads active users from the application table, where a null estado counts as active. If that
    ''' query throws for any reason, it falls back to the server's own accounts minus the listed
    ''' system accounts. If both fail, the list is painted empty.
    ''' </summary>
    Private Sub CargarUsuarios()
        _todosUsuarios.Clear()
        Try
            Dim ds As DataSet = BDTools.CargaDS(
                "SELECT id FROM tbl_usuarios WHERE IFNULL(estado,1)=1 ORDER BY id")
            For Each row As DataRow In ds.Tables(0).Rows
                _todosUsuarios.Add(row("id").ToString())
            Next
        Catch
            Try
                Dim ds2 As DataSet = BDTools.CargaDS(
                    "SELECT DISTINCT User AS id FROM mysql.user WHERE User NOT IN ('mysql.sys','mysql.session','mysql.infoschema','mariadb.sys','debian-sys-maint') ORDER BY User")
                For Each row As DataRow In ds2.Tables(0).Rows
                    _todosUsuarios.Add(row("id").ToString())
                Next
            Catch
            End Try
        End Try
        ' Painting selects index 0, which raises SelectedIndexChanged and loads that user's
        ' permissions into the grid.
        PintarUsuarios(_todosUsuarios)
    End Sub

    ''' <summary>
    ''' Clearing the items raises SelectedIndexChanged with no selected item, which the handler
    ''' ignores. Selecting index 0 then raises it for real, so unsaved edits trigger the discard
    ''' prompt here. An empty list leaves the grid showing the previous user.
    ''' </summary>
    Private Sub PintarUsuarios(usuarios As List(Of String))
        LstUsuarios.Items.Clear()
        For Each u As String In usuarios
            LstUsuarios.Items.Add(u)
        Next
        If LstUsuarios.Items.Count > 0 Then LstUsuarios.SelectedIndex = 0
    End Sub

    Private Sub AplicarFiltroUsuarios()
        ' Case-insensitive substring match on the trimmed text; for example, "ad" keeps both
        ' "Admin" and "cadena".
        Dim cri As String = txtFiltroUsr.Text.Trim().ToLower()
        If cri.Length = 0 Then
            PintarUsuarios(_todosUsuarios)
        Else
            PintarUsuarios(_todosUsuarios.Where(Function(u) u.ToLower().Contains(cri)).ToList())
        End If
    End Sub

    ''' <summary>
    ''' Columns are unbound and named. Every other method reads and writes cells by these names, so
    ''' the Name values must stay in step with those lookups. Only the four checkbox columns are
    ''' editable.
    ''' </summary>
    Private Sub ConfigurarGridPermisos()
        MGrid.Columns.Clear()
        MGrid.AutoGenerateColumns = False
        MGrid.AllowUserToAddRows = False
        MGrid.AllowUserToDeleteRows = False
        MGrid.RowHeadersWidth = 24
        MGrid.MultiSelect = False
        MGrid.SelectionMode = DataGridViewSelectionMode.CellSelect

        Dim colCat As New DataGridViewTextBoxColumn With {
            .Name = "Categoria", .HeaderText = "Categoría", .Width = 100, .ReadOnly = True}
        Dim colCod As New DataGridViewTextBoxColumn With {
            .Name = "Codigo", .HeaderText = "Código", .Width = 110, .ReadOnly = True}
        Dim colDesc As New DataGridViewTextBoxColumn With {
            .Name = "Descripcion", .HeaderText = "Módulo", .Width = 280, .ReadOnly = True}
        Dim colVer As New DataGridViewCheckBoxColumn With {
            .Name = "Ver", .HeaderText = "Ver", .Width = 60}
        Dim colIns As New DataGridViewCheckBoxColumn With {
            .Name = "Insertar", .HeaderText = "Insertar", .Width = 75}
        Dim colEd As New DataGridViewCheckBoxColumn With {
            .Name = "Editar", .HeaderText = "Editar", .Width = 70}
        Dim colEl As New DataGridViewCheckBoxColumn With {
            .Name = "Eliminar", .HeaderText = "Eliminar", .Width = 75}

        MGrid.Columns.AddRange(New DataGridViewColumn() {
            colCat, colCod, colDesc, colVer, colIns, colEd, colEl})
    End Sub

    '========================================================================
    ' CARGA DE PERMISOS DEL USUARIO SELECCIONADO
    '========================================================================
    Private Sub LstUsuarios_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles LstUsuarios.SelectedIndexChanged

        ' Reached while PintarUsuarios clears the list, when nothing is selected yet.
        If LstUsuarios.SelectedItem Is Nothing Then Exit Sub
        ' Ignores the selection change this handler makes itself when it restores the previous
        ' user.
        If _revirtiendo Then Exit Sub

        'Si hay cambios sin guardar, avisar
        If _dirty Then
            Dim r As DialogResult = MessageBox.Show(
                "Hay cambios sin guardar para el usuario anterior. ¿Descartar?",
                "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            ' On No, _usuarioActual and the grid keep the previous user's edits, _dirty stays
            ' True, and the list selection goes back to the previous user.
            If r <> DialogResult.Yes Then
                _revirtiendo = True
                ' If the previous user is hidden by the user filter, IndexOf returns -1 and the
                ' list is left with nothing selected.
                LstUsuarios.SelectedIndex = LstUsuarios.Items.IndexOf(_usuarioActual)
                _revirtiendo = False
                Exit Sub
            End If
            ' Accepting the discard drops the edits; the grid is then overwritten by the load
            ' below.
            _dirty = False
        End If

        ' This is the user that save and profile assignment act on, until a new one is loaded.
        _usuarioActual = LstUsuarios.SelectedItem.ToString()
        LblUsuarioActual.Text = "Permisos de: " & _usuarioActual
        CargarPermisosUsuario(_usuarioActual)
    End Sub

    ''' <summary>
    ''' Clears the grid and rebuilds it from the catalog. The LEFT JOIN keeps every active module
    ''' even when the user has no permission row, and IFNULL turns those missing flags into 0.
    ''' Ordering by category first keeps each category's modules together, so one header per
    ''' category is enough.
    ''' </summary>
    Private Sub CargarPermisosUsuario(ByVal user As String)
        MGrid.Rows.Clear()

        Try
            Dim sql As String =
                "SELECT m.categoria, m.codigo, m.descripcion, " &
                "       IFNULL(p.puede_ver,0) v, IFNULL(p.puede_insertar,0) i, " &
                "       IFNULL(p.puede_editar,0) e, IFNULL(p.puede_eliminar,0) d " &
                "  FROM tbl_modulos_catalogo m " &
                "  LEFT JOIN tbl_permisos_modulo p ON p.modulo=m.codigo AND p.id_usuario='" & user.Replace("'", "''") & "' " &
                " WHERE m.activo=1 " &
                " ORDER BY m.categoria, m.orden, m.descripcion"

            Dim ds As DataSet = BDTools.CargaDS(sql)
            ' A missing result set is reported and the method returns early, which leaves the grid
            ' empty.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                    "No se pudieron leer los permisos. Verifica que la BD tenga las tablas tbl_modulos_catalogo / tbl_permisos_modulo (scripts 2026-06-25_permisos_modulo.sql y 2026-06-25_perfiles_acceso.sql).",
                    MessageBoxEffects.MessageType.ErrorType)
                Exit Sub
            End If

            Dim catActual As String = ""
            For Each row As DataRow In ds.Tables(0).Rows
                Dim cat As String = row("categoria").ToString()

                ' Insertar fila-header de categoría cuando cambia
                If cat <> catActual Then
                    ' A header is added each time the category value changes from the previous
                    ' row. For categories A, A, B the grid becomes: header A, leaf, leaf, header
                    ' B, leaf.
                    Dim hi As Integer = MGrid.Rows.Add()
                    Dim hr As DataGridViewRow = MGrid.Rows(hi)
                    hr.Tag = "HEADER:" & cat
                    hr.Cells("Categoria").Value = "▼ " & cat
                    hr.Cells("Codigo").Value = ""
                    hr.Cells("Descripcion").Value = ""
                    hr.DefaultCellStyle.BackColor = Color.FromArgb(12, 68, 124)
                    hr.DefaultCellStyle.ForeColor = Color.White
                    hr.DefaultCellStyle.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
                    hr.Cells("Ver").Style.BackColor = Color.FromArgb(12, 68, 124)
                    hr.Cells("Insertar").Style.BackColor = Color.FromArgb(12, 68, 124)
                    hr.Cells("Editar").Style.BackColor = Color.FromArgb(12, 68, 124)
                    hr.Cells("Eliminar").Style.BackColor = Color.FromArgb(12, 68, 124)
                    ' Read-only so the header's checkbox cells cannot be toggled. Save and bulk
                    ' apply skip these rows by their tag.
                    hr.ReadOnly = True
                    catActual = cat
                End If

                ' Fila de datos (indentada)
                Dim idx As Integer = MGrid.Rows.Add()
                ' The leaf tag repeats the category, so collapse and filter can match leaves to
                ' their header without reading cell text.
                MGrid.Rows(idx).Tag = "LEAF:" & cat
                MGrid.Rows(idx).Cells("Categoria").Value = "    " & cat
                MGrid.Rows(idx).Cells("Codigo").Value = row("codigo").ToString()
                MGrid.Rows(idx).Cells("Descripcion").Value = row("descripcion").ToString()
                ' Flags arrive as 0/1 numbers. Only 1 shows as checked.
                MGrid.Rows(idx).Cells("Ver").Value = (Convert.ToInt32(row("v")) = 1)
                MGrid.Rows(idx).Cells("Insertar").Value = (Convert.ToInt32(row("i")) = 1)
                MGrid.Rows(idx).Cells("Editar").Value = (Convert.ToInt32(row("e")) = 1)
                MGrid.Rows(idx).Cells("Eliminar").Value = (Convert.ToInt32(row("d")) = 1)
            Next

        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Error al cargar permisos: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        End Try

        ' Filling cells raises CellValueChanged on the flag columns, which sets _dirty. Resetting
        ' it here makes a fresh load count as unchanged; it runs even after a failed load.
        _dirty = False
    End Sub

    '========================================================================
    ' INTERACCIÓN DEL GRID
    '========================================================================

    ' Click en fila-header: expandir/colapsar hijos
    Private Sub MGrid_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) _
        Handles MGrid.CellClick

        ' Column-header clicks come with RowIndex -1.
        If e.RowIndex < 0 Then Exit Sub

        Dim tag As String = TryCast(MGrid.Rows(e.RowIndex).Tag, String)
        If tag Is Nothing OrElse Not tag.StartsWith("HEADER:") Then Exit Sub

        ' Seven is the length of "HEADER:", so this leaves just the category name.
        Dim cat As String = tag.Substring(7)

        ' Buscar la primera fila LEAF de la categoría para conocer el estado actual
        Dim firstLeaf As DataGridViewRow = Nothing
        ' Scans forward only until the next header, because the leaves of a category always follow
        ' its header directly.
        For i As Integer = e.RowIndex + 1 To MGrid.Rows.Count - 1
            Dim t As String = TryCast(MGrid.Rows(i).Tag, String)
            If t IsNot Nothing AndAlso t = "LEAF:" & cat Then
                firstLeaf = MGrid.Rows(i)
                Exit For
            ElseIf t IsNot Nothing AndAlso t.StartsWith("HEADER:") Then
                Exit For ' Llegamos a la siguiente categoría sin hojas
            End If
        Next

        ' A category with no leaves has nothing to toggle, and its arrow is left as it was.
        If firstLeaf Is Nothing Then Exit Sub

        ' The first leaf decides the direction: if it is visible, the whole group collapses, and
        ' if it is hidden, the whole group expands. Leaves hidden by the module filter therefore
        ' reappear when a group is expanded.
        Dim mostrar As Boolean = Not firstLeaf.Visible

        ' Alternar visibilidad de todas las LEAF de la categoría
        For i As Integer = e.RowIndex + 1 To MGrid.Rows.Count - 1
            Dim t As String = TryCast(MGrid.Rows(i).Tag, String)
            If t IsNot Nothing AndAlso t.StartsWith("HEADER:") Then Exit For
            If t IsNot Nothing AndAlso t = "LEAF:" & cat Then
                MGrid.Rows(i).Visible = mostrar
            End If
        Next

        ' Indicador de estado en texto de la celda categoría
        MGrid.Rows(e.RowIndex).Cells("Categoria").Value =
            If(mostrar, "▼ " & cat, "▶ " & cat)
    End Sub

    ' Al hacer clic en "Editar", "Eliminar" o cualquier checkbox de permiso: marcar dirty
    Private Sub MGrid_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) _
        Handles MGrid.CellValueChanged

        ' Also fires for programmatic value changes, so loads and bulk apply pass through here
        ' too.
        If e.RowIndex < 0 Then Exit Sub
        Dim colName As String = MGrid.Columns(e.ColumnIndex).Name
        If colName = "Ver" OrElse colName = "Insertar" _
           OrElse colName = "Editar" OrElse colName = "Eliminar" Then

            _dirty = True

            ' Si el toggle fue True y la columna no es "Ver", asegurar que "Ver" también esté marcado
            If colName <> "Ver" AndAlso CBool(MGrid.Rows(e.RowIndex).Cells(colName).Value) Then
                MGrid.Rows(e.RowIndex).Cells("Ver").Value = True
            End If
        End If
    End Sub

    Private Sub MGrid_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MGrid.CurrentCellDirtyStateChanged

        ' Commit inmediato de checkbox para capturar el cambio en CellValueChanged
        If TypeOf MGrid.CurrentCell Is DataGridViewCheckBoxCell Then
            ' A checkbox change is otherwise committed only when the cell loses focus. Committing
            ' at once makes CellValueChanged, and the Ver rule, fire on each click.
            MGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    '========================================================================
    ' GUARDAR
    '========================================================================
    Private Sub btnGuardar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGuardar.Click
        ' Empty only before any user has been loaded.
        If String.IsNullOrWhiteSpace(_usuarioActual) Then
            MessageBoxEffects.ShowMessageToolsTrip(
                Main.LblMensaje, "Selecciona un usuario primero.",
                MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If

        ' Mono no avisa CurrentCellDirtyStateChanged al marcar una casilla: se confirma aquí la última.
        MGrid.EndEdit()
        Try
            ' Single quotes are doubled so the values can sit inside SQL string literals.
            Dim usrSafe As String = _usuarioActual.Replace("'", "''")
            Dim quienSafe As String = BDTools._usuarioLogueado.Replace("'", "''")

            For Each row As DataGridViewRow In MGrid.Rows
                Dim tag As String = TryCast(row.Tag, String)
                ' Every leaf is written, including collapsed, filtered-out and unchanged rows, so
                ' the stored rows for the user mirror the whole grid.
                If tag IsNot Nothing AndAlso tag.StartsWith("HEADER:") Then Continue For

                Dim codigo As String = row.Cells("Codigo").Value.ToString().Replace("'", "''")
                ' Leaf rows always carry the module code from the catalog, so this skips only rows
                ' without one.
                If codigo.Length = 0 Then Continue For

                ' Level is the highest flag present: Eliminar gives 3, Editar or Insertar gives 2,
                ' Ver alone gives 1, none gives 0. For example, Ver plus Editar stores level 2.
                Dim ver As Integer = If(CBool(row.Cells("Ver").Value), 1, 0)
                Dim ins As Integer = If(CBool(row.Cells("Insertar").Value), 1, 0)
                Dim ed As Integer = If(CBool(row.Cells("Editar").Value), 1, 0)
                Dim el As Integer = If(CBool(row.Cells("Eliminar").Value), 1, 0)

                ' Inferir nivel desde checkboxes (en orden Eliminar > Editar/Insertar > Ver)
                Dim nivel As Integer = If(el = 1, 3, If(ed = 1 OrElse ins = 1, 2, If(ver = 1, 1, 0)))

                ' When the insert hits an existing unique key, the same flags and level are
                ' written over that row, and the modification time and the assigning user are
                ' refreshed.
                BDTools.UpdateRegistrosS(
                    "INSERT INTO tbl_permisos_modulo (id_usuario, modulo, nivel, puede_ver, puede_insertar, puede_editar, puede_eliminar, usuario_asignacion) " &
                    String.Format("VALUES ('{0}', '{1}', {2}, {3}, {4}, {5}, {6}, '{7}') ",
                                  usrSafe, codigo, nivel, ver, ins, ed, el, quienSafe) &
                    String.Format("ON DUPLICATE KEY UPDATE nivel={0}, puede_ver={1}, puede_insertar={2}, puede_editar={3}, puede_eliminar={4}, fecha_modificacion=NOW(), usuario_asignacion='{5}'",
                                  nivel, ver, ins, ed, el, quienSafe))
            Next

            ' Reached only if every statement ran without exception. If one throws, the rows
            ' written before it remain and _dirty stays set.
            _dirty = False
            MessageBoxEffects.ShowMessageToolsTrip(
                Main.LblMensaje,
                String.Format("Permisos guardados para '{0}'.", _usuarioActual),
                MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(
                Main.LblMensaje, "Error al guardar: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    '========================================================================
    ' APLICAR DROPDOWN NIVEL A TODOS
    '========================================================================
    Private Sub btnAplicarATodos_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAplicarATodos.Click
        ' Labels are matched as exact strings, and any label not listed below leaves the grid
        ' untouched.
        If cboNivelBulk.SelectedItem Is Nothing Then Exit Sub
        Dim bulk As String = cboNivelBulk.SelectedItem.ToString()

        Dim target As Boolean = False
        Dim targetIns As Boolean = False
        Dim targetEd As Boolean = False
        Dim targetEl As Boolean = False

        Select Case bulk
            Case "Sin acceso" : target = False : targetIns = False : targetEd = False : targetEl = False
            Case "Solo ver" : target = True : targetIns = False : targetEd = False : targetEl = False
            ' Note that "Ver + Editar" also turns Insertar on.
            Case "Ver + Editar" : target = True : targetIns = True : targetEd = True : targetEl = False
            Case "Total" : target = True : targetIns = True : targetEd = True : targetEl = True
            Case Else : Exit Sub
        End Select

        ' Applies to hidden rows as well, so collapsed or filtered-out modules change too.
        For Each row As DataGridViewRow In MGrid.Rows
            Dim tag As String = TryCast(row.Tag, String)
            If tag IsNot Nothing AndAlso tag.StartsWith("HEADER:") Then Continue For

            ' Each assignment raises CellValueChanged, which already marks _dirty. Setting it
            ' below keeps the result the same even when no value actually changed.
            row.Cells("Ver").Value = target
            row.Cells("Insertar").Value = targetIns
            row.Cells("Editar").Value = targetEd
            row.Cells("Eliminar").Value = targetEl
        Next

        _dirty = True
    End Sub

    ''' <summary>
    ''' Item 0 is a sentinel with key 0. Assigning it deletes the user's profile row instead of
    ''' inserting one. Errors are swallowed, so the combo may hold only the items added before the
    ''' failure.
    ''' </summary>
    Private Sub CargarPerfilesEnCombo()
        Try
            cboPerfil.Items.Clear()
            cboPerfil.Items.Add(New KeyValuePair(Of Integer, String)(0, "— Sin perfil —"))
            Dim ds As DataSet = BDTools.CargaDS(
                "SELECT id_perfil, nombre FROM tbl_perfiles_acceso WHERE activo=1 ORDER BY nombre")
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each row As DataRow In ds.Tables(0).Rows
                    cboPerfil.Items.Add(New KeyValuePair(Of Integer, String)(
                        Convert.ToInt32(row("id_perfil")), row("nombre").ToString()))
                Next
            End If
            ' Without these members the combo would show each pair's default text instead of the
            ' profile name.
            cboPerfil.ComboBox.DisplayMember = "Value"
            cboPerfil.ComboBox.ValueMember = "Key"
            cboPerfil.SelectedIndex = 0
        Catch
        End Try
    End Sub

    Private Sub btnAsignarPerfil_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAsignarPerfil.Click
        If String.IsNullOrWhiteSpace(_usuarioActual) Then
            MessageBoxEffects.ShowMessageToolsTrip(
                Main.LblMensaje, "Selecciona un usuario primero.",
                MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        If cboPerfil.SelectedItem Is Nothing Then Exit Sub

        ' The cast holds because CargarPerfilesEnCombo adds only KeyValuePair(Of Integer, String)
        ' items.
        Dim idPerfil As Integer = CType(cboPerfil.SelectedItem, KeyValuePair(Of Integer, String)).Key
        Dim nombrePerfil As String = CType(cboPerfil.SelectedItem, KeyValuePair(Of Integer, String)).Value

        Try
            Dim usrSafe As String = _usuarioActual.Replace("'", "''")
            Dim quienSafe As String = BDTools._usuarioLogueado.Replace("'", "''")

            ' Key 0 is the "no profile" sentinel, so any existing assignment for the user is
            ' removed.
            If idPerfil = 0 Then
                ' "Sin perfil": quitar asignación existente
                BDTools.UpdateRegistrosS(
                    String.Format("DELETE FROM tbl_usuarios_perfil WHERE id_usuario='{0}'", usrSafe))
            Else
                ' Asignar/actualizar perfil
                BDTools.UpdateRegistrosS(
                    "INSERT INTO tbl_usuarios_perfil (id_usuario, id_perfil, usuario_asignacion) " &
                    String.Format("VALUES ('{0}', {1}, '{2}') ", usrSafe, idPerfil, quienSafe) &
                    String.Format("ON DUPLICATE KEY UPDATE id_perfil={0}, fecha_asignacion=NOW(), usuario_asignacion='{1}'",
                                  idPerfil, quienSafe))
            End If

            ' Does not touch the grid or _dirty; the per-module rows shown are still the user's
            ' individual ones.
            MessageBoxEffects.ShowMessageToolsTrip(
                Main.LblMensaje,
                String.Format("Perfil '{0}' asignado a '{1}'. Permisos efectivos = perfil ∪ overrides individuales.",
                              nombrePerfil, _usuarioActual),
                MessageBoxEffects.MessageType.Hability)

        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(
                Main.LblMensaje, "Error al asignar perfil: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    '========================================================================
    ' EXPANDIR / COLAPSAR TODO
    '========================================================================
    Private Sub btnExpandirTodo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExpandirTodo.Click
        SetVisibilidadGrupos(True)
    End Sub

    Private Sub btnColapsarTodo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnColapsarTodo.Click
        SetVisibilidadGrupos(False)
    End Sub

    ''' <summary>
    ''' Expanding shows every leaf, including ones hidden by the module filter. Headers keep their
    ''' current visibility; only their arrow text is updated.
    ''' </summary>
    Private Sub SetVisibilidadGrupos(ByVal expandir As Boolean)
        For Each row As DataGridViewRow In MGrid.Rows
            Dim tag As String = TryCast(row.Tag, String)
            If tag Is Nothing Then Continue For
            If tag.StartsWith("LEAF:") Then
                row.Visible = expandir
            ElseIf tag.StartsWith("HEADER:") Then
                ' Seven skips the "HEADER:" prefix.
                Dim cat As String = tag.Substring(7)
                Dim c As DataGridViewCell = row.Cells("Categoria")
                c.Value = If(expandir, "▼ " & cat, "▶ " & cat)
            End If
        Next
    End Sub

    '========================================================================
    ' FILTRO DE MÓDULOS EN TIEMPO REAL
    '========================================================================
    Private Sub AplicarFiltroModulos()
        ' Works in two passes. Leaves are shown or hidden first, and the categories with at least
        ' one visible leaf are recorded. Then each header is shown only if its category was
        ' recorded. For example, "fac" matching only one code under Ventas leaves just that leaf
        ' and the Ventas header on screen.
        Dim cri As String = txtFiltroMod.Text.Trim().ToLower()

        ' 1) Filtrar filas LEAF
        Dim categoriasConMatch As New Dictionary(Of String, Boolean)
        For Each row As DataGridViewRow In MGrid.Rows
            Dim tag As String = TryCast(row.Tag, String)
            If tag Is Nothing Then Continue For
            If tag.StartsWith("LEAF:") Then
                ' Five is the length of "LEAF:".
                Dim cat As String = tag.Substring(5)
                Dim visible As Boolean = True
                If cri.Length > 0 Then
                    ' A null cell value is treated as empty text, so ToLower never runs on
                    ' Nothing.
                    Dim codigo As String = (If(row.Cells("Codigo").Value, "")).ToString().ToLower()
                    Dim desc As String = (If(row.Cells("Descripcion").Value, "")).ToString().ToLower()
                    visible = codigo.Contains(cri) OrElse desc.Contains(cri)
                End If
                row.Visible = visible
                If visible Then categoriasConMatch(cat) = True
            End If
        Next

        ' 2) Headers: visibles si tiene al menos 1 hijo visible
        For Each row As DataGridViewRow In MGrid.Rows
            Dim tag As String = TryCast(row.Tag, String)
            If tag IsNot Nothing AndAlso tag.StartsWith("HEADER:") Then
                Dim cat As String = tag.Substring(7)
                ' With an empty filter every header and leaf becomes visible, but header arrows
                ' keep whatever text they had before.
                row.Visible = (cri.Length = 0 OrElse categoriasConMatch.ContainsKey(cat))
                ' Si hay filtro activo, expandir para mostrar hijos filtrados
                If cri.Length > 0 AndAlso row.Visible Then
                    row.Cells("Categoria").Value = "▼ " & cat
                End If
            End If
        Next
    End Sub


    '========================================================================
    '  ASIGNAR DESDE MÓDULO A PERFILES
    '========================================================================

    Private Sub btnAsignarAPerfiles_Click(sender As Object, e As EventArgs) Handles btnAsignarAPerfiles.Click
        ' Necesitamos un módulo seleccionado en el grid (fila LEAF seleccionada)
        If MGrid.CurrentRow Is Nothing Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Selecciona un módulo en la grilla.",
                MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If

        ' La fila seleccionada debe ser un LEAF (no un header)
        Dim tag As String = TryCast(MGrid.CurrentRow.Tag, String)
        ' CurrentRow is the row of the current cell, so a click on a category header lands here.
        If tag Is Nothing OrElse Not tag.StartsWith("LEAF:") Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Selecciona una fila de módulo (no una categoría).",
                MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If

        Dim codigo As String = If(MGrid.CurrentRow.Cells("Codigo").Value, "").ToString()
        Dim desc As String = If(MGrid.CurrentRow.Cells("Descripcion").Value, "").ToString()

        ' A leaf without a code is ignored without any message.
        If codigo.Length = 0 Then Exit Sub

        ' The dialog works on the module code alone, and the grid is not reloaded after it closes.
        Using frm As New frmAsignarModuloPerfiles
            frm.ModuloCodigo = codigo
            frm.ModuloDescripcion = desc
            frm.ShowDialog(Me)
        End Using
    End Sub


    '========================================================================
    ' CERRAR
    '========================================================================
    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCerrar.Click
        ' Only this button checks for unsaved changes before closing.
        If _dirty Then
            Dim r As DialogResult = MessageBox.Show(
                "Hay cambios sin guardar. ¿Cerrar de todas formas?",
                "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If r <> DialogResult.Yes Then Exit Sub
        End If
        Me.Close()
    End Sub

    Private Sub frmPermisosUsuario_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Disposes the form as soon as it closes, so the instance cannot be shown again.
        Me.Dispose()
    End Sub


End Class
