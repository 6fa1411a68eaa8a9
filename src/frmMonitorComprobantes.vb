''' <summary>
''' Docked window that lists purchase documents stored in tbl_documentos_compra_monitor and shows
''' the line items of the selected one from tbl_documentos_compra_detalle. The period combo, the
''' state combo and the search box each reload the list through Cargar, which builds a WHERE clause
''' from them. The hidden first column holds each row's id, and IdSeleccionado reads it.
''' CargarDetalle uses that id to fill the lower list, and the open and save actions use it to fetch
''' the stored XML or CDR text. InicializarUI must run before the other loaders, because it creates
''' every control they touch.
''' </summary>
Public Class frmMonitorComprobantes
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private _lv As ListView
    Private _lvDetalle As ListView
    Private _txtFiltro As TextBox
    Private _cboPeriodo As ComboBox
    Private _cboEstado As ComboBox
    Private _lblTotal As ToolStripStatusLabel

    Public Sub New()
        Me.Text = "Monitor de Comprobantes"
        Me.Size = New Size(1200, 640)
        InicializarUI()
        ' Setting SelectedIndex inside CargarPeriodos fires the period handler, which is already
        ' wired by now, so one load runs before this explicit call.
        CargarPeriodos()
        Cargar()
    End Sub

    Private Sub InicializarUI()
        ' Toolbar superior
        Dim toolbar As New ToolStrip With {
            .Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System, .Height = 36, .AutoSize = False}
        Dim btnXml As New ToolStripButton("📄 Abrir XML") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        Dim btnCdr As New ToolStripButton("📥 Abrir CDR") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        Dim btnSaveXml As New ToolStripButton("💾 Guardar XML") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        Dim btnSaveCdr As New ToolStripButton("💾 Guardar CDR") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        Dim btnRefresh As New ToolStripButton("⟳ &Refrescar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}

        AddHandler btnXml.Click, Sub() AbrirXmlOCdr(True)
        AddHandler btnCdr.Click, Sub() AbrirXmlOCdr(False)
        AddHandler btnSaveXml.Click, Sub() GuardarXmlOCdr(True)
        AddHandler btnSaveCdr.Click, Sub() GuardarXmlOCdr(False)
        AddHandler btnRefresh.Click, Sub() Cargar()
        toolbar.Items.AddRange(New ToolStripItem() {btnXml, btnCdr, New ToolStripSeparator(), btnSaveXml, btnSaveCdr, New ToolStripSeparator(), btnRefresh})

        ' Barra de filtros
        Dim pnlFiltros As New Panel With {
            .Dock = DockStyle.Top, .Height = 48,
            .BackColor = Color.FromArgb(248, 250, 252),
            .Padding = New Padding(10, 8, 10, 8)}
        Dim flp As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False}
        ' The combos and the text box are built inline, so the fields are read back by position
        ' (1, 3, 5); inserting or removing a control here shifts those indexes.
        flp.Controls.AddRange(New Control() {
            EtiquetaBold("Período:"),
            New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 90, .Margin = New Padding(0, 5, 16, 0)},
            EtiquetaBold("Estado:"),
            New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 130, .Margin = New Padding(0, 5, 16, 0)},
            EtiquetaBold("Buscar:"),
            New TextBox With {.Width = 280, .Margin = New Padding(0, 5, 0, 0)}})
        _cboPeriodo = CType(flp.Controls(1), ComboBox)
        _cboEstado = CType(flp.Controls(3), ComboBox)
        _txtFiltro = CType(flp.Controls(5), TextBox)

        ' The selection is set before the handler is wired below, so it does not trigger a load
        ' while the period combo is still empty.
        _cboEstado.Items.AddRange(New Object() {"TODOS", "ACEPTADO", "RECHAZADO", "OBSERVADO", "SIRE", "API_SUNAT", "DESCONOCIDO"})
        _cboEstado.SelectedIndex = 0

        AddHandler _cboPeriodo.SelectedIndexChanged, Sub() Cargar()
        AddHandler _cboEstado.SelectedIndexChanged, Sub() Cargar()
        AddHandler _txtFiltro.TextChanged, Sub() Cargar()
        pnlFiltros.Controls.Add(flp)

        ' Lista principal
        Dim split As New SplitContainer With {
            .Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal, .SplitterDistance = 380}

        ' Column order matters: GuardarXmlOCdr reads SubItems 3, 5 and 6 (RUC, type, document) to
        ' build the default file name.
        _lv = New ListView With {
            .Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
            .MultiSelect = False, .GridLines = True, .HideSelection = False,
            .Font = New Font("Segoe UI", 9.5F), .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Color.White}
        ' The zero-width ID column keeps the row id in the item's Text, where IdSeleccionado reads
        ' it.
        _lv.Columns.Add("ID", 0)
        _lv.Columns.Add("Origen", 80)
        _lv.Columns.Add("Periodo", 70)
        _lv.Columns.Add("RUC Emisor", 95)
        _lv.Columns.Add("Razón Social", 280)
        _lv.Columns.Add("T.Doc", 50)
        _lv.Columns.Add("Documento", 110)
        _lv.Columns.Add("F. Emisión", 90)
        _lv.Columns.Add("Moneda", 60)
        _lv.Columns.Add("Total", 95)
        _lv.Columns.Add("Estado SUNAT", 100)
        _lv.Columns.Add("Cód.", 50)
        _lv.Columns.Add("CDR Recibido", 120)
        AddHandler _lv.SelectedIndexChanged, Sub() CargarDetalle()
        split.Panel1.Controls.Add(_lv)

        _lvDetalle = New ListView With {
            .Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
            .GridLines = True, .Font = New Font("Segoe UI", 9.0F), .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Color.White}
        _lvDetalle.Columns.Add("Item", 50)
        _lvDetalle.Columns.Add("Código", 100)
        _lvDetalle.Columns.Add("Descripción", 450)
        _lvDetalle.Columns.Add("UM", 60)
        _lvDetalle.Columns.Add("Cantidad", 80)
        _lvDetalle.Columns.Add("Precio U.", 90)
        _lvDetalle.Columns.Add("Subtotal", 90)
        _lvDetalle.Columns.Add("IGV", 85)
        _lvDetalle.Columns.Add("Total", 95)
        split.Panel2.Controls.Add(_lvDetalle)

        ' StatusStrip inferior
        Dim ss As New StatusStrip()
        _lblTotal = New ToolStripStatusLabel("0 comprobantes")
        ss.Items.Add(_lblTotal)

        ' Docking goes in reverse order of addition. Adding the Fill container first lets it take
        ' only the space left by the bars, and adding the toolbar after the filter panel places it
        ' above that panel.
        Me.Controls.Add(split)
        Me.Controls.Add(pnlFiltros)
        Me.Controls.Add(toolbar)
        Me.Controls.Add(ss)
    End Sub

    Private Function EtiquetaBold(t As String) As Label
        Return New Label With {
            .Text = t, .AutoSize = True,
            .Margin = New Padding(0, 9, 6, 0),
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)}
    End Function

    Private Sub CargarPeriodos()
        _cboPeriodo.Items.Clear()
        _cboPeriodo.Items.Add("TODOS")
        Try
            Dim ds = BDTools.CargaDS("SELECT DISTINCT periodo_sire FROM tbl_documentos_compra_monitor WHERE periodo_sire IS NOT NULL ORDER BY periodo_sire DESC")
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each row As DataRow In ds.Tables(0).Rows
                    _cboPeriodo.Items.Add(row(0).ToString())
                Next
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmMonitorComprobantes.CargarPeriodos", ex, Nothing)
        End Try
        _cboPeriodo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Runs on every filter change and on every keystroke in the search box. It rebuilds the whole
    ''' upper list and clears the detail list, since no row stays selected.
    ''' </summary>
    Private Sub Cargar()
        Try
            Dim w As New List(Of String)
            Dim per = If(_cboPeriodo.SelectedItem?.ToString(), "TODOS")
            If per <> "TODOS" Then w.Add("periodo_sire = '" & per.Replace("'", "''") & "'")
            Dim est = If(_cboEstado.SelectedItem?.ToString(), "TODOS")
            If est <> "TODOS" Then w.Add("estado_sunat = '" & est.Replace("'", "''") & "'")
            ' Backslashes and single quotes are doubled before the text goes inside quoted
            ' literals. For example, O'Neil becomes O''Neil, which yields the clause text LIKE
            ' '%O''Neil%'.
            Dim filtro = _txtFiltro.Text.Trim().Replace("\", "\\").Replace("'", "''")
            If filtro.Length > 0 Then
                ' One search term is matched as a substring against RUC, company name, series and
                ' number, joined by OR and wrapped in parentheses so the outer AND joins it as one
                ' condition.
                w.Add(String.Format("(ruc_emisor LIKE '%{0}%' OR razon_social_emisor LIKE '%{1}%' ", filtro, filtro) &
                      String.Format("OR serie LIKE '%{0}%' OR numero LIKE '%{1}%')", filtro, filtro))
            End If

            Dim sql = "SELECT id, origen, periodo_sire, ruc_emisor, razon_social_emisor, " &
                       "       tipo_documento, CONCAT(serie,'-',numero) AS documento, " &
                       "       fecha_emision, moneda, total, " &
                       "       estado_sunat, codigo_respuesta_sunat, fecha_recepcion_sunat " &
                       "  FROM tbl_documentos_compra_monitor"
            If w.Count > 0 Then sql &= " WHERE " & String.Join(" AND ", w)
            ' Only the 2000 most recently downloaded rows are shown, with id as the tiebreaker.
            ' The count in the status bar therefore never exceeds 2000.
            sql &= " ORDER BY fecha_descarga DESC, id DESC LIMIT 2000"

            Dim ds = BDTools.CargaDS(sql)
            _lv.BeginUpdate()
            _lv.Items.Clear()
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim it As New ListViewItem(row("id").ToString())
                    it.SubItems.Add(Conv(row("origen")))
                    it.SubItems.Add(Conv(row("periodo_sire")))
                    it.SubItems.Add(Conv(row("ruc_emisor")))
                    it.SubItems.Add(Conv(row("razon_social_emisor")))
                    it.SubItems.Add(Conv(row("tipo_documento")))
                    it.SubItems.Add(Conv(row("documento")))
                    ' Null dates show as empty cells, while a null total shows as "0.00". With
                    ' comma grouping, 1234.5 is shown as "1,234.50".
                    it.SubItems.Add(If(IsDBNull(row("fecha_emision")), "", Format(CDate(row("fecha_emision")), "dd/MM/yyyy")))
                    it.SubItems.Add(Conv(row("moneda")))
                    it.SubItems.Add(If(IsDBNull(row("total")), "0.00", Format(Convert.ToDecimal(row("total")), "##,##0.00")))
                    Dim est2 = Conv(row("estado_sunat"))
                    it.SubItems.Add(est2)
                    it.SubItems.Add(Conv(row("codigo_respuesta_sunat")))
                    it.SubItems.Add(If(IsDBNull(row("fecha_recepcion_sunat")), "", Format(CDate(row("fecha_recepcion_sunat")), "dd/MM/yyyy HH:mm")))

                    ' Only these three states get a row colour; any other value keeps the default
                    ' colours.
                    Select Case est2
                        Case "ACEPTADO" : it.BackColor = Color.FromArgb(198, 239, 206)
                        Case "RECHAZADO" : it.BackColor = Color.FromArgb(255, 199, 206) : it.ForeColor = Color.DarkRed
                        Case "OBSERVADO" : it.BackColor = Color.FromArgb(255, 235, 156)
                    End Select
                    _lv.Items.Add(it)
                Next
            End If
            _lv.EndUpdate()
            _lblTotal.Text = String.Format("{0} comprobante(s)", _lv.Items.Count)
            _lvDetalle.Items.Clear()
        Catch ex As Exception
            EventLogHelper.LogError("frmMonitorComprobantes.Cargar", ex, Nothing)
            ' Load errors are both logged and shown, unlike detail errors, which are only logged.
            MessageBox.Show(Me, "Error al cargar: " & ex.Message, "Monitor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when nothing is selected, and every caller treats 0 as "do nothing".
    ''' </summary>
    Private Function IdSeleccionado() As Integer
        If _lv.SelectedItems.Count = 0 Then Return 0
        Return Convert.ToInt32(_lv.SelectedItems(0).Text)
    End Function

    ''' <summary>
    ''' The detail list is cleared first, so a deselection or a failed query leaves it empty rather
    ''' than showing another document's lines.
    ''' </summary>
    Private Sub CargarDetalle()
        _lvDetalle.Items.Clear()
        Dim id = IdSeleccionado()
        If id = 0 Then Return
        Try
            Dim ds = BDTools.CargaDS("SELECT item, codigo_producto, descripcion, unidad_medida, " &
                                      "       cantidad, precio_unitario, subtotal, igv_item, total_item " &
                                      "  FROM tbl_documentos_compra_detalle " &
                                      " WHERE id_documento = " & id & " ORDER BY item")
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return
            For Each r As DataRow In ds.Tables(0).Rows
                Dim li As New ListViewItem(Conv(r("item")))
                li.SubItems.Add(Conv(r("codigo_producto")))
                li.SubItems.Add(Conv(r("descripcion")))
                li.SubItems.Add(Conv(r("unidad_medida")))
                ' Quantity uses optional decimals, so 2.5 shows as "2.5" and 3 as "3". Unit price
                ' always shows four decimals.
                li.SubItems.Add(FmtDec(r("cantidad"), "##,##0.###"))
                li.SubItems.Add(FmtDec(r("precio_unitario"), "##,##0.0000"))
                li.SubItems.Add(FmtDec(r("subtotal"), "##,##0.00"))
                li.SubItems.Add(FmtDec(r("igv_item"), "##,##0.00"))
                li.SubItems.Add(FmtDec(r("total_item"), "##,##0.00"))
                _lvDetalle.Items.Add(li)
            Next
        Catch ex As Exception
            EventLogHelper.LogError("frmMonitorComprobantes.CargarDetalle", ex, Nothing)
        End Try
    End Sub

    Private Sub AbrirXmlOCdr(esXml As Boolean)
        Dim id = IdSeleccionado()
        If id = 0 Then Return
        ' The column name comes only from these two fixed literals, so only the id varies in the
        ' query text.
        Dim col = If(esXml, "xml_content", "cdr_content")
        ' TryCast yields Nothing for a DB null or for any non-string value, and either case leads
        ' to the "not stored" message below.
        Dim contenido = TryCast(DatabaseHelper.ExecuteScalar(
            String.Format("SELECT {0} FROM tbl_documentos_compra_monitor WHERE id = {1}", col, id)), String)
        If String.IsNullOrEmpty(contenido) Then
            MessageBox.Show(Me, String.Format("El {0} no está guardado en BD para este comprobante.", If(esXml, "XML", "CDR")),
                            "Monitor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The temp name depends only on id and kind, so opening the same document again overwrites
        ' the earlier file. The CDR also gets a .xml extension.
        Dim tmp = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("sunat_{0}_{1}.xml", id, If(esXml, "xml", "cdr")))
        IO.File.WriteAllText(tmp, contenido)
        ' Shell execution hands the file to whatever program the system associates with .xml.
        Process.Start(New ProcessStartInfo(tmp) With {.UseShellExecute = True})
    End Sub

    Private Sub GuardarXmlOCdr(esXml As Boolean)
        Dim id = IdSeleccionado()
        If id = 0 Then Return
        Dim col = If(esXml, "xml_content", "cdr_content")
        Dim contenido = TryCast(DatabaseHelper.ExecuteScalar(
            String.Format("SELECT {0} FROM tbl_documentos_compra_monitor WHERE id = {1}", col, id)), String)
        If String.IsNullOrEmpty(contenido) Then
            MessageBox.Show(Me, String.Format("El {0} no está guardado en BD para este comprobante.", If(esXml, "XML", "CDR")),
                            "Monitor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' A selection is known to exist here because IdSeleccionado returned a non-zero id.
        Dim row = _lv.SelectedItems(0)
        Dim ruc = row.SubItems(3).Text
        Dim doc = row.SubItems(6).Text
        Using sfd As New SaveFileDialog()
            sfd.Filter = "XML (*.xml)|*.xml"
            sfd.DefaultExt = "xml"
            sfd.AddExtension = True
            sfd.OverwritePrompt = True
            sfd.CheckFileExists = False
            sfd.CheckPathExists = False
            sfd.RestoreDirectory = True
            sfd.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
            ' The default name is an optional "R-" prefix for the CDR, then RUC, document type and
            ' document. For example, RUC 20100, type 01 and document F001-123 give
            ' "R-20100-01-F001-123.xml".
            sfd.FileName = String.Format("{0}{1}-{2}-{3}.xml", If(esXml, "", "R-"), ruc, row.SubItems(5).Text, doc)
            If sfd.ShowDialog(Me) <> DialogResult.OK Then Return
            ' The file is written only after the user confirms the dialog; cancelling returns with
            ' nothing written.
            IO.File.WriteAllText(sfd.FileName, contenido)
            MessageBox.Show(Me, "Archivo guardado.", "Monitor", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Using
    End Sub

    ''' <summary>
    ''' Turns Nothing and DBNull into an empty string so that grid cells never show a null.
    ''' </summary>
    Private Shared Function Conv(o As Object) As String
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return o.ToString()
    End Function

    ''' <summary>
    ''' Like Conv, but converts a non-null value to Decimal and formats it with the given pattern.
    ''' An empty cell is shown for null values instead of zero.
    ''' </summary>
    Private Shared Function FmtDec(o As Object, Optional fmt As String = "##,##0.00") As String
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return Format(Convert.ToDecimal(o), fmt)
    End Function

End Class
