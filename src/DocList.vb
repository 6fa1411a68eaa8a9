Imports WeifenLuo.WinFormsUI.Docking
Imports MySql.Data.MySqlClient

''' <summary>
''' Docked window that lists orders, guides or invoices in LstDetalle and runs per-row actions from
''' the right-click menu mnuSunat. Most actions read the selected row by fixed column positions, so
''' those positions must match the query that filled the list.
''' </summary>
Public Class DocList
    Inherits DockContent
    ''' <summary>
    ''' Llama al SP sp_anulardoc para invalidar un documento
    ''' </summary>
    Private Function AnularDocumentos(ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer, Anula As Integer) As String
        ' Runs sp_anulardoc on the shared connection BDTools.cnMySQL. Returns an empty string on
        ' success, or the exception message on failure after showing it, and callers treat any
        ' non-empty result as failure.
        Dim cmd As MySqlCommand
        Dim registros As MySqlDataReader
        cmd = New MySqlCommand("sp_anulardoc", BDTools.cnMySQL)
        cmd.CommandType = CommandType.StoredProcedure
        Dim tipodoc2 = New MySqlParameter("?Tipo", MySqlDbType.VarString)
        ' Tipo is sent as InputOutput, but its returned value is never read back here.
        tipodoc2.Direction = ParameterDirection.InputOutput
        tipodoc2.Value = Tipo
        cmd.Parameters.Add(tipodoc2)
        Dim seri As New MySqlParameter("?Serie", MySqlDbType.Int32)
        seri.Value = Serie : seri.Direction = ParameterDirection.Input : cmd.Parameters.Add(seri)

        Dim Docu As New MySqlParameter("?Documento", MySqlDbType.Int32)
        Docu.Value = Documento : Docu.Direction = ParameterDirection.Input : cmd.Parameters.Add(Docu)

        Dim liberar As New MySqlParameter("?Liberar", MySqlDbType.Int32)
        liberar.Value = Anula : liberar.Direction = ParameterDirection.Input : cmd.Parameters.Add(liberar)

        Try
            ' Any rows the procedure returns are read and discarded, so only whether the call
            ' throws matters.
            registros = cmd.ExecuteReader()
            While registros.Read

            End While
            registros.Close()
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
            Return ex.Message
        End Try
        ' Success is signalled by the empty string, which mnuanular_MenuItemActivated checks for.
        Return ""
    End Function
    ''' <summary>
    ''' Turns the toolbar and the two main menu actions on or off together, for example to block
    ''' re-entry while a query or action is running.
    ''' </summary>
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        mnuanular.Enabled = Opcion
        mnuenviar.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Runs after ActivaTools(True) to disable cancel and send again until a row is right-clicked;
    ''' Excel export stays enabled only while the list has rows.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        mnuanular.Enabled = Opcion
        mnuenviar.Enabled = Opcion
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Disables every popup item first, so ValidaEstado only has to turn on the items that the
    ''' selected row allows.
    ''' </summary>
    Private Sub MouseEvento()
        DesactivaMenuEmergente()
        PediFact()
    End Sub
    Private Sub PediFact()
        ' These defaults stay in place when neither orders, guides nor invoices is the checked
        ' view. State "15" matches no branch in ValidaEstado, so only the view-specific settings
        ' and Regenerar are applied.
        Dim xest As String = "15"
        Dim xStock As String = "Sin Reserva"
        Dim xtdoc As String = ""

        If optPedidos.Checked Then
            ' Order rows keep the state in column 15, the stock-commitment text in column 3 and
            ' the document type in column 2; guide and invoice rows keep the state in column 12.
            xest = LstDetalle.SelectedItems(0).SubItems(15).Text
            xStock = LstDetalle.SelectedItems(0).SubItems(3).Text
            xtdoc = LstDetalle.SelectedItems(0).SubItems(2).Text
        ElseIf optGuias.Checked Then
            xest = LstDetalle.SelectedItems(0).SubItems(12).Text
            xtdoc = "09"
        ElseIf optComprobantes.Checked Then
            xest = LstDetalle.SelectedItems(0).SubItems(12).Text
        End If

        ' xest is a String here and is converted to Integer on the call, so a non-numeric state
        ' column raises a conversion error.
        ValidaEstado(xtdoc, xest, xStock)
    End Sub

    ''' <summary>
    ''' Enables popup items from the row's state and document type, then applies the settings for
    ''' the checked view. The view block runs second, so its settings win over the state block for
    ''' the same items.
    ''' </summary>
    Private Sub ValidaEstado(xtdoc As String, xest As Integer, xStock As String)
        ' States 99 and 5 disable every popup item; mnuanular_MenuItemActivated reports these as
        ' already cancelled and already invoiced.
        If xest = 99 Or xest = 5 Then
            DesactivaMenuEmergente()
        ElseIf (xest = 1 Or xest = 2 Or xest = 3) And (xtdoc = "19" Or xtdoc = "39") Then
            mnuanular.Enabled = True
            mnuenviar.Enabled = False
            mnuCompromete.Enabled = True
            mnuDescompromete.Enabled = True
            mnuLiquidacion.Enabled = True
            mnuGuiar.Title = "Emitir guía"
            mnuGuiar.Enabled = True
            If xStock <> "Reservado" Then
                mnuGuiar.Enabled = False
            End If
        ElseIf (xest = 1 Or xest = 2 Or xest = 3) And (xtdoc = "01" Or xtdoc = "03") Then
            mnuanular.Enabled = True
            mnuenviar.Enabled = False
            mnuCompromete.Enabled = True
            mnuDescompromete.Enabled = True
            mnuLiquidacion.Enabled = True
            mnuGuiar.Title = "Emitir comprobante"
            mnuGuiar.Enabled = True
            If xStock <> "Reservado" Then
                mnuGuiar.Enabled = False
            End If
        ElseIf xest = 4 And (xtdoc = "19" Or xtdoc = "39") Then
            mnuanular.Enabled = False
            mnuenviar.Enabled = False
            mnuCompromete.Enabled = False
            mnuDescompromete.Enabled = False
            mnuLiquidacion.Enabled = False
            mnuGuiar.Title = "Emitir comprobante"
            mnuGuiar.Enabled = True
            If xStock <> "Guíado" Then
                mnuGuiar.Enabled = False
            End If
        End If

        ' Invoice rows reach this point with xtdoc empty, so none of the type branches above
        ' matched. This block alone decides cancel and Guiar for them.
        If optPedidos.Checked Then
            mnuanular.Title = "Anular pedido"
            mnuRemake.Visible = False
        ElseIf optGuias.Checked Then
            mnuanular.Title = "Anular guía"
            mnuRemake.Visible = True
            mnuRemake.Enabled = True
        ElseIf optComprobantes.Checked Then
            mnuanular.Title = "Anular comprobante"
            mnuGuiar.Title = "Emitir comprobante"
            ' The credit-note item is only switched on for types "01" and "03"; for other types it
            ' stays as DesactivaMenuEmergente left it.
            If LstDetalle.SelectedItems(0).Text = "01" Or LstDetalle.SelectedItems(0).Text = "03" Then
                mnuNCredito.Enabled = True
            End If
            mnuGuiar.Enabled = False
            mnuanular.Enabled = True
            mnuRemake.Visible = True
            mnuRemake.Enabled = True
        End If
        ' Regenerar is enabled for every row, except that states 99 and 5 still get it back here
        ' after the earlier disable.
        mnuRegenerar.Enabled = True
    End Sub

    ''' <summary>
    ''' Each item is accessed late-bound through Object, so every entry in mnuSunat.MenuItems must
    ''' expose an enabled property.
    ''' </summary>
    Private Sub DesactivaMenuEmergente()
        For Each menuitem As Object In mnuSunat.MenuItems
            menuitem.enabled = False
        Next
    End Sub
    Public Sub EditarFactura()
        ' Column 1 is passed as text and column 2 as an integer. CInt throws if column 2 is not
        ' numeric.
        Venta.CargaDocumento(LstDetalle.SelectedItems(0).SubItems(1).Text, CInt(LstDetalle.SelectedItems(0).SubItems(2).Text), LstDetalle.SelectedItems(0).Text)
        Venta.ShowDialog()
    End Sub

    Public Sub EditarPedido()
        ' When column 3 holds a single line-feed character, every control on the Pedido form is
        ' disabled before loading, so the order opens read-only.
        If LstDetalle.SelectedItems(0).SubItems(3).Text = Chr(10) Then
            For Each xctl As Object In Pedido.Controls
                xctl.enabled = False
            Next
        End If
        Pedido.CargaDocumento(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text)
        Pedido.ShowDialog()
    End Sub
    ''' <summary>
    ''' Doubles backslashes and single quotes so that typed text stays inside the quoted literals of
    ''' the MySQL filter strings built in Pedidos.
    ''' </summary>
    Private Function EscaparSql(ByVal Valor As String) As String
        Return Valor.Replace("\", "\\").Replace("'", "''")
    End Function
    ''' <summary>
    ''' Builds the order query from the filter boxes, reloads LstDetalle and then resets the
    ''' toolbar.
    ''' </summary>
    Private Sub Pedidos()
        ActivaTools(False)
        ' xsql starts as a single space, so the Trim checks below treat it as empty until the
        ' first condition is added.
        Dim xsql As String = " "
        If TxtIdSerie.Text.Length > 0 Then
            ' Escaping runs before commas are turned into quote separators, so a list is split
            ' into separate values. For example, "1,2" becomes serie in('1','2').
            xsql = xsql & IIf(Len(xsql.Trim()) > 0, " AND", "") & "  serie in('" & EscaparSql(TxtIdSerie.Text).Replace(",", "','") & "')"
        End If
        If TxtIdDocumento.Text.Length > 0 Then
            xsql = xsql & IIf(Len(xsql.Trim()) > 0, " AND", "") & "  pedido in('" & EscaparSql(TxtIdDocumento.Text).Replace(",", "','") & "')"
        End If

        If TxtCliente.Text.Trim.Length > 0 Then
            xsql = xsql & IIf(Len(xsql.Trim()) > 0, " AND", "") & "  RazonSocial like '%" & EscaparSql(TxtCliente.Text) & "%'"
        End If
        If TxtCom.Text.Trim.Length > 0 Then
            xsql = xsql & IIf(Len(xsql.Trim()) > 0, " AND", "") & "  comentarios like '%" & EscaparSql(TxtCom.Text) & "%'"
        End If

        ' The date range is always applied. CDate throws if either date box is not a valid date,
        ' and " AND " joins the optional filters only when at least one was added.
        Dim xqry As String = ("select * from vw_regpedido where fecha between '" + Format(CDate(TxtDesde.Text), "yyyy-MM-dd") + "' and '" + Format(CDate(TxtHasta.Text), "yyyy-MM-dd") + "'") & IIf(Len(xsql.Trim()) > 0, " AND ", "") & xsql & " Order by fecha desc, hora desc"
        ' ModListview.ListViewLS fills the list from the query, and the column positions read
        ' elsewhere in this class come from vw_regpedido.
        ModListview.ListViewLS(LstDetalle, xqry, False, "", 0, -1)
        ActivaTools(True)
        ' Order matters: ActivaTools(True) re-enables everything, then ActivaToolsP(False)
        ' disables cancel and send again and sets Excel from the row count.
        ActivaToolsP(False)
    End Sub

    Private Sub DocList_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The form is disposed as soon as it closes, so a closed instance is not reused.
        Dispose()
    End Sub
    Private Sub DocList_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Enter starts the same search as the Buscar button.
        If e.KeyCode = Keys.Enter Then
            btnBuscar_Click(sender, e)
        End If
    End Sub
    Private Sub DocList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        dtModo.SelectedIndex = 0
        HtmlString.FormBaccolor(Me)

        optPedidos.Checked = True
        optPedidos.ForeColor = Color.White
        ' Fills Dttipo with document types whose facturacion flag is 0 and then 1; UNION also
        ' drops duplicate id/description pairs.
        Conexion.Cargar_Combo(Dttipo, "select id,descripcion from tbl_tipcomp where facturacion=0 union select id,descripcion from tbl_tipcomp where facturacion=1")
        DesactivaMenuEmergente()
    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        EditarPedido()
    End Sub
    ''' <summary>
    ''' Clears the list whenever the view changes, so rows from one document kind are never read
    ''' with another kind's column layout.
    ''' </summary>
    Private Sub DeshabilitaBotones(ByVal Opcion As Boolean)
        mnuenviar.Visible = Opcion
        LstDetalle.Items.Clear()
    End Sub
    Public Sub NuevoPedido()
        ' The "Nuevo" tag is set before the dialog opens so that Pedido starts a new order instead
        ' of loading one.
        Pedido.Tag = "Nuevo"
        Pedido.ShowDialog()
    End Sub

    Private Sub mnuCompromete_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuCompromete.MenuItemActivated
        ' "C" and "PD" are passed to Conexion.CompStock, and ActualizaPedido then pulls the new
        ' commitment and state values back into the row.
        Conexion.CompStock(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, "C", "PD")
        ActualizaPedido()

    End Sub
    ''' <summary>
    ''' Re-reads Compromisos and Estado for the selected order and writes them into columns 3 and
    ''' 15, so the popup rules use current values.
    ''' </summary>
    Private Sub ActualizaPedido()
        Dim reg As New DataSet

        ' The selection is read from RegistrodePedidos.LstDetalle, not from this form's
        ' LstDetalle, so that form's current selection decides which order is refreshed.
        reg = BDTools.CargaDS("select Compromisos, Estado from tbl_pedidoh WHERE id_terminal=" + RegistrodePedidos.LstDetalle.SelectedItems(0).Text + " AND id_venta=" + RegistrodePedidos.LstDetalle.SelectedItems(0).SubItems(1).Text + "")

        ' The row is only updated when exactly one matching order is found; zero or several
        ' matches leave it unchanged.
        If (reg.Tables(0).Rows.Count = 1) Then
            RegistrodePedidos.LstDetalle.SelectedItems(0).SubItems(3).Text = reg.Tables(0).Rows(0)(0).ToString()
            RegistrodePedidos.LstDetalle.SelectedItems(0).SubItems(15).Text = reg.Tables(0).Rows(0)(1).ToString()
        End If
        reg.Dispose()
    End Sub

    Private Sub mnuDescompromete_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuDescompromete.MenuItemActivated
        ' Same flow as Compromete, but "L" is passed to CompStock.
        Conexion.CompStock(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, "L", "PD")
        ActualizaPedido()
    End Sub

    Private Sub mnuLiquidacion_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuLiquidacion.MenuItemActivated
        Liquidacion.ShowDialog()
    End Sub

    Private Sub mnuanular_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuanular.MenuItemActivated
        ' States 99 and 5 stop the cancel before any authorization is requested.
        If LstDetalle.SelectedItems(0).SubItems(15).Text = "99" Then
            MsgBox("Documento ya fué anulado anteriormente")
            Return
        End If
        If LstDetalle.SelectedItems(0).SubItems(15).Text = "5" Then
            MsgBox("El pedido no es posible anular porqué tiene una factura asociada.")
            Return
        End If
        ' A permission check runs first, then the user must confirm. If either declines, nothing
        ' changes.
        If Not AutorizacionService.Pedir("ANULARDOCUMENTO", ReferenciaSeleccionada(), "Anular el comprobante seleccionado") Then Return
        If MessageBox.Show(Main, "Desea anular el documento de todas maneras?", "Prirorio Negocios", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            ActivaTools(False)
            ' The state is captured before anything is modified, so the audit log records the
            ' value from before the cancellation.
            Dim estado_antes = LstDetalle.SelectedItems(0).SubItems(15).Text
            If optComprobantes.Checked = True Then
                ' Only type "01" goes through the cancellation-notice check. If that check fails,
                ' the tools are restored and nothing is logged or cancelled.
                If LstDetalle.SelectedItems(0).Text = "01" AndAlso Not ValidacionComprobanteBase.PuedeComunicarBaja(
                        Me,
                        LstDetalle.SelectedItems(0).Text,
                        LstDetalle.SelectedItems(0).SubItems(1).Text,
                        LstDetalle.SelectedItems(0).SubItems(2).Text, True) Then
                    ActivaTools(True)
                    Return
                End If
                ' The audit entry is written before the stored procedure runs, so it exists even
                ' when AnularDocumentos later fails.
                AuditoriaAnulaciones.LogAnulacionVenta(
                    LstDetalle.SelectedItems(0).Text,
                    LstDetalle.SelectedItems(0).SubItems(1).Text,
                    LstDetalle.SelectedItems(0).SubItems(2).Text,
                    estado_antes)
                ' A non-empty result means sp_anulardoc failed; the method returns early and skips
                ' the tax-authority submission and the success message.
                If AnularDocumentos(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text, 0) <> "" Then
                    ActivaTools(True)
                    Return
                End If
                ' After a successful local cancel, type "01" sends a cancellation notice and type
                ' "03" sends a summary. Other types get no submission.
                Select Case LstDetalle.SelectedItems(0).Text
                    Case "01"
                        Invocador.EnviarBajaFactura(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text)

                    Case "03"
                        Invocador.SendResumenesModBoleta(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text)
                End Select
            Else
                AuditoriaAnulaciones.LogAnulacionPedido(
                    LstDetalle.SelectedItems(0).Text,
                    LstDetalle.SelectedItems(0).SubItems(1).Text,
                    estado_antes)
                ' Orders are cancelled by setting estado to 99 directly, which is the state that
                ' later blocks cancelling and Guiar.
                BDTools.UpdateRegistrosS("update tbl_pedidoh set estado=99 where id_terminal=" + LstDetalle.SelectedItems(0).Text + " and id_venta=" + LstDetalle.SelectedItems(0).SubItems(1).Text + "")
            End If
            ' This runs for both views and refreshes columns 3 and 15 from tbl_pedidoh.
            ActualizaPedido()
            MessageBox.Show(Main, "El documento fué anulado", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            ActivaTools(True)
            ActivaToolsP(False)
        End If
    End Sub

    Private Sub mnuRegenerar_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuRegenerar.MenuItemActivated
        If optComprobantes.Checked Then
            ' Looks up the paper setting for this document type, series and machine name; IFNULL
            ' yields 0 when no printer row exists.
            Dim xpap As Integer = Conexion.BuscarDato("SELECT IFNULL((select papel from tbl_imprinters where td='" + LstDetalle.SelectedItems(0).Text + "' and serie=" + LstDetalle.SelectedItems(0).SubItems(1).Text + " and terminal='" + My.Computer.Name + "'),0)", 0)
            ' A paper value of 3 produces the PdfFacturas layout. Any other value, including the 0
            ' fallback, produces a 58-wide ticket on Eprint.Impresora.
            If xpap = 3 Then
                MostrarPDF(PDFInvocador.PdfFacturas(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text, "C:\Windows\temp", False))
            Else
                MostrarPDF(PDFTicket.PdfTickets(LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text, LstDetalle.SelectedItems(0).Text, Eprint.Impresora, 58, False))
            End If
        End If
        ' The view checks are separate Ifs, not ElseIf, but only one option is expected to be
        ' checked at a time.
        If optPedidos.Checked Then
            MostrarPDF(PDFInvocador.PdfPedido(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, "C:\Windows\temp"))
        End If
        If optGuias.Checked Then
            MostrarPDF(PDFInvocador.PdfGuia(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, "C:\Windows\temp", False))
        End If
        If optvouchers.Checked Then
            MostrarPDF(PDFInvocador.PdfVoucher(LstDetalle.SelectedItems(0).Text, "C:\Windows\temp"))
        End If
    End Sub
    ''' <summary>
    ''' Adds an empty xmlnskk attribute to every element, then shows the re-serialised XML in a
    ''' message box.
    ''' </summary>
    Private Sub XmlDocu(Xml As String)
        Dim doc As New System.Xml.XmlDocument
        doc.LoadXml(Xml)
        AddAttribute(doc.DocumentElement, "xmlnskk", "")

        Dim stringWriter As New System.IO.StringWriter()
        Dim xmlWriter As New System.Xml.XmlTextWriter(stringWriter)

        doc.WriteTo(xmlWriter)
        MessageBox.Show(stringWriter.ToString)
    End Sub

    Private Sub AddAttribute(node As System.Xml.XmlNode, attribute As String, value As String)
        ' Recursion only continues through element nodes; text, comment and other node types are
        ' skipped together with their subtrees.
        If node.NodeType = System.Xml.XmlNodeType.Element Then
            node.Attributes.Append(node.OwnerDocument.CreateAttribute(attribute))
            node.Attributes.Item(attribute).Value = value

            For Each child As System.Xml.XmlNode In node.ChildNodes
                AddAttribute(child, attribute, value)
            Next child
        End If
    End Sub
    Private Sub MostrarPDF(Ruta As String)
        ' The PDF is shown through FormReportPDFViewer using this window's caption and the same
        ' DockPanel.
        FormReportPDFViewer.MostrarPDF(Ruta, Text, DockPanel)
    End Sub

    Private Sub mnuenviar_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuenviar.MenuItemActivated
        sendmail.ShowDialog()
    End Sub
    ''' <summary>
    ''' Popup items are disabled whenever the list loses focus, so they are only enabled again by a
    ''' fresh right-click.
    ''' </summary>
    Private Sub LstDetalle_LostFocus(sender As Object, e As EventArgs) Handles LstDetalle.LostFocus
        DesactivaMenuEmergente()
    End Sub

    ''' <summary>
    ''' Highlights the checked option in black and white, resets the others to default colours, and
    ''' clears the list through DeshabilitaBotones.
    ''' </summary>
    Private Sub optGuias_CheckedChanged(sender As Object, e As EventArgs) Handles optGuias.CheckedChanged
        DeshabilitaBotones(True)
        optGuias.FlatAppearance.CheckedBackColor = Color.Black
        optGuias.ForeColor = Color.White
        optPedidos.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optPedidos.ForeColor = Color.Black
        optComprobantes.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optComprobantes.ForeColor = Color.Black
        OptCobrar.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        OptCobrar.ForeColor = Color.Black
        optvouchers.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optvouchers.ForeColor = Color.Black
    End Sub

    Private Sub OptCobrar_CheckedChanged(sender As Object, e As EventArgs) Handles OptCobrar.CheckedChanged
        DeshabilitaBotones(True)
        OptCobrar.FlatAppearance.CheckedBackColor = Color.Black
        OptCobrar.ForeColor = Color.White
        optGuias.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optGuias.ForeColor = Color.Black
        optPedidos.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optPedidos.ForeColor = Color.Black
        optComprobantes.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optComprobantes.ForeColor = Color.Black
        optvouchers.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optvouchers.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' The menu is only prepared for a right-click while a row is selected; otherwise PediFact
    ''' would fail indexing SelectedItems(0).
    ''' </summary>
    Private Sub LstDetalle_MouseDown(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDown
        If LstDetalle.SelectedItems.Count > 0 Then
            If e.Button = MouseButtons.Right Then MouseEvento()
        End If
    End Sub
    Private Sub mnuGuiar_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuGuiar.MenuItemActivated
        ' A cancelled document (state 99) is rejected before the tools are disabled.
        If LstDetalle.SelectedItems(0).SubItems(15).Text = "99" Then
            MsgBox("Documento está anulado, no es posible procesar")
            Return
        End If
        ActivaTools(False)
        If optComprobantes.Checked Then
            InvocaImpresiones.MandaImpresionComprobantes(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text, "C:\windows\temp", False)
        End If
        If optPedidos.Checked Then
            ' Column text is compared with numbers, so it is converted numerically. State 5 means
            ' the order was already invoiced.
            If LstDetalle.SelectedItems(0).SubItems(15).Text = 5 Then
                MessageBox.Show(Main, "El pedido ya fué facturado", "NANO INvoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf LstDetalle.SelectedItems(0).SubItems(15).Text = 3 And (LstDetalle.SelectedItems(0).SubItems(2).Text = 19 Or LstDetalle.SelectedItems(0).SubItems(2).Text = 39) Then
                Dim regg As New DataSet
                regg = BDTools.CargaDS("SELECT id_camion, Id_chofer FROM tbl_pedidoh WHERE id_terminal=" + LstDetalle.SelectedItems(0).Text + " AND id_venta=" + LstDetalle.SelectedItems(0).SubItems(1).Text + "")
                If (regg.Tables(0).Rows.Count = 1) Then
                    If (regg.Tables(0).Rows(0)(0) = 1) Then
                        MsgBox("Ingrese la movil de transporte", MsgBoxStyle.Critical, My.Application.Info.Title)
                        ActivaTools(True)
                        Return
                    ElseIf (regg.Tables(0).Rows(0)(1) = 1) Then
                        MsgBox("Ingrese un transportista", MsgBoxStyle.Critical, My.Application.Info.Title)
                        ActivaTools(True)
                        Return
                    End If
                End If
                regg.Dispose()
                ' Once both checks pass, this branch only shows an information message and does
                ' not issue anything.
                MessageBox.Show("Emisión de guía no disponible en este flujo.", "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' All other order states and types are loaded into PedidoFacturador for invoicing.
                PedidoFacturador.CargarPedido(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text)
                PedidoFacturador.ShowDialog()
            End If
        End If
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub
    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged

    End Sub

    Private Sub optvouchers_CheckedChanged(sender As Object, e As EventArgs) Handles optvouchers.CheckedChanged
        DeshabilitaBotones(True)
        optvouchers.FlatAppearance.CheckedBackColor = Color.Black
        optvouchers.ForeColor = Color.White
        optPedidos.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optPedidos.ForeColor = Color.Black
        optGuias.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optGuias.ForeColor = Color.Black
        OptCobrar.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        OptCobrar.ForeColor = Color.Black
        optComprobantes.FlatAppearance.CheckedBackColor = Control.DefaultBackColor
        optComprobantes.ForeColor = Color.Black
    End Sub

    Private Sub mnuRemake_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuRemake.MenuItemActivated
        ' Column 5 is passed to Invocador.Creararchivo with the folder name "Documentos" to get
        ' the output directory.
        Dim xoldir As String = Invocador.Creararchivo(LstDetalle.SelectedItems(0).SubItems(5).Text, "Documentos", "")
        Dim xtd As String = LstDetalle.SelectedItems(0).Text
        ' For guides, the type is fixed to "09", and columns 0 and 1 fill the argument slots that
        ' other documents fill with columns 1 and 2.
        If optGuias.Checked Then
            Invocador.MakeFileXMLSignPrint("09", LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, xoldir, True)
        Else
            Invocador.MakeFileXMLSignPrint(xtd, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text, xoldir, False)
        End If
    End Sub

    Private Sub mnuncAnulacion_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuncAnulacion.MenuItemActivated
        ' Returns without action when no row is selected; PuedeEmitirNota must then approve the
        ' note before the credit-note form loads.
        If LstDetalle.SelectedItems.Count = 0 Then Return
        If Not ValidacionComprobanteBase.PuedeEmitirNota(
        Me,
        LstDetalle.SelectedItems(0).Text,
        LstDetalle.SelectedItems(0).SubItems(1).Text,
        LstDetalle.SelectedItems(0).SubItems(2).Text,
        False) Then Return
        NotasCredito.Carga(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text)
        NotasCredito.ShowDialog()
    End Sub

    Private Sub mnuncdevolucion_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuncdevolucion.MenuItemActivated
        ' Same gate as the cancellation note, but this one opens the partial-return note form.
        If Not ValidacionComprobanteBase.PuedeEmitirNota(
        Me,
        LstDetalle.SelectedItems(0).Text,
        LstDetalle.SelectedItems(0).SubItems(1).Text,
        LstDetalle.SelectedItems(0).SubItems(2).Text,
        False) Then Return
        NotaCreditoParcial.Carga(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text)
        NotaCreditoParcial.ShowDialog()
    End Sub

    Private Sub mnunamano_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnunamano.MenuItemActivated
        If Not ValidacionComprobanteBase.PuedeEmitirNota(
            Me,
            LstDetalle.SelectedItems(0).Text,
            LstDetalle.SelectedItems(0).SubItems(1).Text,
            LstDetalle.SelectedItems(0).SubItems(2).Text,
            False) Then Return
        NotaCreditoManual.Carga(LstDetalle.SelectedItems(0).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(2).Text)
        NotaCreditoManual.ShowDialog()

    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        NuevoPedido()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Pedidos()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        ' Exports the list to an XML spreadsheet file and opens it; the tools are disabled while
        ' this runs.
        Dim exportFile As New xmlClassExport
        Dim xmlfileout As String = exportFile.ExportListView(LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(xmlfileout)
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    ''' <summary>
    ''' Builds the reference text passed to AutorizacionService.Pedir, as column 0 and column 1
    ''' joined by a space and trimmed.
    ''' </summary>
    Private Function ReferenciaSeleccionada() As String
        Try

            If LstDetalle.SelectedItems.Count = 0 Then
                Return ""
            End If
            Dim fila = LstDetalle.SelectedItems(0)
            ' For example, type "01" and series "2" give "01 2"; no selection or a missing column
            ' gives "".
            Return (fila.Text & " " & fila.SubItems(1).Text).Trim()
        Catch
            Return ""
        End Try
    End Function


End Class
