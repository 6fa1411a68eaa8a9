' Shows the stock balance as of a chosen date, or date and time, in the form's list view.
' BuscarStock runs one of two stored procedures depending on ChkManda. If the list is still empty
' afterwards, it rebuilds the balances directly from the inventory movement tables. It then scans
' whichever columns were loaded to build a totals message. ChkManda also switches the picker's
' display format, so one checkbox sets both the procedure used and the cutoff precision. Export is
' enabled only while rows exist.
Imports MySql.Data.MySqlClient

Public Class StockFecha
    ' ---------------------------------------------------------------------------
    '  Migrado a un ListView con columnas dinámicas (estándar del resto
    '  de reportes), reutilizando el SP existente sp_stocktofecha / sp_stocktoFechamin.
    '  El SP se invoca vía ModListview.ListViewLS, que arma las columnas según lo que
    '  devuelve el SP. Como fallback se mantiene el SELECT directo a las tablas.
    '  Se mantiene el nombre clase/archivo StockFecha ("Stock a una fecha").
    ' ---------------------------------------------------------------------------


    Sub BuscarStock()

        ' 1) User hit refresh button
        Dim txtfecha As String = Format(TxtHasta.Value, "yyyy-MM-dd")
        ' The direct fallback query filters on this timestamp: the picker's time of day in
        ' time mode, the end of the chosen date in date-only mode.
        Dim Hora = If(ChkManda.Checked, Format(TxtHasta.Value, "yyyy-MM-dd HH:mm:ss"), txtfecha & " 23:59:59")
        Dim vSQl As String

        ' Date mode passes only the day. Time mode passes minute precision, so a picker at
        ' 14:35:50 sends 14:35 to the minute procedure, while the fallback compares against
        ' 14:35:50.
        If ChkManda.Checked = False Then
            vSQl = "CALL sp_stocktofecha('" & txtfecha & "')"
        Else
            vSQl = "CALL sp_stocktoFechamin('" & Format(TxtHasta.Value, "yyyy-MM-dd HH:mm") & "')"
        End If

        ' 2) First attempt: existing Stored Procedure (try/catch)
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Any exception here only raises a warning and execution continues. A failing
            ' procedure and one that returns no rows both end up at the empty-list check below.
            ModListview.ListViewLS(LstDetalle, vSQl, False, "", 0, -1)
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ' # La excepción puede no traer el detalle — inspeccionar también InnerException.
            Dim spMsg As String = ex.Message
            If ex.InnerException IsNot Nothing Then spMsg &= " | " & ex.InnerException.Message
            EventLogHelper.LogError("StockFecha.BuscarStock - SP falló", ex, vSQl)
            ' The message is cut to at most 80 characters. Math.Min keeps Substring from throwing
            ' when the message is shorter than that.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"SP falló ({spMsg.Substring(0, Math.Min(80, spMsg.Length))}…) — usando fallback directo", MessageBoxEffects.MessageType.Warning)
        End Try

        ' 3) Solo si el SP no devolvió nada, usamos el fallback directo
        If LstDetalle.Items.Count = 0 Then
            Try
                Cursor.Current = Cursors.WaitCursor
                ' Stock is Ingreso quantities minus every other ClaseMov; for example, Ingreso 10
                ' and Salida 3 give 7. The header join on warehouse, voucher and class supplies
                ' FechaHora. The LEFT JOINs keep movements with no matching article or warehouse,
                ' shown as empty text, and HAVING drops zero balances.
                Dim sqlFallback As String =
                    "SELECT d.id_almacen, d.id_Articulo AS id_articulo, " &
                    "       IFNULL(a.Descripcion,'') AS descripcion, " &
                    "       IFNULL(al.descripcion,'') AS almacen, " &
                    "       ROUND(SUM(CASE WHEN d.ClaseMov='Ingreso' THEN d.Cantidad ELSE -d.Cantidad END),4) AS stock, " &
                    "       ROUND(SUM(CASE WHEN d.ClaseMov='Ingreso' THEN d.Total ELSE -d.Total END),2) AS valorizado " &
                    "  FROM tbl_inventad d " &
                    "  INNER JOIN tbl_inventah h ON h.id_almacen=d.id_almacen " &
                    "        AND h.Voucher=d.Voucher AND h.ClaseMov=d.ClaseMov " &
                    "  LEFT JOIN tbl_articulos a ON a.id=d.id_Articulo " &
                    "  LEFT JOIN tbl_almacenes al ON al.id=d.id_almacen " &
                    " WHERE h.FechaHora <= '" & Hora & "' " &
                    " GROUP BY d.id_almacen, d.id_Articulo, a.Descripcion, al.descripcion " &
                    "HAVING stock <> 0 " &
                    " ORDER BY descripcion"
                ModListview.ListViewLS(LstDetalle, sqlFallback, False, "", 0, -1)
                Cursor.Current = Cursors.Default
            Catch ex As Exception
                Cursor.Current = Cursors.Default
                ' With no data left to show, the error goes to a modal dialog instead of the
                ' status strip.
                EventLogHelper.LogError("StockFecha.BuscarStock - fallback falló", ex, Nothing)
                MessageBox.Show($"No se pudo reconstruir el stock:{vbCrLf}{vbCrLf}{ex.Message}", "Nano Invoice — Stock a una fecha", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If

        ' 4) Resumen de totales / importe al pie
        Try
            ' Each column is looked up by several alternative names because the procedures and the
            ' fallback may label columns differently. A negative index means the column was not
            ' found, and that measure then stays at zero.
            Dim idxStock As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "stock", "Stock", "Cantidad", "Saldo")
            Dim idxValor As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "valorizado", "Valorizado", "valor", "Total")
            ' Columna Almacén detectada por nombre (no por posición fija).
            Dim idxAlm As Integer = ResumenHelper.IndiceColumnaPorNombre(LstDetalle, "almacen", "Almacen", "Almacén")

            Dim totalStock As Double = 0
            Dim totalValor As Double = 0
            Dim porAlmacen As New Dictionary(Of String, Double)
            Dim cantArticulos As New Dictionary(Of String, Integer)

            For Each lvi As ListViewItem In LstDetalle.Items
                Dim st As Double = 0
                Dim va As Double = 0
                ' Both values start at 0, and the bounds checks skip short rows, so a missing
                ' column or cell adds nothing to the totals.
                If idxStock >= 0 AndAlso idxStock < lvi.SubItems.Count Then ResumenHelper.TryParseImporte(lvi.SubItems(idxStock).Text, st)
                If idxValor >= 0 AndAlso idxValor < lvi.SubItems.Count Then ResumenHelper.TryParseImporte(lvi.SubItems(idxValor).Text, va)
                totalStock += st
                totalValor += va

                ' Subtotal por almacén (+ #ítems).
                If idxAlm >= 0 AndAlso idxAlm < lvi.SubItems.Count Then
                    Dim vAlm As String = lvi.SubItems(idxAlm).Text.Trim()
                    If vAlm.Length > 0 Then
                        ' The first row seen for a warehouse seeds both dictionaries, and blank
                        ' warehouse names are skipped. Each row then adds its value to the
                        ' warehouse subtotal and one to its item count.
                        If Not porAlmacen.ContainsKey(vAlm) Then porAlmacen(vAlm) = 0 : cantArticulos(vAlm) = 0
                        porAlmacen(vAlm) += va
                        cantArticulos(vAlm) += 1
                    End If
                End If
            Next

            ' For example, three rows with stock 7, 2.5 and -1 report 3 items and a stock total of
            ' 8.5, shown with two decimals.
            Dim totTxt As String = $"{LstDetalle.Items.Count:N0} ítem(s) — Stock total: {totalStock:N2}"
            ' The valued amount is appended only when the total is positive, so a zero or negative
            ' total leaves it out.
            If totalValor > 0 Then totTxt &= $" · Valorizado S/ {totalValor:N2}"

            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, totTxt, MessageBoxEffects.MessageType.Hability)
        Catch
        End Try

        '  No hay nada exportable sin datos
        btnExcel.Enabled = (LstDetalle.Items.Count > 0)
    End Sub

    Private Sub lstDetalle_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
       Handles LstDetalle.ColumnClick
        ' Sorting is delegated to ModListview, using the clicked column index.
        ModListview.SortMyListView(LstDetalle, e.Column, False, True, False)
    End Sub

    ' ---------- UI helpers ----------
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
    End Sub

    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        btnExcel.Enabled = (LstDetalle.Items.Count > 0)
    End Sub

    ' ---------- Events ----------

    Private Sub Stock_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ToolStrip.BackColor = Main.DockPanel.BackColor
        LstDetalle.Dock = DockStyle.Fill
        HtmlString.FormBaccolor(Me)
    End Sub

    Private Sub CmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub StockFecha_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' The form is disposed as soon as it closes, so a closed instance cannot be shown again.
        Me.Dispose()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        BuscarStock()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ' Both buttons are disabled while exporting so a second export or search cannot start
        ' meanwhile. The Finally block re-enables them even if the export throws, and ActivaToolsP
        ' then ties the Excel button back to whether rows exist.
        ActivaTools(False)
        Try
            Dim xmloutExcel As New xmlClassExport
            Dim strFilename As String = xmloutExcel.ExportListView(Me.LstDetalle)
            ExcelXmlExporter.OpenWithSpreadsheetApp(strFilename)
        Finally
            ActivaTools(True)
            ActivaToolsP(True)
        End Try
    End Sub

    Private Sub ChkManda_CheckedChanged(sender As Object, e As EventArgs) Handles ChkManda.CheckedChanged
        If ChkManda.Checked = True Then
            ' Only the display changes here; both queries read TxtHasta.Value directly, whatever
            ' format is shown.
            TxtHasta.CustomFormat = "dd/MM/yyyy HH:mm"
        Else
            TxtHasta.CustomFormat = "dd/MM/yyyy"
        End If
    End Sub
End Class
