Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Web.WebView2.Core
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports UblLarsen.Ubl2

Partial Public Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent


    ''' <summary>
    ''' The Delete key removes the selected order line after a chain of guards, each returning
    ''' before any database change. A printed order is refused, and so is an order that already has
    ''' a sale. In authorization mode only a request is filed. Otherwise local permission and a
    ''' confirmation are needed before rows are deleted.
    ''' </summary>
    Private Sub Lstorden_KeyDown(sender As Object, e As KeyEventArgs) Handles Lstorden.KeyDown
        If e.KeyCode = Keys.Delete Then
          If Lstorden.CurrentRow Is Nothing Then Return
          If EstadoPedido() = Enu_EstadoPedido.Impreso Then
                MessageBox.Show(Main, "La cuenta ya está impresa y quedó bloqueada para edición. " & _
                                "Para modificarla, reábrala o anúlela.", _
                                "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' ValidaPagoParcial shows its own message. True means a sale already references this
            ' order.
            If ValidaPagoParcial() Then
                Exit Sub
            End If
            ' In authorization mode the line is not deleted here. A request is recorded, and the
            ' line is then set to estado=1 while it waits for approval.
            If AutorizacionesPedido.AutorizacionesActivas() Then
                ' The row Tag holds the line's secuencia. Val yields 0 for a non-numeric Tag, and
                ' then the lookup below finds no row.
                Dim secuenciaItem As Integer = Val(Lstorden.CurrentRow.Tag.ToString())
                Dim sqlItem As String = "select concat(d.id_articulo,' - ',a.Descripcion) art, d.Cantidad, d.Precio " &
                    "from tbl_pedidod d inner join tbl_articulos a on d.id_articulo=a.id " &
                    String.Format("where d.id_terminal={0} and d.id_venta={1} and d.secuencia={2}", Conexion.Lblterminal, Conexion.LblCorrelativo, secuenciaItem)
                Dim dsItem As DataSet = BDTools.CargaDS(sqlItem)
                ' If the line is not found in tbl_pedidod, no request is sent and nothing changes.
                If dsItem Is Nothing OrElse dsItem.Tables.Count = 0 OrElse dsItem.Tables(0).Rows.Count = 0 Then
                    Return
                End If
                Dim itemDesc As String = dsItem.Tables(0).Rows(0)("art").ToString()
                Dim itemQty As Double = Val(dsItem.Tables(0).Rows(0)("Cantidad").ToString())
                Dim itemPrice As Double = Val(dsItem.Tables(0).Rows(0)("Precio").ToString())
                dsItem.Dispose()
                If MessageBox.Show(Main, String.Format("Se solicitará autorización para ELIMINAR:{0}{1}{2}" & "¿Continuar?", ChrW(13) & ChrW(10), itemDesc, ChrW(13) & ChrW(10)), "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return
                End If
                AutorizacionesPedido.SolicitarAccion("ELIMINACION", Conexion.Lblterminal, Conexion.LblCorrelativo, secuenciaItem, itemDesc, itemQty, itemPrice)
                BDTools.UpdateRegistrosS(String.Format("update tbl_pedidod set estado=1 where id_terminal={0} and id_venta={1} and secuencia={2}", Conexion.Lblterminal, Conexion.LblCorrelativo, secuenciaItem))
                ' The detail reload takes the correlativo padded to six digits, e.g. 45 becomes
                ' "000045".
                BDTools.cargadetallepedido(Conexion.LblCorrelativo.ToString.PadLeft(6, "0"))
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Eliminación pendiente de autorización (web o aprobación local de Gerencia).", MessageBoxEffects.MessageType.Warning)
                Return
            End If
            ' validaEliminaciondeitem asks AutorizacionService for ANULARITEMPEDIDO. A denial ends
            ' the handler here.
            If validaEliminaciondeitem() Then
            Else
                Exit sub
            End If
            If MessageBox.Show(Main, "Desea anular el item?", "Prirorio Negocios", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                ' The flag chooses what is deleted. "P" deletes the rows whose secu_padre equals
                ' the selected secuencia. "V" deletes the selected line itself, but only when its
                ' estado is 0, 1 or 4. Any other flag deletes nothing, though the stock calls
                ' still run.
                Dim estado As String = Conexion.BuscarDato("select flag from tbl_pedidod where id_terminal=" & Conexion.Lblterminal & " and id_venta=" & Conexion.LblCorrelativo & " and secuencia=" & Lstorden.CurrentRow.Tag & " ", 0)
                ' CompStock runs with "L" before the delete and with "C" after the reload and
                ' Totaliza. This brackets the change to the order's lines, so keep new steps
                ' inside that pair.
                Conexion.CompStock(Conexion.Lblterminal, Conexion.LblCorrelativo, "L", "PD")
                If estado = "P" Then
                    BDTools.UpdateRegistrosS("delete from tbl_pedidod where id_terminal=" & Conexion.Lblterminal & " and id_venta=" & Conexion.LblCorrelativo & " and secu_padre='" & Lstorden.CurrentRow.Tag & "' ")
                ElseIf estado = "V" Then
                    BDTools.UpdateRegistrosS("delete from tbl_pedidod where id_terminal=" & Conexion.Lblterminal & " and id_venta=" & Conexion.LblCorrelativo & " and secuencia=" & Lstorden.CurrentRow.Tag & " and estado in (0,1,4)")
                End If

                BDTools.cargadetallepedido(Conexion.LblCorrelativo.ToString.PadLeft(6, "0"))
                ' Totaliza must follow the reload so the totals count only the remaining lines.
                Totaliza()
                Conexion.CompStock(Conexion.Lblterminal, Conexion.LblCorrelativo, "C", "PD")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The request text has the form "Eliminar: 2 x Product", built from the grid cells. A missing
    ''' column or null cell leaves it empty, and the permission is still asked.
    ''' </summary>
    Public Function validaEliminaciondeitem() As Boolean
        Dim itemDescripcion As String = ""
        Try
            If Lstorden.CurrentRow IsNot Nothing Then
                itemDescripcion = "Eliminar: " & Lstorden.CurrentRow.Cells("Cantidad").Value.ToString().Trim() & " x " & Lstorden.CurrentRow.Cells("Descripcion").Value.ToString().Trim()
            End If
        Catch
        End Try
        Return AutorizacionService.Pedir("ANULARITEMPEDIDO", ReferenciaPedido(), itemDescripcion)
    End Function

    ''' <summary>
    ''' The reference has the form "PD ttt-cccccc", e.g. terminal 1 and correlativo 45 give "PD
    ''' 001-000045". Any exception yields "".
    ''' </summary>
    Private Function ReferenciaPedido() As String
        Try
            Return "PD " & Conexion.Lblterminal.ToString.PadLeft(3, "0") & "-" & Conexion.LblCorrelativo.ToString.PadLeft(6, "0")
        Catch
            Return ""
        End Try
    End Function

    Private Sub TxtidVen_GotFocus(sender As Object, e As EventArgs) Handles TxtIdVen.GotFocus
    End Sub

    ''' <summary>
    ''' F1 opens Buscar in "Vendedor" mode. LastControl tells the dialog which control receives the
    ''' chosen id.
    ''' </summary>
    Private Sub TxtidVen_KeyDown(sender As Object, e As Windows.Forms.KeyEventArgs) Handles TxtIdVen.KeyDown
        If e.KeyCode = Keys.F1 Then
            LastControl = Me.TxtIdVen
            Buscar.Tag = "Vendedor"
            Buscar.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Every keystroke looks up the seller id, and exactly one row counts as found. Query errors
    ''' are logged and handled like "not found", which clears the name and disables TextBox1, the
    ''' item entry box. When found, Cabecera runs and focus moves on.
    ''' </summary>
    Private Sub TxtidVen_TextChanged(sender As Object, e As EventArgs) Handles TxtIdVen.TextChanged

        If TxtIdVen.Text.Trim.Length > 0 Then
            Dim encontrado As Boolean = False
            Dim nombreVende As String = ""
            Try
                Dim dtVendedor As DataTable = DatabaseHelper.ExecuteQuery(
                    "SELECT Nombres FROM tbl_usuarios WHERE id = @id",
                    New MySqlParameter("@id", TxtIdVen.Text.Trim()))
                If dtVendedor IsNot Nothing AndAlso dtVendedor.Rows.Count = 1 Then
                    encontrado = True
                    nombreVende = Convert.ToString(dtVendedor.Rows(0)(0))
                End If
            Catch ex As Exception
                EventLogHelper.LogError("DocumentoEmis.TxtidVen_TextChanged", ex, TxtIdVen.Text)
            End Try

            If encontrado Then
                LblVendedor.Text = nombreVende
                Me.TextBox1.Enabled = True
                Cabecera()
                ' An empty customer document sends focus to TxtRuc. A numeric zero document such
                ' as "0" leaves focus where it is. Anything else moves focus to item entry.
                If TxtRuc.Text.Trim().Length > 0 Then
                    If IsNumeric(TxtRuc.Text) AndAlso Val(TxtRuc.Text) = 0 Then
                    Else
                        TextBox1.Focus()
                    End If
                Else
                    TxtRuc.Focus()
                End If

            Else
                LblVendedor.Text = ""
                Me.TextBox1.Enabled = False
            End If
        Else
            LblVendedor.Text = ""
            Me.TextBox1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' A red label marks an invalid customer or seller, so typing an item pulls focus back there.
    ''' The article search runs in restaurant mode (ModoTrabajo=1) and again when scaner is set, as
    ''' two separate checks.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

        If LblClie.BackColor = Color.Red Then
            TxtRuc.Focus()
        End If

        If LblVendedor.BackColor = Color.Red Then
            TxtIdVen.Focus()
        End If

        If BDTools.ModoTrabajo = 1 Then
            ArticulosLoadSearchingHand(TextBox1.Text)
        End If

        If scaner = True Then
            ArticulosLoadSearchingHand(TextBox1.Text)
        End If
    End Sub

    ''' <summary>
    ''' Header clicks have RowIndex -1 and are ignored. ItemSec keeps the selected line's secuencia
    ''' for the edit actions.
    ''' </summary>
    Private Sub Lstorden_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Lstorden.CellClick
        If e.RowIndex < 0 OrElse Lstorden.CurrentRow Is Nothing Then Exit Sub
        ItemSec = Lstorden.CurrentRow.Tag

        Try
            ' Find with False searches only FLPOrdenes' direct children. The edit menu loads only
            ' if CmdBonificarTool is not there yet, so repeated clicks don't reload it.
            If Me.FLPOrdenes.Controls.Find("CmdBonificarTool", False).Length = 0 Then
                MenuEdicion.CargaEdiciones()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("DocumentoEmis.Lstorden_CellClick", ex, Nothing)
        End Try
    End Sub

    Private Sub Lstorden_SelectionChanged(sender As Object, e As EventArgs) Handles Lstorden.SelectionChanged
        ' Each refresh has its own Try, so a failure in one does not skip the other. Errors are
        ' ignored.
        Try : MenuEdicion.ActualizarBotonModificadores() : Catch : End Try
        Try : MenuEdicion.ActualizarBotonCorregirBonif() : Catch : End Try
    End Sub
    ''' <summary>
    ''' The warehouse id lookup has no Try, so query errors reach the caller. On exactly one row,
    ''' the label turns yellow, id_almacen takes the typed id and Cabecera is rebuilt. Otherwise the
    ''' label is cleared and reset to Label1's color.
    ''' </summary>
    Private Sub TxtAlm_TextChanged_1(sender As Object, e As EventArgs) Handles TxtAlm.TextChanged

        If TxtAlm.Text.Trim.Length = 0 Then
            LblAlm.Text = ""
            LblAlm.BackColor = Label1.BackColor
        Else
            Dim dtAlmacen As DataTable = DatabaseHelper.ExecuteQuery(
                "select descripcion from tbl_almacenes where id=@id",
                New MySqlParameter("@id", TxtAlm.Text.Trim()))
            If dtAlmacen IsNot Nothing AndAlso dtAlmacen.Rows.Count = 1 Then
                LblAlm.Text = dtAlmacen.Rows(0)(0).ToString
                id_almacen = TxtAlm.Text
                LblAlm.BackColor = Color.Yellow

                Cabecera()
            Else
                LblAlm.Text = ""
                LblAlm.BackColor = Label1.BackColor
            End If
        End If
    End Sub

    Private Sub DocumentoEmis_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim rgn As Region = New Region(New Rectangle(0, 0, ClientRectangle.Width, ClientRectangle.Height))
        ' The size grip is a tolerance-by-tolerance square at the bottom-right corner. It is
        ' recomputed on every resize, and Invalidate repaints it.
        sizeGripRectangle = New Rectangle(ClientRectangle.Width - tolerance, ClientRectangle.Height - tolerance, tolerance, tolerance)
        rgn.Exclude(sizeGripRectangle)
        rgn.Dispose()
        Invalidate()
    End Sub

    Private Sub btncliente_Click(sender As Object, e As EventArgs) Handles btncliente.Click
        ClienteAdd.Tag = "Form"
        ' The document type comes first from an existing client with this RUC, or 0 if there is
        ' none. Length then overrides it: 11 characters gives 6 and 8 gives 1. A third branch sets
        ' 0 only when no type is known.
        Dim dtTipo As DataTable = DatabaseHelper.ExecuteQuery(
            "Select ifnull((select id_tipdoc from tbl_clientes where ruc=@ruc),0)",
            New MySqlParameter("@ruc", Me.TxtRuc.Text))
        ClienteAdd.CboTipo.SelectedValue = If(dtTipo IsNot Nothing AndAlso dtTipo.Rows.Count > 0, dtTipo.Rows(0)(0).ToString(), "0")
        ClienteAdd.TxtRuc.Text = Me.TxtRuc.Text
        If TxtRuc.Text.Trim.Length = 11 Then
            ClienteAdd.CboTipo.SelectedValue = 6
        ElseIf TxtRuc.Text.Trim.Length = 8 Then
            ClienteAdd.CboTipo.SelectedValue = 1
        ElseIf dtTipo Is Nothing OrElse dtTipo.Rows.Count = 0 OrElse dtTipo.Rows(0)(0).ToString() = "0" Then
            ClienteAdd.CboTipo.SelectedValue = 0 ' Documento
        End If
        ClienteAdd.ShowDialog()
    End Sub

    Private Sub btnaddorder_Click(sender As Object, e As EventArgs) Handles btnaddorder.Click
        ' Restaurant mode lists pending orders instead of opening a new one.
        If BDTools.ModoTrabajo = 1 Then
            CargaPedidosPendientes()
        Else
            NuevaOrden()
        End If
    End Sub

    ' Valida que no exista una venta emitida para el pedido antes de intentar Eliminarlo
    Function ValidaPagoParcial() As Boolean
        ' The match is on comentarios exactly equal to "Pedido:ttt-cccccc", e.g.
        ' "Pedido:001-000045". Any matching sale returns True, meaning deletion is blocked, after
        ' showing the message.
        Dim ds As New DataSet
        ds = CargaDS("select id_venta, tipdoc,Cliente from tbl_ventah where comentarios='Pedido:" & Conexion.Lblterminal.ToString.PadLeft(3, "0") & "-" & Conexion.LblCorrelativo.ToString.PadLeft(6, "0") & "'")

        If ds.Tables(0).Rows.Count > 0 Then
            MessageBox.Show(Main, "El pedido ya tiene un comprobante de pago generado con pagos parciales o totales. No es posible eliminar el pedido", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Cancelling the whole order passes its guards in this order: an issued sale, collected money,
    ''' authorization mode, local permission, then confirmation. After that, the order is zeroed
    ''' rather than removed.
    ''' </summary>
    Private Sub btnDelorder_Click(sender As Object, e As EventArgs) Handles btnDelorder.Click

        If ValidaPagoParcial() Then Exit Sub

        ' Amarre pedido ↔ factura: un pedido facturado con cobros asociados (anticipo
        ' directo o pagos a la factura emitida) solo puede revertirse con Nota de Crédito,
        ' nunca se anula suelto (no dejaria el comprobante fiscal emitido con el dinero cobrado).
        Try
            ' This sums advances for the order and payments made to its sale, matched by
            ' comentarios. Either positive amount blocks cancellation. If a query or
            ' CInt(LblNro.Text) throws, the empty Catch skips this check and the flow continues.
            Dim adelantosPed As Decimal = CDbl(Val(Conexion.BuscarDato(String.Format("SELECT IFNULL(SUM(Monto),0) FROM tbl_pagoacuenta WHERE id_terminal={0} AND Pedido={1}", LblNro.Text, Conexion.LblCorrelativo), 0)))
            ' Here the terminal comes from LblNro, e.g. "1" and correlativo 45 give
            ' "Pedido:001-000045".
            Dim comentPed As String = String.Format("Pedido:{0}-{1}", CInt(LblNro.Text).ToString.PadLeft(3, "0"), Conexion.LblCorrelativo.ToString.PadLeft(6, "0"))
            Dim pagosPed As Decimal = CDbl(Val(Conexion.BuscarDato("SELECT IFNULL(SUM(p.Pago),0) FROM tbl_pagos p  INNER JOIN tbl_ventah v ON v.id_terminal=p.id_terminal AND v.id_venta=p.Id_venta AND v.tipdoc=p.tipdoc " & String.Format(" WHERE v.comentarios='{0}'", comentPed), 0)))
            If adelantosPed > 0 OrElse pagosPed > 0 Then
                Dim detalleCobros As String = ""
                If adelantosPed > 0 Then detalleCobros &= String.Format("   • Anticipos (pago a cuenta): S/ {0:N2}", adelantosPed) & ChrW(13) & ChrW(10)
                If pagosPed > 0 Then detalleCobros &= String.Format("   • Pagos a la factura emitida: S/ {0:N2}", pagosPed) & ChrW(13) & ChrW(10)
                MessageBox.Show(Main, "Este pedido tiene cobros asociados y no puede anularse directamente:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & detalleCobros & ChrW(13) & ChrW(10) & "Para anularlo correctamente debe emitirse una NOTA DE CRÉDITO que reverse el comprobante.", "No se puede anular", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Catch
        End Try

        If AutorizacionesPedido.AutorizacionesActivas() Then
            ' This looks for a whole-order request (Sec=0, tipo ANULACION). A "Pendiente" one
            ' stops a duplicate. Appending "" turns Nothing into "".
            Dim estadoSolicitud As String = (Conexion.BuscarDato(String.Format("SELECT ifnull(Estado,'') FROM tbl_autorizaciones WHERE Serie={0} AND Pedido={1} AND Sec=0 AND tipo='ANULACION'", LblNro.Text, Conexion.LblCorrelativo), 0) & "").ToString()
            If estadoSolicitud = "Pendiente" Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ya hay una solicitud de anulación pendiente para este pedido.", MessageBoxEffects.MessageType.Warning)
                Return
            End If
            If MessageBox.Show(Main, String.Format("Se solicitará autorización para ANULAR el pedido {0}.{1}" & "¿Continuar?", Conexion.LblCorrelativo, ChrW(13) & ChrW(10)), "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                Return
            End If
            Dim supTotal As Double = Val(Conexion.BuscarDato(String.Format("SELECT ifnull(Venta,0) FROM tbl_pedidoh WHERE id_terminal={0} AND id_venta={1}", LblNro.Text, Conexion.LblCorrelativo), 0))
            ' The whole-order request uses secuencia 0 and quantity 1, with the order's Venta
            ' total as price.
            AutorizacionesPedido.SolicitarAccion("ANULACION", CInt(LblNro.Text), Conexion.LblCorrelativo, 0, String.Format("Anulación total del pedido {0}-{1}", LblNro.Text, Conexion.LblCorrelativo), 1, supTotal)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Anulación pendiente de autorización (web o aprobación local de Gerencia).", MessageBoxEffects.MessageType.Warning)
            Return
        End If

        ' Outside authorization mode, local permission ANULARPEDIDO is required.
        If AutorizacionService.Pedir("ANULARPEDIDO", ReferenciaPedido(), "Anular el pedido completo") Then Else Exit sub

        If MessageBox.Show(Main, "Desea anular el pedido " & Conexion.LblCorrelativo & " de todas formas?", "Prirorio Negocios", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
            ' Estado anterior del pedido para la auditoría.
            Dim estadoAnterior As String = Conexion.BuscarDato(String.Format("SELECT IFNULL(estado,'') FROM tbl_pedidoh WHERE id_terminal={0} AND id_venta={1}", LblNro.Text, Conexion.LblCorrelativo), 0) & ""
            AuditoriaAnulaciones.LogAnulacionPedido(LblNro.Text, Conexion.LblCorrelativo, estadoAnterior)
            ' Stock is released before the rows are zeroed. Restaurant mode also frees the table
            ' with code 99.
            Conexion.CompStock(Conexion.Lblterminal, Conexion.LblCorrelativo, "L", "PD")
            If BDTools.ModoTrabajo = 1 Then BDTools.LiberarMesaDePedido(LblNro.Text, Conexion.LblCorrelativo, 99)

            BDTools.UpdateRegistrosS("delete from tbl_compromisostock where id_terminal=" & LblNro.Text & " and id_correlativo=" & Conexion.LblCorrelativo & " and tipdoc='" & TipDoc & "'")
            ' Lines and header are kept with estado 99 and all amounts zeroed, so the order number
            ' stays used. The order's advance payments and authorizations are deleted.
            BDTools.UpdateRegistrosS("update tbl_Pedidod set estado=99, Cantidad=0, precio=0,precioO=0,subtotal=0,impuestos=0,porc_descuento=0,descuentos=0,total=0,venta=0 where id_terminal=" & LblNro.Text & " and id_venta=" & Conexion.LblCorrelativo & " ")
            BDTools.UpdateRegistrosS("update tbl_Pedidoh set estado=99,subtotal=0,impuestos=0,pago=0,descuentos=0,total=0,venta=0 where id_terminal=" & LblNro.Text & " and id_venta=" & Conexion.LblCorrelativo & " ")
            BDTools.UpdateRegistrosS("delete from tbl_pagoacuenta where id_terminal=" & LblNro.Text & " and pedido=" & Conexion.LblCorrelativo & "")

            ' Al anular el pedido se libera toda autorización asociada.
            BDTools.UpdateRegistrosS("DELETE FROM tbl_autorizaciones WHERE  Serie=" & LblNro.Text & " AND Pedido=" & Conexion.LblCorrelativo & "")


            ' The order or table list is rebuilt, editing is disabled, the ticket is cleared with
            ' "03" and the pending orders are shown again.
            FLPOrdenes.Controls.Clear()
            If BDTools.ModoTrabajo = 1 Then
                MesasLoad()
            Else
                BDTools.OrdenesLoad("")
            End If

            HabilitaObjetos(False)
            HabilitaEdicion(False)
            TicketClear("03")
            CargaPedidosPendientes()
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles btnToolsOrder.Click
        Cabecera()
        MenuEdicion.CargaEdiciones()
    End Sub

    Private Sub btnAnticipoOrder_Click(sender As Object, e As EventArgs) Handles btnAnticipoOrder.Click
        ValidarTarjeta.ShowDialog()
    End Sub

    Private Sub btnValidaPromo_Click(sender As Object, e As EventArgs) Handles btnValidaPromo.Click
        ' VerificarCaja must pass before any payment on account.
        If Not VerificarCaja() Then Exit Sub

        Dim anticipo As Double = Conexion.BuscarDato("SELECT Anticipos FROM TBL_EMPRESA WHERE ESTADO=1", 0)

        ' Payments on account are allowed only when the active company has Anticipos=1.
        ' EditaHeader runs first.
        If anticipo = 1 Then
            EditaHeader()

            ' The balance is LblMonto minus LblAnticipos, converted from label text, e.g. 150 - 50
            ' = 100, which goes to Acuenta. Zero or less stops here.
            If LblMonto.Text - LblAnticipos.Text <= 0 Then
                MessageBox.Show(Main, "No hay saldo por cobrar", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' An invoice needs an 11-character RUC and a client id above 0 in LblClie.Tag.
            ' Otherwise the RUC is cleared for re-entry.
            If optFac.Checked = True Then
                If TxtRuc.Text.Trim.Length <> 11 Then
                    MessageBox.Show(Main, "Hay un error en el cliente", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    TxtRuc.Text = ""
                    TxtRuc.Focus()
                    Exit Sub
                End If
                If Val(LblClie.Tag) <= 0 Then
                    MessageBox.Show(Main, "Hay un error en el cliente", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    TxtRuc.Text = ""
                    TxtRuc.Focus()
                    Exit Sub
                End If
            End If

            Acuenta.LblTotal.Text = LblMonto.Text - LblAnticipos.Text
            Acuenta.ShowDialog()
        Else
            MessageBox.Show(Main, "No se puede hacer pagos a cuenta para esta Empresa", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Printing first confirms the bonuses, which can cancel the print, and applies the authorized
    ''' bonus. It then sends the order to print and, in normal mode only, queues one PDF copy for
    ''' mail.
    ''' </summary>
    Public Sub PrinttoOrder()

        Dim terminal As Integer = Val(Conexion.Lblterminal.ToString)
        Dim correlativo As Integer = Val(Conexion.LblCorrelativo.ToString)

        ' Bonificación: confirmar las bonificaciones del pedido antes de imprimir.
        If Not frmConfirmarBonificaciones.Confirmar(Main, terminal, correlativo, "PD " & terminal.ToString.PadLeft(3, "0") & "-" & correlativo.ToString.PadLeft(6, "0")) Then Return

        ' Promociones con bonificación: aplicar la bonificación autorizada antes de imprimir.
        BonifAut.Autorizar(terminal, correlativo)

        InvocaImpresiones.MandaImpresionComprobantes("PD", Conexion.Lblterminal, Conexion.LblCorrelativo, "",True)

        ' Copia del pedido en PDF para correo (cola tbl_updatefiles).
        ' Solo en modo normal (ModoTrabajo=0); en modo Restaurante no aplica.
        Try
            If BDTools.ModoTrabajo <> 0 Then
                EventLogHelper.LogInfo("Pedido sin copia por correo", String.Format("modo_restaurante activo (ModoTrabajo={0}), pedido {1}-{2}", BDTools.ModoTrabajo, Conexion.Lblterminal, Conexion.LblCorrelativo))
            Else
                ' The file name has the form "Orden-001-000045.pdf". A name already in
                ' tbl_updatefiles is not regenerated. A failed generation queues nothing, so the
                ' next print retries it.
                Dim nombreOrden As String = "Orden-" & Conexion.Lblterminal.ToString.PadLeft(3, "0") & "-" & Conexion.LblCorrelativo.ToString.PadLeft(6, "0") & ".pdf"
                If Conexion.VerificarRegistro("select FILENAME from tbl_updatefiles where FILENAME='" & nombreOrden & "'") Then
                    EventLogHelper.LogInfo("Pedido ya tenía copia generada", String.Format("archivo={0} — no se vuelve a encolar", nombreOrden))
                Else
                    Dim ordenPDF As New OrderPDF()
                    If ordenPDF.OrdenPDF() Then
                        BDTools.UpdateRegistrosS("insert ignore into tbl_updatefiles (filename,fecha) values('" & nombreOrden & "', CURRENT_TIMESTAMP)")
                        EventLogHelper.LogInfo("Copia del pedido encolada para correo", String.Format("archivo={0} carpeta={1}", nombreOrden, RutaSunatTempo))
                    Else
                        EventLogHelper.LogInfo("No se pudo generar la copia del pedido", String.Format("archivo={0} — se reintentará al reimprimir", nombreOrden))
                    End If
                End If
            End If
        Catch ex As Exception
            EventLogHelper.LogError("PrinttoOrder: copia por correo del pedido", ex, String.Format("pedido={0}-{1}", Conexion.Lblterminal, Conexion.LblCorrelativo))
        End Try
    End Sub

    Private Sub btnprintOrder_Click(sender As Object, e As EventArgs) Handles btnprintOrder.Click
        PrinttoOrder()
    End Sub

    Private Sub btnListOrders_Click(sender As Object, e As EventArgs) Handles btnListOrders.Click
        CargaPedidosPendientes()
    End Sub

    ''' <summary>
    ''' The tooltip and the flow button each have their own Try, so one failing does not stop the
    ''' other. Each call adds another button to btnListOrders' parent, docked right.
    ''' </summary>
    Private Sub ConfigurarBtnPrintPendientes()
        ' Tooltip del botón de impresión de pedidos pendientes.
        Try
            Dim tip As New ToolTip()
            tip.SetToolTip(btnkey, "Imprimir lista de pedidos pendientes (ticket 80mm)")
        Catch ex As Exception
            EventLogHelper.LogError("ConfigurarBtnPrintPendientes", ex, Nothing)
        End Try

        ' Botón para ver el flujo del pedido, junto a btnListOrders.
        Try
            Dim btnFlujo As New Button() With {
                .Text = "🔗",
                .FlatStyle = FlatStyle.Flat,
                .Dock = DockStyle.Right,
                .Size = New Size(38, 34),
                .Margin = New Padding(0),
                .BackColor = btnListOrders.BackColor,
                .ForeColor = Color.Gainsboro,
                .Cursor = Cursors.Hand,
                .UseVisualStyleBackColor = True,
                .Font = New Font("Segoe UI", 12, FontStyle.Bold)
            }
            btnFlujo.FlatAppearance.BorderSize = 0
            Dim tipFlujo As New ToolTip()
            tipFlujo.SetToolTip(btnFlujo, "Ver flujo del pedido seleccionado")
            AddHandler btnFlujo.Click, AddressOf BtnVerFlujoPedido_Click
            btnListOrders.Parent.Controls.Add(btnFlujo)
        Catch ex As Exception
            EventLogHelper.LogError("BotonFlujoPedido", ex, Nothing)
        End Try
    End Sub

End Class
