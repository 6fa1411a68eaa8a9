''' <summary>
''' Reports valued stock exits for a chosen period at two levels: a summary grid grouped by
''' responsible person and movement type, and a detail grid of the single movements behind the
''' selected summary row. On load the period combo is filled from the distinct periods of
''' vw_salidas_valorizadas, newest first, and the first period and the MANUAL class are preselected
''' before the summary is built. The search button rebuilds the summary, and each change of summary
''' selection queries the detail using the Responsable and Tipo cells of the current row. Both grids
''' are read by the column names set up in the UI region. The Excel button copies the summary grid
''' into a ListView and hands the XML made from it to the spreadsheet opener.
''' </summary>
Public Class frmSalidasValorizadas

    Public Sub New()
        InitializeComponent()
        ' Handlers are attached here rather than with Handles clauses, so search, close, export
        ' and row selection all run through the methods below.
        AddHandler btnBuscar.Click, AddressOf CargarResumen
        AddHandler btnCerrar.Click, Sub() Me.Close()
        AddHandler btnExcel.Click, AddressOf btnExcel_Click
        AddHandler gridResumen.SelectionChanged, AddressOf gridResumen_SelectionChanged
    End Sub

    Private Sub frmSalidasValorizadas_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' A failure while applying the form colour is swallowed so the rest of the load still
        ' runs.
        Try : HtmlString.FormBaccolor(Me) : Catch : End Try
        Try
            ' If this query fails the period combo stays empty, and CargarResumen then returns
            ' before running any query.
            Dim ds As DataSet = BDTools.CargaDS("SELECT DISTINCT periodo FROM vw_salidas_valorizadas ORDER BY periodo DESC")
            For Each dr As DataRow In ds.Tables(0).Rows
                cboPeriodo.Items.Add(dr("periodo").ToString())
            Next
        Catch : End Try
        cboClase.Items.AddRange(New String() {"MANUAL", "TODAS"})
        cboClase.SelectedIndex = 0
        If cboPeriodo.Items.Count > 0 Then cboPeriodo.SelectedIndex = 0
        CargarResumen()
    End Sub

    ''' <summary>
    ''' Clears both grids first, so no detail from an earlier period or filter stays on screen, then
    ''' fills one summary row per responsable/tipo pair, highest total first.
    ''' </summary>
    Private Sub CargarResumen()
        gridResumen.Rows.Clear() : gridDetalle.Rows.Clear()
        If cboPeriodo.SelectedItem Is Nothing Then Return
        ' Single quotes are doubled because the period is placed inside a quoted SQL literal.
        Dim periodo As String = cboPeriodo.SelectedItem.ToString().Replace("'", "''")
        ' Only the MANUAL choice adds a filter; TODAS, or no selection at all, leaves every exit
        ' class in the totals.
        Dim filtroClase As String = If(cboClase.SelectedItem?.ToString() = "MANUAL", " AND clase_salida='MANUAL'", "")
        Try
            Dim ds As DataSet = BDTools.CargaDS("SELECT responsable, tipo_movimiento, COUNT(*) movs, " &
                     "ROUND(SUM(valor),2) valor_total FROM vw_salidas_valorizadas WHERE periodo='" & periodo & "'" & filtroClase &
                     " GROUP BY responsable, tipo_movimiento ORDER BY valor_total DESC")
            Dim totalGeneral As Decimal = 0
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim idx As Integer = gridResumen.Rows.Add()
                Dim row As DataGridViewRow = gridResumen.Rows(idx)
                row.Cells("Responsable").Value = dr("responsable").ToString()
                row.Cells("Tipo").Value = dr("tipo_movimiento").ToString()
                row.Cells("Movs").Value = dr("movs").ToString()
                ' A null sum counts as zero, so with group totals 10.50, null and 4.25 the label
                ' reads 14.75 over 3 line(s).
                Dim v As Decimal = If(IsDBNull(dr("valor_total")), 0D, Convert.ToDecimal(dr("valor_total")))
                row.Cells("Valor").Value = v.ToString("N2")
                totalGeneral += v
            Next
            lblTotal.Text = $"Total valorizado del período: S/ {totalGeneral:N2}  ·  {gridResumen.Rows.Count} línea(s)"
        Catch ex As Exception
            EventLogHelper.LogError("frmSalidasValorizadas.CargarResumen", ex, Nothing)
            MessageBox.Show("Error al cargar el reporte: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub gridResumen_SelectionChanged(sender As Object, e As EventArgs)
        gridDetalle.Rows.Clear()
        ' No current row or no period means the detail simply stays empty.
        If gridResumen.CurrentRow Is Nothing OrElse cboPeriodo.SelectedItem Is Nothing Then Return
        ' A null cell becomes an empty string before quote doubling, so the query then looks for
        ' an empty responsable.
        Dim resp As String = If(gridResumen.CurrentRow.Cells("Responsable").Value, "").ToString().Replace("'", "''")
        Dim tipo As String = If(gridResumen.CurrentRow.Cells("Tipo").Value, "").ToString().Replace("'", "''")
        Dim periodo As String = cboPeriodo.SelectedItem.ToString().Replace("'", "''")
        Try
            Dim ds As DataSet = BDTools.CargaDS("SELECT fecha, articulo, cantidad, costo_unit, valor, referencia " &
                     "FROM vw_salidas_valorizadas WHERE periodo='" & periodo & "' AND responsable='" & resp & "' AND tipo_movimiento='" & tipo &
                     "' ORDER BY fecha DESC")
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim idx As Integer = gridDetalle.Rows.Add()
                Dim row As DataGridViewRow = gridDetalle.Rows(idx)
                ' Unlike the numeric columns, fecha has no null check: a null date makes
                ' Convert.ToDateTime throw, which ends the loop and goes to the catch below.
                row.Cells("Fecha").Value = Convert.ToDateTime(dr("fecha")).ToString("dd/MM/yyyy HH:mm")
                row.Cells("Articulo").Value = dr("articulo").ToString()
                row.Cells("Cantidad").Value = (If(IsDBNull(dr("cantidad")), 0D, Convert.ToDecimal(dr("cantidad")))).ToString("N2")
                ' Unit cost is shown with five decimals, while quantity and value use two.
                row.Cells("Costo").Value = (If(IsDBNull(dr("costo_unit")), 0D, Convert.ToDecimal(dr("costo_unit")))).ToString("N5")
                row.Cells("Valor").Value = (If(IsDBNull(dr("valor")), 0D, Convert.ToDecimal(dr("valor")))).ToString("N2")
                row.Cells("Referencia").Value = dr("referencia").ToString()
            Next
            lblDetalle.Text = $"Detalle — {gridResumen.CurrentRow.Cells("Responsable").Value} · {gridResumen.CurrentRow.Cells("Tipo").Value}"
        Catch ex As Exception
            ' Detail errors are only logged, with no message box, unlike errors while loading the
            ' summary.
            EventLogHelper.LogError("frmSalidasValorizadas.detalle", ex, Nothing)
        End Try
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs)
        Try
            ' The summary is copied into a ListView because that is the input ExportListView
            ' takes.
            Dim lv As New ListView() With {.View = View.Details}
            For Each col As DataGridViewColumn In gridResumen.Columns
                lv.Columns.Add(col.HeaderText)
            Next
            For Each row As DataGridViewRow In gridResumen.Rows
                ' The placeholder row for adding is skipped; with AllowUserToAddRows set to False
                ' in ConfigResumen none exists.
                If row.IsNewRow Then Continue For
                ' The first cell becomes the item text and the remaining cells become subitems, in
                ' grid column order.
                Dim it As New ListViewItem(If(row.Cells(0).Value, "").ToString())
                For j As Integer = 1 To gridResumen.Columns.Count - 1
                    it.SubItems.Add(If(row.Cells(j).Value, "").ToString())
                Next
                lv.Items.Add(it)
            Next
            Dim xmlC As New xmlClassExport()
            Dim xml As String = xmlC.ExportListView(lv)
            ExcelXmlExporter.OpenWithSpreadsheetApp(xml)
        Catch ex As Exception
            MessageBox.Show("Error al exportar: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region " UI "

    Private Sub ConfigResumen()
        With gridResumen
            ' Full-row selection makes CurrentRow stand for one whole responsable/tipo group when
            ' the detail is loaded.
            .AllowUserToAddRows = False : .AllowUserToDeleteRows = False : .ReadOnly = True
            .RowHeadersVisible = False : .AutoGenerateColumns = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' The Name values here are the keys CargarResumen and the selection handler use to
            ' reach cells.
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Responsable", .HeaderText = "Responsable", .Width = 250})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Tipo", .HeaderText = "Tipo de movimiento", .Width = 300})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Movs", .HeaderText = "Movs", .Width = 90})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Valor", .HeaderText = "Valor S/", .Width = 130})
        End With
    End Sub

    Private Sub ConfigDetalle()
        With gridDetalle
            .AllowUserToAddRows = False : .AllowUserToDeleteRows = False : .ReadOnly = True
            .RowHeadersVisible = False : .AutoGenerateColumns = False
            ' These names must match the ones gridResumen_SelectionChanged writes to.
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Fecha", .HeaderText = "Fecha", .Width = 130})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Articulo", .HeaderText = "Artículo", .Width = 320})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Cantidad", .HeaderText = "Cantidad", .Width = 90})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Costo", .HeaderText = "Costo unit", .Width = 90})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Valor", .HeaderText = "Valor S/", .Width = 100})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Referencia", .HeaderText = "Referencia", .Width = 140})
        End With
    End Sub

    ''' <summary>
    ''' Returns an auto-sized label with the given text at pixel position (x, y).
    ''' </summary>
    Private Function NuevoLbl(t As String, x As Integer, y As Integer) As Label
        Return New Label() With {.Text = t, .Location = New System.Drawing.Point(x, y), .AutoSize = True}
    End Function

#End Region

End Class
