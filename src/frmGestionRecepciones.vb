Imports MySql.Data.MySqlClient
Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' Explorador de recepciones de órdenes de compra (tbl_oc_recepciones): lista por rango de
''' fechas, estado y texto; abre la recepción en frmEditarRecepcion y da paso a una nueva
''' recepción contra una OC (frmSeleccionarOC).
''' </summary>
Public Class frmGestionRecepciones
    Inherits DockContent

    ''' <summary>
    ''' Each row's Tag holds id_recepcion as an Integer, which AbrirSeleccionada casts back to open
    ''' the editor.
    ''' </summary>
    Private _lv As ListView
    Private _txtFiltro As TextBox
    Private _cboEstado As ComboBox
    Private _dtpDesde As DateTimePicker
    Private _dtpHasta As DateTimePicker
    Private _lblTotal As ToolStripStatusLabel

    ''' <summary>
    ''' Only builds the controls. The first query waits for the Load event, because Cargar refuses
    ''' to run before the window handle exists.
    ''' </summary>
    Public Sub New()
        Text = "Gestión de recepciones"
        Size = New Size(1100, 600)
        InicializarUI()
    End Sub

    Private Sub InicializarUI()
        Dim ts As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden, .RenderMode = ToolStripRenderMode.System}
        Dim btnNueva As New ToolStripButton("➕ &Nueva recepción") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim btnAbrir As New ToolStripButton("📂 &Abrir") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim btnRefrescar As New ToolStripButton("⟳ &Refrescar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        ' frmSeleccionarOC is used as a type name, so this shows Visual Basic's default instance
        ' of that form as a document tab in Main.DockPanel.
        AddHandler btnNueva.Click, Sub() frmSeleccionarOC.Show(Main.DockPanel, DockState.Document)
        AddHandler btnAbrir.Click, Sub() AbrirSeleccionada()
        AddHandler btnRefrescar.Click, Sub() Cargar()
        ts.Items.AddRange(New ToolStripItem() {btnNueva, btnAbrir, New ToolStripSeparator(), btnRefrescar})

        Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 36, .WrapContents = False, .Padding = New Padding(8, 6, 8, 0)}
        ' The initial range is the last 30 days through today. Both pickers keep a time part,
        ' which Cargar drops with .Date.
        _dtpDesde = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 110, .Value = Today.AddDays(-30)}
        _dtpHasta = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 110, .Value = Today}
        _cboEstado = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 140}
        _cboEstado.Items.AddRange(New Object() {"TODOS", "BORRADOR", "REGISTRADA", "VERIFICADA", "CONTABILIZADA", "RECHAZADA"})
        _cboEstado.SelectedIndex = 0
        _txtFiltro = New TextBox With {.Width = 240}
        flow.Controls.AddRange(New Control() {
            New Label With {.Text = "Desde:", .AutoSize = True, .Margin = New Padding(0, 5, 4, 0)}, _dtpDesde,
            New Label With {.Text = "Hasta:", .AutoSize = True, .Margin = New Padding(8, 5, 4, 0)}, _dtpHasta,
            New Label With {.Text = "Estado:", .AutoSize = True, .Margin = New Padding(8, 5, 4, 0)}, _cboEstado,
            New Label With {.Text = "Buscar:", .AutoSize = True, .Margin = New Padding(8, 5, 4, 0)}, _txtFiltro})
        ' Handlers are attached after the initial values are set, so those assignments don't start
        ' a query. Every later change reruns Cargar against the database, including each keystroke
        ' in the search box.
        AddHandler _dtpDesde.ValueChanged, Sub() Cargar()
        AddHandler _dtpHasta.ValueChanged, Sub() Cargar()
        AddHandler _cboEstado.SelectedIndexChanged, Sub() Cargar()
        AddHandler _txtFiltro.TextChanged, Sub() Cargar()

        _lv = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False, .GridLines = True, .HideSelection = False}
        _lv.Columns.Add("ID", 60, HorizontalAlignment.Right)
        _lv.Columns.Add("Número", 120)
        _lv.Columns.Add("Fecha", 90)
        _lv.Columns.Add("OC", 110)
        _lv.Columns.Add("Proveedor", 240)
        _lv.Columns.Add("Tipo", 90)
        _lv.Columns.Add("Estado", 110)
        _lv.Columns.Add("Factura", 110)
        _lv.Columns.Add("Usuario", 100)
        ' The selection check stops a double-click on empty space from raising the "Seleccione"
        ' message box.
        AddHandler _lv.DoubleClick, Sub() If _lv.SelectedItems.Count > 0 Then AbrirSeleccionada()

        Dim ss As New StatusStrip()
        _lblTotal = New ToolStripStatusLabel("0 recepciones")
        ss.Items.Add(_lblTotal)

        ' WinForms docks the last added control first. The status strip and toolbar therefore take
        ' the edges, the filter row sits under the toolbar, and the list, added first, fills what
        ' is left.
        Controls.Add(_lv)
        Controls.Add(flow)
        Controls.Add(ts)
        Controls.Add(ss)
        ' The first load happens here, once the handle exists and Cargar's guard lets it through.
        AddHandler Me.Load, Sub() Cargar()
    End Sub

    Private Sub Cargar()
        ' Value and text events can fire while the form is still being built or before it is
        ' shown; this guard makes them do nothing then.
        If _lv Is Nothing OrElse Not IsHandleCreated Then Return
        Try
            ' The LEFT JOINs keep receptions whose OC or supplier row is missing; those columns
            ' come back as DBNull and show as empty text. DATE() drops the time of
            ' fecha_recepcion, so the range covers whole days inclusively: 01/03 to 31/03 still
            ' matches a reception at 31/03 18:40.
            Dim sql As String = "SELECT r.id_recepcion, r.numero_recepcion, r.fecha_recepcion, oc.numero_oc, p.nombre AS proveedor, " &
                                "       r.tipo_recepcion, r.estado_recepcion, r.numero_factura, r.usuario_recepcion " &
                                "  FROM tbl_oc_recepciones r " &
                                "  LEFT JOIN tbl_oc_ordenes_compra oc ON oc.id_oc = r.id_oc " &
                                "  LEFT JOIN tbl_oc_proveedores p ON p.id_proveedor = oc.id_proveedor " &
                                " WHERE DATE(r.fecha_recepcion) BETWEEN @desde AND @hasta "
            ' Both bounds are sent as dates with no time, to match DATE() on the column side.
            Dim ps As New List(Of MySqlParameter) From {
                MySqlParameterHelper.CreateDateParameter("@desde", _dtpDesde.Value.Date),
                MySqlParameterHelper.CreateDateParameter("@hasta", _dtpHasta.Value.Date)}
            If _cboEstado.SelectedIndex > 0 Then
                sql &= " AND r.estado_recepcion = @estado "
                ps.Add(MySqlParameterHelper.CreateStringParameter("@estado", _cboEstado.Text))
            End If
            If _txtFiltro.Text.Trim().Length > 0 Then
                sql &= " AND (r.numero_recepcion LIKE @f OR oc.numero_oc LIKE @f OR p.nombre LIKE @f OR r.numero_factura LIKE @f) "
                ' One @f parameter serves all four LIKE conditions. Wrapping the trimmed text in %
                ' makes it a substring match, so "F001" finds "F001-000123". A % or _ typed by the
                ' user also acts as a wildcard.
                ps.Add(MySqlParameterHelper.CreateStringParameter("@f", "%" & _txtFiltro.Text.Trim() & "%"))
            End If
            ' Newest first. id_recepcion breaks ties between receptions with the same date and
            ' time.
            sql &= " ORDER BY r.fecha_recepcion DESC, r.id_recepcion DESC"

            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(sql, ps.ToArray())
            _lv.BeginUpdate()
            ' The list is rebuilt from scratch on each call, so any selection is lost after a
            ' refresh.
            _lv.Items.Clear()
            For Each r As DataRow In dt.Rows
                Dim it As New ListViewItem(Convert.ToString(r("id_recepcion")))
                it.SubItems.Add(Convert.ToString(r("numero_recepcion")))
                ' Null dates show as empty text; other dates use the dd/MM/yyyy pattern.
                it.SubItems.Add(If(r.IsNull("fecha_recepcion"), "", CDate(r("fecha_recepcion")).ToString("dd/MM/yyyy")))
                it.SubItems.Add(Convert.ToString(r("numero_oc")))
                it.SubItems.Add(Convert.ToString(r("proveedor")))
                it.SubItems.Add(Convert.ToString(r("tipo_recepcion")))
                it.SubItems.Add(Convert.ToString(r("estado_recepcion")))
                it.SubItems.Add(Convert.ToString(r("numero_factura")))
                it.SubItems.Add(Convert.ToString(r("usuario_recepcion")))
                it.Tag = CInt(r("id_recepcion"))
                _lv.Items.Add(it)
            Next
            _lv.EndUpdate()
            _lblTotal.Text = $"{dt.Rows.Count} recepción(es)"
        Catch ex As Exception
            ' Errors go to the event log and to Main's status-bar label instead of a modal box. A
            ' query that fails while the user types therefore doesn't pop up a dialog on every
            ' keystroke.
            EventLogHelper.LogError("frmGestionRecepciones.Cargar", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar recepciones: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub AbrirSeleccionada()
        If _lv.SelectedItems.Count = 0 Then
            MessageBox.Show(Me, "Seleccione una recepción.", "Recepciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The editor runs modally and Using disposes it when it closes, so the reload below runs
        ' only after the user is done.
        Using frm As New frmEditarRecepcion(CInt(_lv.SelectedItems(0).Tag))
            frm.ShowDialog(Me)
        End Using
        ' The state may have changed in the editor.
        Cargar()
    End Sub

End Class
