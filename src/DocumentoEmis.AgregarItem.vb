' Adds one scanned or typed article as a line of the current order in tbl_pedidod.
' AgregarItemEnter first checks the order, price list, article, user, exchange rate and warehouse,
' then reads the price and checks stock. It then inserts the parent line and the lines that hang
' off it: components ('S'), automatic bonuses ('B') and offer items ('R'), all pointing back to
' the parent through secu_padre. Afterwards it refreshes the header, the detail grid, the totals
' and the stock. Forma, TipDoc and id_ofer are shared with the rest of the class. Forma is reset
' to "P" after each item, so the next item can be paired with this one.
Imports MaterialSkin.Controls
Imports Qios.DevSuite.Components

Partial Public Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal: Nothing becomes "", backslashes are
    ''' doubled and single quotes are doubled. For example O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function TextoSql(valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' CantidadVenta only overrides the price list's unit quantity when it is greater than 1; see
    ''' the quantity rule below. Each failed check shows a message and leaves without writing
    ''' anything. Writes start only after the price and stock checks pass.
    ''' </summary>
    Public Sub AgregarItemEnter(Optional CantidadVenta As Double = 1)

        ' A printed order is closed to new lines, and so is an order for which ValidaPagoParcial
        ' returns True.
        If EstadoPedido() = Enu_EstadoPedido.Impreso Then Exit Sub
        If ValidaPagoParcial() = True Then
            Exit Sub
        End If

        ' In ModoTrabajo 1 every order needs a table, shown in LblMesa.
        If ModoTrabajo = 1 Then
            If LblMesa.Text.Trim.Length = 0 Then
                MessageBox.Show(Main, "Seleccione una mesa para poder continuar", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' Agrega items al documento.

        If BuscarDato("select ifnull((select count(id) from tbl_listapreciosh where current_date between desde and hasta),0)", 0) = 0 Then
            MessageBox.Show(Main, "No hay lista de precios vigente para este dia", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            TextBox1.Focus()
            Exit Sub
        End If

        ' The assigned ListaPrecios must itself be in force today; other lists being in force is
        ' not enough.
        If BuscarDato("select ifnull((select id from tbl_listapreciosh where current_date between desde and hasta and id=" & ListaPrecios & "),0)", 0) = 0 Then
            MessageBox.Show(Main, "La lista precios asignada no esta activada o disponible.", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            TextBox1.Focus()
            Exit Sub
        End If


        ' The code is escaped with TextoSql before it goes into the literal.
        If VerificarRegistro("Select id from tbl_articulos where id='" & TextoSql(TextBox1.Text) & "'") = False Then
            MessageBox.Show(Main, "El Código no existe", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            TextBox1.Focus()
            Exit Sub
        End If

        If Val(LblCor.Text) <= 0 Then
            MessageBox.Show(Main, "Debe configurar un usuario para trabajar.", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If


        ' If currency 2 has no rate for today, the most recent rate by fecha is copied to today
        ' with origen 'ARRASTRADO'. If tbl_tc is empty, the insert-select adds nothing.
        If VerificarRegistro("select fecha from tbl_tc where id_moneda=2 and fecha=current_date()") = False Then
            UpdateRegistrosS("insert into tbl_tc (id_moneda, Fecha, Compra, Venta, origen, usuario_registro, fecha_registro) select 2,current_date(),compra,venta,'ARRASTRADO'," & UsuarioParaSql() & ",now() from tbl_tc order by fecha desc limit 1")
        End If

        If TxtAlm.Text.Trim.Length = 0 Or LblAlm.Text.Trim.Length = 0 Then
            MessageBox.Show(Main, "Ingrese un almacén", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            TxtAlm.Focus()
            Exit Sub
        End If


        Dim id_articulo As String = ""
        Dim id_padre As String = ""
        Dim id_oferta As Integer = 0
        Dim precio_item As Double = 0
        Dim descuentos As Double = 0
        Dim tmp_inventariable As Integer = 0
        Dim tmp_id_tax As Integer = 0
        Dim tmp_cantidad As Double = 0
        Dim dss As New DataSet


        ' Column 5 is the constant 1, which gives the default sale quantity. Only rows of
        ' ListaPrecios that are in force today can match.
        dss = CargaDS("select a.id,precio,dscto,id_tax, Inventariable, 1 MedidaVenta from ((tbl_articulos a inner join tbl_listadepreciosdn p on a.id=p.id_articulo) inner join tbl_listapreciosh h on p.id=h.id) where p.id=" & ListaPrecios & " and a.id='" & TextoSql(TextBox1.Text) & "' and current_date between desde and hasta")

        ' Exactly one price row is required; zero or several rows go to the Else branch. Fields go
        ' through ToString and are converted implicitly to the numeric locals.
        If dss.Tables(0).Rows.Count = 1 Then
            id_padre = dss.Tables(0).Rows(0).Item(0).ToString
            id_oferta = 0
            precio_item = dss.Tables(0).Rows(0).Item(1).ToString
            descuentos = dss.Tables(0).Rows(0).Item(2).ToString
            tmp_id_tax = dss.Tables(0).Rows(0).Item(3).ToString
            tmp_inventariable = dss.Tables(0).Rows(0).Item(4).ToString
            ' The quantity is CantidadVenta when it is above 1, otherwise 1. For example, 3 gives
            ' 3, while 1 or 0.5 give 1.
            If CantidadVenta > 1 Then
                tmp_cantidad = CantidadVenta
            Else
                tmp_cantidad = dss.Tables(0).Rows(0).Item(5).ToString
            End If

        Else
            ' These two codes are accepted without a price row: price 0, tax 1, not inventoried,
            ' quantity CantidadVenta exactly as passed. The user is then asked for the amount.
            If TextBox1.Text = "000000A" Or TextBox1.Text = "6190000001" Then
                id_padre = TextBox1.Text
                id_oferta = 0
                precio_item = 0
                descuentos = 0
                tmp_id_tax = 1
                tmp_inventariable = 0
                tmp_cantidad = CantidadVenta
                MessageBox.Show(Main, "Ingrese el monto.", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show(Main, "No éxiste el código en la lista de precios.", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                TextBox1.Focus()
                Exit Sub
            End If
        End If
        dss.Dispose()


        ' With ChkDiferido checked, every stock check in this block is skipped.
        If ChkDiferido.Checked = False Then
            If tmp_inventariable = 1 And id_padre.Trim.Length > 0 Then
                ' IFNULL makes a missing tbl_stock row count as 0. With stock 2 and quantity 3,
                ' the item is refused.
                If BuscarDato("SELECT IFNULL((select stock_dispo from tbl_stock where id_almacen=" & id_almacen & " and id_articulo='" & id_padre & "'),0)", 0) < tmp_cantidad Then ' que no exista en el producto 
                    MessageBox.Show(Main, "No hay stock en " & id_padre & "para poder atender este item", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            Dim ds2 As New DataSet
            ' The SQL multiplies each component's per-unit Cantidad by the quantity. GROUP BY
            ' gives one row per component. For example, 2 per unit times 3 units needs 6 in stock.
            ds2 = CargaDS("select id_articulo,Cantidad*" & tmp_cantidad & "  from tbl_artcomponente  where id_padre='" & id_padre & "' group by id_padre,id_articulo")
            If ds2.Tables(0).Rows.Count > 0 Then
                For j As Integer = 0 To ds2.Tables(0).Rows.Count() - 1
                    If Val(BuscarDato("select stock_dispo from tbl_stock where id_almacen=" & id_almacen & " and id_articulo='" & ds2.Tables(0).Rows(j).Item(0).ToString & "'", 0)) < ds2.Tables(0).Rows(j).Item(1) Then
                        MessageBox.Show(Main, "No hay stock " & ds2.Tables(0).Rows(j).Item(0).ToString & " para poder atender este item", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Next
            End If

            ' verificando todod los items a bonificar, sino hay stock => andas mal
            Dim ds3 As New DataSet
            ' Bonuses are checked the same way, but only those defined for the current price list.
            ds3 = CargaDS("select cod_bonif,Cantidad*" & tmp_cantidad & "  from tbl_bonificaciones  where cod_padre='" & id_padre & "' and id_lp=" & ListaPrecios & " group by cod_padre,cod_bonif")
            If ds3.Tables(0).Rows.Count > 0 Then
                For j As Integer = 0 To ds3.Tables(0).Rows.Count() - 1
                    If Val(BuscarDato("select stock_dispo from tbl_stock where id_almacen=" & id_almacen & " and id_articulo='" & ds3.Tables(0).Rows(j).Item(0).ToString & "'", 0)) < ds3.Tables(0).Rows(j).Item(1) Then
                        MessageBox.Show(Main, "No hay stock en " & ds3.Tables(0).Rows(j).Item(0).ToString & " para poder atender este item", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Next
            End If
        End If

        If id_padre.Trim.Length > 0 Then
            ' An empty TipDoc defaults to "03".
            If TipDoc.Trim = "" Then TipDoc = "03"

            Dim id_motivo As Integer = 0
            ' Forma "V" stores 53 in the estado column of the parent and component lines. Bonus
            ' and offer lines always get 0.
            If Forma = "V" Then
                id_motivo = 53
            End If

            ' busca oferta por promo
            Dim msSql As String = "select Secuencia,id_oferta,precioO, codigo, id, factor from (tbl_pedidod inner join tbl_ofertas on  substring(id_articulo,2,1)=codigo) " &
                                  " where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and flag='P' and tipo=10 and " &
                                  " current_date between desde and hasta and serie=id_terminal and current_time >= Hora"

            Dim ods As New DataSet
            Dim tmp_seccond_key As Integer = 0
            ' The query looks for earlier lines of this sale with flag 'P'. The second character
            ' of their article (SQL SUBSTRING is 1-based) must equal the codigo of a type 10 offer
            ' in force for this terminal and hour.
            ods = CargaDS(msSql)
            ' Only a single match is used; two or more matching 'P' lines leave the promo step
            ' out.
            If ods.Tables(0).Rows.Count = 1 Then
                ' .NET Substring is 0-based, so (1,1) is the same second character. For "A7123"
                ' both sides compare "7".
                If ods.Tables(0).Rows(0)("codigo") = id_padre.Substring(1, 1) Then
                    ' When the earlier line's offer price is at least the new price, the new line
                    ' is flagged "R". It takes the offer id and factor as its discount percent,
                    ' and its secu_padre points at the earlier line.
                    If ods.Tables(0).Rows(0)("PrecioO") >= precio_item Then
                        Forma = "R"

                        tmp_seccond_key = ods.Tables(0).Rows(0)("secuencia")
                        id_oferta = ods.Tables(0).Rows(0)("id")
                        descuentos = ods.Tables(0).Rows(0)("factor")
                        ' The earlier 'P' line is updated to carry the offer and the factor, and
                        ' its precio becomes its precioO.
                        UpdateRegistrosS("update tbl_pedidod set id_oferta=" & id_oferta & ",porc_descuento=" & descuentos & ",descuentos=0, precio=precioO where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and flag='P' and secuencia=" & tmp_seccond_key & "")

                    ElseIf ods.Tables(0).Rows(0)("PrecioO") < precio_item Then
                        ' si la del flag 'p' "PrecioO" es menor que el item 
                    End If
                End If
            End If
            ods.Dispose()


            ' Secuencia is text and is concatenated as "Secuencia+1", so the addition happens in
            ' SQL. A maximum of 4 gives 5.
            Dim Secuencia As String = SqlMaxSecuencia("tbl_pedidod", "id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo)


            ' Pendiente and Cantidad both take the quantity, Precio and PrecioO both take the
            ' price, and Total starts at 0. Without a paired promo line, secu_padre equals the
            ' line's own sequence.
            UpdateRegistrosS("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, " &
                 "id_padre,secu_padre, id_oferta, Flag, Inventario, id_tax,Pendiente, Cantidad, Precio,PrecioO,Total,Porc_descuento,descuentos,estado) " &
                 " VALUES (" & Lblterminal & ", " & LblCorrelativo & ", " & Secuencia & "+1 , '" & id_padre & "', '" & id_padre & "'," &
                 "case when " & tmp_seccond_key & " > 0 then " & tmp_seccond_key & " else " & Secuencia & "+1 end , " &
                 id_oferta & ", '" & Forma & "'," & tmp_inventariable & ", " & tmp_id_tax & ", " & tmp_cantidad & ", " &
                 tmp_cantidad & ", " & precio_item & ", " & precio_item & ",0," & descuentos & ",(total*(porc_descuento/100))," & id_motivo & ")")

            ' The parent's sequence is read back as the sale's highest sequence. This is the row
            ' just inserted unless another insert to this sale happened in between.
            Dim Secu_padre As Integer = BuscarDato("select ifnull((select max(secuencia) from tbl_pedidod where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & "),0)", 0)

            ' si tiene componentes
            If VerificarRegistro("select id_padre from tbl_artcomponente  where id_padre='" & id_padre & "' group by id_padre") = True Then
                ' The session variable @numero is seeded from Secuencia and raised once for each
                ' selected row. Each dependent block below seeds it again.
                UpdateRegistrosS("SET @numero=" & Secuencia & ";")
                ' Components are inserted as 'S' lines with price and total 0. Their Cantidad and
                ' Pendiente are the per-unit quantities from tbl_artcomponente, and Inventario
                ' comes from each article.
                UpdateRegistrosS("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, " &
                    "id_padre,Secu_padre, id_oferta, Flag, Inventario, id_tax,pendiente, Cantidad, Precio,Total,Porc_descuento,descuentos, estado) " &
                    "select " & Lblterminal & ", " & LblCorrelativo & ", @numero:=@numero+1 Secuencia, c.id_articulo, c.id_padre," & Secu_padre & ", " &
                    "0 id_oferta, 'S' Flag, Inventariable, id_tax,cantidad, Cantidad,0 Precio,0 Total, 0 Porc_descuento, " &
                    "0 descuentos," & id_motivo & "  from (tbl_artcomponente c inner join tbl_articulos a on c.id_articulo=a.id) " &
                    " where id_padre='" & TextoSql(TextBox1.Text) & "'")
            End If

            ' si bonifica
            If VerificarRegistro("select cod_padre from tbl_bonificaciones  where cod_padre='" & id_padre & "' and id_lp='" & ListaPrecios & "' group by cod_padre") = True Then
                UpdateRegistrosS("SET @numero=" & Secuencia & ";")

                ' Bonuses with flag=0 are added automatically as 'B' lines. Cantidad is scaled by
                ' the quantity (1 per unit times 3 gives 3), while Pendiente keeps the per-unit
                ' figure. Total is 0.
                UpdateRegistrosS("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, " &
                    "id_padre,secu_padre, id_oferta, Flag, Inventario, id_tax,pendiente, Cantidad, Precio,PrecioO,Total,Porc_descuento,descuentos, estado) " &
                    "select " & Lblterminal & ", " & LblCorrelativo & ", @numero:=@numero+1 Secuencia, c.cod_bonif, c.cod_padre," & Secu_padre & ", " &
                    "0 id_oferta, 'B' Flag, Inventariable, id_tax,cantidad, " &
                    "(" & tmp_cantidad & "*Cantidad) Cantidad, Precio,Precio,0 Total, 0 Porc_descuento, " &
                    "0 descuentos,0  from (tbl_bonificaciones c inner join tbl_articulos a on c.cod_bonif=a.id) " &
                    " where cod_padre='" & TextoSql(TextBox1.Text) & "' and id_lp='" & ListaPrecios & "' and flag=0")

                ' bonificaciones a elegir 
                Dim rc As String = "select count(cod_padre) from tbl_bonificaciones where cod_padre='" & TextoSql(TextBox1.Text) & "' and id_lp='" & ListaPrecios & "' and flag=1"

                ' Bonuses with flag=1 are options. The dialog receives the article code in its Tag
                ' and the parent sequence in the first list item's Tag, then opens modally; this
                ' method continues once it closes.
                If BuscarDato(rc, 0) > 0 Then
                    BonifEjegir.Tag = TextBox1.Text
                    BonifEjegir.LstDetalle.Items(0).Tag = Secu_padre
                    rc = "select id_lp,cod_bonif,descripcion,cantidad,precio from" &
                        " (tbl_bonificaciones inner join tbl_articulos on cod_bonif=id)" &
                        " where cod_padre='" & TextoSql(TextBox1.Text) & "' and id_lp='" & ListaPrecios & "' and flag=1"
                    BonifEjegir.Cargar(rc)
                    BonifEjegir.ShowDialog()
                End If

            End If

            ' verificando si tiene oferta por producto
            If VerificarRegistro("select CODIGO from (tbl_ofertas INNER JOIN tbl_ofertasd on id=id_padre) " &
                    " where CODIGO='" & id_padre & "' and current_date between desde and hasta and tipo=3 group by codigo") = True Then
                ' The existence check ignores Hora and serie, but the insert filters on both, so
                ' it may add no rows. Offer items become 'R' lines with scaled quantities.
                UpdateRegistrosS("SET @numero=" & Secuencia & ";")
                UpdateRegistrosS("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, " &
                        "id_padre,secu_padre, id_oferta, Flag, Inventario, id_tax,pendiente, Cantidad, Precio,PrecioO,Total,Porc_descuento,descuentos,estado) " &
                        "select " & Lblterminal & ", " & LblCorrelativo & ", @numero:=@numero+1 Secuencia, d.id_articulo, codigo," & Secu_padre & ", " &
                        "0 id_oferta, 'R' Flag, Inventariable, id_tax,cantidad, " &
                        "(" & tmp_cantidad & "*Cantidad) Cantidad, Precio,Precio,0 Total, 0 Porc_descuento, " &
                        "0 descuentos,0  from ((tbl_ofertas o INNER JOIN tbl_ofertasd d on id=id_padre) inner join tbl_articulos a on a.id=d.id_articulo) " &
                        " where CODIGO='" & TextoSql(TextBox1.Text) & "' and current_date between desde and hasta and current_time >= Hora and serie=" & Lblterminal & " and tipo=3")
            End If

            ' The parent line's id_oferta is only non-zero when the promo step above matched.
            id_oferta = BuscarDato("select id_oferta from tbl_pedidod where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secuencia=" & Secu_padre & "", 0)
            Dim Sqls As String = "SELECT IFNULL((select o.id from ((tbl_ofertas o inner join tbl_ofertasd on id=id_padre) inner join tbl_articulos a on id_articulo=a.id)" &
                                   " where codigo='" & id_oferta & "' and current_date between desde and hasta and current_time >= Hora and serie=" & Lblterminal & "),0)"
            ' Seri is the id of an offer in force whose codigo equals that offer id, or 0 when
            ' there is none.
            Dim Seri As Integer = BuscarDato(Sqls, 0)

            ' When Seri names a type 3 offer in force, its items are added as 'R' lines, as above.
            If VerificarRegistro("select CODIGO from (tbl_ofertas INNER JOIN tbl_ofertasd on id=id_padre) " &
                " where id=" & Seri & " and current_date between desde and hasta and tipo=3 group by codigo") = True Then
                UpdateRegistrosS("SET @numero=" & Secuencia & ";")
                UpdateRegistrosS("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, " &
                        "id_padre,secu_padre, id_oferta, Flag, Inventario, id_tax,pendiente, Cantidad, Precio,PrecioO,Total,Porc_descuento,descuentos,estado) " &
                        "select " & Lblterminal & ", " & LblCorrelativo & ", @numero:=@numero+1 Secuencia, d.id_articulo, codigo," & Secu_padre & ", " &
                        "0 id_oferta, 'R' Flag, Inventariable, id_tax,cantidad, " &
                        "(" & tmp_cantidad & "*Cantidad) Cantidad, Precio,Precio,0 Total, 0 Porc_descuento, " &
                        "0 descuentos,0  from ((tbl_ofertas o INNER JOIN tbl_ofertasd d on id=id_padre) inner join tbl_articulos a on a.id=d.id_articulo) " &
                        " where o.id=" & Seri & " and current_date between desde and hasta and current_time >= Hora and serie=" & Lblterminal & " and tipo=3")
            End If

            Dim cteOfertita As Integer

            id_ofer = ""
            cteOfertita = 0
            ' id_ofer is the id of a type 3 offer reached through tbl_ofertasitem for this article
            ' and terminal.
            id_ofer = Conexion.BuscarDato("select ifnull(id,0) Id from (tbl_ofertas INNER JOIN tbl_ofertasitem on id=id_pad) " &
                                           " where cod='" & id_padre & "' and current_date between desde and hasta and serie=" & Conexion.Lblterminal & " and tipo=3 group by codigo", 0)

            cteOfertita = Conexion.BuscarDato("select count(id) Id from (tbl_ofertas INNER JOIN tbl_ofertasitem on id=id_pad) " &
                                               " where cod='" & id_padre & "' and current_date between desde and hasta and serie=" & Conexion.Lblterminal & " and tipo=3", 0)
            ' With more than one such offer, the dialog opens in "EligePromo" mode. id_ofer is
            ' read after it closes.
            If cteOfertita > 1 Then
                BonifEjegir.Tag = "EligePromo"
                BonifEjegir.Cargar("select o.id,o.descripcion,id_articulo,a.descripcion,d.cantidad,d.precio from (((tbl_ofertas o inner join tbl_ofertasd d on o.id=id_padre) INNER JOIN tbl_ofertasitem on id=id_pad) " &
                                   " inner join tbl_articulos a on id_articulo=a.id) " &
                                   " where cod='" & id_padre & "' and current_date between desde and hasta and serie=" & Conexion.Lblterminal & " and tipo=3 group by codigo")
                BonifEjegir.ShowDialog()
            End If
            ' An empty id_ofer would make CInt throw, so it is treated as 0.
            If id_ofer = "" Then
                id_ofer = 0
            End If
            If CInt(id_ofer) > 0 Then
                id_oferta = id_ofer
                Sqls = "SELECT IFNULL((select o.id from ((tbl_ofertas o inner join tbl_ofertasd on id=id_padre) inner join tbl_articulos a on id_articulo=a.id)" &
                       " where codigo='" & id_oferta & "' and current_date between desde and hasta and current_time >= Hora and serie=" & Lblterminal & "),0)"
                Seri = BuscarDato(Sqls, 0)
                If VerificarRegistro("select CODIGO from (tbl_ofertas INNER JOIN tbl_ofertasd on id=id_padre) " &
                    " where id=" & Seri & " and current_date between desde and hasta and tipo=3 group by codigo") = True Then

                    Dim Stock As New DataSet
                    Stock = CargaDS("Select id_articulo from (tbl_ofertas INNER JOIN tbl_ofertasd On id=id_padre) " &
                                    " where id=" & Seri & " And current_date between desde And hasta And tipo=3 group by codigo")
                    ' Each offer item's stock is compared with the item quantity, not scaled by
                    ' the offer's cantidad. A shortage leaves, but rows already inserted above
                    ' stay in tbl_pedidod.
                    If Stock.Tables(0).Rows.Count > 0 Then
                        If ChkDiferido.Checked = False Then
                            For Each x As DataRow In Stock.Tables(0).Rows
                                If BuscarDato("SELECT IFNULL((select stock_dispo from tbl_stock where id_almacen=" & Conexion.id_almacen & " and id_articulo='" & x(0).ToString & "'),0)", 0) < tmp_cantidad Then ' que no exista en el producto 
                                    MessageBox.Show(Main, "No hay stock en " & x(0).ToString & "para poder atender este item", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            Next
                        End If
                    End If

                    Stock.Dispose()
                    ' The offer's items are inserted as 'R' lines, reseeding @numero from
                    ' Secuencia.
                    UpdateRegistrosS("SET @numero=" & Secuencia & ";")
                    UpdateRegistrosS("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, " &
                            "id_padre,secu_padre, id_oferta, Flag, Inventario, id_tax,pendiente, Cantidad, Precio,PrecioO,Total,Porc_descuento,descuentos,estado) " &
                            "select " & Lblterminal & ", " & LblCorrelativo & ", @numero:=@numero+1 Secuencia, d.id_articulo, codigo," & Secu_padre & ", " &
                            "0 id_oferta, 'R' Flag, Inventariable, id_tax,cantidad, " &
                            "(" & tmp_cantidad & "*Cantidad) Cantidad, Precio,Precio,0 Total, 0 Porc_descuento, " &
                            "0 descuentos,0  from ((tbl_ofertas o INNER JOIN tbl_ofertasd d on id=id_padre) inner join tbl_articulos a on a.id=d.id_articulo) " &
                            " where o.id=" & Seri & " and current_date between desde and hasta and current_time >= Hora and serie=" & Lblterminal & " and tipo=3")
                End If
            End If

            ' Runs only after every row for this item has been written.
            MesaSeguimiento()
            EditaHeader()

            ' Resetting to "P" flags the next item's line as a candidate for type 10 pairing.
            Forma = "P"
            TextBox1.Text = ""

            ' The sale number is padded to six digits, so 42 becomes "000042". The grid is then
            ' reloaded, totals are recomputed and CompStock runs for this terminal and sale.
            cargadetallepedido(LblCorrelativo.ToString.PadLeft(6, "0"))
            Totaliza()
            CompStock(Lblterminal, LblCorrelativo, "C", "PD")
        End If

    End Sub
End Class
