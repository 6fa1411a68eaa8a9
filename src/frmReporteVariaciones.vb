' Shows active recipes with their standard and real unit cost, the price variation percentage and
' the average real waste percentage taken from closed productions. Picking a recipe row fills a
' second grid with the same comparison for each ingredient. The constructor wires the buttons, and
' Load applies the back colour and then runs the first load. Recalculate runs a stored procedure
' once per distinct ingredient and then reloads. Excel copies the recipe grid into a temporary
' ListView for the exporter.
Partial Public Class frmReporteVariaciones

    Public Sub New()
        InitializeComponent()
        ' Refresh goes through CargarRecetas, which also empties the ingredient grid, so stale
        ' detail never stays beside a reloaded list.
        AddHandler btnRefrescar.Click, Sub() CargarRecetas()
        AddHandler btnRecalcular.Click, AddressOf btnRecalcular_Click
        AddHandler btnCerrar.Click, Sub() Close()
        AddHandler btnExcel.Click, AddressOf btnExcel_Click
        AddHandler gridRec.SelectionChanged, AddressOf gridRec_SelectionChanged
    End Sub

    Private Sub frmReporteVariaciones_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' A failure while applying the back colour is swallowed so the grids still load.
        Try : HtmlString.FormBaccolor(Me) : Catch : End Try
        CargarRecetas()
    End Sub

#Region "Carga"

    ''' <summary>
    ''' Recipes come sorted by the absolute gap between real and standard unit cost, largest overrun
    ''' first. In the subquery the CASE has no ELSE, so a production with zero real cost yields
    ''' NULL, which AVG ignores. With no closed production at all, merma_real_pct is NULL.
    ''' </summary>
    Private Sub CargarRecetas()
        gridRec.Rows.Clear()
        gridIns.Rows.Clear()
        Try
            ' Upside = PRECIO (costo real sube sobre el estándar).
            ' Merma REAL = promedio desde producciones cerradas.
            Dim ds = BDTools.CargaDS("SELECT r.id, r.id_articulo_prod, a.Descripcion, r.unidad_medida, " & _
                "       r.costo_std_unit, r.costo_real_unit, " & _
                "       (SELECT AVG(CASE WHEN p.costo_total_real>0 THEN p.costo_merma_total/p.costo_total_real*100 END) " & _
                "          FROM tbl_producciones p WHERE p.id_receta=r.id AND p.fecha_cierre IS NOT NULL) merma_real_pct " & _
                "FROM tbl_recetas r INNER JOIN tbl_articulos a ON a.id=r.id_articulo_prod " & _
                "WHERE r.estado=1 ORDER BY (r.costo_real_unit-r.costo_std_unit) DESC, a.Descripcion")
            ' These counters only feed the summary label.
            Dim conVariacion As Integer = 0, conMermaReal As Integer = 0
            For Each row As DataRow In ds.Tables(0).Rows
                Dim std As Decimal = Convert.ToDecimal(row("costo_std_unit"))
                Dim rea As Decimal = Convert.ToDecimal(row("costo_real_unit"))
                ' Worked case: std 2.00 and real 2.30 give 0.30 / 2.00 * 100 = 15, shown as "+15.0
                ' %" in bold red and counted. When std is 0 the division is skipped, varP stays 0
                ' and the cell shows "—".
                Dim varP As Decimal = If(std > 0, (rea - std) / std * 100D, 0D)

                Dim ri = gridRec.Rows.Add()
                Dim dr = gridRec.Rows(ri)
                dr.Cells("Id").Value = row("id")
                dr.Cells("Producto").Value = row("id_articulo_prod").ToString() & " — " & row("Descripcion").ToString()
                dr.Cells("UM").Value = row("unidad_medida").ToString()
                dr.Cells("Std").Value = std.ToString("N5")
                dr.Cells("Real").Value = rea.ToString("N5")
                ' The three format sections put a plus sign on positive values, a minus on
                ' negative ones and plain 0.0 on zero.
                dr.Cells("VarPrecio").Value = If(std > 0, varP.ToString("+0.0;-0.0;0.0") & " %", "—")
                PintarVariacion(dr.Cells("VarPrecio"), std, varP)
                ' The 10 % threshold here matches the red band in PintarVariacion, so the count
                ' equals the number of red variation cells.
                If std > 0 AndAlso varP >= 10D Then conVariacion += 1

                ' Merma REAL
                If IsDBNull(row("merma_real_pct")) OrElse row("merma_real_pct") Is Nothing Then
                    ' Reached when the recipe has no closed production, or when all of them had
                    ' zero real cost.
                    dr.Cells("MermaReal").Value = "— sin cierres"
                    dr.Cells("MermaReal").Style.ForeColor = Color.DimGray
                Else
                    Dim mp As Decimal = Convert.ToDecimal(row("merma_real_pct"))
                    dr.Cells("MermaReal").Value = mp.ToString("0.0") & " %"
                    ' Passing 1 as the base keeps PintarVariacion out of its grey branch, so the
                    ' waste percentage gets the same bands: for example, 7.5 is amber and 12 is
                    ' bold red.
                    PintarVariacion(dr.Cells("MermaReal"), 1D, mp)
                    conMermaReal += 1
                End If
            Next
            lblDetalle.Text = gridRec.Rows.Count & " receta(s) · " & conVariacion & " con sobreprecio >10% · " & _
                conMermaReal & " con merma real medida.  Selecciona una para el detalle por insumo."
        Catch ex As Exception
            EventLogHelper.LogError("frmReporteVariaciones.CargarRecetas", ex, Nothing)
            ' Rows added before the failure stay in the grid.
            MessageBox.Show("Error al cargar variaciones: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on each change of the current recipe row and queries the database again every time.
    ''' </summary>
    Private Sub gridRec_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        gridIns.Rows.Clear()
        If gridRec.CurrentRow Is Nothing Then Return
        Dim idReceta = gridRec.CurrentRow.Cells("Id").Value
        ' The guard covers a current row whose Id cell has no value.
        If idReceta Is Nothing Then Return
        Try
            ' Standard cost is the snapshot stored on the recipe line, and real cost is its
            ' current value. The LEFT JOIN averages waste only over closed productions of this
            ' recipe and only over lines with merma_real above zero, so zero-waste lines don't
            ' lower the average. An ingredient with no such lines gets NULLs.
            Dim ds = BDTools.CargaDS("SELECT d.sec, d.id_insumo, a.Descripcion, d.costo_std_snapshot, d.costo_real_vigente, " & _
                "       m.merma_real_prom, m.costo_merma_prom " & _
                "FROM tbl_recetas_detalle d INNER JOIN tbl_articulos a ON a.id=d.id_insumo " & _
                "LEFT JOIN (SELECT pd.id_insumo, AVG(pd.merma_real) merma_real_prom, AVG(pd.costo_merma) costo_merma_prom " & _
                "             FROM tbl_producciones_detalle pd INNER JOIN tbl_producciones p ON p.id=pd.id_produccion " & _
                "            WHERE p.id_receta=" & CInt(idReceta) & " AND p.fecha_cierre IS NOT NULL AND pd.merma_real>0 " & _
                "             GROUP BY pd.id_insumo) m ON m.id_insumo=d.id_insumo " & _
                "WHERE d.id_receta=" & CInt(idReceta) & " ORDER BY d.sec")
            For Each row As DataRow In ds.Tables(0).Rows
                Dim std As Decimal = Convert.ToDecimal(row("costo_std_snapshot"))
                Dim rea As Decimal = Convert.ToDecimal(row("costo_real_vigente"))
                Dim varP As Decimal = If(std > 0, (rea - std) / std * 100D, 0D)
                Dim ri = gridIns.Rows.Add()
                Dim dr = gridIns.Rows(ri)
                dr.Cells("Insumo").Value = row("id_insumo").ToString() & " — " & row("Descripcion").ToString()
                dr.Cells("CostoStd").Value = std.ToString("N5")
                dr.Cells("CostoReal").Value = rea.ToString("N5")
                dr.Cells("VarPrecio").Value = If(std > 0, varP.ToString("+0.0;-0.0;0.0") & " %", "—")
                PintarVariacion(dr.Cells("VarPrecio"), std, varP)
                ' Both averages come from the same joined row, so when merma_real_prom is NULL,
                ' costo_merma_prom is NULL too.
                If IsDBNull(row("merma_real_prom")) OrElse row("merma_real_prom") Is Nothing Then
                    dr.Cells("MermaProm").Value = "—"
                    dr.Cells("CostoMerma").Value = "—"
                    dr.Cells("MermaProm").Style.ForeColor = Color.DimGray
                    dr.Cells("CostoMerma").Style.ForeColor = Color.DimGray
                Else
                    dr.Cells("MermaProm").Value = Convert.ToDecimal(row("merma_real_prom")).ToString("N4")
                    dr.Cells("CostoMerma").Value = Convert.ToDecimal(row("costo_merma_prom")).ToString("N2")
                    dr.Cells("MermaProm").Style.ForeColor = Color.FromArgb(163, 45, 45)
                    dr.Cells("CostoMerma").Style.ForeColor = Color.FromArgb(163, 45, 45)
                End If
            Next
        Catch ex As Exception
            ' Errors are only logged, with no message box, so the detail grid stays empty or
            ' partly filled.
            EventLogHelper.LogError("frmReporteVariaciones.gridRec_SelectionChanged", ex, Nothing)
        End Try
    End Sub

    ''' <summary>Rojo &gt;=10, ámbar 5-10, verde &lt;5. Solo aplica cuando hay base estándar.</summary>
    Private Sub PintarVariacion(ByVal cell As DataGridViewCell, ByVal baseStd As Decimal, ByVal varPct As Decimal)
        ' A non-positive base always gives grey, whatever the percentage. Otherwise 9.99 is amber,
        ' 10 is bold red, and anything under 5, negative values included, is green.
        If baseStd <= 0 Then
            cell.Style.ForeColor = Color.DimGray
        ElseIf varPct >= 10D Then
            cell.Style.ForeColor = Color.FromArgb(163, 45, 45) : cell.Style.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        ElseIf varPct >= 5D Then
            cell.Style.ForeColor = Color.FromArgb(200, 120, 20)
        Else
            cell.Style.ForeColor = Color.FromArgb(39, 109, 17)
        End If
    End Sub

#End Region

#Region "Acciones"

    ''' <summary>
    ''' Nothing runs unless the user answers Yes.
    ''' </summary>
    Private Sub btnRecalcular_Click(ByVal sender As Object, ByVal e As EventArgs)
        If MessageBox.Show("¿Recalcular el costo real de todas las recetas ahora?" & vbCrLf & _
                "Esto lee el costo vigente de cada insumo desde el inventario.", "Recalcular", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            Cursor.Current = Cursors.WaitCursor
            ' DISTINCT gives each ingredient one procedure call, even when several recipes use it.
            Dim ds = BDTools.CargaDS("SELECT DISTINCT id_insumo FROM tbl_recetas_detalle")
            For Each row As DataRow In ds.Tables(0).Rows
                ' Single quotes are doubled so the id can sit inside the quoted SQL literal.
                Dim idInsumo As String = row("id_insumo").ToString().Replace("'", "''")
                BDTools.UpdateRegistrosS("CALL sp_recalcular_costo_real('" & idInsumo & "')")
            Next
            Cursor.Current = Cursors.Default
            ' The reload shows the recalculated costs and clears the ingredient detail.
            CargarRecetas()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Costos reales recalculados.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            ' The cursor is reset here as well, because an exception skips the reset in the Try
            ' block.
            Cursor.Current = Cursors.Default
            EventLogHelper.LogError("frmReporteVariaciones.Recalcular", ex, Nothing)
            MessageBox.Show("Error al recalcular: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim xls = New xmlClassExport()
            ' The ListView is never shown. It only carries the grid's text in the shape that
            ' ExportListView takes.
            Dim lv As New ListView() With {.View = View.Details}
            For Each col As DataGridViewColumn In gridRec.Columns
                lv.Columns.Add(col.HeaderText)
            Next
            For Each r As DataGridViewRow In gridRec.Rows
                If r.IsNewRow Then Continue For
                ' Cell 0 becomes the item text and the other cells become subitems, in column
                ' order, so the export columns line up with the headers. Empty values turn into
                ' empty strings.
                Dim it As New ListViewItem((If(r.Cells(0).Value, "")).ToString())
                For c As Integer = 1 To gridRec.Columns.Count - 1
                    it.SubItems.Add((If(r.Cells(c).Value, "")).ToString())
                Next
                lv.Items.Add(it)
            Next
            ' The exporter returns the written file's path, which is then opened with the
            ' spreadsheet application.
            Dim exportPath As String = xls.ExportListView(lv)
            ExcelXmlExporter.OpenWithSpreadsheetApp(exportPath)
        Catch ex As Exception
            MessageBox.Show("Error al exportar: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Diseño"

    ''' <summary>
    ''' These column names are the keys that CargarRecetas uses in Cells("..."), so renaming one
    ''' breaks those lookups. The export uses HeaderText instead.
    ''' </summary>
    Private Sub ConfigurarGridRec()
        With gridRec
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .RowHeadersVisible = False
            ' Rows are added by hand with Rows.Add, so no data source defines the columns.
            .AutoGenerateColumns = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Id", .HeaderText = "ID", .Width = 45})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Producto", .HeaderText = "Producto terminado", .Width = 300})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "UM", .HeaderText = "UM", .Width = 40})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Std", .HeaderText = "Unit. estándar", .Width = 95})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Real", .HeaderText = "Unit. real", .Width = 95})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "VarPrecio", .HeaderText = "Var. PRECIO %", .Width = 105})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "MermaReal", .HeaderText = "Merma REAL %", .Width = 120})
        End With
    End Sub

    ''' <summary>
    ''' Cells are filled by name in gridRec_SelectionChanged. VarPrecio is the name in both grids,
    ''' but each grid owns its own column.
    ''' </summary>
    Private Sub ConfigurarGridIns()
        With gridIns
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .RowHeadersVisible = False
            .AutoGenerateColumns = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Insumo", .HeaderText = "Insumo", .Width = 280})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "CostoStd", .HeaderText = "Costo std", .Width = 85})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "CostoReal", .HeaderText = "Costo real", .Width = 85})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "VarPrecio", .HeaderText = "Var. precio %", .Width = 100})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "MermaProm", .HeaderText = "Merma real prom", .Width = 120})
            .Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "CostoMerma", .HeaderText = "Costo merma S/", .Width = 115})
        End With
    End Sub

#End Region

End Class
