''' <summary>
''' Lists purchase documents payable in a dockable window, filtered by emission-date range, status
''' and free-text search, and sums pending and overdue balances per currency. Load builds the
''' columns and the filter defaults, then calls Listar. Listar builds the SQL from the current
''' filters, refills the list view and redraws the totals panel. Every filter change, the refresh
''' button and an OK result from the new, edit or import dialogs call Listar again. Voiding, editing
''' and Excel export read values back from the list items by the COL_* indexes, so those indexes
''' must follow the order in which columns and subitems are added.
''' </summary>
Friend Class frmRegistroCompras
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' Índices de columnas
    Private Const COL_ID As Integer = 0
    ''' <summary>
    ''' Index 0 is the item's own Text, which holds the id. The subitem indexes follow the
    ''' Columns.Add order in ConfigurarColumnas and the SubItems.Add order in Listar, so changing
    ''' one of these orders means changing all three.
    ''' </summary>
    Private Const COL_RUC As Integer = 1
    Private Const COL_PROVEEDOR As Integer = 2
    Private Const COL_TIPODOC As Integer = 3
    Private Const COL_DOCUMENTO As Integer = 4
    Private Const COL_FEMISION As Integer = 5
    Private Const COL_FVENCIMIENTO As Integer = 6
    Private Const COL_MONEDA As Integer = 7
    Private Const COL_TOTAL As Integer = 8
    Private Const COL_PAGADO As Integer = 9
    Private Const COL_SALDO As Integer = 10
    Private Const COL_ESTADO As Integer = 11
    Private Const COL_ALERTA As Integer = 12
    Private Const COL_ORIGEN As Integer = 13

    ''' <summary>
    ''' ConfigurarColumnas must run first, because setting the filter defaults fires the
    ''' SelectedIndexChanged and ValueChanged handlers. Each of those calls Listar, so the list can
    ''' load several times during Load.
    ''' </summary>
    Private Sub frmRegistroCompras_Load(sender As Object, e As EventArgs) _
    Handles MyBase.Load
        ConfigurarColumnas()
        ConfigurarFiltros()
        Listar()
    End Sub

    Private Sub ConfigurarColumnas()
        LstCompras.Columns.Clear()
        ' A width of 0 hides the id column, but the text stays on each item for the edit and void
        ' handlers to read.
        LstCompras.Columns.Add("ID", 0)
        LstCompras.Columns.Add("RUC", 95)
        LstCompras.Columns.Add("Proveedor", 220)
        LstCompras.Columns.Add("Tipo Doc", 130)
        LstCompras.Columns.Add("Documento", 110)
        LstCompras.Columns.Add("F. Emisión", 90)
        LstCompras.Columns.Add("F. Vencimiento", 100)
        LstCompras.Columns.Add("Mon.", 45)
        LstCompras.Columns.Add("Total", 90)
        LstCompras.Columns.Add("Pagado", 90)
        LstCompras.Columns.Add("Saldo", 90)
        LstCompras.Columns.Add("Estado", 80)
        LstCompras.Columns.Add("Alerta", 90)
        LstCompras.Columns.Add("Origen", 60)
    End Sub

    Private Sub ConfigurarFiltros()
        cboEstadoFiltro.Items.Clear()
        cboEstadoFiltro.Items.AddRange(New Object() {"TODOS", "PENDIENTE", "PARCIAL", "PAGADO", "VENCIDO"})
        cboEstadoFiltro.SelectedIndex = 0

        ' Rango por defecto: mes actual
        dtpDesde.Value = New DateTime(Date.Today.Year, Date.Today.Month, 1)
        ' The range runs from the first of the current month to today, for example the 1st through
        ' the 15th when today is the 15th.
        dtpHasta.Value = Date.Today
    End Sub

    Public Sub Listar()
        Try
            Dim estadoFiltro = cboEstadoFiltro.Text
            Dim buscar = txtBuscar.Text.Trim
            ' Backslashes are doubled and single quotes are doubled so the search text stays
            ' inside the quoted SQL literal. For example, O'Brien becomes O''Brien.
            Dim buscarSql = buscar.Replace("\", "\\").Replace("'", "''")
            ' Only the date part is sent, and BETWEEN includes both ends, so documents dated on
            ' dtpHasta's day are listed.
            Dim desdeStr = Format(dtpDesde.Value, "yyyy-MM-dd")
            Dim hastaStr = Format(dtpHasta.Value, "yyyy-MM-dd")

            Dim query = $"SELECT id, ruc_proveedor, razon_social, tipo_documento, documento, " &
                        $"fecha_emision, fecha_vencimiento, moneda, total, total_pagado, saldo, " &
                        $"estado, alerta, origen " &
                        $"FROM vw_cuentas_por_pagar " &
                        $"WHERE fecha_emision BETWEEN '{desdeStr}' AND '{hastaStr}'"

            If estadoFiltro <> "TODOS" Then
                If estadoFiltro = "VENCIDO" Then
                    query &= " AND alerta = 'VENCIDO'"
                Else
                    query &= $" AND estado = '{estadoFiltro}'"
                End If
            End If

            If buscar.Length > 0 Then
                ' A row matches when the text appears anywhere in the supplier name, the document
                ' number or the RUC.
                query &= $" AND (razon_social LIKE '%{buscarSql}%' OR documento LIKE '%{buscarSql}%' OR ruc_proveedor LIKE '%{buscarSql}%')"
            End If

            ' The earliest due date comes first, and documents with the same due date show the
            ' highest id first.
            query &= " ORDER BY fecha_vencimiento ASC, id DESC"

            Dim ds = BDTools.CargaDS(query)
            LstCompras.Items.Clear()

            Dim totalPendiente As Decimal = 0
            Dim totalVencido As Decimal = 0
            Dim pendientePorMoneda As New Dictionary(Of String, Decimal)
            Dim vencidoPorMoneda As New Dictionary(Of String, Decimal)

            ' With no dataset or no table, the list stays empty and both totals fall back to "S/
            ' 0.00".
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim item = New ListViewItem(row("id").ToString)
                    item.SubItems.Add(If(IsDBNull(row("ruc_proveedor")), "", row("ruc_proveedor").ToString))
                    item.SubItems.Add(row("razon_social").ToString)
                    item.SubItems.Add(row("tipo_documento").ToString)
                    item.SubItems.Add(row("documento").ToString)
                    item.SubItems.Add(If(IsDBNull(row("fecha_emision")), "", Format(CDate(row("fecha_emision")), "dd/MM/yyyy")))
                    ' A null due date is shown as "Sin fecha" instead of an empty cell, unlike a
                    ' null emission date.
                    item.SubItems.Add(If(IsDBNull(row("fecha_vencimiento")), "Sin fecha", Format(CDate(row("fecha_vencimiento")), "dd/MM/yyyy")))
                    item.SubItems.Add(row("moneda").ToString)
                    item.SubItems.Add(Format(Convert.ToDecimal(row("total")), "##,##0.00"))
                    item.SubItems.Add(Format(Convert.ToDecimal(row("total_pagado")), "##,##0.00"))
                    Dim saldo = Convert.ToDecimal(row("saldo"))
                    Dim moneda = row("moneda").ToString
                    item.SubItems.Add(Format(saldo, "##,##0.00"))
                    item.SubItems.Add(row("estado").ToString)
                    Dim alerta = row("alerta").ToString
                    item.SubItems.Add(alerta)
                    item.SubItems.Add(row("origen").ToString)

                    ' Colorear según alerta
                    If alerta = "VENCIDO" Then
                        ' Only VENCIDO rows add to the overdue totals. POR VENCER and PAGADO rows
                        ' just change colour.
                        item.BackColor = Color.FromArgb(255, 220, 220)
                        item.ForeColor = Color.DarkRed
                        totalVencido += saldo
                        AcumularPorMoneda(vencidoPorMoneda, moneda, saldo)
                    ElseIf alerta = "POR VENCER" Then
                        item.BackColor = Color.FromArgb(255, 243, 200)
                    ElseIf alerta = "PAGADO" Then
                        item.ForeColor = Color.Gray
                    End If

                    ' Acumular pendiente (excluir PAGADO)
                    If row("estado").ToString <> "PAGADO" Then
                        ' Pending uses estado, not alerta, so an overdue unpaid row counts in both
                        ' totals. For example, a saldo of 100 in PEN with alerta VENCIDO and
                        ' estado PENDIENTE gives S/ 100.00 pending and S/ 100.00 overdue.
                        totalPendiente += saldo
                        AcumularPorMoneda(pendientePorMoneda, moneda, saldo)
                    End If

                    LstCompras.Items.Add(item)
                Next
            End If

            ' Actualizar panel de totales
            lblTotalPendienteVal.Text = FormatearTotales(pendientePorMoneda)
            lblTotalVencidoVal.Text = FormatearTotales(vencidoPorMoneda)
            ' With more than one currency the pending text is longer; the overdue labels follow
            ' it so they are not drawn over it.
            lblTotalVencido.Left = lblTotalPendienteVal.Right + 16
            lblTotalVencidoVal.Left = lblTotalVencido.Right + 4
            ' totalVencido adds saldos across currencies and only decides the colour: any positive
            ' overdue amount turns the label dark red.
            lblTotalVencidoVal.ForeColor = If(totalVencido > 0, Color.DarkRed, Color.DarkGreen)

        Catch ex As Exception
            ' Any failure, in the query or in converting a row, ends up here. Because the list was
            ' already cleared, it may show only the rows added before the error.
            MessageBox.Show("Error al cargar documentos: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnNuevoCompra_Click(sender As Object, e As EventArgs) Handles btnNuevoCompra.Click
        Using frm As New frmEditarCompra()
            If frm.ShowDialog() = DialogResult.OK Then Listar()
        End Using
    End Sub

    Private Sub btnEditarCompra_Click(sender As Object, e As EventArgs) Handles btnEditarCompra.Click
        If LstCompras.SelectedItems.Count = 0 Then Return
        ' The id comes from the hidden first column, which is the item's Text.
        Dim idCompra = Convert.ToInt32(LstCompras.SelectedItems(0).Text)
        Using frm As New frmEditarCompra(idCompra)
            If frm.ShowDialog() = DialogResult.OK Then Listar()
        End Using
    End Sub

    Private Sub btnAnularCompra_Click(sender As Object, e As EventArgs) Handles btnAnularCompra.Click
        If LstCompras.SelectedItems.Count = 0 Then Return
        Dim idCompra = Convert.ToInt32(LstCompras.SelectedItems(0).Text)
        Dim doc = LstCompras.SelectedItems(0).SubItems(COL_DOCUMENTO).Text
        If MessageBox.Show($"¿Anular el documento {doc}?", "Confirmar anulación",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
            ' The header row is marked ANULADO rather than deleted. It then shows up again only in
            ' the form the view returns after Listar reloads.
            BDTools.UpdateRegistrosS($"UPDATE tbl_compras_cabecera SET estado='ANULADO' WHERE id={idCompra}")
            Listar()
        End If
    End Sub

    Private Sub btnImportarSIRE_Click(sender As Object, e As EventArgs) Handles btnImportarSIRE.Click
        Using frm As New frmImportarSIRE()
            If frm.ShowDialog() = DialogResult.OK Then Listar()
        End Using
    End Sub

    ' ── Filtros que disparan recarga
    Private Sub cboEstadoFiltro_SelectedIndexChanged(sender As Object, e As EventArgs) _
    Handles cboEstadoFiltro.SelectedIndexChanged
        ' Listar resets the list, so any selection is lost, and the edit and void buttons follow
        ' the list's SelectedIndexChanged handler.
        Listar()
    End Sub

    Private Sub dtpDesde_ValueChanged(sender As Object, e As EventArgs) _
    Handles dtpDesde.ValueChanged
        Listar()
    End Sub

    Private Sub dtpHasta_ValueChanged(sender As Object, e As EventArgs) _
    Handles dtpHasta.ValueChanged
        Listar()
    End Sub

    Private Sub txtBuscar_TextChanged(sender As Object, e As EventArgs) _
    Handles txtBuscar.TextChanged
        ' Every keystroke in the search box runs the query again.
        Listar()
    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        Listar()
    End Sub

    ' ── Habilitar/deshabilitar botones según selección
    Private Sub LstCompras_SelectedIndexChanged(sender As Object, e As EventArgs) _
    Handles LstCompras.SelectedIndexChanged
        ' Edit and void act on SelectedItems(0), so they are enabled only while a row is selected.
        Dim hay = LstCompras.SelectedItems.Count > 0
        btnEditarCompra.Enabled = hay
        btnAnularCompra.Enabled = hay
    End Sub

    Private Sub LstCompras_DoubleClick(sender As Object, e As EventArgs) Handles LstCompras.DoubleClick
        ' The edit handler is reused, and it returns at once if nothing is selected.
        btnEditarCompra_Click(sender, e)
    End Sub

    Private Sub frmRegistroCompras_FormClosed(sender As Object, e As FormClosedEventArgs) _
    Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub btnExportarExcel_Click(sender As Object, e As EventArgs) Handles btnExportarExcel.Click
        ' The export copies the rows currently in the list, so it follows the active filters and
        ' search.
        If LstCompras.Items.Count = 0 Then
            MessageBox.Show("No hay documentos para exportar.", "Exportar a Excel",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using sfd As New SaveFileDialog()
            sfd.Filter = "Excel (*.xlsx)|*.xlsx"
            sfd.DefaultExt = "xlsx"
            sfd.AddExtension = True
            sfd.OverwritePrompt = True
            sfd.CheckFileExists = False
            sfd.CheckPathExists = False
            sfd.RestoreDirectory = True
            sfd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            sfd.FileName = $"RegistroCompras_{DateTime.Now:yyyyMMdd_HHmmss}.xlsx"

            If sfd.ShowDialog(Me) <> DialogResult.OK Then Return

            Try
                Dim filePath = XlsxWriter.ConExtensionXlsx(sfd.FileName)
                Dim hoja As New XlsxHoja("Registro de Compras")
                For Each col In New String() {"RUC", "Proveedor", "Tipo Doc", "Documento",
                                                "F. Emisión", "F. Vencimiento", "Moneda",
                                                "Total", "Pagado", "Saldo", "Estado", "Alerta", "Origen"}
                    hoja.Encabezados.Add(col)
                Next
                hoja.EstiloEncabezado = New XlsxEstilo() With {
                    .Negrita = True, .ColorTexto = Drawing.Color.White,
                    .ColorFondo = Drawing.Color.FromArgb(52, 73, 94),
                    .AlinH = XlsxAlinH.Centro
                }
                ' Sheet column 0 is the RUC. The "@" text format keeps it as text rather than a
                ' number.
                hoja.FormatoColumna(0, "@")
                ' Sheet columns 7 to 9 are Total, Pagado and Saldo. They sit one position lower
                ' than the COL_* indexes because the id is not exported.
                For i = 7 To 9
                    hoja.FormatoColumna(i, "#,##0.00")
                Next

                For r = 0 To LstCompras.Items.Count - 1
                    Dim item = LstCompras.Items(r)
                    ' The upper bound is COL_ORIGEN - 1 = 12, which gives 13 cells, one per
                    ' header. Each sheet index is its COL_* index minus one.
                    Dim fila(COL_ORIGEN - 1) As Object
                    fila(0) = item.SubItems(COL_RUC).Text
                    fila(1) = item.SubItems(COL_PROVEEDOR).Text
                    fila(2) = item.SubItems(COL_TIPODOC).Text
                    fila(3) = item.SubItems(COL_DOCUMENTO).Text
                    fila(4) = item.SubItems(COL_FEMISION).Text
                    fila(5) = item.SubItems(COL_FVENCIMIENTO).Text
                    fila(6) = item.SubItems(COL_MONEDA).Text
                    ' The amounts were formatted for display. ParseDec turns "1,234.50" back into
                    ' 1234.50 so the cell gets the numeric format.
                    fila(7) = ParseDec(item.SubItems(COL_TOTAL).Text)
                    fila(8) = ParseDec(item.SubItems(COL_PAGADO).Text)
                    fila(9) = ParseDec(item.SubItems(COL_SALDO).Text)
                    fila(10) = item.SubItems(COL_ESTADO).Text
                    fila(11) = item.SubItems(COL_ALERTA).Text
                    ' If an item has fewer subitems, the Origen cell is left as Nothing.
                    If item.SubItems.Count > COL_ORIGEN Then fila(12) = item.SubItems(COL_ORIGEN).Text
                    hoja.Filas.Add(fila)
                Next

                ' The returned path, not the dialog's file name, is the one used to open the file.
                filePath = XlsxWriter.GuardarXlsx(filePath, New List(Of XlsxHoja) From {hoja})
                If MessageBox.Show("Exportación completada." & vbCrLf & vbCrLf & "¿Abrir el archivo?",
                                   "Exportar a Excel", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    ExcelXmlExporter.OpenWithSpreadsheetApp(filePath)
                End If

            Catch ex As Exception
                MessageBox.Show("Error al exportar: " & ex.Message, "Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Function ParseDec(texto As String) As Object
        Dim v As Decimal
        ' The thousands commas put in by the "##,##0.00" format are removed before parsing. If the
        ' text still does not parse, it is returned unchanged and the cell holds that text.
        If Decimal.TryParse(texto.Replace(",", ""), v) Then Return v
        Return texto
    End Function

    Private Sub AcumularPorMoneda(totales As Dictionary(Of String, Decimal), moneda As String, monto As Decimal)
        ' The first amount for a currency creates its key, and later amounts add to it.
        If totales.ContainsKey(moneda) Then
            totales(moneda) += monto
        Else
            totales(moneda) = monto
        End If
    End Sub

    Private Function FormatearTotales(totales As Dictionary(Of String, Decimal)) As String
        ' With nothing to sum, the result is a zero in soles rather than an empty label.
        If totales.Count = 0 Then Return "S/ " & Format(0D, "##,##0.00")
        Dim partes As New List(Of String)
        For Each kv In totales
            ' PEN is shown as "S/" and other codes are shown as they are, joined by a spaced bar.
            ' For example, {PEN: 1500, USD: 200} gives "S/ 1,500.00  |  USD 200.00".
            partes.Add(If(kv.Key = "PEN", "S/", kv.Key) & " " & Format(kv.Value, "##,##0.00"))
        Next
        Return String.Join("  |  ", partes)
    End Function
End Class
