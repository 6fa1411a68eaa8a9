' A dockable report window lists container line items from a database view. It filters them by PI
' text, supplier text, arrival month and a warehouse-ETA date range, and shows a totals line under
' the grid. The constructor builds the toolbar, grid and footer, and the Load handler runs the
' first query. Each query run rebuilds parameterised SQL and binds the resulting table to the
' grid. It then formats the columns and recomputes the footer from that same table, which export
' also writes out. Double-clicking a row opens its purchase order by the hidden id and reloads the
' report when that form closes.
Imports MySql.Data.MySqlClient

Public Class frmReporteContenedores
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private WithEvents _tool As ToolStrip
    Private WithEvents _btnBuscar As ToolStripButton
    Private WithEvents _btnExportar As ToolStripButton
    Private WithEvents _txtPI As ToolStripTextBox
    Private WithEvents _txtProveedor As ToolStripTextBox
    Private WithEvents _cboMes As ToolStripComboBox
    Private WithEvents _dtpDesde As DateTimePicker
    Private WithEvents _dtpHasta As DateTimePicker
    Private WithEvents _grid As DataGridView
    Private _pie As Label

    ''' <summary>
    ''' Last query result, shared by the grid binding, the footer summary and export; Nothing until
    ''' the first successful load, and left unchanged when a later query throws.
    ''' </summary>
    Private _datos As DataTable
    ''' <summary>
    ''' Guards the month combo handler: assigning SelectedIndex = 0 during construction raises
    ''' SelectedIndexChanged before the controls are in place, and without this flag that would run
    ''' a query from the constructor.
    ''' </summary>
    Private _listo As Boolean = False

    Public Sub New()
        Me.Text = "Detalle de contenedores"
        Me.Size = New System.Drawing.Size(1280, 660)
        ConstruirInterfaz()
    End Sub

    Private Sub ConstruirInterfaz()
        _tool = New ToolStrip() With {.GripStyle = ToolStripGripStyle.Hidden, .Padding = New Padding(4, 2, 4, 2)}
        _txtPI = New ToolStripTextBox() With {.AutoSize = False, .Size = New System.Drawing.Size(150, 23), .BorderStyle = BorderStyle.FixedSingle, .ToolTipText = "Referencia del contenedor (PI). Admite parte del código."}
        _txtProveedor = New ToolStripTextBox() With {.AutoSize = False, .Size = New System.Drawing.Size(150, 23), .BorderStyle = BorderStyle.FixedSingle}
        _cboMes = New ToolStripComboBox() With {.AutoSize = False, .Size = New System.Drawing.Size(130, 23), .DropDownStyle = ComboBoxStyle.DropDownList}
        _cboMes.Items.Add("Todos los meses")
        ' Months follow the "all" item, so each item's index equals its month number (index 3 is
        ' "03 - …"); Cargar relies on this and sends SelectedIndex straight into mes_llegada.
        For m As Integer = 1 To 12
            _cboMes.Items.Add($"{m:00} - {MonthName(m, False)}")
        Next
        _cboMes.SelectedIndex = 0

        ' Default ETA window runs from January 1 of the previous year to twelve months past today,
        ' so recent and upcoming arrivals show without touching the pickers.
        _dtpDesde = New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 100, .Value = New Date(Date.Today.Year - 1, 1, 1)}
        _dtpHasta = New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 100, .Value = Date.Today.AddMonths(12)}

        _btnBuscar = New ToolStripButton("🔍 Buscar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        _btnExportar = New ToolStripButton("📗 Exportar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}

        ' DateTimePicker is not a ToolStripItem, so each picker is wrapped in a
        ' ToolStripControlHost to sit in the toolbar.
        _tool.Items.AddRange(New ToolStripItem() {
            New ToolStripLabel("PI:"), _txtPI,
            New ToolStripLabel("Proveedor:"), _txtProveedor,
            New ToolStripLabel("Mes llegada:"), _cboMes,
            New ToolStripLabel("ETA almacén:"),
            New ToolStripControlHost(_dtpDesde), New ToolStripLabel("a"), New ToolStripControlHost(_dtpHasta),
            New ToolStripSeparator(), _btnBuscar, _btnExportar})

        _grid = New DataGridView() With {
            .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None, .Font = New System.Drawing.Font("Segoe UI", 9.0!)}
        _grid.EnableHeadersVisualStyles = False
        _grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(0, 51, 102)
        _grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        _grid.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        _grid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(248, 249, 250)

        _pie = New Label() With {
            .Dock = DockStyle.Bottom, .Height = 30, .TextAlign = ContentAlignment.MiddleLeft,
            .Padding = New Padding(8, 0, 0, 0), .BackColor = Color.FromArgb(245, 247, 250),
            .Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)}

        ' Docking resolves in reverse add order: the toolbar takes the top and the footer the
        ' bottom, then the Fill grid gets what remains; adding the grid later would let it sit
        ' under the others.
        Me.Controls.Add(_grid)
        Me.Controls.Add(_pie)
        Me.Controls.Add(_tool)
        _listo = True
    End Sub

    Private Sub frmReporteContenedores_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Any failure in these shared setup calls is swallowed so that the initial query below
            ' still runs.
            HtmlString.FormBaccolor(Me)
            OCStandards.AplicarEstandarToolbar(_tool)
        Catch
        End Try
        Cargar()
    End Sub

    Private Sub Cargar()
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The aliases become the DataTable and grid column names, and FormatearGrilla,
            ' ResumirAlPie and the double-click handler look columns up by these exact strings.
            ' ELT returns NULL when mes_llegada is NULL or outside 1–12.
            Dim sql As String = "SELECT id_oc AS `id_oc`, correlativo AS `# Correlativo`, proveedor AS `Proveedor`, " &
                "       pi AS `PI`, codigo_producto AS `Código`, descripcion AS `Descripción`, " &
                "       cantidad_por_caja AS `Cant. x caja`, num_cajas AS `# Cajas`, " &
                "       unidades AS `Unidades`, fob_unit AS `FOB unit`, fob_caja AS `FOB caja`, " &
                "       monto_total AS `Monto total`, moneda AS `Moneda`, " &
                "       etd AS `ETD`, eta AS `ETA`, eta_almacen AS `ETA almacén`, " &
                "       ELT(mes_llegada, 'Enero','Febrero','Marzo','Abril','Mayo','Junio', " &
                "                       'Julio','Agosto','Setiembre','Octubre','Noviembre','Diciembre') " &
                "         AS `Mes llegada`, estado_oc AS `Estado OC` " &
                "  FROM vw_oc_detalle_contenedores WHERE 1=1 "
            ' WHERE 1=1 lets every optional filter append its own " AND …" without tracking
            ' whether it is the first condition.
            Dim ps As New List(Of MySqlParameter)
            ' Wrapping the trimmed text in % gives a substring match, e.g. "123" finds "PI-1234";
            ' a % or _ typed by the user also acts as a wildcard.
            If _txtPI.Text.Trim().Length > 0 Then
                sql &= " AND pi LIKE @pi "
                ps.Add(New MySqlParameter("@pi", "%" & _txtPI.Text.Trim() & "%"))
            End If
            If _txtProveedor.Text.Trim().Length > 0 Then
                sql &= " AND proveedor LIKE @prov "
                ps.Add(New MySqlParameter("@prov", "%" & _txtProveedor.Text.Trim() & "%"))
            End If
            ' Index 0 is "all months", so no month condition is added.
            If _cboMes.SelectedIndex > 0 Then
                sql &= " AND mes_llegada = @mes "
                ps.Add(New MySqlParameter("@mes", _cboMes.SelectedIndex))
            End If
            ' Rango de ETA almacén; las líneas sin ETA se listan también (arriba) para
            ' que no desaparezcan silenciosamente del reporte.
            sql &= " AND (eta_almacen IS NULL OR eta_almacen BETWEEN @desde AND @hasta) " &
                   " ORDER BY eta_almacen IS NULL DESC, eta_almacen, correlativo, codigo_producto"
            ' Only the date part of each picker is sent, and BETWEEN includes both ends; if Desde
            ' is after Hasta, no dated row matches and only lines with no ETA remain.
            ps.Add(New MySqlParameter("@desde", _dtpDesde.Value.Date))
            ps.Add(New MySqlParameter("@hasta", _dtpHasta.Value.Date))

            _datos = DatabaseHelper.ExecuteQuery(sql, ps.ToArray())
            ' Rebinding replaces the grid's columns, so the formatting below must be reapplied
            ' after every load.
            _grid.DataSource = _datos
            FormatearGrilla()
            ResumirAlPie()
        Catch ex As Exception
            EventLogHelper.LogError("frmReporteContenedores.Cargar", ex, Nothing)
            ' Errors go to the main window's status label instead of a modal box, and the grid and
            ' footer keep the previous result.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "No se pudo cargar el detalle de contenedores: " & ex.Message,
                MessageBoxEffects.MessageType.ErrorType)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub FormatearGrilla()
        ' No columns means nothing has been bound yet, so there is nothing to size or format.
        If _grid.Columns.Count = 0 Then Return
        Dim anchos As New Dictionary(Of String, Integer) From {
            {"# Correlativo", 85}, {"Proveedor", 150}, {"PI", 130}, {"Código", 130},
            {"Descripción", 260}, {"Cant. x caja", 80}, {"# Cajas", 70}, {"Unidades", 85},
            {"FOB unit", 80}, {"FOB caja", 80}, {"Monto total", 95}, {"Moneda", 60},
            {"ETD", 85}, {"ETA", 85}, {"ETA almacén", 90}, {"Mes llegada", 95},
            {"Estado OC", 110}}
        ' id_oc stays in the grid for the double-click lookup but is hidden.
        If _grid.Columns.Contains("id_oc") Then _grid.Columns("id_oc").Visible = False

        For Each col As DataGridViewColumn In _grid.Columns
            ' Widths stick because AutoSizeColumnsMode is None; a column whose alias is missing
            ' from the dictionary keeps its default width.
            If anchos.ContainsKey(col.Name) Then col.Width = anchos(col.Name)
            Select Case col.Name
                Case "Cant. x caja", "# Cajas", "Unidades"
                    col.DefaultCellStyle.Format = "N0"
                    col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Case "FOB unit"
                    col.DefaultCellStyle.Format = "N5"
                    col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Case "FOB caja", "Monto total"
                    col.DefaultCellStyle.Format = "N2"
                    col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Case "ETD", "ETA", "ETA almacén"
                    col.DefaultCellStyle.Format = "dd/MM/yyyy"
                    col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case "Mes llegada"
                    col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            End Select
        Next
        If _grid.Columns.Contains("Monto total") Then
            _grid.Columns("Monto total").DefaultCellStyle.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        End If
    End Sub

    Private Sub ResumirAlPie()
        ' Covers both "never loaded" and "filters matched nothing".
        If _datos Is Nothing OrElse _datos.Rows.Count = 0 Then
            _pie.Text = "Sin líneas para los filtros aplicados."
            _pie.ForeColor = Color.FromArgb(40, 40, 40)
            Return
        End If
        Dim totUnidades As Decimal = 0, totMonto As Decimal = 0
        Dim pis As New HashSet(Of String)
        Dim sinEta As Integer = 0
        ' Every column access is guarded, so the summary still works if the SELECT list changes.
        Dim colOk = Function(c As String) _datos.Columns.Contains(c)
        For Each r As DataRow In _datos.Rows
            If colOk("Unidades") AndAlso Not IsDBNull(r("Unidades")) Then totUnidades += Convert.ToDecimal(r("Unidades"))
            If colOk("Monto total") AndAlso Not IsDBNull(r("Monto total")) Then totMonto += Convert.ToDecimal(r("Monto total"))
            ' Blank and NULL PIs are not counted as containers; values that differ only by
            ' surrounding spaces count separately because the untrimmed text is stored.
            If colOk("PI") AndAlso Not IsDBNull(r("PI")) AndAlso r("PI").ToString().Trim() <> "" Then pis.Add(r("PI").ToString())
            ' Lines with no warehouse ETA are counted here; the query sorts them to the top.
            If colOk("ETA almacén") AndAlso IsDBNull(r("ETA almacén")) Then sinEta += 1
        Next
        ' Example: three rows with PI "A", "A", "B" and Unidades 100, 200, 50 give "3 línea(s) · 2
        ' contenedor(es) · 350 unidades · FOB total …".
        Dim txt As String = $"{_datos.Rows.Count} línea(s) · {pis.Count} contenedor(es) · " &
                            $"{totUnidades:N0} unidades · FOB total {totMonto:N2}"
        If sinEta > 0 Then txt &= $"  —  {sinEta} sin ETA en almacén"
        txt &= "     (doble clic en una línea abre su orden de compra)"
        _pie.Text = txt
        ' Brownish text warns when at least one line lacks a warehouse ETA.
        _pie.ForeColor = If(sinEta > 0, Color.FromArgb(150, 60, 0), Color.FromArgb(40, 40, 40))
    End Sub

    Private Sub _btnBuscar_Click(sender As Object, e As EventArgs) Handles _btnBuscar.Click
        Cargar()
    End Sub

    ''' <summary>
    ''' One handler serves both text boxes; Enter runs the same query as the search button.
    ''' </summary>
    Private Sub _txtPI_KeyDown(sender As Object, e As KeyEventArgs) Handles _txtPI.KeyDown, _txtProveedor.KeyDown
        If e.KeyCode = Keys.Enter Then Cargar()
    End Sub

    Private Sub _cboMes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _cboMes.SelectedIndexChanged
        If Not _listo Then Return
        Cargar()
    End Sub

    Private Sub _grid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles _grid.CellDoubleClick
        ' RowIndex is -1 for a column-header double-click.
        If e.RowIndex < 0 Then Return
        Try
            Dim row = _grid.Rows(e.RowIndex)
            If row Is Nothing OrElse Not _grid.Columns.Contains("id_oc") Then Return
            Dim v = row.Cells("id_oc").Value
            If v Is Nothing OrElse IsDBNull(v) Then Return
            Dim idOc As Integer = Convert.ToInt32(v)
            ' Zero or negative ids are treated as "no order" and ignored.
            If idOc <= 0 Then Return
            ' BeginInvoke lets the current mouse event finish before the order form is created and
            ' docked.
            BeginInvoke(Sub()
                            Try
                                Dim frm As New frmEditarOrdenCompra(idOc)
                                ' Cargar has no parameters, but VB's relaxed delegate conversion
                                ' lets it handle FormClosed, so closing the order refreshes this
                                ' report.
                                AddHandler frm.FormClosed, AddressOf Me.Cargar
                                ' The order opens as a document tab in the same DockPanel that
                                ' hosts this report.
                                frm.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
                            Catch ex As Exception
                                EventLogHelper.LogError("frmReporteContenedores: abrir orden", ex, $"id_oc={idOc}")
                                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                                    "No se pudo abrir la orden: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
                            End Try
                        End Sub)
        Catch ex As Exception
            EventLogHelper.LogError("frmReporteContenedores: abrir orden", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "No se pudo abrir la orden: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub _btnExportar_Click(sender As Object, e As EventArgs) Handles _btnExportar.Click
        Try
            ' Export uses _datos, the last loaded result, not anything typed in the filters since
            ' then.
            If _datos Is Nothing OrElse _datos.Rows.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay datos que exportar.", MessageBoxEffects.MessageType.Warning)
                Return
            End If
            ' The timestamp goes down to the second, so two exports within the same second target
            ' the same file name in the temp folder.
            Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(),
                $"DetalleContenedores_{DateTime.Now:yyyyMMdd_HHmmss}.xlsx")
            ' The path is passed ByRef, so the file opened next is the path the writer reports
            ' back.
            ExportarDataTableAExcel(_datos, path, "DetalleContenedores")
            ExcelXmlExporter.OpenWithSpreadsheetApp(path)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"Exportado: {_datos.Rows.Count} línea(s).", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("frmReporteContenedores.Exportar", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "No se pudo exportar: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

End Class


Public Module OCExportHelper
    ''' <summary>
    ''' filePath is overwritten with GuardarTablaXlsx's return value, so callers see the path that
    ''' was actually written.
    ''' </summary>
    Public Sub ExportarDataTableAExcel(dt As DataTable, ByRef filePath As String, Optional nombreHoja As String = "Datos")
        filePath = XlsxWriter.GuardarTablaXlsx(filePath, dt, nombreHoja)
    End Sub

    ''' <summary>
    ''' Despite the XML name, this forwards to the same xlsx writer, so both entry points produce
    ''' the same output.
    ''' </summary>
    Public Sub ExportarDataTableAExcelXML(dt As DataTable, ByRef filePath As String, Optional nombreHoja As String = "Datos")
        ExportarDataTableAExcel(dt, filePath, nombreHoja)
    End Sub
End Module
