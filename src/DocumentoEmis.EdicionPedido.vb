' Edits a sales order (pedido) already open in this form: its header, its detail grid, and the
' voids and deletions a supervisor has approved. EditaHeader checks that the seller, client and
' warehouse labels are filled, then writes the header row for the order identified by Lblterminal
' and LblCorrelativo; the document-type radio buttons call it. Editing a grid cell starts in
' CellContentClick, which keeps the old value in Recargar. CellEndEdit then checks print state and
' stock, writes tbl_pedidod, recomputes committed stock with CompStock, and reloads the order
' later through BeginInvoke. A timer polls web authorization requests, resolves the ones that are
' final, reloads the open order and shows a tray balloon built from Mensaje.
Imports System.Data.OleDb
Imports System.Data
Imports System.IO
Imports Qios.DevSuite.Components
Imports UblLarsen.Ubl2
Imports UblLarsen.Ubl2.CacAllowanceCharge
Imports System.Management
Imports System.Drawing.Printing
Imports Ghostscript.NET
Imports System.IO.Compression
Imports System.Net.Mail
Imports MySql.Data.MySqlClient
Imports System.Xml.Serialization
Imports System.Web
Imports System.Text.RegularExpressions
Imports System.Threading


Partial Public Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' Esquinas redondeadas; si falla, el control queda como está
    Private Shared Sub AplicarRegionRedondeada(ctrl As Control, radio As Integer)
        ' Exceptions from building the path or the region are swallowed, so a control that cannot
        ' be shaped keeps its rectangular outline.
        Try
            ' The rectangle starts at 0,0 in the control's own coordinates and uses its current
            ' size; resizing the control later does not update the region.
            ctrl.Region = New Region(RectRedondeado(New Rectangle(0, 0, ctrl.Width, ctrl.Height), radio))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Doubles backslashes and single quotes for use inside a single-quoted SQL literal, so
    ''' O'Neil\A becomes O''Neil\\A; Nothing gives an empty string.
    ''' </summary>
    Private Shared Function TextoSqlSeguro(valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    Public Sub EditaHeader()
        ' With no client document nothing is written; SellarOperadorEnPedido runs after this check
        ' but before the seller check, so it also runs when the seller box is empty.
        If TxtRuc.Text.Trim.Length = 0 Then Exit Sub
        SellarOperadorEnPedido()
        If TxtIdVen.Text.ToUpper.Trim.Length = 0 Then Exit Sub
        ' An empty label means the code typed in that box did not resolve. Seller, client and
        ' warehouse are checked in that order, only the first missing one gets focus, and the
        ' header is not saved.
        If LblVendedor.Text.Length = 0 Then
            TxtIdVen.Focus()
            Return
        End If
        If LblClie.Text.Length = 0 Then
            TxtRuc.Focus()
            Return
        End If
        If LblAlm.Text.Length = 0 Then
            TxtAlm.Focus()
            Return
        End If
        ' TipDoc is taken again from the radio buttons; if neither is checked it keeps whatever
        ' value it had before.
        If optFac.Checked = True Then
            TipDoc = "01"
        End If
        If optBol.Checked = True Then
            TipDoc = "03"
        End If
        ' Nombre del cliente desde la BD; si no hay, se usa el de la etiqueta.
        Dim _nom As String = LblClie.Text
        ' A failed lookup or a blank name keeps the label text. Here single quotes are stripped
        ' from the RUC rather than doubled.
        Try
            Dim _n As String = Conexion.BuscarDato("select nombre from tbl_clientes where ruc='" & TxtRuc.Text.Trim.Replace("'", "") & "' limit 1", 0)
            If Not String.IsNullOrWhiteSpace(_n) Then _nom = _n
        Catch
        End Try
        ' The row is keyed on terminal and correlative. id_vendedor is overwritten only while it
        ' is NULL, blank or '0', so the first seller saved stays. Tramo2 joins address and
        ' district with '|', diferido is stored as 1 or 0, and id_usuario is set only when
        ' ModoTrabajo is 1.
        UpdateRegistrosS("update tbl_pedidoh Set id_almacen='" & TextoSqlSeguro(TxtAlm.Text) & "',ID_CLIENTE='" & TextoSqlSeguro(TxtRuc.Text) & "',tipdoc='" & TipDoc & "', CLIENTE='" & TextoSqlSeguro(_nom.ToUpper) & "',Tramo2='" & TextoSqlSeguro(TxtDir.Text.ToUpper) & "|" & TextoSqlSeguro(TxtDis.Text.ToUpper) & "', fechadespacho='" & Format(TxtDesde.Value, "yyyy-MM-dd") & "',id_vendedor=IF(id_vendedor IS NULL OR TRIM(id_vendedor)='' OR id_vendedor='0', '" & TextoSqlSeguro(TxtIdVen.Text) & "', id_vendedor), diferido=" & IIf(ChkDiferido.Checked, 1, 0) _
            & ", ID_LISTAPRECIOS=" & ListaPrecios & IIf(ModoTrabajo = 1, ", id_usuario=" & IdentidadSesion.UsuarioParaSql(), "") _
                   & " where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & "")
    End Sub

    ''' <summary>
    ''' Any toggle clears the warehouse. With deferred off, the box is disabled and filled from the
    ''' user's terminal assignment, and dispatch is hidden. With deferred on, the user types the
    ''' warehouse and dispatch is enabled. Cabecera runs in both cases.
    ''' </summary>
    Private Sub ChkDiferido_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDiferido.CheckedChanged
        TxtAlm.Text = ""
        TxtAlm.Enabled = ChkDiferido.Checked
        If ChkDiferido.Checked = False Then
            ' Terminal and assignment are matched on both terminal id and tipdoc, filtered by the
            ' logged-in user and by Conexion.TipDoc rather than by the form's TipDoc.
            id_almacen = BuscarDato("select id_almacen from ((tbl_usuarios u inner join tbl_usuterminal s on u.id=s.id_usuario )inner join tbl_terminales t on t.id=s.id_terminal and t.tipdoc=s.tipdoc) where u.id='" & BDTools._usuarioLogueado & "' and s.tipdoc='" & Conexion.TipDoc & "'", 0)
            TxtAlm.Text = id_almacen
            TxtRuc.Focus()
            HabilitaDespacho(False)
        Else
            TxtAlm.Focus()
            HabilitaDespacho(True)
        End If
        Cabecera()
    End Sub

    Private Sub FileSystemWatcher1_Created(sender As Object, e As FileSystemEventArgs)
        ' Only the created file's name, not its full path, is kept in CadenaFirma.
        CadenaFirma = e.Name
    End Sub

    Private Sub TxtAlm_GotFocus(sender As Object, e As EventArgs) Handles TxtAlm.GotFocus

    End Sub

    Private Sub TxtAlm_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TxtAlm.KeyPress
        SoloNumeros(TxtAlm, sender, e)
    End Sub

    Private Sub Nicon_BalloonTipClosed(sender As Object, e As EventArgs) Handles Nicon.BalloonTipClosed
        ' The icon is hidden once the balloon closes; tm_Tick makes it visible again the next time
        ' a request is resolved.
        Nicon.Visible = False
    End Sub

    Private Sub Nicon_MouseClick(sender As Object, e As MouseEventArgs) Handles Nicon.MouseClick
        ' Any error while showing the balloon is ignored. The balloon repeats the last Mensaje
        ' built by tm_Tick, with a different tooltip text.
        On Error Resume Next
        Nicon.BalloonTipText = Mensaje
        Nicon.Text = "MibevikPOS [Hay respuesta a solicitudes de autorización]"
        Nicon.ShowBalloonTip(50000)
    End Sub

    ' Sondea autorizaciones pendientes (vía WEB) y, cuando el supervisor decide,
    ' refleja el desenlace en el punto de venta: recarga el pedido y avisa con un globo.
    Private Sub tm_Tick(sender As Object, e As EventArgs) Handles tm.Tick
        Dim _dsCh As DataSet
        ' The timer is stopped during the poll so ticks cannot overlap. At the end it is
        ' re-enabled only if something is still pending, a reply was missing or an error occurred.
        tm.Enabled = False
        Dim huboCambio As Boolean = False, huboContinuar As Boolean = False
        Mensaje = ""
        Try
            ' Only web-routed requests with an id are polled, because the id is what
            ' ConsultarEstadoWeb receives.
            _dsCh = CargaDS("Select Serie, Pedido, Sec, id, tipo from tbl_autorizaciones where Estado='Pendiente' and via='WEB' and id is not null")
            If _dsCh IsNot Nothing AndAlso _dsCh.Tables.Count > 0 Then
                For Each row As DataRow In _dsCh.Tables(0).Rows
                    ' Processing window messages between web calls keeps the UI responsive, but
                    ' other UI events can run partway through the loop.
                    My.Application.DoEvents()
                    Dim r As AutorizacionesPedido.AuthStateResp = AutorizacionesPedido.ConsultarEstadoWeb(CInt(row("id")))
                    ' A missing reply is treated as still pending, which keeps the timer alive.
                    If r Is Nothing OrElse r.data Is Nothing Then
                        huboContinuar = True
                        Continue For
                    End If
                    Dim est As String = If(r.data.estado, "").Trim()
                    ' Only the two final states, compared exactly after trimming, resolve a
                    ' request; any other state keeps polling.
                    If est = "Autorizado" OrElse est = "Denegado" Then
                        AutorizacionesPedido.ResolverSolicitud(CInt(row("Serie")), CInt(row("Pedido")), CInt(row("Sec")), row("tipo").ToString(), est, If(r.data.autorizado, ""))
                        ' Serie 3, Pedido 125, tipo T, Autorizado by user U gives the line "Pedido
                        ' 3-125: T Autorizado por U".
                        Mensaje &= String.Format("Pedido {0}-{1}: {2} {3} por {4}", row("Serie"), row("Pedido"), row("tipo"), est, r.data.autorizado) & vbCrLf
                        huboCambio = True
                    Else
                        huboContinuar = True
                    End If
                Next
                ' The order currently on screen is reloaded, padded to six digits (125 becomes
                ' "000125"), whichever orders the resolved requests belonged to.
                If huboCambio Then cargadetallepedido(LblCorrelativo.ToString.PadLeft(6, "0"))
                _dsCh.Dispose()
            End If
        Catch ex As Exception
            ' The error is logged and the timer stays on, so the next tick retries.
            EventLogHelper.LogError("DocumentoEmis.tm_Tick", ex)
            huboContinuar = True
        End Try
        ' The balloon appears only when at least one request reached a final state during this
        ' tick.
        If huboCambio Then
            Nicon.Visible = True
            Nicon.BalloonTipText = Mensaje
            Nicon.Text = "NANO Invoice [Mensaje]"
            Nicon.ShowBalloonTip(50000)
        End If
        tm.Enabled = huboContinuar
    End Sub

    ''' <summary>
    ''' El supervisor autorizó una eliminación: se aplica la eliminación real de la
    ''' línea (libera el stock comprometido) y se refresca la vista.
    ''' </summary>
    Public Sub EjecutarEliminacionAutorizada(serie As Integer, pedido As Integer, sec As Integer)
        ' IFNULL and the outer If turn a missing row or a null flag into an empty string. In that
        ' case nothing is deleted and stock is not touched.
        Dim Flag As String = If(BuscarDato("select ifnull(flag,'') from tbl_pedidod where id_terminal=" & serie & " and id_venta=" & pedido & " and secuencia=" & sec, 0), "").ToString
        If Flag.Length = 0 Then Exit Sub
        ' Libera el stock comprometido (y el compuesto) del renglón y sus componentes.
        CompStock(serie, pedido, "L", "PD")
        ' The whole order's commitment is released with "L" before the delete and committed again
        ' with "C" after it, so the commitment is recomputed from the rows that remain. Flag "P"
        ' deletes every row whose secu_padre equals sec; any other flag deletes only the row with
        ' that secuencia.
        If Flag = "P" Then
            UpdateRegistrosS("delete from tbl_pedidod where id_terminal=" & serie & " and id_venta=" & pedido & " and secu_padre='" & sec & "'")
        Else
            UpdateRegistrosS("delete from tbl_pedidod where id_terminal=" & serie & " and id_venta=" & pedido & " and secuencia=" & sec)
        End If
        CompStock(serie, pedido, "C", "PD")
        ' The view is refreshed only when the affected order is the one open in this form.
        If Lblterminal = serie AndAlso LblCorrelativo = pedido Then
            cargadetallepedido(pedido.ToString.PadLeft(6, "0"))
            Totaliza()
        End If
    End Sub

    ''' <summary>
    ''' El supervisor autorizó la anulación de una venta ya impresa:
    ''' aplica la anulación real — libera el stock debitado y repone mesa y precio — y
    ''' refresca la vista si se está viendo el pedido.
    ''' </summary>
    Public Sub EjecutarAnulacionAutorizada(serie As Integer, pedido As Integer)
        ' AUDITORÍA: registrar la anulación autorizada con el estado previo del pedido.
        Dim _estAudit As String = If(BuscarDato(String.Format("SELECT IFNULL(estado,'') FROM tbl_pedidoh WHERE id_terminal={0} AND id_venta={1}", serie, pedido), 0), "")
        ' The state is read before anything changes, so the audit records the order as it was
        ' before the void; a missing header gives an empty state.
        AuditoriaAnulaciones.LogAnulacionPedido(serie, pedido, _estAudit)
        ' Revierte los cupones redimidos por esta venta antes de borrar los pagos:
        ' un cupón anulado no debe quedar marcado como redimido eternamente.
        Try
            ' Coupon payments are the rows whose payment type is CuponService.MEDIO_CUPON and that
            ' have a non-empty Referencia. Each reference is un-redeemed first, then every coupon
            ' payment row of the sale is deleted.
            Dim _rowsCup As DataTable = DatabaseHelper.ExecuteQuery("SELECT Referencia FROM tbl_pagosp WHERE id_terminal=@t AND Id_venta=@v AND id_tpago=@m AND IFNULL(Referencia,'')<>''",
                New MySql.Data.MySqlClient.MySqlParameter() {MySqlParameterHelper.CreateParameter("@t", serie), MySqlParameterHelper.CreateParameter("@v", pedido), MySqlParameterHelper.CreateParameter("@m", CuponService.MEDIO_CUPON)})
            If _rowsCup IsNot Nothing Then
                For Each _rCup As DataRow In _rowsCup.Rows
                    CuponService.AnularRedencion(Convert.ToString(_rCup("Referencia")), serie, pedido, BDTools._usuarioLogueado)
                Next
            End If
            UpdateRegistrosS("delete from tbl_pagosp where id_terminal=" & serie & " and Id_venta=" & pedido & " and id_tpago=" & CuponService.MEDIO_CUPON)
        Catch exCup As Exception
            ' A failure in the coupon step is logged under "serie-pedido", and the void still
            ' continues.
            EventLogHelper.LogError("EjecutarAnulacionAutorizada: reversión de cupones", exCup, String.Format("{0}-{1}", serie, pedido))
        End Try
        CompStock(serie, pedido, "L", "PD") ' libera el stock debitado por la venta
        If ModoTrabajo = 1 Then LiberarMesaDePedido(serie, pedido, 99) ' repone la mesa
        ' The order's committed-stock rows of type PD are removed after the release above.
        UpdateRegistrosS("delete from tbl_compromisostock where id_terminal=" & serie & " and id_correlativo=" & pedido & " and tipdoc='PD'")
        ' Detail and header rows are kept but zeroed, and estado is set to 99; 99 is the same
        ' value passed to LiberarMesaDePedido.
        UpdateRegistrosS("update tbl_Pedidod set estado=99, Cantidad=0, precio=0,precioO=0,subtotal=0,impuestos=0,porc_descuento=0,descuentos=0,total=0,venta=0 where id_terminal=" & serie & " and id_venta=" & pedido)
        UpdateRegistrosS("update tbl_Pedidoh set estado=99,subtotal=0,impuestos=0,pago=0,descuentos=0,total=0,venta=0 where id_terminal=" & serie & " and id_venta=" & pedido)
        ' On-account payments of the order are deleted outright.
        UpdateRegistrosS("delete from tbl_pagoacuenta where id_terminal=" & serie & " and pedido=" & pedido)
        ' Only resolved authorization rows are removed; pending ones for the same order stay.
        UpdateRegistrosS("DELETE FROM tbl_autorizaciones WHERE Serie=" & serie & " AND Pedido=" & pedido & " AND Estado<>'Pendiente'")
        ' When the voided order is on screen, the order panel is cleared, tables or orders are
        ' reloaded depending on ModoTrabajo, editing is disabled, the ticket is reset with "03"
        ' and the pending list is reloaded.
        If Lblterminal = serie AndAlso LblCorrelativo = pedido Then
            FLPOrdenes.Controls.Clear()
            If ModoTrabajo = 1 Then MesasLoad() Else OrdenesLoad("")
            HabilitaObjetos(False)
            HabilitaEdicion(False)
            TicketClear("03")
            CargaPedidosPendientes()
        End If
    End Sub

    Private Sub optFac_CheckedChanged(sender As Object, e As EventArgs) Handles optFac.CheckedChanged
        ' Choosing invoice sets "01" and saves the header right away.
        If optFac.Checked = True Then
            TipDoc = "01"
            TxtRuc.Focus()
            EditaHeader()
        End If
    End Sub

    Private Sub optBol_CheckedChanged(sender As Object, e As EventArgs) Handles optBol.CheckedChanged
        If optBol.Checked = True Then
            ' La SUNAT exige RUC en facturas: un cliente con RUC (contribuyente) en una
            ' boleta invalida la venta electrónica. Se fuerza Factura (01).
            If EsRucContribuyente(TxtRuc.Text.Trim()) Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El cliente tiene RUC: corresponde Factura (01), no Boleta.", MessageBoxEffects.MessageType.Warning)
                ' Checking optFac fires its own handler, which sets "01" and saves the header;
                ' leaving here stops the boleta from being saved as well.
                optFac.Checked = True
                Exit Sub
            End If
            TipDoc = "03"
            TxtRuc.Focus()
            EditaHeader()
        End If
    End Sub

    ''' <summary>
    ''' True si el documento es RUC válido de contribuyente: 11 dígitos, inicio 10
    ''' (persona natural), 15 (no domiciliado), 17 (no habido) o 20 (jurídica).
    ''' </summary>
    Public Shared Function EsRucContribuyente(ByVal ruc As String) As Boolean
        ' "20123456789" returns True; "30123456789" and the ten-digit "2012345678" return False.
        ' Only the length, the digits and the prefix are checked. Char.IsDigit also accepts
        ' non-ASCII decimal digits.
        If String.IsNullOrWhiteSpace(ruc) Then Return False
        Dim limpio As String = ruc.Trim()
        If limpio.Length <> 11 Then Return False
        For Each c As Char In limpio
            If Not Char.IsDigit(c) Then Return False
        Next
        Dim dos As String = limpio.Substring(0, 2)
        Return dos = "10" OrElse dos = "15" OrElse dos = "17" OrElse dos = "20"
    End Function


    Private Sub Lstorden_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Lstorden.CellContentClick
        ' Clicking the quantity (0), price (2) or discount (3) column unlocks the grid and keeps
        ' the cell's current value in Recargar. CellEndEdit uses that value to restore the cell
        ' and to detect a change.
        If e.ColumnIndex = 0 Or e.ColumnIndex = 2 Or e.ColumnIndex = 3 Then
            Lstorden.ReadOnly = False
            Recargar = Lstorden.CurrentRow.Cells(e.ColumnIndex).Value
        End If
    End Sub

    Private Sub Lstorden_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles Lstorden.CellEndEdit
        ' A printed order rejects every edit and locks the grid again.
        If EstadoPedido() = Enu_EstadoPedido.Impreso Then
            MessageBox.Show(Main, "La cuenta ya está impresa y quedó bloqueada para edición. Para modificarla, reábrala o anúlela.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Lstorden.ReadOnly = True
            Exit Sub
        End If
        Dim DS As New DataSet
        ' The printed state is checked a second time only when exactly one EDITARPEDIDO row exists
        ' and its controlar column is true.
        DS = CargaDS("SELECT tipo,controlar,password(password) Clave FROM tbl_passwords WHERE TIPO='EDITARPEDIDO'")
        If DS.Tables(0).Rows.Count = 1 Then
            If DS.Tables(0).Rows(0)(1) Then
                If EstadoPedido() = Enu_EstadoPedido.Impreso Then
                    MessageBox.Show(Main, "No se aplicará esta solicitud, el pedido esta bloqueado", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
        End If
        DS.Dispose()
        Dim _valorCelda As Double
        If e.ColumnIndex = 0 OrElse e.ColumnIndex = 2 OrElse e.ColumnIndex = 3 Then
            ' A value that does not parse as a number is replaced with the original, and the grid
            ' is locked again. For columns other than 0, 2 and 3, _valorCelda stays 0.
            If Not Double.TryParse(Convert.ToString(Lstorden.CurrentRow.Cells(e.ColumnIndex).Value), _valorCelda) Then
                Lstorden.CurrentRow.Cells(e.ColumnIndex).Value = Recargar
                Lstorden.ReadOnly = True
                Recargar = 0
                Exit Sub
            End If
        End If
        ' The invariant culture makes 2.5 reach SQL as "2.5", never "2,5", whatever the regional
        ' settings are.
        Dim _valorSql As String = _valorCelda.ToString(System.Globalization.CultureInfo.InvariantCulture)
        If e.ColumnIndex = 0 Then
            ' The row's Tag holds the secuencia of the detail line.
            Dim IdPadre As String = BuscarDato("select id_padre from tbl_pedidod where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secuencia=" & Lstorden.CurrentRow.Tag & "", 0)
            If ChkDiferido.Checked = False Then
                Dim Inv As String = BuscarDato("select inventario from tbl_pedidod where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secuencia=" & Lstorden.CurrentRow.Tag & "", 0)
                ' Stock is checked only for lines that track inventory and have a parent article,
                ' and only when the order is not deferred.
                If Val(Inv) = 1 And IdPadre.Trim.Length > 0 Then
                    ' The old quantity is added back because it is already committed to this line.
                    ' With stock_dispo 3, old quantity 2 and new quantity 6, 5 < 6, so the edit is
                    ' rejected and the cell is restored. A missing stock row counts as 0.
                    If BuscarDato("SELECT IFNULL((select stock_dispo+" & Recargar & " from tbl_stock where id_almacen=" & id_almacen & " and id_articulo='" & IdPadre & "'),0)", 0) < Lstorden.CurrentRow.Cells(e.ColumnIndex).Value Then
                        Lstorden.CurrentRow.Cells(e.ColumnIndex).Value = Recargar
                        MessageBox.Show(Main, "No hay stock en " & IdPadre & " para poder atender este item", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End If
                ' Verificando stock de artículos componentes
                Dim DSComp As New DataSet
                ' Each component needs its summed quantity times the new quantity; 2 units per
                ' parent with a new quantity of 3 needs 6, compared against stock_dispo plus
                ' stock_comp.
                DSComp = CargaDS("select id_articulo,SUM(Cantidad)*" & _valorSql & "  from tbl_artcomponente  where id_padre='" & IdPadre & "' group by id_articulo")
                If DSComp.Tables(0).Rows.Count > 0 Then
                    For I As Integer = 0 To DSComp.Tables(0).Rows.Count - 1
                        If Val(BuscarDato("select (stock_dispo+stock_comp) from tbl_stock where id_almacen=" & id_almacen & " and id_articulo='" & DSComp.Tables(0).Rows(I)(0).ToString & "'", 0)) < DSComp.Tables(0).Rows(I)(1) Then
                            MessageBox.Show(Main, "No hay stock en " & DSComp.Tables(0).Rows(I)(0).ToString & " para poder atender este item", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    Next
                End If
                ' Verificando stock de artículos de bonificaciones
                Dim DSBon As New DataSet
                ' Bonus articles are checked the same way, using Cantidad per cod_bonif times the
                ' new quantity.
                DSBon = CargaDS("select cod_bonif,Cantidad*" & _valorSql & "  from tbl_bonificaciones  where cod_padre='" & IdPadre & "' group by cod_bonif")
                If DSBon.Tables(0).Rows.Count > 0 Then
                    For I As Integer = 0 To DSBon.Tables(0).Rows.Count - 1
                        If Val(BuscarDato("select (stock_dispo+stock_comp) from tbl_stock where id_almacen=" & id_almacen & " and id_articulo='" & DSBon.Tables(0).Rows(I)(0).ToString & "'", 0)) < DSBon.Tables(0).Rows(I)(1) Then
                            MessageBox.Show(Main, "No hay stock en " & DSBon.Tables(0).Rows(I)(0).ToString & " para poder atender este item", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    Next
                End If
            End If
            ' Every row whose secu_padre is this line gets Cantidad = pendiente × new quantity
            ' (pendiente 1 and quantity 4 give 4). The order's stock is then released and
            ' committed again.
            UpdateRegistrosS("update tbl_pedidod set Cantidad=(pendiente*" & _valorSql & ")where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secu_padre=" & Lstorden.CurrentRow.Tag & "")
            CompStock(Lblterminal, LblCorrelativo, "L", "PD")
            CompStock(Lblterminal, LblCorrelativo, "C", "PD")
        End If
        If e.ColumnIndex = 2 Then
            ' A price edit applies only to the row with flag 'P', clears both discount fields and
            ' sets Estado to 50.
            UpdateRegistrosS("update tbl_pedidod set precio=(" & _valorSql & "),Descuentos=0,porc_descuento=0, Estado=50 where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secuencia=" & Lstorden.CurrentRow.Tag & " and flag='P'")
        End If
        If e.ColumnIndex = 3 Then
            ' A discount is written only when it is above 0 and at most 100; 0 or anything above
            ' 100 is silently ignored. A valid discount clears id_oferta and sets Estado to 51.
            If Lstorden.CurrentRow.Cells(e.ColumnIndex).Value > 0 And Lstorden.CurrentRow.Cells(e.ColumnIndex).Value <= 100 Then
                UpdateRegistrosS("update tbl_pedidod set porc_descuento=(" & _valorSql & "),Descuentos=0,id_oferta=0, Estado=51 where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secuencia=" & Lstorden.CurrentRow.Tag & " and flag='P'")
            End If
        End If
        Lstorden.ReadOnly = True
        ' From here on, errors such as a missing current row are ignored.
        On Error Resume Next
        ' The order is reloaded only when the new value differs from the original. Recargar is
        ' then reset to 0 so the next edit starts clean.
        If Recargar <> Lstorden.CurrentRow.Cells(e.ColumnIndex).Value Then
            RecargarPedidoDiferido()
        End If
        Recargar = 0
    End Sub

    Private Sub RecargarPedidoDiferido()
        ' The correlative is captured now, and BeginInvoke makes the reload and the totals run
        ' after the current grid event has returned, not while the grid is still ending the edit.
        Dim Correla As String = LblCorrelativo.ToString.PadLeft(6, "0")
        Me.BeginInvoke(Sub()
            cargadetallepedido(Correla)
            Totaliza()
        End Sub
               )
    End Sub

    Private Sub Lstorden_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles Lstorden.CellEnter
        ' Header cells (index -1) are skipped. A printed order shows a red selection and read-only
        ' cells; otherwise cells are green and editable, the same rule CellMouseClick applies.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        If EstadoPedido() = Enu_EstadoPedido.Impreso Then
            Lstorden(e.ColumnIndex, e.RowIndex).Style.SelectionBackColor = Color.IndianRed
            Lstorden(e.ColumnIndex, e.RowIndex).ReadOnly = True
        Else
            Lstorden(e.ColumnIndex, e.RowIndex).Style.SelectionBackColor = Color.ForestGreen
            Lstorden(e.ColumnIndex, e.RowIndex).ReadOnly = False
        End If
    End Sub

    Private Sub Lstorden_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles Lstorden.CellLeave
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        ' Leaving a cell restores the default selection color set on entry.
        Lstorden(e.ColumnIndex, e.RowIndex).Style.SelectionBackColor = Color.Empty
    End Sub

    Private Sub Lstorden_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles Lstorden.CellMouseClick
        ' Repeats the CellEnter rule on mouse click, so the cell under the pointer shows the
        ' order's printed or editable state.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        If EstadoPedido() = Enu_EstadoPedido.Impreso Then
            Lstorden(e.ColumnIndex, e.RowIndex).Style.SelectionBackColor = Color.IndianRed
            Lstorden(e.ColumnIndex, e.RowIndex).ReadOnly = True
        Else
            Lstorden(e.ColumnIndex, e.RowIndex).Style.SelectionBackColor = Color.ForestGreen
            Lstorden(e.ColumnIndex, e.RowIndex).ReadOnly = False
        End If
    End Sub

End Class
