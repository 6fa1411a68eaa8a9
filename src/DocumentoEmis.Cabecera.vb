' Runs the header of an order form: it starts a new order on the user's PD terminal, looks up the
' client from the typed document number, saves the header row in tbl_pedidoh, and shows the
' delivery recipient. Control runs from the TxtRuc events into GuardaCab, which fills the client
' fields and calls Cabecera. Cabecera inserts or updates the header once an operator, a seller and
' a client are all present, and then records table tracking in waiter mode. Lblterminal and
' LblCorrelativo identify the order in every query, and LblVendedor.Tag records whether the header
' still needs its first insert ("Nuevo") or only edits ("Editar").
Imports System.Data.OleDb

Imports Qios.DevSuite.Components
Imports Qios.DevSuite.Components.Docking
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Xml.XPath
Imports System.Collections.Generic

Partial Public Class DocumentoEmis
    Inherits DockContent

    ''' <summary>
    ''' In waiter mode (ModoTrabajo 1) this registers the order's table. It adds a tbl_pedidomesa
    ''' row and a tbl_particiones row, and sets the table's estado to 1. Cabecera calls it only
    ''' after the header row is confirmed.
    ''' </summary>
    Private Sub MesaSeguimiento()
        If BDTools.ModoTrabajo = 1 Then
            Dim tb_mesas As New DataSet

            tb_mesas = BdTools.CargaDS("select count(id_terminal) from tbl_pedidomesa where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo)
            ' The count check makes the three statements run only for the first call per terminal
            ' and correlativo, so repeated Cabecera calls add no duplicate rows.
            If tb_mesas.Tables(0).Rows(0)(0) = 0 Then
                BDTools.UpdateRegistrosS("insert into tbl_pedidomesa values(" & Lblterminal & ", " & LblCorrelativo & "," & LblMesa.Text & ",1)")
                BDTools.UpdateRegistrosS("insert into tbl_particiones values(" & LblMesa.Text & "," & Lblterminal & "," & LblCorrelativo & ",1)")
                BDTools.UpdateRegistrosS("update tbl_mesas set estado=1 where id=" & LblMesa.Text)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Prepares the form for a new order on the logged-in user's PD terminal. The correlativo comes
    ''' from the counter that the statement below resyncs.
    ''' </summary>
    Public Sub Ticket(ByVal Tip As String)

        ' Resyncs the counter of each of the user's PD terminals to the highest order number
        ' already saved for it, or 0 if none. The next order is that value plus one, so this must run before the query below
        ' reads correlativo.
        BDTools.UpdateRegistrosS("UPDATE tbl_terminales set correlativo=(Select ifnull((select max(id_venta) from tbl_pedidoh where id_terminal=tbl_terminales.id),0))  where id IN (select id_terminal from tbl_usuterminal where id_usuario='" & TextoSql(_usuarioLogueado) & "' and tipdoc='PD') AND TIPDOC='PD';")

        Dim Tb2 As New DataSet

        Tb2 = BDTools.CargaDS("select id_terminal,correlativo,id_almacen,t.direccion, listprecios, DESCRIPCION from ((tbl_usuarios u inner join tbl_usuterminal s on u.id=s.id_usuario )inner join tbl_terminales t on t.id=s.id_terminal and t.tipdoc=s.tipdoc) where u.id='" & TextoSql(_usuarioLogueado) & "' and s.tipdoc='" & "PD" & "'")

        ' Works only when the user has exactly one PD terminal. With none or several, the form is
        ' left as it was.
        If Tb2.Tables(0).Rows.Count = 1 Then

            FLPOrdenes.Controls.Clear()
            ' "Nuevo" tells Cabecera that the header row has not been inserted yet.
            LblVendedor.Tag = "Nuevo"
            Lstorden.Rows.Clear()

            NombreSucursal = Tb2.Tables(0).Rows(0).Item("descripcion").ToString


            LblMonto.Text = "0.00"
            LblDscto.Text = "0.00"
            LblAnticipos.Text = "0.00"


            ChkDiferido.Checked = False

            ' The default dispatch date is three days from today, left unchecked.
            TxtDesde.Value = DateAdd(DateInterval.Day, 3, Now.Date)
            TxtDesde.Checked = False


            Lblterminal = Tb2.Tables(0).Rows(0)(0).ToString
            ' VB adds the stored counter to 1 as a number, then pads and keeps 7 digits. For
            ' example, counter 41 gives 42, which becomes "0000000000042", which becomes
            ' "0000042".
            LblCorrelativo = Microsoft.VisualBasic.Right("00000000000" & (Tb2.Tables(0).Rows(0)(1).ToString + 1), 7)

            LblNro.Text = Lblterminal
            LblMesa.Text = ""
            LblCor.Text = LblCorrelativo
            id_almacen = Tb2.Tables(0).Rows(0)(2).ToString
            TxtAlm.Text = id_almacen
            ListaPrecios = Tb2.Tables(0).Rows(0).Item(4)
            HabilitaObjetos(True)
            btnDelorder.Enabled = False
            btnAnticipoOrder.Enabled = False
            btnMenuOrder.Enabled = True
            btncliente.Enabled = True
            btnValidaPromo.Enabled = False
            btnprintOrder.Enabled = False
            btnToolsOrder.Enabled = False

            TxtRuc.Text = ""
            TxtIdVen.Text = ""


            'CABECERA VARIIOS PARA MOZO
            If BDTools.ModoTrabajo = 1 Then
                ' LblMesa.Text was emptied above, so on this path TxtRuc stays empty in waiter
                ' mode.
                If LblMesa.Text.Length > 0 Then
                    TxtRuc.Text = LblMesa.Text
                End If
            Else
                ' Setting "0" fires TxtRuc_TextChanged, which runs GuardaCab("0") as a client
                ' lookup.
                TxtRuc.Text = 0
            End If
            TxtIdVen.Text = _usuarioLogueado
        End If

        Tb2.Dispose()

    End Sub

    ''' <summary>
    ''' Puts the form into a state with no active order. The current order lock is released first,
    ''' and its errors are ignored so the reset always continues. Then lines, totals, document type
    ''' options and client inputs are cleared or disabled.
    ''' </summary>
    Public Sub TicketClear(ByVal Tip As String)
        Try
            BloqueoPedido.LiberarActual()
        Catch
        End Try
        FLPOrdenes.Controls.Clear()
        Lstorden.Rows.Clear()

        Lstorden.Enabled = False

        LblMonto.Text = "0.00"
        LblDscto.Text = "0.00"
        LblAnticipos.Text = "0.00"

        ChkDiferido.Checked = False
        TxtDesde.Value = DateAdd(DateInterval.Day, 3, Now.Date)
        TxtDesde.Checked = False

        LblNro.Text = ""
        LblMesa.Text = ""
        LblCor.Text = ""

        TxtAlm.Text = ""
        ListaPrecios = 0

        HabilitaObjetos(True)

        optBol.Checked = False
        optFac.Checked = False
        optBol.Enabled = False
        optFac.Enabled = False
        btnDelorder.Enabled = False
        btnAnticipoOrder.Enabled = False
        btnMenuOrder.Enabled = True
        btnValidaPromo.Enabled = False
        btnprintOrder.Enabled = False
        btnToolsOrder.Enabled = False
        btncliente.Enabled = False
        ' Lblterminal is not cleared, so the price list is reloaded from the last terminal's PD
        ' row. If no row exists, 101 is used, which replaces the 0 set earlier.
        ListaPrecios = BuscarDato("Select ifnull((select listPrecios from tbl_terminales where id=" & Lblterminal & " and tipdoc='" & "PD" & "'),101)", 0)

        ' Emptying TxtRuc when it held text fires TxtRuc_TextChanged, which sets optBol.Checked to
        ' True again.
        TxtRuc.Text = ""
        TxtIdVen.Text = ""

        TxtRuc.Text = ""
        TxtDir.Text = ""
        TxtDis.Text = ""

        TxtRuc.Enabled = False
        TxtIdVen.Enabled = False
        TextBox1.Enabled = False

    End Sub

    Private Sub TxtRuc_Click(sender As Object, e As EventArgs) Handles TxtRuc.Click
        TxtRuc.SelectAll()
    End Sub

    Private Sub TxtRuc_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtRuc.KeyDown
        ' F1 opens the Buscar dialog in "Ruc" mode, with LastControl telling it which box to fill.
        If e.KeyCode = Keys.F1 Then
            LastControl = TxtRuc
            Buscar.Tag = "Ruc"
            Buscar.ShowDialog()
        Else
            If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
                ' Marks deletions as typed input, so the next TextChanged waits for a complete
                ' number.
                _rucTecleado = True
            End If

            ' Enter looks the client up at once, whatever the length. Focus moves on only if a
            ' client was found, and the key is suppressed so the box does not receive it.
            If e.KeyCode = Keys.Enter Then
                _rucTecleado = False
                GuardaCab(TxtRuc.Text)
                If LblClie.Text.Trim.Length > 0 Then
                    TextBox1.Focus()
                End If
                e.SuppressKeyPress = True
            End If

        End If
    End Sub

    Private Sub TxtRuc_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtRuc.KeyPress
        ' Any typed character marks the coming text change as typed.
        _rucTecleado = True
    End Sub

    Private Sub TxtRuc_LostFocus(sender As Object, e As EventArgs) Handles TxtRuc.LostFocus
        ' Leaving the field always runs the lookup on the current text.
        _rucTecleado = False
        GuardaCab(TxtRuc.Text)
    End Sub

    Private Sub TxtRuc_TextChanged(sender As Object, e As EventArgs) Handles TxtRuc.TextChanged
        ' The flag is read and then reset, so only the change that follows a keystroke counts as
        ' typed. Changes made in code, such as from Ticket or the search dialog, look the client
        ' up right away.
        Dim releer As Boolean = _rucTecleado
        _rucTecleado = False
        ' When the box is empty, the client name is cleared and boleta is selected. In waiter mode
        ' the table number is put back into the box, which runs this handler again.
        If TxtRuc.Text.Trim.Length = 0 Then
            LblClie.Text = ""
            If BDTools.ModoTrabajo = 1 Then
                TxtRuc.Text = LblMesa.Text
            End If
            optBol.Checked = True
        Else
            ' An 11-character number while boleta is selected switches to factura.
            If TxtRuc.Text.Trim.Length = 11 And optBol.Checked = True Then
                optFac.Checked = True
            End If

            If releer Then
                ' While typing, the lookup waits for a length of 8 or 11, or for text starting
                ' with "ND". For example, "1234" exits, while "12345678" goes on to GuardaCab.
                Select Case TxtRuc.Text.Trim.Length 'LIMITE DE NUMEROS
                    Case 8, 11
                    Case Else
                        If Microsoft.VisualBasic.Left(TxtRuc.Text, 2) <> "ND" Then Exit Sub
                End Select
            End If

            GuardaCab(TxtRuc.Text)

        End If
    End Sub

    ''' <summary>
    ''' Finds the client by trimmed document number and, on exactly one match, sets the document
    ''' type, client name, price list, payment condition and, for deferred orders, the delivery
    ''' address. Then it saves the header through Cabecera and EditaHeader, pre-fills the delivery
    ''' recipient and refreshes its display.
    ''' </summary>
    Public Sub GuardaCab(ByVal Ruc As String)

        Dim Tb4 As New DataSet

        ' Consulta condicional con validacion de si es Clientes ND busca en tbl_upaises en vez de vw_ubigeo
        If Microsoft.VisualBasic.Left(TxtRuc.Text, 2) = "ND" Then
            ' The "ND" test reads TxtRuc.Text, not the Ruc argument. For these documents, both the
            ' address and district columns take the tbl_upaises name.
            Tb4 = BDTools.CargaDS("select RUC ,c.NOMBRE,p.nombre DIRECCION,p.nombre DISTRITO,id_ubigeo,id_listaprecios lp, id_condpago cp, id_tipdoc   from (tbl_clientes c LEFT join tbl_upaises p on id_ubigeo=id) WHERE ruc='" & TextoSql(Ruc.Trim) & "'")
        Else
            Tb4 = BDTools.CargaDS("select RUC ,NOMBRE,DIRECCION,DISTRITO,id_ubigeo,id_listaprecios lp, id_condpago cp,id_tipdoc  from (tbl_clientes LEFT join vw_ubigeo on id_ubigeo=id) WHERE ruc='" & TextoSql(Ruc.Trim) & "'")
        End If

        ' Zero or duplicate matches both take the not-found branch.
        If Tb4.Tables(0).Rows.Count = 1 Then


            '################### Validación Doc_venta - Tipo Contribuyente ########################
            Dim trimmedRuc As String = Ruc.Trim()

            ' If EsRucContribuyente accepts the number, factura is forced and boleta disabled.
            ' Otherwise a stored id_tipdoc of 6 preselects factura but leaves boleta available,
            ' and any other value selects boleta.
            If EsRucContribuyente(trimmedRuc) Then
                optFac.Checked = True
                If optBol.Enabled Then optBol.Enabled = False
            Else
                If Tb4.Tables(0).Rows(0)("id_tipdoc") = 6 Then
                    optFac.Checked = True
                    optBol.Enabled = True
                Else
                    optBol.Checked = True
                    optBol.Enabled = True
                End If
            End If
            '########################################################

            LblClie.Tag = Tb4.Tables(0).Rows(0)(0).ToString
            LblClie.Text = Tb4.Tables(0).Rows(0)(1).ToString

            ' The client's price list replaces the terminal's only when it is greater than 1.
            ' Values of 0 or 1 keep the current list.
            If Tb4.Tables(0).Rows(0)(5) > 1 Then
                ListaPrecios = Tb4.Tables(0).Rows(0)(5)
            End If
            ' ConPago becomes id_condpago in the header, except for "ND" documents.
            ConPago = Tb4.Tables(0).Rows(0)(6)

            ' For deferred orders, the client's address and district fill only empty fields, so an
            ' address already typed is kept. "VARIOS" is skipped.
            If ChkDiferido.Checked = True Then
                If TxtRuc.Text <> "VARIOS" Then
                    If TxtDir.Text.Trim.Length = 0 Then
                        TxtDir.Text = Tb4.Tables(0).Rows(0)("Direccion").ToString 'Direc_Client
                    End If
                    If TxtDis.Text.Trim.Length = 0 Then
                        TxtDis.Text = Tb4.Tables(0).Rows(0)("Distrito").ToString 'Nombre_Distrito
                    End If
                End If
            End If

            ' TextBox1 is enabled once there is a seller name or at least one order line.
            If LblVendedor.Text.Length > 0 OrElse Lstorden.Rows.Count > 0 Then
                TextBox1.Enabled = True
            End If

            ' Cabecera may insert the header. EditaHeader also runs here, so for orders that are
            ' already saved it runs twice.
            Cabecera()
            EditaHeader()

            ' Cliente seleccionado: pre-crear la entrega con el destinatario del
            ' cliente, para que el delivery arranque precargado. Se cruza
            ' terminal+correlativo del pedido.
            Try
                ' Val gives 0 for text that is not numeric, and that skips the pre-fill. For
                ' example, "0000042" gives 42.
                Dim nTer As Integer = CInt(Val(Lblterminal.ToString()))
                Dim nCor As Integer = CInt(Val(LblCorrelativo.ToString()))
                If nTer > 0 AndAlso nCor > 0 Then
                    DeliveryEntrega.PrefijarEntregaDesdeCliente(nTer, nCor, TxtRuc.Text.Trim())
                End If
            Catch
                ' El pre-prellenado de la entrega es un bonus: nunca bloquea la venta.
            End Try

            RefrescarDestinatario()
        Else
            ' Client not found: the name is cleared, and the item box is disabled only if the
            ' order has no lines.
            LblClie.Text = ""
            If Lstorden.Rows.Count = 0 Then
                TextBox1.Enabled = False
            End If
            optBol.Enabled = True
            optBol.Checked = True
        End If
        Tb4.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the saved estado of this order's header. If no header exists yet it returns 1, so an
    ''' unsaved order counts as new.
    ''' </summary>
    Private Function EstadoPedido() As Integer
        Return BuscarDato("select ifnull((select estado from tbl_pedidoh where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & "),1) p", 0)
    End Function

    ''' <summary>
    ''' In waiter mode only, stamps the logged-in user as the seller. LblVendedor shows the name
    ''' from tbl_vendedores, or the user id if the name is blank or the query fails. The identity is
    ''' then applied to the MySQL connection, and errors from that step are ignored.
    ''' </summary>
    Private Sub SellarOperadorEnPedido()
        If BDTools.ModoTrabajo <> 1 Then Exit Sub
        Dim op As String = If(_usuarioLogueado, "").Trim()
        If op.Length = 0 Then Exit Sub

        TxtIdVen.Text = op
        Try

            Dim nombreV As String = Convert.ToString(BuscarDato(
                "select Nombres from tbl_vendedores where id='" & op.Replace("'", "''") & "' limit 1", 0))
            LblVendedor.Text = If(String.IsNullOrWhiteSpace(nombreV), op, nombreV)
        Catch
            LblVendedor.Text = op
        End Try
        Try
            IdentidadSesion.Establecer(op)
            IdentidadSesion.Aplicar(BDTools.cnMySQL)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Saves the order header after a chain of checks. A printed order is never changed, and the
    ''' client document, seller id, seller name and client name must all be present. A missing
    ''' seller name or client name moves focus to the field to fill. New orders are upserted, and
    ''' saved ones go to EditaHeader.
    ''' </summary>
    Public Sub Cabecera()
        'Modo normal de trabajo y cuando el mozo edita (EstadoPedido <> 2) actualizamos la cabecera

        Dim st As Integer

        ' A header that has not been saved reads as 1, so only a stored Impreso state blocks the
        ' update.
        st = EstadoPedido()


        If st = Enu_EstadoPedido.Impreso Then
            Exit Sub
        Else
            If TxtRuc.Text.Trim.Length = 0 Then
                Exit Sub
            End If

            'Cuando esta en modo mozo, entrara a la primera condicion si es un pedido nuevo (Estado=1)

            SellarOperadorEnPedido()

            If TxtIdVen.Text.ToUpper.Trim.Length = 0 Then
                Exit Sub
            End If

            If LblVendedor.Text.Length = 0 Then
                TxtIdVen.Focus()
                Exit Sub
            End If


            If LblClie.Text.Length = 0 Then
                TxtRuc.Focus()
                Exit Sub
            End If

            ' Ticket sets "Nuevo". It changes to "Editar" only after the inserted row is found.
            If LblVendedor.Tag = "Nuevo" Then

                ' From here to the end of the sub, a failing statement is skipped and the next one
                ' runs. If the header insert fails, LblVendedor.Tag stays Nuevo.
                On Error Resume Next
                ' Buscamos el id_moneda de la lista para pre-cargarla en la cabecera del pedido y evitar registros mal formados de monedas al momento de transmitir
                Dim moneda As Integer = BuscarDato("select id_moneda from tbl_listapreciosh where id=" & ListaPrecios & "", 0)


                ' New rows start with Estado 1, and "ND" documents get payment condition 989
                ' instead of ConPago. If the key already exists, the fields are updated instead:
                ' Tramo2 gets "address|district", and id_vendedor is replaced only when it is
                ' null, blank or '0', so an existing seller is kept.
                BDTools.UpdateRegistrosS("INSERT INTO tbl_pedidoh (id_terminal,id_venta,id_cliente,Cliente,id_usuario,id_almacen,Estado,TipDoc, Id_listaprecios, id_vendedor, diferido,fechadespacho,id_moneda, Id_condPago) " &
                                         "VALUES (" & Lblterminal & "," & LblCorrelativo & ",'" & TextoSql(TxtRuc.Text) & "','" & TextoSql(LblClie.Text.ToUpper) & "'," & IdentidadSesion.UsuarioParaSql() & ",'" & TextoSql(TxtAlm.Text) & "',1,'" & TipDoc & "', " & ListaPrecios & ",'" & TextoSql(TxtIdVen.Text) & "', " & IIf(ChkDiferido.Checked, 1, 0) & ",'" & Format(TxtDesde.Value, "yyyy-MM-dd") & "'," & moneda & "," & (IIf(Microsoft.VisualBasic.Left(TxtRuc.Text, 2) = "ND", 989, ConPago)).ToString & ") " &
                                         "ON DUPLICATE KEY UPDATE id_almacen='" & TextoSql(TxtAlm.Text) & "',ID_CLIENTE='" & TextoSql(TxtRuc.Text) & "',tipdoc='" & TipDoc & "', CLIENTE='" & TextoSql(LblClie.Text.ToUpper) & "',Tramo2='" & TextoSql(TxtDir.Text.ToUpper) & "|" & TextoSql(TxtDis.Text.ToUpper) & "', fechadespacho='" & Format(TxtDesde.Value, "yyyy-MM-dd") & "',id_vendedor=IF(id_vendedor IS NULL OR TRIM(id_vendedor)='' OR id_vendedor='0', '" & TextoSql(TxtIdVen.Text) & "', id_vendedor), diferido=" & IIf(ChkDiferido.Checked, 1, 0) & ", ID_LISTAPRECIOS=" & ListaPrecios & ", id_condpago=" & (IIf(Microsoft.VisualBasic.Left(TxtRuc.Text, 2) = "ND", 989, ConPago)).ToString & "")



                ' UpdateRegistrosS reports a failed insert and raises nothing, so the saved row is
                ' looked up.
                If Not VerificarRegistro("select id_venta from tbl_pedidoh where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo) Then Exit Sub

                ' Runs only once the header row exists, so table tracking never points to a
                ' missing order.
                MesaSeguimiento()
                ' Reloads the pending order list so that it includes this order.
                CargaPedidosPendientes()

                LblVendedor.Tag = "Editar"
            Else
                EditaHeader()
            End If
        End If
    End Sub

    ' ============================================================
    '  Entrega / Delivery — resumen sobre el bloque Cliente/Vendedor.
    '  El marco del bloque lo dibuja PanCli_PaintPro.
    ' ============================================================

    ''' <summary>
    ''' Actualiza lo que se muestra del destinatario/entrega de este pedido:
    ''' el nombre en el label principal y la línea de detalle (documento,
    ''' teléfono, dirección, distrito, referencia) debajo. Derivado del
    ''' estado del pedido y no persistido.
    ''' </summary>
    Public Sub RefrescarDestinatario()
        Try
            ' Val turns "0000042" into 42. A non-numeric correlativo gives 0, which skips both
            ' queries.
            Dim nTer As Integer = CInt(Val(Lblterminal.ToString()))
            Dim nCor As Integer = CInt(Val(LblCorrelativo.ToString()))
            ' The delivery check runs only for a positive correlativo.
            Dim esDelivery As Boolean = (nCor > 0 AndAlso DeliveryEntrega.EsDelivery(nTer, nCor))

            ' Misma marca visual en cualquier rol.
            picDest.Visible = True

            ' el icono genérico del label queda oculto
            LblDestDoc.Visible = False
            LblDestinatario.Visible = True
            LblDestDetalle.Visible = True

            Dim ds As DataSet = Nothing
            If nCor > 0 Then
                ' IFNULL makes every column non-null, so the ToString calls below get text, and a
                ' missing latitude reads as 0.
                ds = BDTools.CargaDS("SELECT IFNULL(Id,'') Id, IFNULL(Nombres,'') Nombres, IFNULL(Telefono,'') Telefono, IFNULL(Direccion,'') Direccion, IFNULL(Distrito,'') Distrito, IFNULL(referencia,'') referencia, IFNULL(lat,0) lat, IFNULL(lng,0) lng FROM tbl_pedidoentrega WHERE id_terminal=" & nTer & " AND id_venta=" & nCor)
            End If

            If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                Dim f As DataRow = ds.Tables(0).Rows(0)
                Dim identidad As String = f("Id").ToString().Trim()
                Dim nombre As String = f("Nombres").ToString().Trim()

                LblDestinatario.Text = If(nombre.Length > 0, nombre, "(sin nombre)")
                LblDestinatario.ForeColor = Color.FromArgb(33, 37, 41)

                Dim partes As New List(Of String)()
                ' An 8-character id is labelled DNI, an 11-character id RUC, and any other
                ' non-empty id is shown as it is. For example, "12345678" becomes "DNI 12345678".
                If identidad.Length = 8 Then
                    partes.Add("DNI " & identidad)
                ElseIf identidad.Length = 11 Then
                    partes.Add("RUC " & identidad)
                ElseIf identidad.Length > 0 Then
                    partes.Add(identidad)
                End If

                Dim tel As String = f("Telefono").ToString().Trim()
                If tel.Length > 0 Then partes.Add("Tel " & tel)

                Dim dir As String = f("Direccion").ToString().Trim()
                Dim dis As String = f("Distrito").ToString().Trim()
                ' The district is shown only after an address. A district without an address is
                ' dropped.
                If dir.Length > 0 Then partes.Add(dir & If(dis.Length > 0, " — " & dis, ""))

                Dim refer As String = f("referencia").ToString().Trim()
                If refer.Length > 0 Then partes.Add("Ref: " & refer)

                ' Only the latitude is checked to decide whether a location was pinned.
                If Val(f("lat").ToString()) <> 0 Then partes.Add("ubicación fijada")

                ' Parts are joined with spaced dots. For example, "DNI 12345678" and "Tel 999"
                ' become "DNI 12345678    ·    Tel 999".
                LblDestDetalle.Text = String.Join("    ·    ", partes)
            Else
                ' No hay destinatario cargado todavía.
                LblDestDoc.Text = ""
                ' Delivery orders show an amber prompt because a recipient is expected. Other
                ' orders show a grey prompt.
                If esDelivery Then
                    LblDestinatario.Text = "Falta el destinatario — toca para agregarlo"
                    LblDestinatario.ForeColor = Color.FromArgb(186, 117, 23)
                Else
                    ' Venta normal (sin delivery): el destinatario es opcional.
                    LblDestinatario.Text = "(destinatario opcional — toca para agregar)"
                    LblDestinatario.ForeColor = Color.FromArgb(140, 146, 153)
                End If
                LblDestDetalle.Text = ""
            End If
            If ds IsNot Nothing Then ds.Dispose()

            ' Refresca el marco del bloque Cliente/Vendedor, que pinta PanCli_PaintPro.
            Try : PanCli.Invalidate() : Catch : End Try
        Catch ex As Exception
            ' Errors are logged and not rethrown. A failure in logging is ignored too.
            Try : EventLogHelper.LogError("DocumentoEmis.RefrescarDestinatario", ex, Nothing) : Catch : End Try
        End Try
    End Sub

    ''' <summary>Click sobre el destinatario: abre el modal frmEntregaDelivery
    ''' para editar los datos de entrega de este pedido. Sólo aplica a
    ''' pedidos de delivery.</summary>
    Private Sub AbrirDestinatario(sender As Object, e As EventArgs)
        Try
            Dim nTer As Integer = CInt(Val(Lblterminal.ToString()))
            Dim nCor As Integer = CInt(Val(LblCorrelativo.ToString()))
            ' A correlativo of zero or a non-numeric one shows a warning and opens nothing.
            If nCor <= 0 Then
                Try : MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Agrega al menos un ítem al pedido antes de registrar el destinatario.", MessageBoxEffects.MessageType.Warning) : Catch : End Try
                Return
            End If
            ' Orders that are not delivery orders get a notice and no dialog.
            If Not DeliveryEntrega.EsDelivery(nTer, nCor) Then
                Try : MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El destinatario/entrega solo aplica a pedidos de delivery.", MessageBoxEffects.MessageType.Hability) : Catch : End Try
                Return
            End If

            ' The modal dialog is disposed by Using, and the summary is refreshed after it closes,
            ' whatever the outcome.
            Using frm As New frmEntregaDelivery(nTer, nCor, LblMesa.Text.Trim())
                frm.ShowDialog(Me)
            End Using
            RefrescarDestinatario()
        Catch ex As Exception
            Try : EventLogHelper.LogError("DocumentoEmis.AbrirDestinatario", ex, Nothing) : Catch : End Try
        End Try
    End Sub

    ' Fondo del panel: esquinas redondeadas y sombra suave. Sólo se pinta;
    ' no se cambia el tamaño del panel.
    Private Sub PanCli_PaintPro(sender As Object, e As PaintEventArgs)
        Try
            Dim g = e.Graphics
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit

            Dim w As Integer = PanCli.Width
            Dim h As Integer = PanCli.Height
            ' Insets the card from the panel edges, with minimum sizes of 40 by 30. For example, a
            ' 400 by 120 panel gives the rectangle (6, 4, 387, 113), whose right edge is 393 and
            ' bottom edge 117.
            Dim r As New Rectangle(6, 4, Math.Max(40, w - 13), Math.Max(30, h - 7))

            ' Sombra suave (anillos semitransparentes detrás).
            For i As Integer = 1 To 3
                ' Three lines below the card, with alpha 19, 12 and 5, fade downward to form the
                ' shadow.
                Using sp As New Pen(Color.FromArgb(26 - i * 7, 0, 0, 0), 1)
                    g.DrawLine(sp, r.Left + 10, r.Bottom + i, r.Right - 10, r.Bottom + i)
                End Using
            Next

            ' Rectángulo redondeado: fondo blanco + borde gris sutil.
            Using pth As Drawing2D.GraphicsPath = RectRedondeado(r, 12)
                Using bg As New SolidBrush(Color.White)
                    g.FillPath(bg, pth)
                End Using
                Using bd As New Pen(Color.FromArgb(224, 227, 232), 1)
                    g.DrawPath(bd, pth)
                End Using
            End Using

            ' Divisores y rótulos a la derecha del ícono de acción, hasta el
            ' borde derecho del bloque.
            Dim xTxt As Integer = btncliente.Right + 9     ' texto a la derecha del ícono de acción
            ' The dividers start 2 pixels right of the btncliente icon and end 10 pixels inside
            ' the card's right edge.
            Dim xLn As Integer = btncliente.Right + 2      ' línea un poco antes del ícono
            ' One divider goes under the document box, and one goes 15 pixels above the seller
            ' icon.
            Dim lnRuc As Integer = TxtRuc.Bottom + 4
            Dim lnVend As Integer = picVend.Top - 15
            Using pl As New Pen(Color.FromArgb(232, 235, 239), 1)
                g.DrawLine(pl, xLn, lnRuc, r.Right - 10, lnRuc)
                g.DrawLine(pl, xLn, lnVend, r.Right - 10, lnVend)
            End Using

            ' In waiter mode the seller caption notes the mozo role.
            Dim rolVend As String = If(BDTools.ModoTrabajo = 1, "Vendedor · mozo", "Vendedor")
            Using fl As New Font("Segoe UI", 8.25!)
                Using bl As New SolidBrush(Color.FromArgb(150, 156, 163))
                    ' The captions are placed relative to the btncliente, picDest and picVend
                    ' icons, so they follow those controls if they move.
                    g.DrawString("Solicitante", fl, bl, xTxt, btncliente.Top - 2)
                    g.DrawString("Destinatario", fl, bl, xTxt, picDest.Top - 2)
                    g.DrawString(rolVend, fl, bl, xTxt, picVend.Top - 6)
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds a rounded rectangle from four 90-degree corner arcs. They run clockwise from the
    ''' top-left, and GraphicsPath joins them with straight edges. A radius of 12 gives 24-pixel
    ''' corners, and the diameter is never below 2. The caller owns and disposes the path.
    ''' </summary>
    Private Shared Function RectRedondeado(r As Rectangle, radio As Integer) As Drawing2D.GraphicsPath
        Dim p As New Drawing2D.GraphicsPath()
        Dim d As Integer = Math.Max(2, radio * 2)
        p.AddArc(r.X, r.Y, d, d, 180, 90)
        p.AddArc(r.Right - d, r.Y, d, d, 270, 90)
        p.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
        p.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
        p.CloseFigure()
        Return p
    End Function

End Class
