Imports MySql.Data.MySqlClient
Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' Registro de pedidos (vw_regpedido). Las columnas de la lista siguen el orden de la vista:
''' 0 serie, 1 pedido, 2 tdoc, 3 Compromisos ... 15 Estado; DocList, PedidoFacturador y
''' PedidoGuia leen esas mismas posiciones.
''' </summary>
Public Class RegistrodePedidos

    ''' <summary>
    ''' Locks search, export and new while Pedidos runs its query; Pedidos turns them on again once
    ''' the list is filled.
    ''' </summary>
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnBuscar.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnNuevo.Enabled = Opcion
    End Sub

    ''' <summary>
    ''' Sets the buttons that act on the selected row. Excel follows whether the list has any rows,
    ''' not the Opcion value.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        For Each b As ToolStripItem In {btnFacturar, btnGuiar, btnFlujo, btnanular}
            b.Enabled = Opcion
        Next
        btnExcel.Enabled = LstDetalle.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Turns off every context-menu item and every row button. ValidaEstado then turns on only the
    ''' ones the selected row's state allows.
    ''' </summary>
    Private Sub DesactivaMenuEmergente()
        For Each it As ToolStripItem In mnuPedido.Items
            it.Enabled = False
        Next
        ActivaToolsP(False)
    End Sub

    ''' <summary>
    ''' The caller must ensure a row is selected. Columns 2, 15 and 3 hold tdoc, Estado and
    ''' Compromisos.
    ''' </summary>
    Private Sub MouseEvento()
        DesactivaMenuEmergente()
        ValidaEstado(LstDetalle.SelectedItems(0).SubItems(2).Text, LstDetalle.SelectedItems(0).SubItems(15).Text, LstDetalle.SelectedItems(0).SubItems(3).Text)
    End Sub

    ''' <summary>Anulado (99) y facturado (5) solo se pueden ver; el resto admite reservar,
    ''' liberar, facturar, guiar y anular.</summary>
    Private Sub ValidaEstado(xtdoc As String, xest As String, xStock As String)
        ' Edit, flow and PDF stay available for any state, including annulled and invoiced.
        mnuEditar.Enabled = True
        mnuFlujo.Enabled = True : btnFlujo.Enabled = True
        mnuPDF.Enabled = True
        ' Annulled (99) and invoiced (5) rows stop here, and the items disabled earlier stay
        ' disabled.
        If xest = "99" OrElse xest = "5" Then Exit Sub
        ' Only one of reserve or release is enabled, depending on whether Compromisos reads
        ' "Reservado".
        mnuCompromete.Enabled = xStock <> "Reservado"
        mnuDescompromete.Enabled = xStock = "Reservado"
        mnuFacturar.Enabled = True : btnFacturar.Enabled = True
        mnuGuiar.Enabled = True : btnGuiar.Enabled = True
        mnuanular.Enabled = True : btnanular.Enabled = True
    End Sub

    Private Function Serie() As Integer
        ' The first column is the serie. CInt throws if its text is not numeric.
        Return CInt(LstDetalle.SelectedItems(0).Text)
    End Function

    Private Function NumPedido() As Integer
        Return CInt(LstDetalle.SelectedItems(0).SubItems(1).Text)
    End Function

    Public Sub EditarPedido()
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        ' An open Pedido is closed before it is loaded again. The empty Tag marks edit mode, while
        ' NuevoPedido sets "Nuevo".
        If Conexion.EstaAbierto(Pedido) = True Then Pedido.Close()
        Pedido.Tag = ""
        Pedido.CargaDocumento(Serie(), NumPedido())
        Pedido.Show(DockPanel, DockState.Document)
    End Sub

    Public Sub NuevoPedido()
        If Conexion.EstaAbierto(Pedido) = True Then Pedido.Close()
        Pedido.Tag = "Nuevo"
        Pedido.Show(DockPanel, DockState.Document)
    End Sub

    ''' <summary>"Pendientes" lista los pedidos por atender de cualquier fecha; "Todos" usa el rango
    ''' de fechas. Serie y número aceptan listas separadas por comas.</summary>
    Public Sub Pedidos()
        ActivaTools(False)
        Dim filtros As New List(Of String)
        Dim pars As New List(Of MySqlParameter)
        ' The mode filter is always added, so the WHERE clause below is never empty. Index 0
        ' ("Pendientes") ignores the dates.
        If dtModo.SelectedIndex = 0 Then
            filtros.Add("Estado NOT IN (5,99)")
        Else
            filtros.Add("fecha BETWEEN @desde AND @hasta")
            ' Both bounds are sent as dates with no time part.
            pars.Add(MySqlParameterHelper.CreateParameter("@desde", TxtDesde.Value.Date))
            pars.Add(MySqlParameterHelper.CreateParameter("@hasta", TxtHasta.Value.Date))
        End If
        ' Example: serie "1, 3" adds "serie IN (@serie0,@serie1)". An empty box adds no filter.
        AgregarLista(filtros, pars, "serie", TxtIdSerie.Text)
        AgregarLista(filtros, pars, "pedido", TxtIdDocumento.Text)
        If TxtCliente.Text.Trim.Length > 0 Then
            filtros.Add("RazonSocial LIKE @cli")
            ' The text is sent as a parameter, and the % on both sides makes it match anywhere in
            ' the name.
            pars.Add(MySqlParameterHelper.CreateParameter("@cli", "%" & TxtCliente.Text.Trim & "%"))
        End If
        If TxtCom.Text.Trim.Length > 0 Then
            filtros.Add("comentarios LIKE @com")
            pars.Add(MySqlParameterHelper.CreateParameter("@com", "%" & TxtCom.Text.Trim & "%"))
        End If
        Try
            ' The filters are joined with AND and the newest orders come first. All user values go
            ' in through the parameters.
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery("SELECT * FROM vw_regpedido WHERE " & String.Join(" AND ", filtros) & " ORDER BY fecha DESC, hora DESC", pars.ToArray())
            LlenarLista(dt)
        Catch ex As Exception
            EventLogHelper.LogError("RegistrodePedidos.Pedidos", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo listar los pedidos: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
        ActivaTools(True)
        ' Filling the list removes the selection, so the row menus go back to disabled.
        DesactivaMenuEmergente()
    End Sub

    Private Shared Sub AgregarLista(filtros As List(Of String), pars As List(Of MySqlParameter), campo As String, texto As String)
        Dim nombres As New List(Of String)
        For Each v In texto.Split(","c)
            If v.Trim.Length = 0 Then Continue For
            Dim p As String = $"@{campo}{nombres.Count}"
            nombres.Add(p)
            pars.Add(MySqlParameterHelper.CreateParameter(p, v.Trim))
        Next
        If nombres.Count > 0 Then filtros.Add($"{campo} IN ({String.Join(",", nombres)})")
    End Sub

    ''' <summary>
    ''' The columns are rebuilt from the DataTable each time, so their order follows the view and
    ''' the position-based reads elsewhere in the form.
    ''' </summary>
    Private Sub LlenarLista(dt As DataTable)
        LstDetalle.BeginUpdate()
        LstDetalle.Items.Clear()
        LstDetalle.Columns.Clear()
        For Each c As DataColumn In dt.Columns
            Dim ch = LstDetalle.Columns.Add(c.ColumnName.Replace("_", " "))
            ' Decimal and Double columns are right-aligned to match the number format used below.
            If c.DataType Is GetType(Decimal) OrElse c.DataType Is GetType(Double) Then ch.TextAlign = HorizontalAlignment.Right
        Next
        For Each r As DataRow In dt.Rows
            Dim it As New ListViewItem(r(0).ToString())
            For i As Integer = 1 To dt.Columns.Count - 1
                Dim v As Object = r(i)
                Dim txt As String
                If TypeOf v Is Decimal OrElse TypeOf v Is Double Then
                    ' For example, 1234.5 is shown as "1,234.50", with the separators of the
                    ' current culture.
                    txt = CDec(v).ToString("##,##0.00")
                ElseIf TypeOf v Is Date Then
                    txt = CDate(v).ToString("dd/MM/yyyy")
                Else
                    ' DBNull values show as empty text.
                    txt = v.ToString()
                End If
                it.SubItems.Add(txt)
            Next
            ' The row must have an Estado column. Annulled orders (99) are drawn in red.
            If r("Estado").ToString() = "99" Then it.ForeColor = Color.Firebrick
            LstDetalle.Items.Add(it)
        Next
        LstDetalle.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        LstDetalle.EndUpdate()
    End Sub

    ''' <summary>Relee Compromisos y Estado del pedido seleccionado.</summary>
    Private Sub ActualizaPedido(ByVal Lst As ListView)
        If Lst.SelectedItems.Count = 0 Then Exit Sub
        ' id_terminal and id_venta are the serie and order number taken from the first two
        ' columns.
        Dim dT As DataTable = DatabaseHelper.ExecuteQuery("SELECT Compromisos, Estado FROM tbl_pedidoh WHERE id_terminal=@t AND id_venta=@v",
                                                          MySqlParameterHelper.CreateParameter("@t", CInt(Lst.SelectedItems(0).Text)),
                                                          MySqlParameterHelper.CreateParameter("@v", CInt(Lst.SelectedItems(0).SubItems(1).Text)))
        ' The cells change only when exactly one header row is found. The new values take effect
        ' on the next MouseEvento.
        If dT.Rows.Count = 1 Then
            Lst.SelectedItems(0).SubItems(3).Text = dT.Rows(0).Item(0).ToString
            Lst.SelectedItems(0).SubItems(15).Text = dT.Rows(0).Item(1).ToString
        End If
    End Sub

    Private Sub Comprometer(forma As String)
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        ' The menu handlers pass "C" to reserve and "L" to release. "PD" is the same document type
        ' that VerFlujo uses.
        Conexion.CompStock(Serie(), NumPedido(), forma, "PD")
        ActualizaPedido(LstDetalle)
        ' MouseEvento runs again so reserve and release swap to match the Compromisos value just
        ' read.
        MouseEvento()
    End Sub

    Private Sub Facturar()
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        Dim est As String = LstDetalle.SelectedItems(0).SubItems(15).Text
        ' Annulled and invoiced orders are turned away before the invoicing dialog opens.
        If est = "99" Then
            MsgBox("Documento está anulado, no es posible procesar") : Exit Sub
        ElseIf est = "5" Then
            MessageBox.Show(Main, "El pedido ya fué facturado", "Pedidos", MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub
        End If
        If Conexion.EstaAbierto(PedidoFacturador) = True Then PedidoFacturador.Close()
        PedidoFacturador.LstView = LstDetalle
        PedidoFacturador.CargarPedido(Serie(), NumPedido(), LstDetalle.SelectedItems(0).SubItems(2).Text)
        ' ShowDialog blocks until the invoicer closes, so the refresh below picks up any change it
        ' made.
        PedidoFacturador.ShowDialog()
        ActualizaPedido(LstDetalle)
    End Sub

    Private Sub Guiar()
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        ' Only annulled orders are refused here; invoiced orders can still get a delivery guide.
        If LstDetalle.SelectedItems(0).SubItems(15).Text = "99" Then
            MsgBox("Documento está anulado, no es posible procesar") : Exit Sub
        End If
        Using f As New PedidoGuia()
            f.LstView = LstDetalle
            ' The guide receives the Compromisos column (3) as its EstadoEmision.
            f.EstadoEmision = LstDetalle.SelectedItems(0).SubItems(3).Text
            f.ShowDialog(Me)
        End Using
        ActualizaPedido(LstDetalle)
    End Sub

    Private Sub VerFlujo()
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        ' Each call opens a new flow window docked as a document.
        Dim f As New frmFlujoDocumento("PD", Serie(), NumPedido())
        f.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub VerPDF()
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        ' PdfPedido writes the file into the temp folder, and the viewer uses this form's Text as
        ' its title.
        FormReportPDFViewer.MostrarPDF(PDFInvocador.PdfPedido(Serie(), NumPedido(), IO.Path.GetTempPath()), Text, DockPanel)
    End Sub

    ''' <summary>
    ''' The steps run in this order: state checks, authorization, confirmation, audit log, then the
    ''' update. Refusing at any point before the audit log leaves the order untouched.
    ''' </summary>
    Private Sub Anular()
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        Dim estadoAntes As String = LstDetalle.SelectedItems(0).SubItems(15).Text
        If estadoAntes = "99" Then
            MsgBox("Documento ya fué anulado anteriormente") : Exit Sub
        End If
        If estadoAntes = "5" Then
            MsgBox("El pedido no es posible anular porqué tiene una factura asociada.") : Exit Sub
        End If
        ' The reference is serie and number, for example "3 1502", and it is shown in the
        ' authorization request.
        Dim referencia As String = (LstDetalle.SelectedItems(0).Text & " " & LstDetalle.SelectedItems(0).SubItems(1).Text).Trim()
        If Not AutorizacionService.Pedir("ANULARDOCUMENTO", referencia, "Anular el pedido seleccionado") Then Exit Sub
        If MessageBox.Show(Main, "Desea anular el pedido de todas maneras?", "Pedidos", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        ' The audit entry is written before the UPDATE and records the state as it was before
        ' annulment.
        AuditoriaAnulaciones.LogAnulacionPedido(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, estadoAntes)
        DatabaseHelper.ExecuteNonQuery("UPDATE tbl_pedidoh SET estado=99 WHERE id_terminal=@t AND id_venta=@v",
                                       MySqlParameterHelper.CreateParameter("@t", Serie()),
                                       MySqlParameterHelper.CreateParameter("@v", NumPedido()))
        ' Reads Estado back from the database, so the row shows 99.
        ActualizaPedido(LstDetalle)
        MessageBox.Show(Main, "El pedido fué anulado", "Pedidos", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        ' With no menu enabled, the user has to click the row again, and an annulled row then
        ' offers only viewing.
        DesactivaMenuEmergente()
    End Sub

    Private Sub RegistrodePedidos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        LstDetalle.BringToFront()
        ' Opens in "Pendientes" mode, and the row menus stay off until a row is clicked.
        dtModo.SelectedIndex = 0
        HtmlString.FormBaccolor(Me)
        DesactivaMenuEmergente()
    End Sub

    Private Sub RegistrodePedidos_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Dispose()
    End Sub

    Private Sub RegistrodePedidos_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Enter starts the same search as the Buscar button.
        If e.KeyCode = Keys.Enter Then btnBuscar_Click(sender, e)
    End Sub

    Private Sub LstDetalle_MouseUp(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseUp
        ' The check is needed because MouseEvento reads SelectedItems(0).
        If LstDetalle.SelectedItems.Count > 0 Then MouseEvento()
    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        EditarPedido()
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        NuevoPedido()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Pedidos()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        Dim exportFile As New xmlClassExport
        ' Exports the rows and headers exactly as shown in the list and opens the result in a
        ' spreadsheet application.
        ExcelXmlExporter.OpenWithSpreadsheetApp(exportFile.ExportListView(LstDetalle))
    End Sub

    Private Sub mnuEditar_Click(sender As Object, e As EventArgs) Handles mnuEditar.Click
        EditarPedido()
    End Sub

    Private Sub mnuCompromete_Click(sender As Object, e As EventArgs) Handles mnuCompromete.Click
        Comprometer("C")
    End Sub

    Private Sub mnuDescompromete_Click(sender As Object, e As EventArgs) Handles mnuDescompromete.Click
        Comprometer("L")
    End Sub

    Private Sub Facturar_Click(sender As Object, e As EventArgs) Handles mnuFacturar.Click, btnFacturar.Click
        Facturar()
    End Sub

    Private Sub Guiar_Click(sender As Object, e As EventArgs) Handles mnuGuiar.Click, btnGuiar.Click
        Guiar()
    End Sub

    Private Sub Flujo_Click(sender As Object, e As EventArgs) Handles mnuFlujo.Click, btnFlujo.Click
        VerFlujo()
    End Sub

    Private Sub mnuPDF_Click(sender As Object, e As EventArgs) Handles mnuPDF.Click
        VerPDF()
    End Sub

    Private Sub Anular_Click(sender As Object, e As EventArgs) Handles mnuanular.Click, btnanular.Click
        Anular()
    End Sub

    Private Sub btnStockComprometido_Click(sender As Object, e As EventArgs) Handles btnStockComprometido.Click
        Using f As New frmStockComprometido()
            f.ShowDialog(Me)
        End Using
        ' The list is refreshed only if it already had rows, so an empty list is not filled
        ' without a search.
        If LstDetalle.Items.Count > 0 Then Pedidos()
    End Sub

    Private Sub btnCargaMasiva_Click(sender As Object, e As EventArgs) Handles btnCargaMasiva.Click
        PedidoCargaMasiva.ShowDialog()
        ' Bulk loading may add orders, so the list is searched again when it already had rows.
        If LstDetalle.Items.Count > 0 Then Pedidos()
    End Sub

End Class
