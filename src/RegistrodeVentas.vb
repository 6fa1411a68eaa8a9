' Sales register window: the user sets a date range and optional filters, and the code lists
' matching documents in one of four modes (header view, detail view, commission detail, or monthly
' units from a stored procedure), then fills the totals panel. Clicking a row reads its state from
' tbl_ventah and enables only the actions that fit that state. The actions are: void and
' communicate the void, void locally and reissue behind confirmations and an administrator PIN,
' PDF preview, mail, credit or debit notes, receivables, printing and CDR query. Nearly every
' action reads the key from the selected row of LstDetalle: column 0 is the document type,
' SubItems(1) the series and SubItems(2) the number. Most actions index SelectedItems(0) directly,
' so they need a row to be selected.
Imports System.Xml
Imports System.IO.Compression
Imports WeifenLuo.WinFormsUI.Docking

Public Class RegistrodeVentas
    ''' <summary>
    ''' Runs sp_anulardoc for one document and returns the first column of its only result row as
    ''' the outcome text. If the procedure does not return exactly one row, the result is an empty
    ''' string.
    ''' </summary>
    Private Function AnularDocumentos(ByVal Tipo As String, Serie As Integer, Documento As Integer, Anula As Integer) As String
        Dim dTVta As New DataSet
        ' Tipo goes through Esc because it is quoted text; the series and number are integers and
        ' are placed in the call as they are.
        dTVta = BDTools.CargaDS("call sp_anulardoc('" & Esc(Tipo) & "'," & Serie & "," & Documento & ",'" & Anula & "')")
        ' Anular splits this text on ':' and checks the first part, so the procedure's message
        ' format decides whether the void counts as a success.
        If dTVta.Tables(0).Rows.Count = 1 Then
            Return dTVta.Tables(0).Rows(0).Item(0).ToString
        Else
            dTVta.Dispose()
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Switches the general toolbar and menu actions together; it is turned off while a search,
    ''' export or void is running and back on afterwards.
    ''' </summary>
    Private Sub ActivaTools(Opcion As Boolean)
        mnuanular.Enabled = Opcion
        mnumail.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
        btnPdfExportar.Enabled = Opcion
        btnanular.Enabled = Opcion
        btnPrint.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Switches the per-document actions by Opcion. Excel export ignores Opcion and depends only on
    ''' whether the list has rows, so an empty result can't be exported.
    ''' </summary>
    Private Sub ActivaToolsP(Opcion As Boolean)
        mnuanular.Enabled = Opcion
        mnumail.Enabled = Opcion
        btnanular.Enabled = Opcion
        btnPdfExportar.Enabled = Opcion
        btnPrint.Enabled = Opcion
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Resets every popup item first, so a row keeps nothing enabled from the previous row, and
    ''' then re-enables them from the document state. The state is read only in mode 0, because the
    ''' other modes do not list one row per document.
    ''' </summary>
    Private Sub MouseEvento()
        DesactivaMenuEmergente()
        If dtModo.SelectedIndex = 0 Then PediFact()
    End Sub
    ''' <summary>
    ''' Looks up the estado of the selected document and passes it to ValidaEstado, which decides
    ''' which actions to enable.
    ''' </summary>
    Private Sub PediFact()
        Dim vali As String = "15"
        Dim idStock As String = "Sin Reserva"
        Dim Serie As String = ""
        ' The key is (tipdoc, id_terminal, id_venta) from columns 0, 1 and 2 of the selected row.
        ' ifnull(...,0) turns a missing header into estado 0, so such a row gets the full action
        ' set rather than the voided one.
        vali = Conexion.BuscarDato(String.Format("select ifnull((select estado from tbl_ventah where tipdoc='{0}' and id_terminal={1} and id_venta={2}),0)", Esc(Me.LstDetalle.SelectedItems(0).Text), Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text), 0)
        ValidaEstado(Serie, vali, idStock)
    End Sub
    ''' <summary>
    ''' xest arrives as text from PediFact and is converted to Integer here. Estado 99 or 5 gives
    ''' the limited view-only set; any other value enables voiding, reissue, XML rebuild,
    ''' receivables, mail and export.
    ''' </summary>
    Private Sub ValidaEstado(xtdoc As String, xest As Integer, xStock As String)
        ' Or evaluates both comparisons; either value 99 or 5 is enough to take this branch.
        If xest = 99 Or xest = 5 Then
            ' A voided document can still be viewed and printed, but not voided, noted or mailed.
            DesactivaMenuEmergente()
            mnuVerPDF.Enabled = True
            mnuVerXmlCpe.Enabled = True
            btnPdfExportar.Enabled = True
            btnPrint.Enabled = True
            Exit Sub
        End If
        mnuanular.Title = "Anular comprobante"
        ' Credit and debit notes are enabled only for types "01" and "03"; the other types keep
        ' them disabled from DesactivaMenuEmergente.
        If Me.LstDetalle.SelectedItems(0).Text = "01" Or Me.LstDetalle.SelectedItems(0).Text = "03" Then
            mnuNCredito.Enabled = True
            mnuNDebito.Enabled = True
        End If
        mnuanular.Enabled = True
        mnuAnularReemitir.Enabled = True
        btnanular.Enabled = True
        mnuXmlFactura.Enabled = True
        ' Takes the first character of what Split_mysql returns for comentarios with ':' and 1.
        ' The same expression is used by mnuRsumensunat, so the menu rule and the send action
        ' agree on what counts as "B".
        Dim Validador As String = Conexion.BuscarDato("SELECT left(Split_mysql(comentarios,':',1),1) s FROM tbl_ventah WHERE id_terminal=" + Me.LstDetalle.SelectedItems(0).SubItems(1).Text + " AND id_venta=" + Me.LstDetalle.SelectedItems(0).SubItems(2).Text + " AND tipdoc='" + Esc(Me.LstDetalle.SelectedItems(0).Text) + "'", 0)
        ' The summary send is allowed for type "03" rows, and for any other type whose comentarios
        ' give "B" through the lookup above.
        If Me.LstDetalle.SelectedItems(0).Text = "03" Or Validador = "B" Then
            mnuRsumensunat.Enabled = True
        Else
            mnuRsumensunat.Enabled = False
        End If
        mnuCuentasxcobrar.Enabled = True
        mnuVerPDF.Enabled = True
        mnuVerXmlCpe.Enabled = True
        btnPdfExportar.Enabled = True
        mnumail.Enabled = True
        btnExcel.Enabled = True
        btnmail.Enabled = True
        btnPrint.Enabled = True
    End Sub
    ''' <summary>
    ''' Disables every item in the mnuFactura popup and the row buttons. Excel stays enabled while a
    ''' row is selected, because the export works on the whole list and not on one document.
    ''' </summary>
    Private Sub DesactivaMenuEmergente()
        For Each element In mnuFactura.MenuItems
            element.enabled = False
        Next
        btnanular.Enabled = False
        btnPdfExportar.Enabled = False
        btnmail.Enabled = False
        If Me.LstDetalle.SelectedItems.Count = 0 Then
            btnExcel.Enabled = False
        Else
            btnExcel.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Opens the selected document in a new Venta window docked as a document tab. CargaDocumento
    ''' receives series, number and type, in that order.
    ''' </summary>
    Sub EditarFactura()
        Dim fVentas As New Venta
        fVentas.CargaDocumento(Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, Me.LstDetalle.SelectedItems(0).Text)
        fVentas.Show(MyBase.DockPanel, DockState.Document)
    End Sub
    ''' <summary>
    ''' MySqlHelper.EscapeString escapes quotes and backslashes so the value can sit inside a
    ''' single-quoted SQL literal. A Nothing value is treated as an empty string.
    ''' </summary>
    Private Shared Function Esc(ByVal valor As String) As String
        Return MySql.Data.MySqlClient.MySqlHelper.EscapeString(If(valor, ""))
    End Function
    ''' <summary>
    ''' Builds one SQL query from the filter boxes and the dtModo index, loads its rows into
    ''' LstDetalle, and leaves the toolbar with search and export on but the per-row actions off
    ''' until a row is clicked.
    ''' </summary>
    Private Sub Documentos()
        'Procesando de ventas
        ActivaTools(False)
        ' filtro starts as a single space, so Len(filtro.Trim()) is 0 until the first condition is
        ' added. That first condition gets no leading AND and every later one does. With type "01"
        ' and series "1,2" the result is "  tipdoc LIKE '01%' AND  serie in('1','2')".
        Dim filtro As String = " "
        Dim SQLVentas As String = ""
        If dtModo.SelectedIndex = 0 Then
            If Dttipo.SelectedValue <> "" Then
                ' LIKE with a trailing % matches every tipdoc that starts with the chosen id, so
                ' an id that is a prefix of others lists all of them.
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  tipdoc LIKE '" & Esc(CStr(Dttipo.SelectedValue)) & "%'"
            End If
            If TxtIdSerie.Text.Length > 0 Then
                ' Esc runs before the comma replacement. If the order were reversed, the quotes
                ' added by Replace would be escaped too and the IN list would become one literal.
                ' For "1,2" Esc gives "1,2" and Replace gives "1','2", which the surrounding
                ' quotes turn into ('1','2').
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  serie in('" & Esc(TxtIdSerie.Text).Replace(",", "','") & "')"
            End If
            If TxtIdDocumento.Text.Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  documento in('" & Esc(TxtIdDocumento.Text).Replace(",", "','") & "')"
            End If
            If TxtCliente.Text.Trim().Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  (RazonSocial like '%" & Esc(TxtCliente.Text) & "%' or comercial like '%" & Esc(TxtCliente.Text) & "%')"
            End If

            If TxtCom.Text.Trim().Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  comentarios like '%" & Esc(TxtCom.Text) & "%'"
            End If
            ' The date range comes first and is always present. The filter is joined with " AND "
            ' only when it is non-empty, and the newest documents come first by fecha and hora.
            SQLVentas = "select * from vw_regventas where fecha between '" & Format(CDate(Me.TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(Me.TxtHasta.Text), "yyyy-MM-dd") & "'" & IIf(Len(filtro.Trim()) > 0, " AND ", "") & filtro & " Order by fecha desc,hora desc"
        ElseIf dtModo.SelectedIndex = 1 Then
            If Dttipo.SelectedValue <> "" Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  tipdoc LIKE '" & Esc(CStr(Dttipo.SelectedValue)) & "%'"
            End If
            If TxtIdSerie.Text.Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  serie in('" & Esc(TxtIdSerie.Text).Replace(",", "','") & "')"
            End If
            If TxtIdDocumento.Text.Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  documento in('" & Esc(TxtIdDocumento.Text).Replace(",", "','") & "')"
            End If
            If TxtCliente.Text.Trim().Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  (RazonSocial like '%" & Esc(TxtCliente.Text) & "%' or comercial like '%" & Esc(TxtCliente.Text) & "%')"
            End If
            If TxtCom.Text.Trim().Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  descripcion like '%" & Esc(TxtCom.Text) & "%'"
            End If
            SQLVentas = "select * from vw_detalleventaconsulta where fecha between '" & Format(CDate(Me.TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(Me.TxtHasta.Text), "yyyy-MM-dd") & "'" & IIf(Len(filtro.Trim()) > 0, " AND ", "") & filtro & " Order by fecha desc,hora desc"

        ElseIf dtModo.SelectedIndex = 2 Then
            If Dttipo.SelectedValue <> "" Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  tipdoc LIKE '" & Esc(CStr(Dttipo.SelectedValue)) & "%'"
            End If
            If TxtIdSerie.Text.Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  serie in('" & Esc(TxtIdSerie.Text).Replace(",", "','") & "')"
            End If
            If TxtIdDocumento.Text.Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  documento in('" & Esc(TxtIdDocumento.Text).Replace(",", "','") & "')"
            End If
            If TxtCliente.Text.Trim().Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  (RazonSocial like '%" & Esc(TxtCliente.Text) & "%' or comercial like '%" & Esc(TxtCliente.Text) & "%')"
            End If
            If TxtCom.Text.Trim().Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  descripcion like '%" & Esc(TxtCom.Text) & "%'"
            End If
            ' The commission view is filtered by fechavoucher rather than fecha and has no ORDER
            ' BY, so the rows come in the order the view returns them.
            SQLVentas = "select * from vw_detalleventacomisiones where fechavoucher between '" & Format(CDate(Me.TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(Me.TxtHasta.Text), "yyyy-MM-dd") & "'" & IIf(Len(filtro.Trim()) > 0, " AND ", "") & filtro & " "

        Else
            ' The units report reads its date range only through the stored procedure.
            If TxtCom.Text.Trim().Length > 0 Then
                filtro = filtro & IIf(Len(filtro.Trim()) > 0, " AND", "") & "  descripcion like '%" & Esc(TxtCom.Text) & "%'"
            End If
            ' sp_reporteunidadesvendidaspormes is run first for the chosen dates, and the listing
            ' then reads tbl_tmpreport2. The procedure has to finish before the SELECT on the next
            ' line.
            BDTools.UpdateRegistrosS("call sp_reporteunidadesvendidaspormes('" & Format(CDate(Me.TxtDesde.Text), "yyyy-MM-dd") & "','" & Format(CDate(Me.TxtHasta.Text), "yyyy-MM-dd") & "')")
            SQLVentas = "SELECT * FROM tbl_tmpreport2"
        End If
        ' Fills LstDetalle with the rows of the chosen query; the other arguments are passed as
        ' fixed values.
        ModListview.ListViewLS(Me.LstDetalle, SQLVentas, False, "", 0, -1)
        ' ActivaTools(True) followed by ActivaToolsP(False) leaves search and Excel export on and
        ' the per-document actions off. Excel stays on only when rows were loaded.
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub
    ''' <summary>
    ''' The form is disposed as soon as it closes, so a closed instance is not shown again.
    ''' </summary>
    Private Sub RegistroVentas_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Enter anywhere on the form runs the same search as the Buscar button.
    ''' </summary>
    Private Sub RegistroVentas_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then Call btnBuscar_Click(sender, e)
    End Sub
    ''' <summary>
    ''' The load order matters: the summary labels are shown or hidden first, then mode 0 is
    ''' selected, the type combo is filled, and every popup item is disabled before the permission
    ''' rules are applied.
    ''' </summary>
    Private Sub RegistroVentas_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        AplicarVisibilidadResumen()
        Me.LstDetalle.Dock = DockStyle.Fill
        dtModo.SelectedIndex = 0
        HtmlString.FormBaccolor(Me)
        ' Both halves of the UNION read tbl_tipcomp, so the combo offers types with facturacion 0
        ' and with facturacion 1; UNION also removes duplicate id/descripcion pairs.
        Conexion.Cargar_Combo(Me.Dttipo, "select id,descripcion from tbl_tipcomp where facturacion=0 union select id,descripcion from tbl_tipcomp where facturacion=1")
        DesactivaMenuEmergente()
        ' The void button is tagged with its access key before AccesoUI.Aplicar runs, and the menu
        ' item's visibility is set from the same permission. If either step throws, the error is
        ' logged and the form still opens.
        Try
            btnanular.Tag = "acceso:ventas.anular"
            AccesoUI.Aplicar(Me, "ventas")
            mnuanular.Visible = PermisosHelper.PuedeVer("ventas.anular")
        Catch ex As Exception
            EventLogHelper.LogError("RegistroVentas_Load: AccesoUI", ex, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Empties LstDetalle; the Opcion argument is not read.
    ''' </summary>
    Private Sub DeshabilitaBotones(Opcion As Boolean)
        LstDetalle.Items.Clear()
    End Sub
    ''' <summary>
    ''' Opens an empty Venta tagged "Nuevo" as a docked document.
    ''' </summary>
    Sub NuevoDocumento()
        Dim fVentas As New Venta
        fVentas.Tag = "Nuevo"
        fVentas.Show(MyBase.DockPanel, DockState.Document)
    End Sub
    ''' <summary>
    ''' Refreshes columns 3 and 15 of the selected row from tbl_pedidoh. The key comes from SubItems(1)
    ''' (id_terminal) and SubItems(2) (id_venta). The row is left as is unless exactly one record
    ''' matches.
    ''' </summary>
    Sub ActualizaPedido(Lst As ListView)
        ' The lookup uses only id_terminal and id_venta, not tipdoc. SubItems(3) and SubItems(15)
        ' receive Compromisos and Estado, in that order.
        Dim dTVta As New DataSet
        dTVta = BDTools.CargaDS("select Compromisos, Estado from tbl_pedidoh WHERE id_terminal=" + Lst.SelectedItems(0).SubItems(1).Text + " AND id_venta=" + Lst.SelectedItems(0).SubItems(2).Text + "")
        If dTVta.Tables(0).Rows.Count = 1 Then
            Lst.SelectedItems(0).SubItems(3).Text = dTVta.Tables(0).Rows(0).Item(0).ToString
            Lst.SelectedItems(0).SubItems(15).Text = dTVta.Tables(0).Rows(0).Item(1).ToString
        End If
        dTVta.Dispose()
    End Sub
    ''' <summary>
    ''' The popup item and btnanular both call Anular, so the permission check and the confirmations
    ''' apply to both.
    ''' </summary>
    Private Sub mnuanular_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuanular.MenuItemActivated
        Anular()
    End Sub
    ''' <summary>
    ''' Voids the selected document in the database and then communicates the void. Factura-type
    ''' documents go through EnviarBajaFactura, after PuedeComunicarBaja allows it; boleta-type
    ''' documents go through SendResumenesModBoleta. The order is permission, current estado,
    ''' authorization, confirmation, audit log, void, then communication.
    ''' </summary>
    Private Sub Anular()
        If Not PermisosHelper.PuedeVer("ventas.anular") Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Su perfil no tiene permiso para anular comprobantes.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        ' Estado is read again from tbl_ventah instead of from the list, so a document voided from
        ' another session is also caught.
        Dim estadoAct As String = Conexion.BuscarDato("SELECT estado FROM tbl_ventah WHERE tipdoc='" & Esc(Me.LstDetalle.SelectedItems(0).Text) & "' AND id_terminal=" & Me.LstDetalle.SelectedItems(0).SubItems(1).Text & " AND id_venta=" & Me.LstDetalle.SelectedItems(0).SubItems(2).Text, 0)

        ' Estado "99" stops here with a warning and no authorization request.
        If estadoAct = "99" Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Este documento ya fue anulado anteriormente.", MessageBoxEffects.MessageType.Warning)
        Else
            ' AutorizacionService.Pedir is asked before the confirmation box; a refusal returns
            ' without touching the document.
            If Not AutorizacionService.Pedir("ANULARDOCUMENTO", ReferenciaSeleccionada(), "Anular el comprobante seleccionado") Then Return
            Dim result As DialogResult = MessageBox.Show("¿Desea anular el documento de todas formas?", "Confirmar anulación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.Yes Then
                ' Tools stay disabled during the void and the communication; every exit below
                ' turns them back on.
                ActivaTools(False)
                ' The audit entry is written before the void, with the estado the document had
                ' beforehand.
                AuditoriaAnulaciones.LogAnulacionVenta(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, estadoAct)
                Dim Result2 As String = AnularDocumentos(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, 0)
                ' The outcome text is split on ':'. For example "Exito:..." gives "Exito" as the
                ' first part and counts as a success; a part containing "Se anuló" also counts.
                Dim result3() As String = Result2.Split(":"c)
                If result3(0) = "Exito" Or result3(0).Contains("Se anuló") Then
                    Dim Td As String = Me.LstDetalle.SelectedItems(0).Text
                    ' Credit (07) and debit (08) notes are routed by the first character of their
                    ' comentarios. For example comentarios starting with "F" on a "07" gives
                    ' "F07", which takes the factura path below.
                    If Td = "07" Or Td = "08" Then
                        Dim prfx As String = Conexion.BuscarDato("select left(comentarios,1) from tbl_ventah where tipdoc='" & Esc(Me.LstDetalle.SelectedItems(0).Text) & "' and id_terminal=" & Me.LstDetalle.SelectedItems(0).SubItems(1).Text & " and id_venta= " & Me.LstDetalle.SelectedItems(0).SubItems(2).Text & "", 0)
                        Td = prfx & Me.LstDetalle.SelectedItems(0).Text
                        ' Looks up the date of the document the note refers to, by joining
                        ' tbl_flujodocumentos to tbl_ventah on the previous type, series and
                        ' number.
                        Dim fechaRef As String = Conexion.BuscarDato(String.Format(
                        "SELECT CAST(fechaHora AS DATE) FechaReferenica FROM tbl_flujodocumentos f JOIN tbl_ventah v ON f.TDAnterior=v.TipDoc AND f.SerieAnterior=v.id_terminal AND f.NumeroAnterior=v.id_venta " & vbLf &
                        "                    WHERE f.seriedoc={0} AND f.numerodoc={1} AND f.tipdoc='{2}' limit 1", Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, Esc(Me.LstDetalle.SelectedItems(0).Text)), 0)
                        ' When a reference date is found it is stored in FechaEMitida before
                        ' dispatch. When none is found, Td becomes "" and matches no Case, so the
                        ' database void stands but nothing is communicated.
                        If IsDate(fechaRef) Then
                            FechaEMitida = CDate(fechaRef)
                        Else
                            Td = ""
                        End If
                    End If
                    ' Factura-type codes ("01", "F07", "F08") need PuedeComunicarBaja to pass
                    ' before EnviarBajaFactura runs. Boleta-type codes ("03", "B07", "B08") go
                    ' straight to SendResumenesModBoleta. Any other code sends nothing.
                    Select Case Td
                        Case "01"
                            ' When the check refuses, the tools are turned back on and the method
                            ' leaves before the status message and the row refresh.
                            If Not ValidacionComprobanteBase.PuedeComunicarBaja(Me, Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, True) Then ActivaTools(True) : ActivaToolsP(False) : Exit Sub
                            Invocador.EnviarBajaFactura(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
                        Case "03"
                            Invocador.SendResumenesModBoleta(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
                        Case "F07"
                            If Not ValidacionComprobanteBase.PuedeComunicarBaja(Me, Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, True) Then ActivaTools(True) : ActivaToolsP(False) : Exit Sub
                            Invocador.EnviarBajaFactura(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
                        Case "B07"
                            Invocador.SendResumenesModBoleta(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
                        Case "F08"
                            If Not ValidacionComprobanteBase.PuedeComunicarBaja(Me, Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, True) Then ActivaTools(True) : ActivaToolsP(False) : Exit Sub
                            Invocador.EnviarBajaFactura(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
                        Case "B08"
                            Invocador.SendResumenesModBoleta(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
                    End Select
                    ' On success the whole procedure message is shown as it came back, not only
                    ' its first part.
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, Result2, MessageBoxEffects.MessageType.Hability)
                Else
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, Result2, MessageBoxEffects.MessageType.ErrorType)
                End If
                ' The row is refreshed from tbl_pedidoh on success and on failure, so columns 3
                ' and 15 match the database afterwards.
                ActualizaPedido(LstDetalle)
                ActivaTools(True)
                ActivaToolsP(False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Popup entry for the local void-and-reissue flow.
    ''' </summary>
    Private Sub mnuAnularReemitir_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuAnularReemitir.MenuItemActivated
        AnularYReemitir()
    End Sub
    ''' <summary>
    ''' Puts the selected document to zero locally, without communicating the void, and issues a
    ''' copy under the next number. It goes through every confirmation step and the administrator
    ''' PIN before ReemisionLocal.EjecutarReemision runs.
    ''' </summary>
    Private Sub AnularYReemitir()
        ' Exactly one selected row is required, because every step below reads SelectedItems(0).
        If Not LstDetalle.SelectedItems.Count = 1 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un comprobante.", MessageBoxEffects.MessageType.Warning)
            Return
        End If

        ' The same permission as a plain void controls this flow.
        If Not PermisosHelper.PuedeVer("ventas.anular") Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Su perfil no tiene permiso para anular/reemitir comprobantes.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        ' Seguridad: reemitir es la acción sensible. Cuatro capas:
        '   1) pre-check (mensaje sin PIN) -> 2) confirmación explícita -> 3) PIN
        '   de admin ("REEMITIRDOC") -> 4) reemisión en ReemisionLocal.
        Dim _td As String = LstDetalle.SelectedItems(0).Text
        ' Val reads the leading digits, so "12" and "12 " give 12 and text with no leading digits
        ' gives 0. CInt then makes the integer passed to ReemisionLocal.
        Dim _serie As Integer = CInt(Val(LstDetalle.SelectedItems(0).SubItems(1).Text))
        Dim _numero As Integer = CInt(Val(LstDetalle.SelectedItems(0).SubItems(2).Text))
        ' A non-empty reason from MotivoBloqueoReemision stops the flow before any question is
        ' asked.
        Dim _bloqueo As String = ReemisionLocal.MotivoBloqueoReemision(_td, _serie, _numero)
        If _bloqueo.Length > 0 Then
            MessageBox.Show(_bloqueo, "No permitido", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Envío sin respuesta: confirmar antes de ir al PIN/motor.
        Dim _advert As String = ReemisionLocal.AdvertenciaEnvioEstancado(_td, _serie, _numero)
        ' The stalled-send warning defaults to No (Button2), so pressing Enter cancels.
        If _advert.Length > 0 Then
            If MessageBox.Show(
                _advert,
                "Envío sin respuesta de SUNAT",
                MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation,
                MessageBoxDefaultButton.Button2) = DialogResult.No Then Return
        End If
        ' Estado atípico (ni firmado ni rechazado): doble confirmación antes
        ' del PIN.
        If ReemisionLocal.RequiereConfirmacionAtipica(_td, _serie, _numero) Then
            ' This extra confirmation appears only when RequiereConfirmacionAtipica returns True.
            If MessageBox.Show(
                "El documento no figura FIRMADO ni con envío ERROR/RECHAZADO. " &
                "¿Continuar de todos modos con la anulación y reemisión?",
                "Confirmar",
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return
        End If
        ' Notes (07/08) get different confirmation text, because the effects that move to the new
        ' number differ from those of a sale.
        Dim _esNota As Boolean = (_td = "07" OrElse _td = "08")
        ' Reference text for messages and logs, e.g. "01 5-123".
        Dim _ref As String = String.Format("{0} {1}-{2}", _td, _serie, _numero)
        Dim _detalle As String = If(_esNota _
            , "(fecha de hoy, mismo contenido; sus efectos —inventario de " &
               "reingreso, enlace con el documento de origen y cuentas por " &
               "cobrar— pasan al nuevo número; las notas no mueven caja)." _
            , "(fecha de hoy, mismo contenido, mismo medio de pago, imputado " &
               "a la caja original y re-moviendo inventario).")
        ' Final confirmation before the PIN. Answering No returns with nothing changed.
        If MessageBox.Show(
            "Se PONDRÁ EN CERO el comprobante " & _ref &
            " (anulación local, SIN comunicar baja a SUNAT) y se emitirá un " &
            "REEMPLAZO con el próximo número disponible " & _detalle &
            vbCrLf & vbCrLf & "¿Confirmar la reemisión?",
            "Anular y reemitir",
            MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then Return
        ' PIN del administrador (acción sensible). Sin PIN válido NO
        ' se toca el documento.
        If Not PedirPinAdminReem(_ref) Then Return

        ' The wait cursor is reset on every return path below, including the error path.
        Me.Cursor = Cursors.WaitCursor
        Dim _nuevo As Integer = 0
        Try
            ' Returns the number of the replacement document. An exception here is logged with the
            ' reference and shown, and the method stops before any printing.
            _nuevo = ReemisionLocal.EjecutarReemision(_td, _serie, _numero, BDTools._usuarioLogueado)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            EventLogHelper.LogError("RegistroVentas.AnularYReemitir", ex, _ref)
            MessageBox.Show(
                "No se pudo reemitir: " & ex.Message,
                "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' A result of zero or less is treated as "no replacement issued". The row is still
        ' refreshed and the user is sent to the log.
        If _nuevo <= 0 Then
            Me.Cursor = Cursors.Default
            ActualizaPedido(LstDetalle)
            MessageBox.Show(
                "La reemisión no devolvió un número nuevo. Revise el registro.",
                "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Imprimir el ticket del reemplazo. Si la impresión falla después
        ' de emitido, avisamos pero no revertimos: el comprobante ya está
        ' generado.
        Try
            ' Tickets are written to a ReemisionTickets folder under the system temp path, which
            ' is created on first use.
            Dim _rutaTmp As String = System.IO.Path.Combine(
                System.IO.Path.GetTempPath(), "ReemisionTickets")
            If Not System.IO.Directory.Exists(_rutaTmp) Then
                System.IO.Directory.CreateDirectory(_rutaTmp)
            End If
            ' The replacement is printed with the original type and series and the new number.
            InvocaImpresiones.MandaImpresionComprobantes(
                _td, _serie, _nuevo, _rutaTmp, True)
        Catch exPrint As Exception
            ' A print failure is logged with the new number and reported, but the reissue is not
            ' undone because the document already exists.
            EventLogHelper.LogError(
                "RegistroVentas.AnularYReemitir print", exPrint,
                String.Format("{0} {1}-{2}", _td, _serie, _nuevo))
            MessageBox.Show(
                "El reemplazo se creó (N° " & _nuevo & ") pero no se pudo imprimir el ticket: " & exPrint.Message & vbCrLf &
                "Puedes reimprimirlo desde el listado; " &
                "SunatService lo enviará igual.",
                "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        Me.Cursor = Cursors.Default
        ActualizaPedido(LstDetalle)
        ' The new number is shown zero-padded. For example series 5 and number 123 show as
        ' "Reemitido. Nuevo N° 005-000123."
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
            String.Format("Reemitido. Nuevo N° {0}-{1}.", LPad3(_serie), LPad6(_nuevo)),
            MessageBoxEffects.MessageType.Hability)
    End Sub

    ''' <summary>
    ''' Pide el PIN de un admin para autorizar la reemisión (capa final
    ''' de seguridad del flujo sensible). Devuelve True sólo si el PIN se
    ''' identificó, es de un administrador y la ventana reportó autorizado.
    ''' </summary>
    Private Function PedirPinAdminReem(ByVal referencia As String) As Boolean
        ' The dialog is created with the ANULARDOCUMENTO code. The administrator role check below
        ' is what separates this from an ordinary void authorization.
        Using _dlg As New frmAutorizacion("ANULARDOCUMENTO", referencia,
                                          "Anular localmente y reemitir (solo administrador)")
            ' Cancelling the dialog, or a dialog that reports not authorized, returns False
            ' without writing a log entry.
            If _dlg.ShowDialog(Me) <> DialogResult.OK OrElse Not _dlg.Autorizado Then Return False
            Dim _user As String = _dlg.SupervisorIdentificado
            ' The role is read for the identified user, trimmed and upper-cased. A missing user or
            ' role gives an empty string, which fails the check below.
            Dim _rol As String = UCase(Trim(If(Conexion.BuscarDato(String.Format(
                "SELECT IFNULL(ROL,'') FROM tbl_usuarios WHERE id='{0}'",
                MySql.Data.MySqlClient.MySqlHelper.EscapeString(If(_user, ""))), 0), "")))
            ' Accepted cases: role ADMINISTRADOR, role SUPERADMIN, or user id "admin" in any
            ' letter case with spaces trimmed. Everyone else is refused.
            If _rol <> "ADMINISTRADOR" AndAlso _rol <> "SUPERADMIN" _
                    AndAlso LCase(Trim(If(_user, ""))) <> "admin" Then
                ' The refusal is recorded under REEMITIRDOC with the user and reference, and
                ' marked as not authorized.
                AutorizacionService.Anotar("REEMITIRDOC", _user, referencia,
                                           "PIN no-admin: reemisión rechazada", False)
                MessageBox.Show("El PIN debe ser de un ADMINISTRADOR para la reemisión.",
                                "Autorización", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            ' A successful check is recorded under the same REEMITIRDOC code, marked as
            ' authorized.
            AutorizacionService.Anotar("REEMITIRDOC", _user, referencia,
                                       "Reemisión autorizada por administrador", True)
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Zero-pads to three digits, e.g. 7 gives "007". Values that already have three or more digits
    ''' are not cut.
    ''' </summary>
    Private Function LPad3(ByVal n As Integer) As String
        Return n.ToString.PadLeft(3, "0"c)
    End Function

    ''' <summary>
    ''' Zero-pads to six digits, e.g. 123 gives "000123".
    ''' </summary>
    Private Function LPad6(ByVal n As Integer) As String
        Return n.ToString.PadLeft(6, "0"c)
    End Function
    ''' <summary>
    ''' Popup entry for the PDF preview; btnPdfExportar uses the same PDF method.
    ''' </summary>
    Private Sub mnuVerPDF_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuVerPDF.MenuItemActivated
        PDF()
    End Sub

    ''' <summary>
    ''' Opens the XML viewer for the selected type, series and number in the dock panel. Without a
    ''' selected row it does nothing.
    ''' </summary>
    Private Sub mnuVerXmlCpe_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuVerXmlCpe.MenuItemActivated
        If LstDetalle.SelectedItems.Count = 0 Then Return
        Dim Td = LstDetalle.SelectedItems(0).Text
        Dim serie = LstDetalle.SelectedItems(0).SubItems(1).Text
        Dim numero = LstDetalle.SelectedItems(0).SubItems(2).Text
        FormVisorXmlCpe.Mostrar(Td, serie, numero, MyBase.DockPanel)
    End Sub


    ''' <summary>
    ''' Produces the document PDF in A4 or ticket form, following the printer configuration, and
    ''' shows it in FormReportPDFViewer. Every step logs with the same td/series/number/terminal
    ''' line, and any failure exits after logging without showing a message to the user.
    ''' </summary>
    Private Sub PDF()
        Dim data As String = ""
        Dim Td As String = ""
        Dim serie As String = ""
        Dim numero As String = ""
        Dim ticket As Integer = 0
        Dim lineaLog As String = ""

        Try
            ' With no row selected the method only logs and returns.
            If Me.LstDetalle.SelectedItems.Count = 0 Then
                EventLogHelper.LogError("RegistrodeVentas.PDF", New Exception("No hay item seleccionado en LstDetalle"), "")
                Exit Sub
            End If
            Td = Me.LstDetalle.SelectedItems(0).Text
            serie = Me.LstDetalle.SelectedItems(0).SubItems(1).Text
            numero = Me.LstDetalle.SelectedItems(0).SubItems(2).Text
            ' This line goes into every log entry of the run, so entries from one preview can be
            ' matched up.
            lineaLog = $"td={Td} ser={serie} doc={numero} terminal={My.Computer.Name}"

            EventLogHelper.LogInfo("RegistrodeVentas.PDF [START] inicio del flujo de preview", lineaLog)

            ' Leer Papel y Preview de la configuración de impresoras más
            ' específica (terminal, tipo de documento y serie).
            Dim preP1 As Integer = 0
            Dim preP1_1 As Integer = 0
            Dim preCfg As String = "sin configuración"
            Try
                ' Boolean comparisons sort as 1/0, so DESC ranks an exact terminal match first,
                ' then a type match, then a series match, and LIMIT 1 keeps the best row. For
                ' example, a row for this terminal with another type beats a row for another
                ' terminal with this type and series.
                Dim dtPap As DataSet = BDTools.CargaDS("SELECT IFNULL(Papel,0) Papel, IFNULL(Preview,0) Preview, TD, Serie, Terminal " &
                              " FROM tbl_imprinters " &
                              "ORDER BY (Terminal = '" & Esc(My.Computer.Name) & "') DESC, " &
                              "         (TD = '" & Esc(Td) & "') DESC, " &
                              "         (Serie = " & serie & ") DESC LIMIT 1")
                ' Without a configuration row, Papel and Preview stay 0, which gives a 58 mm
                ' ticket below.
                If Not dtPap Is Nothing AndAlso dtPap.Tables(0).Rows.Count > 0 Then
                    With dtPap.Tables(0).Rows(0)
                        preP1 = CInt(Val(.Item("Papel").ToString()))
                        preP1_1 = CInt(Val(.Item("Preview").ToString()))
                        ' Terminal/TD/Serie de la configuración usada, para el log.
                        preCfg = $"{.Item("Terminal")}/{.Item("TD")}/{.Item("Serie")}"
                    End With
                End If
                ' The null-conditional Dispose also covers a Nothing result from CargaDS.
                dtPap?.Dispose()
            Catch exPre As Exception
                ' If the configuration query fails, no PDF is produced and the method exits.
                Call EventLogHelper.LogError("RegistrodeVentas.PDF [config de vista previa]", exPre, lineaLog)
                Exit Sub
            End Try
            ' Preview actúa como override: 1=forzar Ticket, 2=forzar A4,
            ' 0=automático (sigue a Papel).
            Dim previewA4 As Boolean
            ' For example Preview 0 with Papel 3 gives A4, Preview 1 with Papel 3 gives a ticket,
            ' and Preview 2 with Papel 2 gives A4.
            Select Case preP1_1
                Case 1 ' forzar Ticket
                    previewA4 = False
                Case 2 ' forzar A4
                    previewA4 = True
                Case Else ' 0 (o cualquier otro): automático (sigue a Papel)
                    previewA4 = (preP1 = 3)
            End Select
            ' ticket is 3 for A4; otherwise it keeps the Papel value.
            ticket = If(previewA4, 3, preP1)
            EventLogHelper.LogInfo("RegistrodeVentas.VistaPrevia",
                $"{Td}-{serie}-{numero}: {If(previewA4, "A4", "ticket")}" &
                $" (papel={preP1}, preview={preP1_1}, cfg={preCfg})")

            ' Generación del PDF (A4 o ticket según preview)
            If previewA4 Then
                Try
                    ' The A4 PDF is written under Declaraciones.Ruta; the returned path is passed
                    ' to the viewer.
                    data = PDFInvocador.PdfFacturas(Td, serie, numero, Declaraciones.Ruta, False)
                Catch exA4 As Exception
                    Call EventLogHelper.LogError("RegistrodeVentas.PDF [PdfFacturas threw]", exA4, lineaLog)
                    Exit Sub
                End Try
            Else
                Try
                    ' Tamaño de ticket según papel
                    Dim tamTicket As Integer
                    ' Papel 2 or 5 selects 80 mm. Every other value, including 0 when there is no
                    ' configuration, selects 58 mm.
                    Select Case preP1
                        Case 2, 5
                            tamTicket = 80
                        Case Else
                            tamTicket = 58
                    End Select
                    ' Note the argument order here: series, number and then type, unlike
                    ' PdfFacturas.
                    data = PDFTicket80mm.PdfTickets80mm(serie, numero, Td, Eprint.Impresora, tamTicket, False)
                Catch exTk As Exception
                    Call EventLogHelper.LogError("RegistrodeVentas.PDF [PdfTickets80mm threw]", exTk, lineaLog)
                    Exit Sub
                End Try
            End If

            ' Registrar si el archivo realmente se generó.
            Dim existe As Boolean = Not String.IsNullOrWhiteSpace(data) AndAlso IO.File.Exists(data)
            ' Whether the file exists is only logged; the viewer is opened with the path either
            ' way.
            If existe Then
                Call EventLogHelper.LogInfo($"RegistrodeVentas.PDF [GenerationResult] Archivo='{data}' Existe=True", lineaLog)
            Else
                Call EventLogHelper.LogError($"RegistrodeVentas.PDF [GenerationResult] Archivo='{data}' Existe=False",
                                             New Exception("El PDF no se generó en disco"), lineaLog)
            End If

            ' Abre el visor FormReportPDFViewer
            FormReportPDFViewer.MostrarPDF(data, $"Venta {serie}-{numero}", MyBase.DockPanel)

        Catch ex As Exception
            ' Catches anything the inner blocks did not, such as a failure while opening the
            ' viewer.
            Call EventLogHelper.LogError("RegistrodeVentas.PDF [outer catch]", ex, lineaLog)
        End Try

    End Sub

    ''' <summary>
    ''' Opens an existing file by passing its path to Process.Start. A missing file or a start error
    ''' is reported in the status bar.
    ''' </summary>
    Private Sub AbrirPDF(rutaArchivo As String)
        Try
            If IO.File.Exists(rutaArchivo) Then
                Dim proceso As New Process()
                proceso.StartInfo.FileName = rutaArchivo
                proceso.Start()
            Else
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El archivo PDF no existe.", MessageBoxEffects.MessageType.ErrorType)
            End If
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al abrir el archivo PDF: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub
    ''' <summary>
    ''' Parses the XML text, adds an empty xmlnskk attribute to every element, and shows the
    ''' serialized result in the status bar. Text that is not XML makes LoadXml throw.
    ''' </summary>
    Private Sub XmlDocu(ByVal Xml As String)
        Dim xmldocument As XmlDocument = New XmlDocument()
        xmldocument.LoadXml(Xml)
        ' Starts at the root element; AddAttribute walks the rest of the tree.
        Me.AddAttribute(xmldocument.DocumentElement, "xmlnskk", "")
        Dim objstringwriter As IO.StringWriter = New IO.StringWriter
        Dim objxmlTextWriter As XmlTextWriter = New XmlTextWriter(objstringwriter)
        xmldocument.WriteTo(objxmlTextWriter)
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, objstringwriter.ToString, MessageBoxEffects.MessageType.Hability)
    End Sub
    ''' <summary>
    ''' Recursive walk: only element nodes receive the attribute and are descended into, so text,
    ''' comment and other non-element children stop the walk.
    ''' </summary>
    Private Sub AddAttribute(ByVal node As XmlNode, ByVal attribute As String, ByVal value As String)
        If node.NodeType = XmlNodeType.Element Then
            ' The attribute is created from the node's owner document, because XmlDocument accepts
            ' only attributes created by the same document.
            node.Attributes.Append(node.OwnerDocument.CreateAttribute(attribute))
            node.Attributes(attribute).Value = value
            Dim cn As XmlNode
            For Each cn In node.ChildNodes
                Me.AddAttribute(cn, attribute, value)
            Next
        End If
    End Sub
    ''' <summary>
    ''' The mail menu and btnmail both open the same send dialog.
    ''' </summary>
    Private Sub mnuenviar_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnumail.MenuItemActivated
        mail()
    End Sub
    ''' <summary>
    ''' Prepares the send-mail dialog with the client's e-mail and name, looked up by the RUC in
    ''' SubItems(7).
    ''' </summary>
    Private Sub mail()
        If LstDetalle.SelectedItems.Count = 0 Then Return
        Dim rucCliente As String = LstDetalle.SelectedItems(0).SubItems(7).Text
        ' IFNULL gives an empty e-mail when the column is NULL, so the dialog opens with a blank
        ' address instead of failing.
        Dim EmailCliente As String = Conexion.BuscarDato(String.Format("SELECT IFNULL(email,'') FROM tbl_clientes WHERE ruc='{0}'", Esc(rucCliente)), 0)
        Dim RSCliente As String = Conexion.BuscarDato(String.Format("SELECT IFNULL(NOMBRE,'') FROM tbl_clientes WHERE ruc='{0}'", Esc(rucCliente)), 0)
        Dim fSend As New sendmail()
        fSend.TxtEmail.Text = EmailCliente
        fSend.LblDocInfo.Tag = RSCliente
        ' The dialog reads the document from its Tag, e.g. "Comprobante-<SubItems(22)>-01-5-123":
        ' prefix, column 22, type, series and number, separated by hyphens.
        fSend.Tag = "Comprobante" & "-" & Me.LstDetalle.SelectedItems(0).SubItems(22).Text & "-" & Me.LstDetalle.SelectedItems(0).Text & "-" & Me.LstDetalle.SelectedItems(0).SubItems(1).Text & "-" & Me.LstDetalle.SelectedItems(0).SubItems(2).Text
        fSend.ShowDialog()
    End Sub
    ''' <summary>
    ''' Rebuilds, signs and prints the document XML into a "Documentos" path built by
    ''' Invocador.Creararchivo from SubItems(5).
    ''' </summary>
    Private Sub mnuRemake_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuXmlFactura.MenuItemActivated
        Dim RutaFac As String = Invocador.Creararchivo(Me.LstDetalle.SelectedItems(0).SubItems(5).Text, "Documentos", "")
        Dim Td As String = Me.LstDetalle.SelectedItems(0).Text
        Invocador.MakeFileXMLSignPrint(Td, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, RutaFac, False)
    End Sub
    ''' <summary>
    ''' Sends the summary for the selected document through Invocador.ResumenEnviarBoleta, using its
    ''' type, series and number.
    ''' </summary>
    Private Sub mnuRsumensunat_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuRsumensunat.MenuItemActivated
        Dim Td As String = Me.LstDetalle.SelectedItems(0).Text
        ' Same expression as in ValidaEstado, which enables this menu.
        Dim Estado As String = Conexion.BuscarDato("SELECT left(Split_mysql(comentarios,':',1),1) s FROM tbl_ventah WHERE id_terminal=" + Me.LstDetalle.SelectedItems(0).SubItems(1).Text + " AND id_venta=" + Me.LstDetalle.SelectedItems(0).SubItems(2).Text + " AND tipdoc='" + Esc(Td) + "'", 0)
        If Estado <> "B" Then Estado = "B"
        If Estado <> "B" Then Exit Sub
        Invocador.ResumenEnviarBoleta(Td, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
    End Sub

    ''' <summary>
    ''' Credit note for voiding: it checks that a row is selected, then asks PuedeEmitirNota before
    ''' loading NotasCredito as a modal dialog.
    ''' </summary>
    Private Sub mnuncAnulacion_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuncAnulacion.MenuItemActivated
        If Me.LstDetalle.SelectedItems.Count = 0 Then Return
        ' Validación compartida con ValidacionComprobanteBase (la misma regla
        ' aplica a anulación, devolución y nota manual)
        If Not ValidacionComprobanteBase.PuedeEmitirNota(Me, Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, False) Then Exit Sub
        ' Carga receives type, series and number before ShowDialog, so the dialog opens already
        ' loaded.
        NotasCredito.Carga(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
        NotasCredito.ShowDialog()
    End Sub

    ''' <summary>
    ''' Partial-return credit note, with the same PuedeEmitirNota check as the voiding note.
    ''' </summary>
    Private Sub mnuncdevolucion_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuncdevolucion.MenuItemActivated
        If Not ValidacionComprobanteBase.PuedeEmitirNota(Me, Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, False) Then Exit Sub
        NotaCreditoParcial.Carga(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
        NotaCreditoParcial.ShowDialog()
    End Sub

    ''' <summary>
    ''' Manually entered credit note, with the same check.
    ''' </summary>
    Private Sub mnunamano_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnunamano.MenuItemActivated
        If Not ValidacionComprobanteBase.PuedeEmitirNota(Me, Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, False) Then Exit Sub
        NotaCreditoManual.Carga(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
        NotaCreditoManual.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens an empty sales document.
    ''' </summary>
    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        NuevoDocumento()
    End Sub

    ''' <summary>
    ''' The listing is loaded first and the totals panel is filled afterwards, using the same filter
    ''' boxes.
    ''' </summary>
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Documentos()
        Resumenes()
    End Sub

    ''' <summary>
    ''' Hace visible el panel de resumen y muestra margen neto, redondeo y
    ''' factor sólo a quien tiene acceso de gerente.
    ''' </summary>
    Private Sub AplicarVisibilidadResumen()
        ' Panel1 is always shown. The margin, rounding and factor labels follow AcesoGerente, and
        ' a failure is logged without stopping the form load.
        Try
            Panel1.Visible = True
            Dim _acceso As Boolean = Edocument.AcesoGerente()
            LblMarneto.Visible = _acceso
            Label17.Visible = _acceso
            LblPorc.Visible = _acceso
            Label15.Visible = _acceso
            LblRedondeo.Visible = _acceso
            Label14.Visible = _acceso
        Catch ex As Exception
            Try : EventLogHelper.LogError("RegistrodeVentas.AplicarVisibilidadResumen", ex, Nothing) : Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' Fills the totals labels and the dashboard. It counts documents and sums the header view, and
    ''' for users with manager access it adds margin, rounding and factor from the detail view.
    ''' Unlike Documentos, it always filters the header totals by comentarios, whatever mode is
    ''' selected.
    ''' </summary>
    Sub Resumenes()
        Dim filtro As String = ""
        ' This check also covers a Nothing SelectedValue, which Documentos compares directly.
        If Dttipo.SelectedValue IsNot Nothing AndAlso Dttipo.SelectedValue.ToString <> "" Then
            filtro &= " AND tipdoc LIKE '" & Esc(Dttipo.SelectedValue.ToString) & "%'"
        End If
        If TxtIdSerie.Text.Trim().Length > 0 Then
            ' Same Esc-then-Replace order as in Documentos, so "1,2" becomes in('1','2').
            filtro &= " AND serie in('" & Esc(TxtIdSerie.Text).Replace(",", "','") & "')"
        End If
        If Me.TxtIdDocumento.Text.Trim().Length > 0 Then
            filtro &= " AND documento in('" & Esc(TxtIdDocumento.Text).Replace(",", "','") & "')"
        End If
        If TxtCliente.Text.Trim().Length > 0 Then
            filtro &= " AND (RazonSocial like '%" & Esc(TxtCliente.Text) & "%' or comercial like '%" & Esc(TxtCliente.Text) & "%')"
        End If
        If TxtCom.Text.Trim().Length > 0 Then
            filtro &= " AND comentarios like '%" & Esc(TxtCom.Text) & "%'"
        End If

        ' Reads the DateTimePicker values directly, while Documentos parses the text.
        Dim SQLVentas = " Fecha BETWEEN '" & Format(TxtDesde.Value, "yyyy-MM-dd") & "' AND '" & Format(TxtHasta.Value, "yyyy-MM-dd") & "'"

        '' Resumen general de ventas
        Dim VVtas As New DataSet
        ' ifnull makes empty sums come back as 0, and COUNT(*) always returns one row, so the
        ' labels are filled even when nothing matches.
        VVtas = BDTools.CargaDS("SELECT COUNT(*) Docs, ifnull(round(SUM(SubTotal),2),0) ValorVenta, ifnull(Round(SUM(Impuestos),2),0) Impuestos, ifnull(Round(SUM(Total),2),0) Total FROM vw_regventas WHERE " & SQLVentas & filtro)
        Dim TotD As Integer = 0
        Dim TotT As Double = 0
        If VVtas.Tables(0).Rows.Count = 1 Then
            TotD = VVtas.Tables(0).Rows(0).Item("Docs")
            LblVV.Text = FormatNumber(CDbl(VVtas.Tables(0).Rows(0).Item("ValorVenta")), 2)
            LblIgv.Text = FormatNumber(CDbl(VVtas.Tables(0).Rows(0).Item("Impuestos")), 2)
            TotT = VVtas.Tables(0).Rows(0).Item("Total")
            LblTotal.Text = FormatNumber(TotT, 2)
        End If
        VVtas.Dispose()

        '' Resumen de costo, redondeo, margen y factor debe buscar en tabla de detalle de venta para obtener acceso al Costbilling
        Dim TotR As Double = 0
        Dim TotM As Double = 0
        Dim CFact As String = "0%"

        If Edocument.AcesoGerente() Then
            Dim dsTotales As New DataSet
            ' The detail view has descripcion instead of comentarios, so the text filter is moved
            ' to that column. " AND comentarios like" contains " comentarios " with spaces on both
            ' sides, so the replacement matches it.
            Dim filtroDetalle = filtro.Replace(" comentarios ", " descripcion ")
            ' Redondeo is (sale minus cost) minus margin, e.g. 1000 - 800 - 195 = 5. Factor is
            ' margin over sales, rounded to a whole percent, e.g. 150/1000 gives "15%". NULLIF
            ' turns a zero sales total into NULL, so ifnull returns "0%" instead of dividing by
            ' zero.
            dsTotales = BDTools.CargaDS("SELECT round(SUM(Totalv),2) TotalVenta, round(SUM(TotalC),2) TotalCosto, round(SUM(Totalv)-SUM(TotalC),2) RestaTotales, ifnull(round(SUM(margen),2),0) Margen, ifnull(round((SUM(Totalv)-SUM(TotalC)) -SUM(Margen),2),0) Redondeo, ifnull(concat(ROUND((sum(margen)/NULLIF(SUM(Totalv),0)*100),0),'%'),'0%') Factor FROM vw_detalleventaconsulta d WHERE d." & SQLVentas & filtroDetalle)
            If dsTotales.Tables(0).Rows.Count = 1 Then
                TotR = dsTotales.Tables(0).Rows(0).Item("Redondeo")
                TotM = dsTotales.Tables(0).Rows(0).Item("Margen")
                CFact = dsTotales.Tables(0).Rows(0).Item("Factor").ToString
                LblRedondeo.Text = FormatNumber(TotR, 2)
                LblMarneto.Text = FormatNumber(TotM, 2)
                LblPorc.Text = CFact
            End If
            dsTotales.Dispose()
        End If

        ' Resumen en barra de estado: conteo de documentos y total
        Try
            ' Failures of the status-bar message are ignored, so the dashboard below is still
            ' painted.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("{0:N0} doc(s) — Total S/ {1:N2}", TotD, TotT), MessageBoxEffects.MessageType.Hability)
        Catch
        End Try

        ' Pintar en el panel visual de resumen (helper reutilizable)
        PintarPanelResumen(TotD, TotT, CDbl(LblVV.Text.Replace(",", "")), CDbl(LblIgv.Text.Replace(",", "")), TotM, TotR, CFact)
    End Sub

    ''' <summary>
    ''' Turns the totals into dashboard sections and paints them on Panel1. Any error is logged
    ''' instead of being raised to the search.
    ''' </summary>
    Private Sub PintarPanelResumen(cantidad As Integer, total As Double, vv As Double, igv As Double, margenNeto As Double, redondeo As Double, factor As String)
        Try
            ' The sales section is always shown; the margin section is added only for manager
            ' access.
            Dim Secciones As New List(Of ResumenHelper.Seccion)
            Secciones.Add(New ResumenHelper.Seccion With {
                .Titulo = "Resumen ventas", .Icono = "📊",
                .Items = New List(Of ResumenHelper.KpiItem) From {
                    New ResumenHelper.KpiItem With {.Etiqueta = "Documentos", .Valor = String.Format("{0:N0}", cantidad)},
                    New ResumenHelper.KpiItem With {.Etiqueta = "Total S/", .Valor = ResumenHelper.FormatoCompacto(total), .Bold = True},
                    New ResumenHelper.KpiItem With {.Etiqueta = "Valor venta", .Valor = "S/ " & ResumenHelper.FormatoCompacto(vv)},
                    New ResumenHelper.KpiItem With {.Etiqueta = "IGV", .Valor = "S/ " & ResumenHelper.FormatoCompacto(igv)}
                }})
            ' Margen (redondeo y factor %) sólo para gerente
            If Edocument.AcesoGerente() Then
                Secciones.Add(New ResumenHelper.Seccion With {
                    .Titulo = "Margen", .Icono = "💰",
                    .Items = New List(Of ResumenHelper.KpiItem) From {
                        New ResumenHelper.KpiItem With {.Etiqueta = "Margen neto", .Valor = "S/ " & ResumenHelper.FormatoCompacto(margenNeto), .Color = ResumenHelper.ColorVerde, .Bold = True},
                        New ResumenHelper.KpiItem With {.Etiqueta = "Factor %", .Valor = factor, .Color = ResumenHelper.ColorVerde},
                        New ResumenHelper.KpiItem With {.Etiqueta = "Redondeo", .Valor = "S/ " & ResumenHelper.FormatoCompacto(redondeo)}
                    }})
            End If
            ' PintarDashboard receives the sections in order, so sales come before margin.
            ResumenHelper.PintarDashboard(Panel1, Secciones)
        Catch ex As Exception
            EventLogHelper.LogError("RegistrodeVentas.PintarPanelResumen", ex, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Exports whatever rows are currently in LstDetalle and opens the file in the spreadsheet
    ''' program, with the toolbar disabled meanwhile.
    ''' </summary>
    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim exporta As New xmlClassExport
        ' ExportListView returns what OpenWithSpreadsheetApp then opens.
        Dim lc As String = exporta.ExportListView(Me.LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(lc)
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub
    ''' <summary>
    ''' The label tracks the column that TxtCom filters in Documentos: comentarios in mode 0 and
    ''' descripcion in the other modes.
    ''' </summary>
    Private Sub dtModo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dtModo.SelectedIndexChanged
        If dtModo.SelectedIndex = 0 Then
            Label7.Text = "Comentarios"
        Else
            Label7.Text = "Descripción"
        End If
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' The toolbar PDF button runs the same preview as the popup item.
    ''' </summary>
    Private Sub btnPdfExportar_Click(sender As Object, e As EventArgs) Handles btnPdfExportar.Click
        PDF()
    End Sub

    ''' <summary>
    ''' Toolbar void, with the same checks as the popup item.
    ''' </summary>
    Private Sub btnanular_Click(sender As Object, e As EventArgs) Handles btnanular.Click
        Anular()
    End Sub

    ''' <summary>
    ''' Toolbar mail, with the same lookup as the popup item.
    ''' </summary>
    Private Sub btnmail_Click(sender As Object, e As EventArgs) Handles btnmail.Click
        mail()
    End Sub

    ''' <summary>
    ''' Left and right clicks both re-evaluate the actions, so the toolbar buttons and the popup
    ''' menu follow the clicked row.
    ''' </summary>
    Private Sub LstDetalle_MouseUp(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseUp
        If Me.LstDetalle.SelectedItems.Count > 0 Then
            If e.Button = MouseButtons.Right Or e.Button = MouseButtons.Left Then
                MouseEvento()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only mode 0 lists one row per document, so only there can a row be opened in Venta.
    ''' </summary>
    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        If dtModo.SelectedIndex = 0 Then
            EditarFactura()
        Else
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe estar en modo resumido para ver el formulario del documento.", MessageBoxEffects.MessageType.Hability)
        End If
    End Sub

    ''' <summary>
    ''' Leaving the list disables the row actions; the next click in the list enables them again
    ''' from the row's state.
    ''' </summary>
    Private Sub LstDetalle_LostFocus(sender As Object, e As EventArgs) Handles LstDetalle.LostFocus
        DesactivaMenuEmergente()
    End Sub

    ''' <summary>
    ''' Debit note: it passes True to PuedeEmitirNota, whereas the credit note handlers pass False.
    ''' The form opens as a docked document, not as a modal dialog.
    ''' </summary>
    Private Sub mnuNDebito_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuNDebito.MenuItemActivated
        If Not ValidacionComprobanteBase.PuedeEmitirNota(Me, Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text, True) Then Exit Sub
        NotaDebitoManual.Carga(Me.LstDetalle.SelectedItems(0).Text, Me.LstDetalle.SelectedItems(0).SubItems(1).Text, Me.LstDetalle.SelectedItems(0).SubItems(2).Text)
        NotaDebitoManual.Show(MyBase.DockPanel, DockState.Document)
    End Sub

    ''' <summary>
    ''' Result of reading a CDR: code, description and joined observations. All three are empty
    ''' strings when nothing could be read.
    ''' </summary>
    Public Class RespuestaCDR
        Public Property Codigo As String
        Public Property Descripcion As String
        Public Property Observaciones As String
    End Class
    ''' <summary>
    ''' Saves the CDR zip bytes at rutaZip, creating the folder if needed. It then reads the zip's
    ''' first entry, writes it as text next to the zip with an .xml extension, and parses the code,
    ''' description and notes. Any exception is returned with Codigo "ERROR" and the exception
    ''' message.
    ''' </summary>
    Public Function GuardarCDR(content As Byte(), rutaZip As String) As RespuestaCDR
        Dim respuesta As New RespuestaCDR()
        Try
            ' Crear el directorio si no existe
            Dim directorio As String = IO.Path.GetDirectoryName(rutaZip)
            ' GetDirectoryName gives the folder of rutaZip; it is created before the zip is
            ' written.
            If Not IO.Directory.Exists(directorio) Then
                IO.Directory.CreateDirectory(directorio)
            End If

            ' Guardar el archivo ZIP
            IO.File.WriteAllBytes(rutaZip, content)

            ' Extraer el contenido del ZIP
            Using zipStream As New IO.MemoryStream(content)
                ' The archive is read from the bytes already in memory, not from the file just
                ' written.
                Using archive As New IO.Compression.ZipArchive(zipStream)
                    For Each entry As IO.Compression.ZipArchiveEntry In archive.Entries
                        ' Each entry is read as text; the loop leaves after the first entry, so
                        ' only one XML is written and parsed.
                        Using reader As New IO.StreamReader(entry.Open())
                            Dim contenido As String = reader.ReadToEnd()
                            ' The .xml file always takes the zip's name, e.g. ".../CDR/X.zip"
                            ' gives ".../CDR/X.xml".
                            Dim rutaXml As String = IO.Path.ChangeExtension(rutaZip, ".xml")
                            IO.File.WriteAllText(rutaXml, contenido)
                            ' Validar y leer respuesta de SUNAT
                            If String.IsNullOrWhiteSpace(contenido) OrElse Not contenido.TrimStart().StartsWith("<") Then
                                ' Content that is empty or does not start with '<' after trimming
                                ' returns this message with an empty code, before parsing.
                                respuesta.Codigo = ""
                                respuesta.Descripcion = "SUNAT no devolvió información para este comprobante."
                                respuesta.Observaciones = ""
                                Return respuesta
                            End If
                            ' Leer respuesta de SUNAT
                            Dim doc As New XmlDocument()
                            doc.LoadXml(contenido)
                            ' local-name() matches the element whatever its namespace prefix is.
                            ' If several elements match, the first in document order is used.
                            Dim nodoResponseCode = doc.SelectSingleNode("//*[local-name()='ResponseCode']")
                            Dim nodoDescription = doc.SelectSingleNode("//*[local-name()='Description']")
                            If nodoResponseCode IsNot Nothing Then respuesta.Codigo = nodoResponseCode.InnerText
                            If nodoDescription IsNot Nothing Then respuesta.Descripcion = nodoDescription.InnerText

                            ' Every Note element becomes one line of Observaciones; the last line
                            ' break is removed by Trim.
                            Dim nodosObs = doc.SelectNodes("//*[local-name()='Note']")
                            If nodosObs IsNot Nothing AndAlso nodosObs.Count > 0 Then
                                Dim obs = ""
                                For Each nodoObs As XmlNode In nodosObs
                                    obs &= nodoObs.InnerText & vbCrLf
                                Next
                                respuesta.Observaciones = obs.Trim()
                            Else
                                respuesta.Observaciones = ""
                            End If
                            Exit For ' Solo leemos el primer XML relevante
                        End Using
                    Next
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including a zip that can't be opened or invalid XML, is returned as a
            ' result here instead of being thrown.
            respuesta.Codigo = "ERROR"
            respuesta.Descripcion = ex.Message
            respuesta.Observaciones = ""
        End Try

        Return respuesta
    End Function

    ''' <summary>
    ''' Asks the SUNAT getStatusCdr service for the CDR of the selected document, saves it with
    ''' GuardarCDR, logs it in tbl_logsunverificador and writes code-description into column 26.
    ''' When the selected type is not queried and ModoSunat is set, it polls the status of pending
    ''' tickets instead.
    ''' </summary>
    Private Sub Btlcpesunat_Click(sender As Object, e As EventArgs)
        Try
            ' 1) Configuración de ServicePointManager
            System.Net.ServicePointManager.UseNagleAlgorithm = True
            ' ServicePointManager settings are process-wide, so they also affect every other HTTP
            ' connection of the application.
            System.Net.ServicePointManager.Expect100Continue = False
            System.Net.ServicePointManager.CheckCertificateRevocationList = True

            ' 2) Crear el cliente (dentro de un Using para disponerlo al final)
            Using client As New SunatStateInvoice.billServiceClient()
                ' 3) Inyectar el behavior que firma con PasswordDigest
                Dim digestBehavior As New PasswordDigestBehavior(
                Declaraciones.RucdeEmpresa & Declaraciones.UserSunat,
                Declaraciones.PassSunat
            )
                ' The behavior authenticates with the company RUC followed by the SUNAT user as
                ' the user name, and the SUNAT password.
                client.Endpoint.EndpointBehaviors.Add(digestBehavior)

                ' 4) Obtener td, serie y documento del comprobante seleccionado
                Dim td As String = Me.LstDetalle.SelectedItems(0).Text                          ' Tipo de documento (p.ej. "01", "07", "08")
                Dim serie As String = Me.LstDetalle.SelectedItems(0).SubItems(1).Text           ' Número de serie
                ' CInt throws on a non-numeric number column; the outer Catch reports that as an
                ' unexpected error.
                Dim documento As Integer = CInt(Me.LstDetalle.SelectedItems(0).SubItems(2).Text)   ' Número de documento (p.ej. 123)

                ' 5) Dependiendo del TipoDocumento, armamos el valor para folioNumero, tipo letra+serie, ejemplo B001, F001
                '   (sólo se consulta si td = 01 o td = 07)
                Dim tp As String
                ' Only "01" and "07" can set consultar; any other type goes to the ModoSunat
                ' branch.
                Dim consultar As Boolean = False

                ' The series letter is added and the series is padded to three digits, e.g. type
                ' "01" with series "1" gives "F001".
                Select Case td
                    Case "01"
                        consultar = True
                        tp = "F" & serie.PadLeft(3, "0"c)
                    ' For a "07" only a column-17 value starting with "F" is queried, and tp takes
                    ' that letter, e.g. "F" with series "12" gives "F012".
                    Case "07"
                        ' En el caso de las NC generadas desde facturas no cambia 
                        ' la N, en el caso de las NB el sistema la convierte a NC, 
                        ' así que verificamos los primeros de la serie, si es F 
                        ' consultamos
                        If Strings.Left(Me.LstDetalle.SelectedItems(0).SubItems(17).Text, 1) = "F" Then
                            consultar = True
                            tp = Strings.Left(Me.LstDetalle.SelectedItems(0).SubItems(17).Text, 1) & serie.PadLeft(3, "0"c)
                        End If
                End Select

                ' 6) Si el tipo de documento requiere consulta, llamamos al método getStatusCdr de SUNAT
                If consultar Then
                    ' Hacemos la llamada (rucComprobante=empresa, tipoComprobante=td, folioNumero=tp, nroComprobante=documento)
                    Dim respuesta As SunatStateInvoice.statusResponse = client.getStatusCdr(
                    Declaraciones.RucdeEmpresa,
                    td,
                    tp,
                    documento
                )
                    ' 7) Procesamos la respuesta
                    Dim nombreArchivo As String = Declaraciones.RucdeEmpresa & "-" & td & "-" & tp & "-" & documento.ToString().PadLeft(7, "0"c)
                    ' The file name is RUC-type-series-number with the number padded to seven
                    ' digits, e.g. "<RUC>-01-F001-0000045". It is saved under
                    ' Declaraciones.Ruta\CDR.
                    Dim cdr = GuardarCDR(respuesta.content, System.IO.Path.Combine(Declaraciones.Ruta, "CDR", nombreArchivo & ".zip"))
                    ' e.g. code "0" with description "La Factura ... ha sido aceptada" shows as
                    ' "0-La Factura ... ha sido aceptada".
                    Dim ResponseC As String = cdr.Codigo & "-" & cdr.Descripcion
                    ' Guardar la respuesta en el log; si ya hay un registro del mismo documento
                    ' se actualiza con el código actual de SUNAT
                    BDTools.UpdateRegistrosS("INSERT ignore INTO tbl_logsunverificador (origen, tip, serie, documento,doc_envio,codigo,envio,observaciones) VALUES ('OK', '" & Esc(td) & "', " & serie & ", " & documento & ",'" & Esc(nombreArchivo) & "','" & Esc(respuesta.statusCode) & "','" & Esc(respuesta.statusMessage) & "', '" & Esc(ResponseC) & "') ON DUPLICATE KEY UPDATE codigo='" & Esc(cdr.Codigo) & "',envio='" & Esc(cdr.Descripcion) & "',doc_envio='" & Esc(nombreArchivo) & "',observaciones='" & Esc(cdr.Observaciones) & "' ;")
                    ' Column 26 of the row is updated at once, so the result shows without
                    ' searching again.
                    Me.LstDetalle.SelectedItems(0).SubItems(26).Text = ResponseC
                Else
                    If ModoSunat Then 'Si esta en modo sunat documentos Plantilla
                        Dim dtEnvio As DataSet = New Data.DataSet
                        ' Rows with a ticket but no envio are those still waiting for a status.
                        dtEnvio = BDTools.CargaDS("SELECT * FROM tbl_logsunverificador WHERE ticket IS NOT NULL AND envio IS null")
                        If dtEnvio.Tables(0).Rows.Count > 0 Then
                            For Each ro In dtEnvio.Tables(0).Rows
                                ' DoEvents keeps the window responsive while each ticket is
                                ' queried one by one.
                                My.Application.DoEvents()
                                Dim Rutas As String = Declaraciones.Ruta
                                Dim consultaSunat As New SendSunat
                                ' Columns 7 and 4 of the log row are passed to GetStatusSunat
                                ' together with a temp.zip under Declaraciones.Ruta. The file is
                                ' deleted after each row, so every query starts without an old
                                ' temp.zip.
                                Dim Valida As String = consultaSunat.GetStatusSunat(ro(7).ToString, Rutas & "temp.zip", ro(4).ToString)
                                System.IO.File.Delete(Rutas & "temp.zip")
                            Next
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
            ' Manejo de errores
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error inesperado: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected document into receivables through sp_Cuentasxcobrar, then searches again
    ''' so the list shows the change. Errors are logged with the document reference and shown.
    ''' </summary>
    Private Sub mnuCuentasxcobrar_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuCuentasxcobrar.MenuItemActivated
        ' Carga el comprobante seleccionado en la tabla de cuentas por cobrar
        If Me.LstDetalle.SelectedItems.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un comprobante para cargarlo en cuentas por cobrar.", MessageBoxEffects.MessageType.Hability)
            Exit Sub
        End If
        Dim Td As String = Me.LstDetalle.SelectedItems(0).Text
        Dim Serie As String = Me.LstDetalle.SelectedItems(0).SubItems(1).Text
        Dim Numero As String = Me.LstDetalle.SelectedItems(0).SubItems(2).Text
        Try
            ' The procedure receives series, number and type, in that order; only the type is
            ' quoted.
            BDTools.UpdateRegistrosC(String.Format("CALL sp_Cuentasxcobrar({0}, {1}, '{2}')", Serie, Numero, Td))
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Comprobante {0} {1}-{2} cargado en cuentas por cobrar.", Td, Serie, Numero), MessageBoxEffects.MessageType.Success)
            ' Documentos runs again with the current filters; the totals panel is not
            ' recalculated.
            Documentos()
        Catch ex As Exception
            EventLogHelper.LogError("RegistrodeVentas.CargarCXC", ex, String.Format("{0} {1}-{2}", Td, Serie, Numero))
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("No se pudo cargar en cuentas por cobrar: {0}", ex.Message), MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the selected document with InvocaImpresiones. Before that it checks the client's
    ''' credit in vw_creditoutilizado and refuses when the single matching row is "Bloqueado".
    ''' </summary>
    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Dim dtCliente As DataSet = New Data.DataSet
        dtCliente = BDTools.CargaDS(String.Format("SELECT * from vw_creditoutilizado WHERE id_cliente='{0}'", Esc(Me.LstDetalle.SelectedItems(0).SubItems(5).Text)))
        ' The block applies only when the view returns exactly one row for the client; zero or
        ' several rows let the print go ahead.
        If dtCliente.Tables(0).Rows.Count = 1 Then
            If dtCliente.Tables(0).Rows(0).Item("Estado").ToString = "Bloqueado" Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Acceso bloqueado: el cliente ha alcanzado el límite de crédito.", MessageBoxEffects.MessageType.ErrorType)
                Exit Sub
            End If
        End If
        dtCliente.Dispose()
        Dim Td, rtd As String
        Dim Serie, Numero As Integer
        ' Series and number are Integer here, so the list text is converted on assignment;
        ' non-numeric text throws.
        Td = Me.LstDetalle.SelectedItems(0).Text
        Serie = Me.LstDetalle.SelectedItems(0).SubItems(1).Text
        Numero = Me.LstDetalle.SelectedItems(0).SubItems(2).Text
        rtd = System.IO.Path.GetTempPath
        ' The print gets the temp path as its working folder and True as its last argument, the
        ' same call used for the reissue ticket.
        InvocaImpresiones.MandaImpresionComprobantes(Td, Serie, Numero, rtd, True)
    End Sub

    ''' <summary>
    ''' Referencia "TD serie" del comprobante seleccionado, para que el
    ''' gestor de PIN la anote en la bitácora de seguridad.
    ''' </summary>
    Private Function ReferenciaSeleccionada() As String
        ' Builds a reference such as "01 5" from the type and series of the selected row. Without
        ' a selection, or on any exception, it returns "".
        Try
            If Me.LstDetalle.SelectedItems.Count = 0 Then Return ""
            Dim lvi As ListViewItem = Me.LstDetalle.SelectedItems(0)
            Return (lvi.Text & " " & lvi.SubItems(1).Text).Trim()
        Catch
            Return ""
        End Try
    End Function

End Class
