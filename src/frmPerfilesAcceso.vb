' Lets a user maintain access profiles: it lists the active profiles and, for the selected one,
' shows a grid of every active catalogue module with view, insert, edit and delete checkboxes,
' then writes those flags back one module at a time. Load builds the grid columns before filling
' the profile list, because selecting the first profile at once loads its permissions into those
' named columns. Two fields hold the state the handlers share: _perfilActual is the profile whose
' permissions are on screen, and _dirty records unsaved checkbox changes. Grid rows are tagged
' "HEADER:" or "LEAF:" plus their category, and collapsing, bulk changes and saving all rely on
' those tags.
Option Strict Off
Option Explicit On

Imports Qios.DevSuite.Components
Imports System.Windows.Forms
Imports System.Drawing

Public Class frmPerfilesAcceso

    ''' <summary>
    ''' List entry for one profile; the list box shows it through ToString, so only the name is
    ''' visible while the id and description ride along for loading and the caption.
    ''' </summary>
    Private Class PerfilItem
        Public Property IdPerfil As Integer
        Public Property Nombre As String
        Public Property Descripcion As String
        Public Overrides Function ToString() As String
            Return Nombre
        End Function
    End Class

    ''' <summary>
    ''' Id of the profile whose permissions fill the grid; 0 means none is shown, and saving or
    ''' deleting then returns at once.
    ''' </summary>
    Private _perfilActual As Integer = 0
    ''' <summary>
    ''' True once any permission checkbox has changed since the grid was last filled or saved;
    ''' switching profile or closing asks before discarding.
    ''' </summary>
    Private _dirty As Boolean = False

    Private Sub frmPerfilesAcceso_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            HtmlString.FormBaccolor(Me)
            OCStandards.AplicarEstandarToolbar(ToolStrip)

            ' A failing catalogue sync is swallowed so the form still opens with whatever modules
            ' the catalogue already has.
            Try
                AccesoDiscoverer.SincronizarCatalogo(Main.MainMenu)
            Catch
            End Try

            ' Columns must exist first: CargarPerfiles selects index 0, which raises
            ' SelectedIndexChanged and fills the grid by column name.
            ConfigurarGridPermisos()
            CargarPerfiles()
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Error al cargar mantenedor: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub frmPerfilesAcceso_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Cuando la ventana se maximiza correctamente en Shown
        ' fijamos la distribución del splitter para dar más espacio a la tabla
        Try
            ' SplitterDistance throws if it does not fit the current width; the width check and
            ' the empty Catch keep a small window from failing here.
            If SplitMain IsNot Nothing AndAlso SplitMain.Width > 280 Then
                SplitMain.Panel1MinSize = 180
                SplitMain.SplitterDistance = 260
            End If
        Catch
        End Try
    End Sub

    Private Sub frmPerfilesAcceso_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dispose()
    End Sub

    ' ================================================================
    ' CARGAR PERFILES EN LISTA
    ' ================================================================
    Private Sub CargarPerfiles()
        ' Clearing raises SelectedIndexChanged with no selected item, which the handler ignores,
        ' so the grid keeps its rows until a new profile is selected.
        LstPerfiles.Items.Clear()
        Try
            Dim sql As String =
                "SELECT id_perfil, nombre, descripcion FROM tbl_perfiles_acceso " &
                "WHERE activo=1 ORDER BY nombre"
            Dim ds = BDTools.CargaDS(sql)
            ' A missing table or failed read shows a message and leaves the list empty, so no
            ' profile gets selected and the grid stays blank.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                    "No se pudieron leer los perfiles. Verifica que la BD tenga la tabla " &
                    "tbl_perfiles_acceso (script 2026-06-25_perfiles_acceso.sql).",
                    MessageBoxEffects.MessageType.ErrorType)
                Return
            End If
            For Each row As DataRow In ds.Tables(0).Rows
                Dim item As New PerfilItem With {
                    .IdPerfil = Convert.ToInt32(row("id_perfil")),
                    .Nombre = row("nombre").ToString(),
                    .Descripcion = If(IsDBNull(row("descripcion")), "", row("descripcion").ToString())
                }
                LstPerfiles.Items.Add(item)
            Next
            If LstPerfiles.Items.Count > 0 Then
                ' Selecting the first profile here is what triggers loading its permissions; with
                ' no active profiles nothing is selected and _perfilActual keeps its value.
                LstPerfiles.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Error al cargar perfiles: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ' ================================================================
    ' CONFIGURAR COLUMNAS DEL GRID DE PERMISOS
    ' ================================================================
    Private Sub ConfigurarGridPermisos()
        MGrid.Columns.Clear()
        ' Columns are added by hand and rows are filled cell by cell, so automatic columns and the
        ' user's blank new row are turned off.
        MGrid.AutoGenerateColumns = False
        MGrid.AllowUserToAddRows = False
        MGrid.AllowUserToDeleteRows = False
        MGrid.RowHeadersWidth = 24
        MGrid.MultiSelect = False
        MGrid.SelectionMode = DataGridViewSelectionMode.CellSelect

        ' Columnas
        Dim colCategoria As New DataGridViewTextBoxColumn With {
            .Name = "Categoria", .HeaderText = "Categoría", .Width = 100, .ReadOnly = True}
        Dim colCodigo As New DataGridViewTextBoxColumn With {
            .Name = "Codigo", .HeaderText = "Código", .Width = 110, .ReadOnly = True}
        Dim colDescripcion As New DataGridViewTextBoxColumn With {
            .Name = "Descripcion", .HeaderText = "Módulo", .Width = 280, .ReadOnly = True}
        ' Only the four permission columns are editable; the text columns are read-only so a
        ' module's code and label cannot be altered before saving.
        Dim colVer As New DataGridViewCheckBoxColumn With {
            .Name = "Ver", .HeaderText = "Ver", .Width = 60}
        Dim colInsertar As New DataGridViewCheckBoxColumn With {
            .Name = "Insertar", .HeaderText = "Insertar", .Width = 75}
        Dim colEditar As New DataGridViewCheckBoxColumn With {
            .Name = "Editar", .HeaderText = "Editar", .Width = 70}
        Dim colEliminar As New DataGridViewCheckBoxColumn With {
            .Name = "Eliminar", .HeaderText = "Eliminar", .Width = 75}

        MGrid.Columns.AddRange(New DataGridViewColumn() {
            colCategoria, colCodigo, colDescripcion, colVer, colInsertar, colEditar, colEliminar
        })
    End Sub

    ' ================================================================
    ' SELECCIÓN DE PERFIL → CARGAR PERMISOS DEL PERFIL
    ' ================================================================
    Private Sub LstPerfiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstPerfiles.SelectedIndexChanged
        ' Clearing the list or setting SelectedIndex to -1 passes through here with no item and
        ' must do nothing.
        If LstPerfiles.SelectedItem Is Nothing Then Return
        If _dirty Then
            Dim result = MessageBox.Show("Hay cambios sin guardar. ¿Descartar?",
                "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            If result <> DialogResult.Yes Then
                ' The handler is detached while the old selection is restored, otherwise resetting
                ' the index would re-enter this method and ask again.
                RemoveHandler LstPerfiles.SelectedIndexChanged, AddressOf LstPerfiles_SelectedIndexChanged
                LstPerfiles.SelectedIndex = -1
                For Each p As PerfilItem In LstPerfiles.Items
                    ' Reselects the profile still on screen by id, so the grid, _perfilActual and
                    ' _dirty stay exactly as they were.
                    If p.IdPerfil = _perfilActual Then LstPerfiles.SelectedItem = p
                Next
                AddHandler LstPerfiles.SelectedIndexChanged, AddressOf LstPerfiles_SelectedIndexChanged
                Return
            End If
        End If
        Dim item = DirectCast(LstPerfiles.SelectedItem, PerfilItem)
        _perfilActual = item.IdPerfil
        LblPerfilActual.Text = "Permisos del perfil: " & item.Nombre & "  —  " & item.Descripcion
        ' Reloading the grid discards any edits, which is acceptable here because the user either
        ' had none or agreed to discard them.
        CargarPermisosPerfil(_perfilActual)
    End Sub

    Private Sub CargarPermisosPerfil(idPerfil As Integer)
        ' The LEFT JOIN returns every active catalogue module even when the profile has no row for
        ' it; IFNULL turns those into 0, so unassigned modules show unchecked.
        MGrid.Rows.Clear()
        Dim ds As DataSet
        Try
            ' Combinar catálogo + permisos del perfil con LEFT JOIN
            Dim sql As String =
                "SELECT m.categoria, m.codigo, m.descripcion, " & _
                "       IFNULL(p.puede_ver,0) v, IFNULL(p.puede_insertar,0) i, " & _
                "       IFNULL(p.puede_editar,0) e, IFNULL(p.puede_eliminar,0) d " & _
                "  FROM tbl_modulos_catalogo m " & _
                String.Format(" LEFT JOIN tbl_perfiles_modulo p ON p.modulo=m.codigo AND p.id_perfil={0} ", idPerfil) & _
                " WHERE m.activo=1 " & _
                " ORDER BY m.categoria, m.orden, m.descripcion"
            ds = BDTools.CargaDS(sql)
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                    "No se pudieron leer los módulos del perfil. Verifica que la BD tenga " &
                    "las tablas de permisos (scripts 2026-06-25).",
                    MessageBoxEffects.MessageType.ErrorType)
                Return
            End If

            ' Insertar filas con agrupación por categoría (encabezado de grupo)
            Dim ultimaCategoria As String = ""
            ' Rows arrive sorted by category, so each category is contiguous and one header is
            ' inserted whenever the value changes: categories A, A, B give header A, two leaves,
            ' header B, one leaf.
            For Each row As DataRow In ds.Tables(0).Rows
                Dim categoria = row("categoria").ToString()

                ' Si cambia la categoría, insertar fila de encabezado
                If categoria <> ultimaCategoria Then
                    Dim headerIdx = MGrid.Rows.Add()
                    Dim headerRow = MGrid.Rows(headerIdx)
                    ' The text after "HEADER:" (seven characters) is read back with Substring(7)
                    ' when the header is clicked or the groups are toggled.
                    headerRow.Tag = "HEADER:" & categoria
                    headerRow.Cells("Categoria").Value = "▼ " & categoria
                    headerRow.DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(12, 68, 124)
                    headerRow.DefaultCellStyle.ForeColor = System.Drawing.Color.White
                    headerRow.DefaultCellStyle.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
                    headerRow.Cells("Ver").Style.BackColor = System.Drawing.Color.FromArgb(12, 68, 124)
                    headerRow.Cells("Insertar").Style.BackColor = System.Drawing.Color.FromArgb(12, 68, 124)
                    headerRow.Cells("Editar").Style.BackColor = System.Drawing.Color.FromArgb(12, 68, 124)
                    headerRow.Cells("Eliminar").Style.BackColor = System.Drawing.Color.FromArgb(12, 68, 124)
                    ' Header checkbox cells stay empty and the row is read-only, so the user
                    ' cannot tick permissions on a category row; saving skips it by its tag.
                    headerRow.ReadOnly = True
                    ultimaCategoria = categoria
                End If

                ' Añadir fila de módulo
                Dim idx = MGrid.Rows.Add()
                ' The leaf tag names its category so the toggle code affects only rows of the
                ' clicked group.
                MGrid.Rows(idx).Tag = "LEAF:" & categoria ' Marcar como hoja de su categoría
                MGrid.Rows(idx).Cells("Categoria").Value = "    " & categoria
                MGrid.Rows(idx).Cells("Codigo").Value = row("codigo").ToString()
                MGrid.Rows(idx).Cells("Descripcion").Value = row("descripcion").ToString()
                ' Any value other than 1 shows unchecked; the flags are stored as integers and
                ' come back as booleans in the cells.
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
        ' Filling cells raises CellValueChanged, which sets _dirty, so it is reset after the load;
        ' it is reset even when the load failed.
        _dirty = False
    End Sub

    ' ================================================================
    ' CLIC EN ENCABEZADO → EXPANDIR/COLAPSAR SU GRUPO
    ' ================================================================
    Private Sub MGrid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles MGrid.CellClick
        ' Clicks on the column header row arrive with a negative row index.
        If e.RowIndex < 0 Then Return
        Dim tag = TryCast(MGrid.Rows(e.RowIndex).Tag, String)
        If tag Is Nothing OrElse Not tag.StartsWith("HEADER:") Then Return
        Dim categoria = tag.Substring(7)

        ' Buscar la primera fila del grupo para conocer su estado actual
        Dim primeraHoja As DataGridViewRow = Nothing
        Dim mostrar As Boolean
        ' The group's first leaf decides the direction: if it is visible the whole group is
        ' hidden, otherwise shown. The search stops at the next header, and a header with no
        ' leaves does nothing.
        For k As Integer = e.RowIndex + 1 To MGrid.Rows.Count - 1
            Dim t = TryCast(MGrid.Rows(k).Tag, String)
            If t IsNot Nothing AndAlso t = "LEAF:" & categoria Then
                primeraHoja = MGrid.Rows(k)
                Exit For
            End If
            If t IsNot Nothing AndAlso t.StartsWith("HEADER:") Then
                Exit For
            End If
        Next
        If primeraHoja Is Nothing Then Return
        mostrar = Not primeraHoja.Visible

        ' Alternar la visibilidad de las filas del grupo hasta el siguiente encabezado
        For s As Integer = e.RowIndex + 1 To MGrid.Rows.Count - 1
            Dim t = TryCast(MGrid.Rows(s).Tag, String)
            If t IsNot Nothing AndAlso t.StartsWith("HEADER:") Then
                Exit For
            End If
            If t IsNot Nothing AndAlso t = "LEAF:" & categoria Then MGrid.Rows(s).Visible = mostrar
        Next
        ' The arrow follows the new state: ▼ when expanded, ▶ when collapsed, matching
        ' SetVisibilidadGrupos.
        MGrid.Rows(e.RowIndex).Cells("Categoria").Value = If(mostrar, "▼ " & categoria, "▶ " & categoria)
    End Sub

    Private Sub MGrid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles MGrid.CurrentCellDirtyStateChanged
        ' Permite cambios inmediatos en los checkboxes del Grid
        If TypeOf MGrid.CurrentCell Is DataGridViewCheckBoxCell Then
            ' A checkbox normally commits only when the cell loses focus; committing on the dirty
            ' state makes CellValueChanged fire on each click, so _dirty and the automatic Ver
            ' rule react at once.
            MGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub MGrid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles MGrid.CellValueChanged
        If e.RowIndex < 0 Then Return
        ' Also fires while the grid is being filled in code, which is why CargarPermisosPerfil
        ' resets _dirty afterwards.
        Dim colName = MGrid.Columns(e.ColumnIndex).Name
        ' Cualquier cambio en una columna de permiso marca el perfil como modificado
        If colName = "Ver" OrElse colName = "Insertar" OrElse colName = "Editar" OrElse colName = "Eliminar" Then
            _dirty = True
            ' Si se marca cualquier permiso que no sea Ver, automáticamente marcar Ver
            If colName <> "Ver" AndAlso CBool(MGrid.Rows(e.RowIndex).Cells(colName).Value) Then
                MGrid.Rows(e.RowIndex).Cells("Ver").Value = True
            End If
        End If
    End Sub

    ' ================================================================
    ' GUARDAR PERMISOS DEL PERFIL (excluir filas de encabezado)
    ' ================================================================
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' With no profile on screen there is nothing to attach the rows to.
        If _perfilActual = 0 Then Return
        ' Mono no avisa CurrentCellDirtyStateChanged al marcar una casilla: se confirma aquí la última.
        MGrid.EndEdit()
        Try
            ' Guardar permisos: insertar o reemplazar (omitir filas HEADER)
            For Each row As DataGridViewRow In MGrid.Rows
                ' Ignorar filas de encabezado
                Dim tag = TryCast(row.Tag, String)
                ' Every non-header row is saved, including rows hidden by a collapsed group, so
                ' collapsing never drops permissions.
                If tag IsNot Nothing AndAlso tag.StartsWith("HEADER:") Then Continue For

                ' Ignorar filas sin Código
                If row.Cells("Codigo").Value Is Nothing Then Continue For

                ' Single quotes are doubled because the code is placed inside a quoted SQL literal
                ' below.
                Dim cod As String = row.Cells("Codigo").Value.ToString().Replace("'", "''")
                If cod.Length = 0 Then Continue For

                Dim v = If(CBool(row.Cells("Ver").Value), 1, 0)
                Dim i = If(CBool(row.Cells("Insertar").Value), 1, 0)
                Dim ed = If(CBool(row.Cells("Editar").Value), 1, 0)
                Dim d = If(CBool(row.Cells("Eliminar").Value), 1, 0)

                ' One statement per module: it inserts the row or, when the profile and module key
                ' already exists, overwrites the four flags. If one statement throws, the rows
                ' already written stay written and _dirty stays True.
                BDTools.UpdateRegistrosS(
                    "INSERT INTO tbl_perfiles_modulo " &
                    "(id_perfil, modulo, puede_ver, puede_insertar, puede_editar, puede_eliminar) " &
                    String.Format("VALUES ({0}, '{1}', {2}, {3}, {4}, {5}) ", _perfilActual, cod, v, i, ed, d) &
                    String.Format("ON DUPLICATE KEY UPDATE puede_ver={0}, puede_insertar={1}, puede_editar={2}, puede_eliminar={3}", v, i, ed, d)
                )
            Next
            _dirty = False
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Perfil guardado.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Error al guardar: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub btnNuevoPerfil_Click(sender As Object, e As EventArgs) Handles btnNuevoPerfil.Click
        Dim nombre = InputBox("Nombre del nuevo perfil:", "Nuevo perfil", "")
        ' InputBox returns an empty string on Cancel, so cancelling or a blank name creates
        ' nothing; the description may stay empty.
        If String.IsNullOrWhiteSpace(nombre) Then Return
        Dim descripcion = InputBox("Descripción (opcional):", "Nuevo perfil", "")
        Try
            BDTools.UpdateRegistrosS(
                "INSERT INTO tbl_perfiles_acceso (nombre, descripcion, activo, usuario_creacion) " &
                String.Format("VALUES ('{0}', '{1}', 1, '{2}')",
                    nombre.Replace("\", "\\").Replace("'", "''"),
                    descripcion.Replace("\", "\\").Replace("'", "''"),
                    BDTools._usuarioLogueado.Replace("'", "''"))
            )
            ' Reloading selects the first profile by name order, not the new one; if edits were
            ' pending, that selection asks whether to discard them.
            CargarPerfiles()
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Error al crear perfil: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub btnEliminarPerfil_Click(sender As Object, e As EventArgs) Handles btnEliminarPerfil.Click
        If _perfilActual = 0 Then Return
        Dim result = MessageBox.Show(
            "¿Desactivar el perfil seleccionado? Los usuarios que lo tengan asignado perderán esos permisos heredados.",
            "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
        If result <> DialogResult.Yes Then Return
        Try
            ' Removal is a soft delete: the row stays but activo=0 keeps it out of CargarPerfiles,
            ' while its rows in tbl_perfiles_modulo are left untouched.
            BDTools.UpdateRegistrosS("UPDATE tbl_perfiles_acceso SET activo=0 WHERE id_perfil=" & _perfilActual)
            ' State is cleared before reloading so selecting the first remaining profile does not
            ' trigger the unsaved changes prompt.
            _perfilActual = 0
            MGrid.Rows.Clear()
            LblPerfilActual.Text = ""
            _dirty = False
            CargarPerfiles()
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Error al eliminar: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ' ================================================================
    ' APLICAR BULK A TODOS LOS MÓDULOS
    ' ================================================================
    Private Sub btnAplicarATodos_Click(sender As Object, e As EventArgs) Handles btnAplicarATodos.Click
        If cboNivelBulk.SelectedItem Is Nothing Then Return
        Dim nivel As String = cboNivelBulk.SelectedItem.ToString()
        Dim v As Boolean, i As Boolean, ed As Boolean, d As Boolean
        ' Each level sets all four flags at once; any other text in the combo leaves the grid
        ' unchanged.
        Select Case nivel
            Case "Sin acceso" : v = False : i = False : ed = False : d = False
            Case "Solo ver" : v = True : i = False : ed = False : d = False
            Case "Ver + Editar" : v = True : i = True : ed = True : d = False
            Case "Total" : v = True : i = True : ed = True : d = True
            Case Else : Return
        End Select
        ' Covers every leaf, hidden or not, so a collapsed group receives the same level as the
        ' visible ones.
        For Each row As DataGridViewRow In MGrid.Rows
            ' Ignorar filas de encabezado
            Dim tag = TryCast(row.Tag, String)
            If tag IsNot Nothing AndAlso tag.StartsWith("HEADER:") Then Continue For

            row.Cells("Ver").Value = v
            row.Cells("Insertar").Value = i
            row.Cells("Editar").Value = ed
            row.Cells("Eliminar").Value = d
        Next
        ' Set explicitly even though the cell changes above also mark the grid dirty through
        ' CellValueChanged.
        _dirty = True
    End Sub

    ' ================================================================
    ' EXPANDIR/COLAPSAR GRUPOS DE CATEGORÍAS
    ' ================================================================
    Private Sub btnExpandirTodo_Click(sender As Object, e As EventArgs) Handles btnExpandirTodo.Click
        SetVisibilidadGrupos(True)
    End Sub

    Private Sub btnColapsarTodo_Click(sender As Object, e As EventArgs) Handles btnColapsarTodo.Click
        SetVisibilidadGrupos(False)
    End Sub

    Private Sub SetVisibilidadGrupos(expandir As Boolean)
        For Each row As DataGridViewRow In MGrid.Rows
            Dim tag = TryCast(row.Tag, String)
            ' Rows without a tag are skipped; after a load every row carries either a header or a
            ' leaf tag.
            If tag Is Nothing Then Continue For

            ' Alternar visibilidad de filas de módulos (LEAF)
            If tag.StartsWith("LEAF:") Then
                ' Headers themselves stay visible, so a collapsed group can still be reopened by
                ' clicking it.
                row.Visible = expandir
            ElseIf tag.StartsWith("HEADER:") Then
                ' Actualizar el indicador de expandido/colapsado en encabezados
                Dim categoria = tag.Substring(7)
                row.Cells("Categoria").Value = If(expandir, "▼ " & categoria, "▶ " & categoria)
            End If
        Next
    End Sub

    ' ================================================================
    ' CERRAR
    ' ================================================================
    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        ' Only this button asks before closing; the FormClosed handler does not check _dirty.
        If _dirty Then
            Dim result = MessageBox.Show("Hay cambios sin guardar. ¿Cerrar de todas formas?",
                "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result <> DialogResult.Yes Then Return
        End If
        Close()
    End Sub

End Class
