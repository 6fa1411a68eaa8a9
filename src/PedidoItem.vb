''' <summary>
''' PedidoItem is the dialog for adding a line to an order or editing one, working against the open
''' Pedido form and MySQL tables. A typed or autocompleted article code is looked up in
''' vw_articulos, with its stock in the order's warehouse and its price in the order's price list.
''' The fields keep the loaded article's data, and the labels' background colours record whether
''' that load worked. Accepting the dialog either inserts a new tbl_pedidod line (Tag "Nuevo"),
''' checks it and expands its components, or updates the line selected in Pedido.LstDetalle. It then
''' may run the amount-based promotion and reloads the order. Validacant and ValidaPrec decide after
''' each change whether the accept button is enabled.
''' </summary>
Public Class PedidoItem
    Dim CodPadre As String = ""
    ''' <summary>
    ''' Holds the loaded article's id, or "" when no article is loaded; the validators, the Enter
    ''' key and the autocomplete handler all treat an empty value as "nothing to accept".
    ''' </summary>
    Dim id_articulo As String = ""
    Dim id_Oferta As Integer = 0
    Dim Precio As Double = 0
    Dim PorcDescuento As Double = 0
    ''' <summary>
    ''' Equal to 1 when the article is inventoried; only then is the stock colour shown and
    ''' Compromiso written with the quantity on insert.
    ''' </summary>
    Dim FacInventario As Integer = 0
    Dim Id_Tax As Integer = 0
    Dim MedidaVenta As Double = 0
    ''' <summary>
    ''' True while CargarParaEdicion fills the controls, so TxtCodigo_TextChanged does not run its
    ''' own lookup and overwrite the loaded row.
    ''' </summary>
    Private _cargandoEdicion As Boolean = False


    ' Escapa un texto para usarlo dentro de un literal SQL entre comillas simples.
    Private Shared Function SqlTexto(valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Reads the warehouse id from the Tag of Pedido.DtAlm and returns 0 when the Tag is missing or
    ''' not an integer, so the stock queries still run.
    ''' </summary>
    Private Function IdAlmacenPedido() As Integer
        If Pedido.DtAlm.Tag Is Nothing Then Return 0
        Dim v As Integer
        If Integer.TryParse(Pedido.DtAlm.Tag.ToString(), v) Then Return v
        Return 0
    End Function
    ''' <summary>
    ''' Colours the stock label by comparing the quantity with the available stock. Red means no
    ''' stock or more than available, amber means above 70% of stock, and green means anything less.
    ''' With stock 10: a quantity of 11 gives red, 8 gives amber (8 &gt; 7) and 5 gives green.
    ''' </summary>
    Private Sub PintarSemaforoStock(cant As Double, stockDisp As Double)
        Dim bg As Color
        Dim fg As Color = Color.White
        If stockDisp <= 0 OrElse cant > stockDisp Then
            bg = Color.FromArgb(229, 57, 53)
        ElseIf cant > stockDisp * 0.7 Then
            bg = Color.FromArgb(255, 179, 0)
            fg = Color.Black
        Else
            bg = Color.FromArgb(67, 160, 71)
        End If
        LblStock.BackColor = bg
        LblStock.ForeColor = fg
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Close()
    End Sub

    Private Sub PedidoItem_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' ItemSeleccionado is a module-level event, so the handler added in Shown is removed here;
        ' otherwise a closed form would keep receiving selections.
        RemoveHandler AutoCompleteModule.ItemSeleccionado, AddressOf AutoComplete_ItemSeleccionado_PedidoItem
        _cargandoEdicion = False
    End Sub

    ''' <summary>
    ''' Rellena el form reutilizable con los datos de un renglón existente
    ''' del pedido para que el usuario lo edite.
    ''' </summary>
    Public Sub CargarParaEdicion(codigo As String, cantidad As String, precio As String, flagBonif As String, stockDisp As String)
        ' Set before any control is changed, so the TextChanged fired by writing the code returns
        ' early instead of reloading the article.
        _cargandoEdicion = True
        Try
            Dim ds As DataSet = BDTools.CargaDS("SELECT id, id_tax, inventariable, descripcion, Umedida FROM vw_articulos WHERE id='" & SqlTexto(codigo.Trim) & "'")
            ' The article's fields are filled only when exactly one row matches; otherwise they
            ' keep their previous values.
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                With ds.Tables(0).Rows(0)
                    id_articulo = .Item("id").ToString
                    Id_Tax = .Item("id_tax").ToString
                    FacInventario = .Item("inventariable").ToString
                    LblArt.Text = .Item("descripcion").ToString
                    lblUmed.Text = .Item("Umedida").ToString
                    LblArt.BackColor = Color.Yellow
                    lblUmed.BackColor = Color.Yellow
                End With
            End If
            If ds IsNot Nothing Then ds.Dispose()

            AutoCompleteModule.EstablecerTextoSilencioso(TxtCodigo, codigo, Nothing)
            TxtCantidad.Text = cantidad
            LblPrecio.Text = precio
            LblStock.Text = If(String.IsNullOrWhiteSpace(stockDisp), "0.00", stockDisp)
            LblStock.BackColor = Color.Yellow
            LblStock.ForeColor = Color.Black
            LblPrecio.BackColor = Color.Yellow
            LblPrecio.ForeColor = Color.Black
            ' The bonus flag is stored globally and later written as the Flag column of a newly
            ' inserted line.
            Conexion.Bonifica = flagBonif
        Finally
            ' Reset in Finally so a failed query cannot leave the form stuck with TextChanged
            ' short-circuited.
            _cargandoEdicion = False
        End Try
        ' Validation runs after the flag is cleared; ValidaPrec runs last, so its price-only check
        ' sets the final Enabled state.
        Validacant()
        ValidaPrec()
    End Sub


    Private Sub TxtCodigo_GotFocus(sender As Object, e As EventArgs) Handles TxtCodigo.GotFocus
        Conexion.RecControl = TxtCodigo
    End Sub

    Private Sub TxtCodigo_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtCodigo.KeyDown
        ' Enter moves on to the quantity only once an article has been loaded; otherwise the key
        ' is passed through.
        If e.KeyCode = Keys.Enter AndAlso id_articulo.Trim.Length > 0 Then
            e.SuppressKeyPress = True
            TxtCantidad.Focus()
            TxtCantidad.SelectAll()
        End If
    End Sub

    Private Sub TxtCodigo_TextChanged(sender As Object, e As EventArgs) Handles TxtCodigo.TextChanged
        ' Durante la carga desde una línea existente, el TextChanged dispara
        ' antes de que el Tag esté seteado y machacaría los datos del artículo.
        If _cargandoEdicion Then
            Validacant()
            ValidaPrec()
            Return
        End If

        ' ── Si el campo quedó vacío o demasiado corto: limpiar y salir ────────
        If TxtCodigo.Text.Trim.Length < 2 Then
            LimpiarCamposArticulo()
            Exit Sub
        End If


        Dim ds As DataSet = BDTools.CargaDS("SELECT id, id_tax, inventariable, descripcion, Umedida FROM vw_articulos WHERE id='" & SqlTexto(Trim(TxtCodigo.Text)) & "'")

        If ds Is Nothing OrElse ds.Tables.Count = 0 Then
            LimpiarCamposArticulo()
            Exit Sub
        End If


        If ds.Tables(0).Rows.Count = 1 Then
            With ds.Tables(0).Rows(0)


                id_articulo = .Item("id").ToString


                ' The stock lookup uses the order's warehouse; an empty result is shown as "0.00"
                ' so later Double.TryParse calls still get a number.
                Dim s As String = Conexion.BuscarRegistro("SELECT IFNULL(Stock_Dispo, 0) FROM tbl_stock WHERE id_almacen=" & IdAlmacenPedido().ToString & " AND id_articulo='" & SqlTexto(id_articulo) & "'", LblStock)
                LblStock.Text = If(String.IsNullOrWhiteSpace(s), "0.00", s)


                id_Oferta = 0


                ' Price state is cleared before the list lookup, so an article with no price in
                ' the list stays red with price 0 instead of keeping the previous article's price.
                LblPrecio.Text = ""
                LblPrecio.BackColor = Color.Red
                Precio = 0
                PorcDescuento = 0
                MedidaVenta = 0
                ' The price comes from the price list selected on the order; Last_Price adds the
                ' last price charged to the order's customer for this article. A price is taken
                ' only when exactly one list row matches.
                Dim ds2 As DataSet = BDTools.CargaDS("SELECT precio, dscto, 1 MedidaVenta, Last_Price(id_articulo,'" & SqlTexto(Pedido.TxtRucCliente.Text) & "') Ultimo FROM tbl_listadepreciosdn WHERE id_articulo='" & SqlTexto(TxtCodigo.Text.Trim) & "' AND id=" & Pedido.dtlistaprec.SelectedValue & "")


                If ds2 IsNot Nothing AndAlso ds2.Tables.Count > 0 Then
                    If ds2.Tables(0).Rows.Count = 1 Then
                        With ds2.Tables(0).Rows(0)
                            LblPrecio.Text = .Item("precio").ToString
                            LblPrecio.BackColor = Color.Yellow
                            LblPrecio.ForeColor = Color.Black
                            Precio = .Item("precio").ToString
                            PorcDescuento = .Item("dscto").ToString
                            MedidaVenta = .Item("MedidaVenta").ToString
                            LblUltpre.Text = Format(CDbl(.Item("Ultimo")), "##,###0.000")
                        End With
                    End If
                End If
                If ds2 IsNot Nothing Then ds2.Dispose()


                Id_Tax = .Item("id_tax").ToString
                FacInventario = .Item("inventariable").ToString
                LblArt.Text = .Item("descripcion").ToString
                lblUmed.Text = .Item("Umedida").ToString


                LblArt.BackColor = Color.Yellow
                lblUmed.BackColor = Color.Yellow
                LblStock.BackColor = Color.Yellow
                LblStock.ForeColor = Color.Black


                ' The accept button is re-evaluated with the new article, price and stock.
                Validacant()
                ValidaPrec()
            End With
        Else
            LimpiarCamposArticulo()
        End If
        ds.Dispose()
    End Sub


    ''' <summary>
    ''' Puts the form back to "no article". Red backgrounds mark every article label as invalid, and
    ''' CmdAceptar_Click checks the description label's colour for that.
    ''' </summary>
    Private Sub LimpiarCamposArticulo()
        LblPrecio.Text = ""
        LblArt.Text = ""
        lblUmed.Text = ""
        id_articulo = ""
        LblStock.Text = "0.00"
        id_Oferta = 0
        Precio = 0
        PorcDescuento = 0
        Id_Tax = 0
        FacInventario = 0
        LblPrecio.BackColor = Color.Red
        LblArt.BackColor = Color.Red
        lblUmed.BackColor = Color.Red
        LblStock.BackColor = Color.Red
        Validacant()
        ValidaPrec()
    End Sub


    Private Sub CmdAceptar_Click(sender As Object, e As EventArgs) Handles CmdAceptar.Click
        Try

            ' A yellow description label is the only proof that an article lookup succeeded; red
            ' or any other colour blocks the save.
            If LblArt.BackColor <> Color.Yellow Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ingrese un código de artículo válido.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If

            Dim cant As Double
            If Not Double.TryParse(TxtCantidad.Text, cant) OrElse cant <= 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La cantidad debe ser un número mayor a cero.", MessageBoxEffects.MessageType.ErrorType)
                TxtCantidad.Focus()
                Exit Sub
            End If

            Dim prec As Double
            ' The price is read from the label, so a price typed into it is also accepted here as
            ' long as it is positive.
            If Not Double.TryParse(LblPrecio.Text, prec) OrElse prec <= 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El artículo '" & id_articulo & "' no tiene precio asignado para esta lista de precios.", MessageBoxEffects.MessageType.ErrorType)
                TxtCodigo.Focus()
                Exit Sub
            End If


            Dim IdAlmPedido As Integer = IdAlmacenPedido()


            ' Stock is refreshed just before saving, so the label shows current availability even
            ' if it changed after the article was loaded.
            Dim qryStk As String = "SELECT IFNULL((SELECT Stock_Dispo FROM tbl_stock WHERE id_almacen=" & IdAlmPedido.ToString & " AND id_articulo='" & SqlTexto(id_articulo) & "'), 0)"
            LblStock.Text = Conexion.BuscarRegistro(qryStk, LblStock)
            If String.IsNullOrWhiteSpace(LblStock.Text) Then LblStock.Text = "0.00"


            If Not String.IsNullOrWhiteSpace(id_articulo) Then

                Dim secLinEstado As Integer = 1

                ' The form's Tag decides the mode. "Nuevo" inserts a line; any other value updates
                ' the line selected in the order's detail list.
                If Me.Tag = "Nuevo" Then

                    Dim querySec As String = "SELECT IFNULL(MAX(secuencia), 0) FROM tbl_pedidod WHERE id_terminal=" & Pedido.TxtSerie.Text & " AND id_venta=" & Pedido.TxtNumero.Text
                    ' The next line number is the current maximum plus one for this terminal and
                    ' order. An empty order gives 0 + 1 = 1, and an order with lines up to 4 gives
                    ' 5.
                    Dim nextSecuencia As Integer = Convert.ToInt32(Conexion.BuscarDato(querySec, 0)) + 1


                    Dim precioUnitario As Double = LblPrecio.Text

                    ' Total and descuentos are computed by MySQL from columns set earlier in the
                    ' same row. Total is Cantidad*Precio only when Flag is 'P', and descuentos is
                    ' Total times the percentage over 100. For example, Flag 'P', quantity 3,
                    ' price 10 and 5% give Total 30 and descuentos 1.5.
                    Dim qryInsert As String = String.Format(Globalization.CultureInfo.InvariantCulture, "
                        REPLACE INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre, id_oferta, Flag, Inventario, id_tax, Cantidad, Precio, Total, Porc_descuento, descuentos, Compromiso)
                        VALUES ({0}, {1}, {2}, '{3}', '{4}', {5}, '{6}', {7}, {8}, {9}, {10}, IF(Flag='P', (Cantidad*Precio), 0), {11}, (Total*({12}/100)), {13})",
                        Pedido.TxtSerie.Text,
                        Pedido.TxtNumero.Text,
                        nextSecuencia,
                        SqlTexto(id_articulo),
                        SqlTexto(id_articulo),  ' IdPadre es el mismo id por ser newlinea
                        id_Oferta,
                        Conexion.Bonifica,
                        FacInventario,
                        Id_Tax,
                        CDbl(Me.TxtCantidad.Text),
                        precioUnitario,
                        PorcDescuento,
                        PorcDescuento,
                        If(FacInventario = 1, CDbl(Me.TxtCantidad.Text), 0)
                    )

                    BDTools.UpdateRegistrosS(qryInsert)

                    ' Verificación post-insert: comprobar que la línea llegó a la tabla
                    Dim countAhora As Integer = 0
                    ' A count of zero for the new sequence means the REPLACE did not persist; the
                    ' user is told and nothing further is written.
                    Integer.TryParse(Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_pedidod WHERE id_terminal=" & Pedido.TxtSerie.Text & " AND id_venta=" & Pedido.TxtNumero.Text & " AND secuencia=" & nextSecuencia, 0), countAhora)
                    If countAhora = 0 Then
                        Dim msg As String = "No se pudo agregar el artículo '" & id_articulo & "': la línea no llegó a guardarse. " &
                    "Suele ser permisos de la cuenta de base de datos sobre tbl_pedidod. Revise el log."
                        EventLogHelper.LogError("PedidoItem: el INSERT del detalle no guardó nada", New Exception(msg), "articulo=" & id_articulo & " serie=" & Pedido.TxtSerie.Text & " pedido=" & Pedido.TxtNumero.Text & " secuencia=" & nextSecuencia)
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, msg, MessageBoxEffects.MessageType.ErrorType)
                        Exit Sub
                    End If

                    Dim precioGuardado As Double = 0
                    ' The price is read back because the server can store a price different from
                    ' the one sent. A stored price of zero or less is treated as a failed insert.
                    Double.TryParse(Conexion.BuscarDato("SELECT IFNULL(precio,0) FROM tbl_pedidod " & "WHERE id_terminal=" & Pedido.TxtSerie.Text & " AND id_venta=" & Pedido.TxtNumero.Text & " AND secuencia=" & nextSecuencia, 0), precioGuardado)
                    If precioGuardado <= 0 Then
                        Dim idListaPedido As String = Conexion.BuscarDato("SELECT IFNULL(id_listaprecios,0) FROM tbl_pedidoh " & "WHERE id_terminal=" & Pedido.TxtSerie.Text & " AND id_venta=" & Pedido.TxtNumero.Text, 0)
                        Dim precioListaVigente As Double = 0
                        ' To explain the zero price, the order's list is checked for a price valid
                        ' today, between the list header's desde and hasta dates, and any
                        ' authorization on this line is read.
                        Double.TryParse(Conexion.BuscarDato("SELECT IFNULL((SELECT p.Precio FROM tbl_listadepreciosdn p " & "INNER JOIN tbl_listapreciosh h ON p.id=h.id " & "WHERE p.id=" & If(idListaPedido = "", "0", idListaPedido) & " AND p.Id_Articulo='" & SqlTexto(id_articulo) & "' AND CURRENT_DATE BETWEEN h.desde AND h.hasta),0)", 0), precioListaVigente)
                        Dim autorizacionLinea As String = Conexion.BuscarDato("SELECT IFNULL((SELECT CONCAT(Estado,' / precio ',Precio) FROM tbl_autorizaciones " & "WHERE serie=" & Pedido.TxtSerie.Text & " AND pedido=" & Pedido.TxtNumero.Text & " AND sec=" & nextSecuencia & "),'')", 0)
                        Dim motivoSinPrecio As String
                        ' The message depends on the case. With no current list price, the list is
                        ' blamed; with a list price and an authorization present, the
                        ' authorization is blamed; otherwise an offer or a trigger is suggested.
                        If precioListaVigente <= 0 Then
                            motivoSinPrecio = "no tiene precio vigente en la lista " & idListaPedido & ". Agréguelo a la lista o cambie la lista del pedido."
                        ElseIf autorizacionLinea.Trim.Length > 0 Then
                            motivoSinPrecio = "tiene precio " & precioListaVigente.ToString("N2") & " en la lista " & idListaPedido & ", pero una autorización lo dejó en cero (" & autorizacionLinea & "). Revise la autorización de esa línea."
                        Else
                            motivoSinPrecio = "tiene precio " & precioListaVigente.ToString("N2") & " en la lista " & idListaPedido & " y aun así se guardó en cero. " & "Puede ser una oferta vigente para el artículo o el trigger tbl_pedidod_before_insert de esta base."
                        End If
                        EventLogHelper.LogError("PedidoItem: precio en cero tras el insert", New Exception(motivoSinPrecio), "articulo=" & id_articulo & " lista=" & idListaPedido & " precio_lista=" & precioListaVigente & " " & "precio_enviado=" & precioUnitario & " autorizacion=[" & autorizacionLinea & "]")
                        ' The zero-priced line is deleted so the order does not keep it, after the
                        ' diagnosis has been logged.
                        BDTools.UpdateRegistrosS("DELETE FROM tbl_pedidod WHERE id_terminal=" & Pedido.TxtSerie.Text & " AND id_venta=" & Pedido.TxtNumero.Text & " AND secuencia=" & nextSecuencia)
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El artículo '" & id_articulo & "' " & motivoSinPrecio, MessageBoxEffects.MessageType.ErrorType)
                        Exit Sub
                    End If

                    ' An article that appears as id_padre in tbl_artcomponente is a kit, and its
                    ' components get their own lines.
                    Dim VerificaArticulo As Boolean = Conexion.VerificarRegistro("SELECT id_padre FROM tbl_artcomponente WHERE id_padre='" & SqlTexto(Me.TxtCodigo.Text) & "' GROUP BY id_padre")

                    If VerificaArticulo = True Then
                        ' Inicializa @numero con la última secuencia del pedido
                        BDTools.UpdateRegistrosS("SET @numero = IFNULL((SELECT MAX(secuencia) FROM tbl_pedidod WHERE id_terminal=" & Pedido.TxtSerie.Text & " AND id_venta=" & Pedido.TxtNumero.Text & "), 0)")
                        ' Each component gets the next sequence after the current maximum,
                        ' id_padre set to the parent line's sequence (not the article id), Flag
                        ' 'S', zero totals and the parent's price. Its quantity is the component
                        ' quantity times the parent quantity: 3 per kit times 2 kits gives 6.
                        Dim qrycomp As String = String.Format(Globalization.CultureInfo.InvariantCulture, "
                        REPLACE INTO tbl_pedidod
                        (id_terminal, id_venta, Secuencia, id_articulo, id_padre, id_oferta, Flag, Inventario, id_tax, Cantidad, Precio, Total, Porc_descuento, descuentos)
                        SELECT
                            {0}, {1}, @numero := @numero + 1 AS Secuencia,
                            c.id_articulo, {2} id_padre, 0 AS id_oferta, 'S' AS Flag,
                            Inventariable, id_tax, (Cantidad * {3}), {4} AS Precio,
                            0 AS Total, 0 AS Porc_descuento, 0 AS descuentos
                        FROM tbl_artcomponente c
                        INNER JOIN tbl_articulos a ON c.id_articulo = a.id
                        WHERE id_padre = '{5}'",
                        Pedido.TxtSerie.Text, Pedido.TxtNumero.Text, nextSecuencia, CDbl(TxtCantidad.Text), CDbl(LblPrecio.Text), SqlTexto(TxtCodigo.Text))
                        BDTools.UpdateRegistrosS(qrycomp)
                    End If

                Else
                    ' For an edited line, estado becomes 50 when the entered price differs from
                    ' the line's PrecioD, or from the list price when PrecioD is not positive;
                    ' otherwise it becomes 1. With a list price of 10, entering 9.5 gives 50. The
                    ' line's sequence is the text of the first selected item in Pedido.LstDetalle,
                    ' so a row must be selected there.
                    Dim sPrecio As String = String.Format(Globalization.CultureInfo.InvariantCulture, "
                SELECT CASE WHEN {0} <> COALESCE(CASE WHEN PrecioD > 0 THEN PrecioD ELSE d.Precio END, 0)
                THEN 50 ELSE 1 END AS Precio
                FROM tbl_pedidod a
                LEFT JOIN tbl_listadepreciosdn d ON a.lprec = d.id AND a.id_articulo = d.Id_Articulo
                WHERE id_terminal = {1} AND id_venta = {2} AND a.id_articulo = '{3}' AND secuencia = {4}
            ", CDbl(LblPrecio.Text), Pedido.TxtSerie.Text, Pedido.TxtNumero.Text, SqlTexto(TxtCodigo.Text), Pedido.LstDetalle.SelectedItems(0).Text)
                    secLinEstado = Convert.ToInt32(Conexion.BuscarDato(sPrecio, 0))


                    ' Editing replaces quantity and price and clears both discount columns, so any
                    ' discount on the line is lost.
                    Dim qryUpdate As String = String.Format(Globalization.CultureInfo.InvariantCulture, "
                UPDATE tbl_pedidod
                SET cantidad = {0}, Precio = {1}, Descuentos = 0, porc_descuento = 0, estado = {2}
                WHERE id_terminal = {3} AND id_venta = {4} AND id_articulo = '{5}' AND secuencia = {6}
            ", CDbl(TxtCantidad.Text), CDbl(LblPrecio.Text), secLinEstado, Pedido.TxtSerie.Text, Pedido.TxtNumero.Text, SqlTexto(TxtCodigo.Text), Pedido.LstDetalle.SelectedItems(0).Text)


                    BDTools.UpdateRegistrosS(qryUpdate)


                End If

                ' Commitments on the order header are cleared only while the header's estado is 3
                ' or lower.
                BDTools.UpdateRegistrosS("UPDATE tbl_pedidoh SET compromisos = NULL WHERE id_terminal = " & Pedido.TxtSerie.Text & " AND id_venta = " & Pedido.TxtNumero.Text & " AND estado <= 3")

                ' New lines always have estado 1, so they always reach the promotion check; an
                ' edit whose price changed (estado 50) skips it.
                If secLinEstado <= 3 Then Call PromocionxMonto()

                ' Reset del formulario para siguiente ítem
                AutoCompleteModule.EstablecerTextoSilencioso(TxtCodigo, "", Nothing)
                TxtCantidad.Text = ""
                LblPrecio.Text = "0.00"
                LblStock.Text = "0.00"
                TxtCodigo.Focus()

                ' Asegurar que el form pedido esté en modo Editar para la recarga
                Pedido.Tag = "Editar"
                Pedido.CargaDocumento(Pedido.TxtSerie.Text, Pedido.TxtNumero.Text)
                Pedido.Cargar()
            End If

        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al guardar ítem: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    'REVISO SI APLICA PROMO ASOCIADO A MONTOS EN FUNCION DEL TOTAL DEL PEDIDO
    Sub PromocionxMonto()
        Try
            ' Reads the order's stored subtotal; the promotion is checked only when that value
            ' parses as a number greater than zero.
            Dim MontoVenta As String = Conexion.BuscarDato("SELECT IFNULL(subtotal,0) FROM tbl_pedidoh " & "WHERE id_terminal='" & Pedido.TxtSerie.Text & "' " & "AND id_venta='" & Pedido.TxtNumero.Text & "'", 0)
            Dim MontoN As Double = 0
            If Not String.IsNullOrWhiteSpace(MontoVenta) Then
                If Double.TryParse(MontoVenta, MontoN) Then
                    If MontoN > 0 Then
                        ' The procedure gets the series, the order number and the amount. A single
                        ' row with a positive first column is used as the price list to select on
                        ' the order form.
                        Dim dS As DataSet = BDTools.CargaDS("CALL sp_recuentopormonto ('" & Pedido.TxtSerie.Text & "','" & Pedido.TxtNumero.Text & "', '" & MontoN & "')")
                        If dS IsNot Nothing AndAlso dS.Tables.Count > 0 Then
                            If dS.Tables(0).Rows.Count = 1 Then
                                With dS.Tables(0).Rows(0)
                                    If CDbl(.Item(0)) > 0 Then
                                        Pedido.dtlistaprec.SelectedValue = .Item(0)
                                    End If
                                End With
                            End If
                        End If
                        If dS IsNot Nothing Then dS.Dispose()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error en promoción por monto: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub


    Private Sub TxtCantidad_GotFocus(sender As Object, e As EventArgs) Handles TxtCantidad.GotFocus
        TxtCantidad.SelectAll()
    End Sub


    Private Sub TxtCantidad_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtCantidad.KeyPress
        ' Enter saves through the accept button, but only while validation allows it; every other
        ' key goes to Conexion.SoloNumeros.
        If e.KeyChar = ChrW(Keys.Return) Then
            e.Handled = True
            If CmdAceptar.Enabled Then
                CmdAceptar.PerformClick()
            End If
        Else
            Conexion.SoloNumeros(TxtCantidad, sender, e)
        End If
    End Sub


    Private Sub TxtCantidad_TextChanged(sender As Object, e As EventArgs) Handles TxtCantidad.TextChanged
        Validacant()
    End Sub

    ''' <summary>
    ''' Enables saving only when an article is loaded, the quantity parses as a number above zero (a
    ''' lone "." or "," does not count) and the price label holds a positive number. For inventoried
    ''' articles it also colours the stock label using the current quantity, so the colour updates
    ''' on every keystroke.
    ''' </summary>
    Private Sub Validacant()
        If id_articulo.Trim.Length > 0 Then
            If TxtCantidad.Text.Trim.Length = 0 Then
                CmdAceptar.Enabled = False
            ElseIf TxtCantidad.Text = "." OrElse TxtCantidad.Text = "," Then
                CmdAceptar.Enabled = False
            Else
                Dim cantTmp As Double = 0
                If Not Double.TryParse(TxtCantidad.Text, cantTmp) OrElse cantTmp <= 0 Then
                    CmdAceptar.Enabled = False
                Else
                    Dim stockDispCant As Double = 0
                    ' A stock label that does not parse leaves the stock at 0, which colours the
                    ' label red.
                    Double.TryParse(LblStock.Text, stockDispCant)
                    If FacInventario = 1 Then PintarSemaforoStock(cantTmp, stockDispCant)
                    Dim precVal As Double
                    If Not Double.TryParse(LblPrecio.Text, precVal) OrElse precVal <= 0 Then
                        CmdAceptar.Enabled = False
                    Else
                        CmdAceptar.Enabled = True
                    End If
                End If
            End If
        Else
            CmdAceptar.Enabled = False
        End If
    End Sub


    Private Sub PedidoItem_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub LblPrecio_TextChanged(sender As Object, e As EventArgs) Handles LblPrecio.TextChanged
        ValidaPrec()
    End Sub

    Private Sub LblPrecio_KeyPress(sender As Object, e As KeyPressEventArgs) Handles LblPrecio.KeyPress
        If e.KeyChar = ChrW(Keys.Return) Then
            e.Handled = True
            If CmdAceptar.Enabled Then
                CmdAceptar.PerformClick()
            End If
        Else
            Conexion.SoloNumeros(LblPrecio, sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Checks only the article and the price, not the quantity; when it runs after Validacant, its
    ''' result replaces the quantity check.
    ''' </summary>
    Private Sub ValidaPrec()
        If id_articulo.Trim.Length > 0 Then
            Dim PrecVal As Double
            If Double.TryParse(LblPrecio.Text, PrecVal) AndAlso PrecVal > 0 Then
                CmdAceptar.Enabled = True
            Else
                CmdAceptar.Enabled = False
            End If
        Else
            CmdAceptar.Enabled = False
        End If
    End Sub

    Private Sub PedidoItem_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Botón guardar arranca desactivado; hasta que el usuario elija un
        ' artículo y cantidad, no debe poder grabarse un ítem sin precio.
        CmdAceptar.Enabled = False

        Dim IdAlmPedido As Integer = IdAlmacenPedido()
        ' "0" is used when no price list is selected, so the autocomplete source still builds; in
        ' that case the join simply finds no prices.
        Dim listaId As String = "0"
        If Pedido.dtlistaprec IsNot Nothing AndAlso Pedido.dtlistaprec.SelectedValue IsNot Nothing Then
            listaId = Pedido.dtlistaprec.SelectedValue.ToString()
        End If

        ' ── Autocompletado moderno ────────────────────────────────────────────
        ' Misma tabla que la búsqueda del catálogo: incluye el stock disponible
        ' del almacén y el precio de la lista del pedido.
        Dim tabla As String =
    "(SELECT a.id, a.descripcion, " &
    " ROUND(IFNULL(s.Stock_Dispo,0),2) AS stock, " &
    " ROUND(IFNULL(p.precio,0),2) AS precio " &
    " FROM vw_articulos a " &
    " LEFT JOIN tbl_stock s ON s.id_articulo=a.id AND s.id_almacen=" & CStr(IdAlmPedido) &
    "  LEFT JOIN tbl_listadepreciosdn p ON p.id_articulo=a.id AND p.id=" & listaId & ") AS cat"

        ' TxtCodigo and LblArt are bound to the catalog table, searching on descripcion and
        ' showing id, descripcion, stock and precio at the given widths. Results are limited to
        ' articles whose estado is 1 in tbl_articulos.
        AutoCompleteModule.ConfigurarAutoComplete(
        TxtCodigo, LblArt, tabla, "descripcion",
        New String() {"id", "descripcion", "stock", "precio"},
        New Integer() {60, 200, 60, 70},
        Nothing,
        "id IN (SELECT id FROM tbl_articulos WHERE estado = 1)",
        2, False, False)
        ' Subscribed each time the form is shown and removed in FormClosed, so a form that is
        ' opened and closed repeatedly keeps no extra handlers.
        AddHandler AutoCompleteModule.ItemSeleccionado, AddressOf AutoComplete_ItemSeleccionado_PedidoItem
        TxtCodigo.Focus()
    End Sub

    Private Sub AutoComplete_ItemSeleccionado_PedidoItem(sender As TextBox, e As AutoCompleteEventArgs)
        ' The event is shared by every autocomplete box in the program, so selections from other
        ' text boxes are ignored.
        If sender IsNot TxtCodigo Then Return
        If e.Valores Is Nothing Then Return

        ' Guarda el código elegido en el Tag del cuadro de código.
        Dim codigo As String = ""
        ' The selected row's "id" value is kept in TxtCodigo.Tag; empty or missing ids leave the
        ' Tag unchanged.
        If e.Valores.ContainsKey("id") Then codigo = e.Valores("id")
        If Not String.IsNullOrWhiteSpace(codigo) Then TxtCodigo.Tag = codigo

        ' Mover el foco a cantidad: es donde el usuario normalmente avanza
        ' una vez que el artículo quedó elegido.
        If id_articulo.Trim.Length > 0 Then
            TxtCantidad.Focus()
            TxtCantidad.SelectAll()
        End If
    End Sub

    ' Busca el código del artículo, carga su descripción y unidad de medida en el formulario y
    ' obtiene el stock disponible del artículo en el almacén
    Private Sub CargarArticuloPorCodigo(codigo As String)
        ' Follows the same rules as TxtCodigo_TextChanged: codes that are empty or shorter than
        ' two characters reset the form, and one matching row is required.
        If String.IsNullOrWhiteSpace(codigo) OrElse codigo.Length < 2 Then
            LimpiarCamposArticulo()
            Exit Sub
        End If

        Dim ds As DataSet = BDTools.CargaDS("SELECT id, id_tax, inventariable, descripcion, Umedida FROM vw_articulos WHERE id='" & SqlTexto(Trim(codigo)) & "'")

        If ds Is Nothing OrElse ds.Tables.Count = 0 Then
            LimpiarCamposArticulo()
            Exit Sub
        End If

        If ds.Tables(0).Rows.Count = 1 Then
            With ds.Tables(0).Rows(0)
                id_articulo = .Item("id").ToString

                Dim IdAlmPedido As Integer = IdAlmacenPedido()
                Dim s As String = Conexion.BuscarRegistro("SELECT IFNULL(Stock_Dispo, 0) FROM tbl_stock " & "WHERE id_almacen=" & IdAlmPedido.ToString & " AND id_articulo='" & SqlTexto(id_articulo) & "'", LblStock)
                LblStock.Text = If(String.IsNullOrWhiteSpace(s), "0.00", s)

                id_Oferta = 0

                ' The price is taken from the order's selected list; when no single list row
                ' matches, the price label and price fields are not changed here.
                Dim ds2 As DataSet = BDTools.CargaDS("SELECT precio, dscto, 1 MedidaVenta, Last_Price(id_articulo,'" & SqlTexto(Pedido.TxtRucCliente.Text) & "') Ultimo FROM tbl_listadepreciosdn " & "WHERE id_articulo='" & SqlTexto(Trim(codigo)) & "' AND id=" & Pedido.dtlistaprec.SelectedValue)

                If ds2 IsNot Nothing AndAlso ds2.Tables.Count > 0 Then
                    If ds2.Tables(0).Rows.Count = 1 Then
                        With ds2.Tables(0).Rows(0)
                            LblPrecio.Text = .Item("precio").ToString
                            LblPrecio.BackColor = Color.Yellow
                            LblPrecio.ForeColor = Color.Black
                            Precio = .Item("precio").ToString
                            PorcDescuento = .Item("dscto").ToString
                            MedidaVenta = .Item("MedidaVenta").ToString
                            LblUltpre.Text = Format(CDbl(.Item("Ultimo")), "##,###0.000")
                        End With
                    End If
                End If
                If ds2 IsNot Nothing Then ds2.Dispose()

                Id_Tax = .Item("id_tax").ToString
                FacInventario = .Item("inventariable").ToString
                LblArt.Text = .Item("descripcion").ToString
                lblUmed.Text = .Item("Umedida").ToString

                LblArt.BackColor = Color.Yellow
                lblUmed.BackColor = Color.Yellow
                LblStock.BackColor = Color.Yellow
                LblStock.ForeColor = Color.Black
            End With
        Else
            LimpiarCamposArticulo()
        End If
        If ds IsNot Nothing Then ds.Dispose()

        ' Runs after the DataSet is released, so the button's state reflects whichever article
        ' data is now loaded.
        Validacant()
        ValidaPrec()
    End Sub

End Class
