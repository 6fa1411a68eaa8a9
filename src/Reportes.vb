Imports MySql.Data.MySqlClient

''' <summary>
''' "Reportes varios": resúmenes de ventas (documentos no anulados, estado &lt;&gt; 99) por día,
''' cliente, vendedor o artículo en un rango de fechas, con exportación a Excel.
''' </summary>
Public Class Reportes
    Inherits Form

    Private ReadOnly _consultas As New Dictionary(Of String, String) From {
        {"Ventas por día",
         "SELECT h.Fecha, COUNT(*) AS Documentos, SUM(h.SubTotal) AS SubTotal, SUM(h.Impuestos) AS Impuestos, SUM(h.Total) AS Total " &
         "  FROM tbl_ventah h WHERE h.Fecha BETWEEN @desde AND @hasta AND h.Estado <> 99 GROUP BY h.Fecha ORDER BY h.Fecha"},
        {"Ventas por cliente",
         "SELECT h.id_cliente AS Documento, MAX(h.Cliente) AS Cliente, COUNT(*) AS Documentos, SUM(h.Total) AS Total " &
         "  FROM tbl_ventah h WHERE h.Fecha BETWEEN @desde AND @hasta AND h.Estado <> 99 GROUP BY h.id_cliente ORDER BY Total DESC"},
        {"Ventas por vendedor",
         "SELECT h.id_vendedor AS Vendedor, COUNT(*) AS Documentos, SUM(h.Total) AS Total " &
         "  FROM tbl_ventah h WHERE h.Fecha BETWEEN @desde AND @hasta AND h.Estado <> 99 GROUP BY h.id_vendedor ORDER BY Total DESC"},
        {"Ventas por artículo",
         "SELECT d.id_articulo AS Articulo, MAX(IFNULL(a.Descripcion, d.Glosa)) AS Descripcion, SUM(d.Cantidad) AS Cantidad, SUM(d.Total) AS Total " &
         "  FROM tbl_ventad d INNER JOIN tbl_ventah h ON h.TipDoc = d.TipDoc AND h.id_terminal = d.id_terminal AND h.id_venta = d.id_venta " &
         "  LEFT JOIN tbl_articulos a ON a.id = d.id_articulo " &
         " WHERE h.Fecha BETWEEN @desde AND @hasta AND h.Estado <> 99 AND d.Flag = 'P' GROUP BY d.id_articulo ORDER BY Total DESC"}}

    Private ReadOnly _cboReporte As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Private ReadOnly _dtpDesde As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 110}
    Private ReadOnly _dtpHasta As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 110}
    Private ReadOnly _grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                     .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}

    Public Sub New()
        Text = "Reportes varios"
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(900, 560)
        ' The default range runs from the first day of the current month to today. For example, on
        ' the 15th it covers days 1 to 15.
        _dtpDesde.Value = New Date(Today.Year, Today.Month, 1)
        _dtpHasta.Value = Today
        ' DropDownList blocks typed text, and index 0 selects a key right away. Together they make
        ' the combo text always one of the dictionary keys.
        _cboReporte.Items.AddRange(_consultas.Keys.ToArray())
        _cboReporte.SelectedIndex = 0

        Dim btnVer As New Button With {.Text = "Ver", .AutoSize = True}
        Dim btnExcel As New Button With {.Text = "Exportar a Excel", .AutoSize = True}
        ' The lambdas drop the click's sender and args, because Cargar and Exportar take no
        ' parameters.
        AddHandler btnVer.Click, Sub() Cargar()
        AddHandler btnExcel.Click, Sub() Exportar()
        Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 38, .WrapContents = False, .Padding = New Padding(8, 6, 8, 0)}
        flow.Controls.AddRange(New Control() {
            New Label With {.Text = "Reporte:", .AutoSize = True, .Margin = New Padding(0, 6, 4, 0)}, _cboReporte,
            New Label With {.Text = "Desde:", .AutoSize = True, .Margin = New Padding(8, 6, 4, 0)}, _dtpDesde,
            New Label With {.Text = "Hasta:", .AutoSize = True, .Margin = New Padding(8, 6, 4, 0)}, _dtpHasta,
            btnVer, btnExcel})
        ' The grid is added before the top-docked panel. Docking lays out the last-added control
        ' first, so the panel takes the top strip and the grid fills what is left below it.
        Controls.Add(_grid)
        Controls.Add(flow)
    End Sub

    Private Sub Cargar()
        Try
            ' .Date removes the picker's time of day, so both parameters are plain dates. The grid
            ' is given the new result only if the query succeeds, and Exportar reads it back as a
            ' DataTable.
            _grid.DataSource = DatabaseHelper.ExecuteQuery(_consultas(_cboReporte.Text),
                MySqlParameterHelper.CreateDateParameter("@desde", _dtpDesde.Value.Date),
                MySqlParameterHelper.CreateDateParameter("@hasta", _dtpHasta.Value.Date))
        Catch ex As Exception
            ' The grid is not cleared when the query fails, so it keeps the last successful
            ' result.
            EventLogHelper.LogError("Reportes.Cargar", ex, _cboReporte.Text)
            MessageBox.Show(Me, "No se pudo generar el reporte: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Exportar()
        ' TryCast returns Nothing until a report has loaded. The empty-table check also blocks
        ' exporting a report that returned no rows.
        Dim dt = TryCast(_grid.DataSource, DataTable)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            MessageBox.Show(Me, "Genere primero el reporte.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Try
            ' ExportDataTable returns the path of the file it writes. That path goes straight to
            ' the spreadsheet opener.
            Dim ruta = New xmlClassExport().ExportDataTable(dt, _cboReporte.Text)
            ExcelXmlExporter.OpenWithSpreadsheetApp(ruta)
        Catch ex As Exception
            EventLogHelper.LogError("Reportes.Exportar", ex, _cboReporte.Text)
            MessageBox.Show(Me, "No se pudo exportar: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
