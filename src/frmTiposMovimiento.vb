' Lists warehouse movement types in a dockable ListView, filtered by search text and an
' active-only check box, and lets the user create, edit and delete them. Cargar rebuilds the whole
' list from _repo.Listar on every filter keystroke, check-box toggle, refresh click and successful
' edit or delete. Each row's Tag carries its composite key as "id|clase", which ClaveSeleccionada
' splits back into an (id, class) pair for the edit and delete actions. Creating and editing both
' go through the modal frmEditarTipoMovimiento dialog, and the list reloads only when that dialog
' returns OK.
Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' Pantalla de mantenimiento (CRUD) de los tipos de movimiento de almacén.
''' Es un DockContent de solo-lista; el alta/edición se lleva a un diálogo modal
''' (<see cref="frmEditarTipoMovimiento"/>).
''' </summary>
Public Class frmTiposMovimiento
    Inherits DockContent

    ''' <summary>
    ''' This repository serves listing and deleting; the editor dialog creates its own.
    ''' </summary>
    Private ReadOnly _repo As New TipoMovimientoRepository()

    Public Sub New()
        Text = "Tipos de movimiento de almacén"
        Size = New Size(980, 560)
        ' InicializarUI must run first, because Cargar reads the filter box, the active-only check
        ' box and the ListView it creates.
        InicializarUI()
        Cargar()
    End Sub

    ' ---------------- Construcción de la UI ----------------
    Private Sub InicializarUI()
        ' Barra superior con acciones
        _ts = New ToolStrip With {
            .Dock = DockStyle.Top,
            .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System,
            .AutoSize = False,
            .Height = 36,
            .ImageScalingSize = New Size(16, 16)
        }
        ' The & marks Alt shortcuts: Alt+N, Alt+E, Alt+L and Alt+R.
        Dim btnNuevo As New ToolStripButton("➕ &Nuevo") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.FromArgb(30, 64, 175)}
        Dim btnEditar As New ToolStripButton("✏ &Editar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.FromArgb(30, 64, 175)}
        Dim btnEliminar As New ToolStripButton("🗑 E&liminar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.Firebrick}
        Dim btnRefrescar As New ToolStripButton("⟳ &Refrescar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        ' Passing Nothing for both key values opens the editor in new-record mode.
        AddHandler btnNuevo.Click, Sub() AbrirEditor(Nothing, Nothing)
        AddHandler btnEditar.Click, Sub() EditarSeleccionado()
        AddHandler btnEliminar.Click, Sub() EliminarSeleccionado()
        AddHandler btnRefrescar.Click, Sub() Cargar()
        _ts.Items.AddRange(New ToolStripItem() {btnNuevo, btnEditar, btnEliminar, New ToolStripSeparator(), btnRefrescar})

        ' Barra de filtros
        Dim pnlFiltro As New Panel With {.Dock = DockStyle.Top, .Height = 44, .BackColor = Color.FromArgb(248, 250, 252), .Padding = New Padding(10, 8, 10, 8)}
        Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False}
        ' The text box is created inline and fetched back by index 1, right after the label, to
        ' keep a typed reference to it.
        flow.Controls.AddRange(New Control() {New Label With {.Text = "Buscar:", .AutoSize = True, .Margin = New Padding(0, 7, 6, 0), .Font = New Font("Segoe UI", 9, FontStyle.Bold)}, New TextBox()})
        _txtFiltro = CType(flow.Controls(1), TextBox)
        _txtFiltro.Width = 320
        _txtFiltro.Margin = New Padding(0, 4, 16, 0)
        _txtFiltro.Font = New Font("Segoe UI", 9.5F)
        ' Every keystroke reloads from the repository, with no delay between keys.
        AddHandler _txtFiltro.TextChanged, Sub() Cargar()
        ' Checked is set in the initializer before the handler is attached, so building the UI
        ' triggers no early load.
        _chkSoloActivos = New CheckBox With {.Text = "Solo activos", .Checked = True, .AutoSize = True, .Margin = New Padding(0, 7, 0, 0)}
        AddHandler _chkSoloActivos.CheckedChanged, Sub() Cargar()
        flow.Controls.Add(_chkSoloActivos)
        pnlFiltro.Controls.Add(flow)

        ' Grilla
        _lv = New ListView With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .MultiSelect = False,
            .GridLines = True,
            .HideSelection = False,
            .Font = New Font("Segoe UI", 9.5F),
            .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Color.White
        }
        ' There are ten columns, matching the ten values Cargar adds for each row in the same
        ' order.
        _lv.Columns.Add("Código", 70, HorizontalAlignment.Right)
        _lv.Columns.Add("Descripción", 260)
        _lv.Columns.Add("Clase", 80)
        _lv.Columns.Add("SUNAT", 60)
        _lv.Columns.Add("Transf.", 70, HorizontalAlignment.Center)
        _lv.Columns.Add("Reserva", 70, HorizontalAlignment.Center)
        _lv.Columns.Add("Guía", 60, HorizontalAlignment.Center)
        _lv.Columns.Add("Exige costo", 90, HorizontalAlignment.Center)
        _lv.Columns.Add("Promedia", 80, HorizontalAlignment.Center)
        _lv.Columns.Add("Estado", 90)
        ' The selection check means a double click with nothing selected does nothing, instead of
        ' showing EditarSeleccionado's prompt.
        AddHandler _lv.DoubleClick, Sub(s, e)
                                        If _lv.SelectedItems.Count > 0 Then EditarSeleccionado()
                                    End Sub

        ' Barra de estado
        Dim ss As New StatusStrip()
        _lblTotal = New ToolStripStatusLabel("0 tipos")
        ss.Items.Add(_lblTotal)

        ' The Fill list is added first. The status strip then docks to the bottom and the toolbar
        ' and filter bar dock to the top, with the toolbar above the filter bar, before the list
        ' takes the remaining space.
        Controls.Add(_lv)
        Controls.Add(pnlFiltro)
        Controls.Add(_ts)
        Controls.Add(ss)
    End Sub

    ''' <summary>
    ''' Turns a stored flag into display text. Only a value of exactly 1 shows "Sí"; Nothing,
    ''' DBNull, 0 or 2 all show "—".
    ''' </summary>
    Private Function Marca(v As Object) As String
        Return If(v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso Convert.ToInt32(v) = 1, "Sí", "—")
    End Function

    ' ---------------- Carga / Refrescado ----------------
    Private Sub Cargar()
        Try
            ' Filtering is done by the repository. The list is cleared and rebuilt from scratch
            ' each time, so any current selection is lost.
            Dim dt = _repo.Listar(_txtFiltro.Text, _chkSoloActivos.Checked)
            ' BeginUpdate suspends repainting while rows are added, and the Finally ensures
            ' EndUpdate runs even if a row fails to convert.
            _lv.BeginUpdate()
            Try
            _lv.Items.Clear()
            For Each r As DataRow In dt.Rows
                ' A null Estado is treated as 0 here, so that row shows as INACTIVO.
                Dim estado = If(r.IsNull("Estado"), 0, Convert.ToInt32(r("Estado")))
                Dim clase As String = If(r.IsNull("Clase"), "", r("Clase").ToString())
                Dim it As New ListViewItem(If(r.IsNull("id"), "", r("id").ToString()))
                it.SubItems.Add(If(r.IsNull("Descripcion"), "", r("Descripcion").ToString()))
                Dim sCls = it.SubItems.Add(clase)
                ' Only the exact text "Ingreso" is colored green; every other class, including an
                ' empty one, gets the orange-brown color.
                sCls.ForeColor = If(clase = "Ingreso", Color.FromArgb(22, 120, 60), Color.FromArgb(180, 70, 30))
                it.SubItems.Add(If(r.IsNull("Sunat"), "", r("Sunat").ToString()))
                it.SubItems.Add(Marca(r("Transferencia")))
                it.SubItems.Add(Marca(r("Reservado")))
                it.SubItems.Add(Marca(r("Guia")))
                it.SubItems.Add(Marca(r("ExigeCosto")))
                it.SubItems.Add(Marca(r("AfectaPromedio")))
                Dim sEst = it.SubItems.Add(If(estado = 1, "ACTIVO", "INACTIVO"))
                sEst.ForeColor = If(estado = 1, Color.FromArgb(22, 163, 74), Color.FromArgb(120, 120, 120))
                ' El Tag guarda "id|clase" para identificar el registro a editar / eliminar
                it.Tag = r("id").ToString() & "|" & clase
                _lv.Items.Add(it)
            Next
            Finally
                _lv.EndUpdate()
            End Try
            ' The total is updated only after a successful load; on failure the previous count
            ' remains.
            _lblTotal.Text = $"{dt.Rows.Count} tipo(s) de movimiento"
        Catch ex As Exception
            EventLogHelper.LogError("frmTiposMovimiento.Cargar", ex, Nothing)
            MessageBox.Show(Me, $"No se pudo cargar la lista: {ex.Message}", "Tipos de movimiento", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when nothing is selected or when the tag does not split into exactly two
    ''' parts, as with a class containing "|". Callers treat both cases as no selection.
    ''' </summary>
    Private Function ClaveSeleccionada() As Tuple(Of Integer, String)
        If _lv.SelectedItems.Count = 0 Then
            Return Nothing
        End If
        Dim tag = Convert.ToString(_lv.SelectedItems(0).Tag)
        Dim partes = tag.Split("|"c)
        If partes.Length <> 2 Then Return Nothing
        ' Val reads the leading digits and yields 0 for an empty id, so the tag "|Salida" gives
        ' (0, "Salida").
        Return Tuple.Create(CInt(Val(partes(0))), partes(1))
    End Function

    ' ---------------- Acciones ----------------
    Private Sub EditarSeleccionado()
        Dim clave = ClaveSeleccionada()
        If clave Is Nothing Then
            MessageBox.Show(Me, "Seleccione un tipo de movimiento.", "Editar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        AbrirEditor(clave.Item1, clave.Item2)
    End Sub

    ''' <summary>
    ''' Using disposes the dialog after it closes. Only an OK result reloads, so Cancel leaves the
    ''' list as it was.
    ''' </summary>
    Private Sub AbrirEditor(id As Integer?, clase As String)
        Using frm As New frmEditarTipoMovimiento(id, clase)
            If frm.ShowDialog(Me) = DialogResult.OK Then Cargar()
        End Using
    End Sub

    Private Sub EliminarSeleccionado()
        Dim clave = ClaveSeleccionada()
        If clave Is Nothing Then
            MessageBox.Show(Me, "Seleccione un tipo de movimiento.", "Eliminar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Only an explicit Yes proceeds; No, or closing the box, returns without touching the
        ' data.
        If MessageBox.Show(Me,
                            $"¿Eliminar el tipo de movimiento {clave.Item1} ({clave.Item2})?" & vbCrLf & vbCrLf &
                            "Si ya tiene movimientos registrados, mejor desactívelo (Estado inactivo) en vez de borrarlo.",
                            "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
        Try
            ' The list reloads only when the delete succeeds. On failure it is left as displayed
            ' and the key is written to the log.
            _repo.Eliminar(clave.Item1, clave.Item2)
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmTiposMovimiento.Eliminar", ex, $"{clave.Item1}|{clave.Item2}")
            MessageBox.Show(Me, $"No se pudo eliminar (¿tiene movimientos que lo usan?): {ex.Message}",
                            "Eliminar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
