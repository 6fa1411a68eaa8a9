''' <summary>
''' Loads a sales order from an Excel sheet named FORMULARIO and writes it to the database for the
''' numeric series typed in TxtSerie. The save handler reads the sheet in a fixed order: vendor
''' cells first, then client cells, then item rows from row 15 down. It upserts the vendor and
''' checks that the client exists. It then takes the next order number for the series' PD terminal
''' and inserts the header, followed by one detail line per valid row plus any component lines. A
''' per-amount promotion check runs last. The class fields carry the current sheet's values between
''' these steps.
''' </summary>
Public Class PedidoCargaMasiva

    Dim id_Vendedor As String = ""
    Dim nom_Vendedor As String = ""
    Dim mail_Vendedor As String = ""
    Dim id_cliente As String = ""
    Dim Nom_Cliente As String = ""
    Dim dir_Cliente As String = ""
    Dim mail_Cliente As String = ""
    Dim num_Pedido As Integer = Nothing
    Dim id_almacen As Integer = Nothing
    Dim FacInventario As Integer = 1
    Dim Id_Tax As Integer = 0
    Dim Precio As Double = 0
    Dim PorcDescuento As Double = 0

    ''' <summary>
    ''' Returns "" for Nothing and doubles backslashes and single quotes, so "O'Brien" becomes
    ''' "O''Brien", for text placed inside quoted SQL literals.
    ''' </summary>
    Private Shared Function SqlTexto(ByVal valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the trimmed series only if it is all digits ("12" stays "12", "1A" or "" gives ""),
    ''' because callers put it unquoted into SQL and CInt it in the header insert.
    ''' </summary>
    Private Function SerieNumerica() As String
        Dim serie As String = TxtSerie.Text.Trim
        If serie.Length = 0 OrElse Not serie.All(Function(c) c >= "0"c AndAlso c <= "9"c) Then Return ""
        Return serie
    End Function

    ''' <summary>
    ''' Runs after all detail lines are saved, because the stored procedure is called with this
    ''' series and order number. When it returns exactly one row, that row's first value becomes the
    ''' selected price list on Pedido.
    ''' </summary>
    Private Sub PromocionxMonto(ByVal ListaPrecioscal As String)
        Dim serie As String = SerieNumerica()
        If serie.Length = 0 Then Exit Sub
        Dim Valtotal As Double = BuscarDato("select subtotal from tbl_pedidoh where id_terminal='" & serie & "' and id_venta='" & num_Pedido & "' ", 0)
        Dim DatosSet As New DataSet
        'Validación de si el cliente tiene promocíón por monto automática 
        DatosSet = CargaDS("CALL sp_recuentopormonto ('" & serie & "','" & num_Pedido & "', '" & SqlTexto(ListaPrecioscal) & "')")
        If DatosSet.Tables(0).Rows.Count = 1 Then Pedido.dtlistaprec.SelectedValue = DatosSet.Tables(0).Rows(0).Item(0)
        DatosSet.Dispose()
    End Sub

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        Dim serie As String = SerieNumerica()
        ' A missing or non-numeric series stops here, before the file dialog opens and before any
        ' database write.
        If serie.Length = 0 Then TxtSerie.Focus() : Exit Sub

        Dim rutaArchivo As String = ""
        Using dialog As New OpenFileDialog
            dialog.Title = "Formulario de pedido (Excel)"
            dialog.Filter = "Excel (*.xlsx)|*.xlsx"
            dialog.CheckFileExists = True
            ' Cancelling the dialog ends the save with nothing written.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            rutaArchivo = dialog.FileName
        End Using

        Dim hoja As XlsxHojaLeida = Nothing
        Try
            ' Any failure while opening the workbook or reading the sheet shows the message and
            ' ends the save before any database write.
            Using libro As XlsxLibro = XlsxLibro.Abrir(rutaArchivo)
                hoja = libro.Hoja("FORMULARIO")
            End Using

        Catch ex As Exception
            MsgBox("No se pudo leer el formulario: " & ex.Message, MsgBoxStyle.Critical, "NANO Invoice")
            Exit Sub
        End Try

        If hoja Is Nothing Then MsgBox("El archivo no tiene la hoja FORMULARIO.", MsgBoxStyle.Critical, "NANO Invoice") : Exit Sub

        If Not hoja Is Nothing Then
            '----------------------------------
            'AGREGAR UBICACION VENDEDOR 
            id_Vendedor = hoja.Texto("B4") : nom_Vendedor = hoja.Texto("B5") : mail_Vendedor = hoja.Texto("B6")
            If id_Vendedor = "" Then MsgBox("El formato no cuenta con información de vendedor", MsgBoxStyle.Critical, "NANO Invoice") : Exit Sub
            ' Vendor id is the key, so an existing vendor keeps its Estado and only its name and
            ' email are overwritten. This write happens before the client check, so it persists
            ' even if the client check stops the load.
            UpdateRegistrosS("INSERT INTO tbl_vendedores (id, Nombres, Email, Estado) " &
            "VALUES ('" & SqlTexto(id_Vendedor) & "', '" & SqlTexto(nom_Vendedor) & "', '" & SqlTexto(mail_Vendedor) & "', '1') " &
            "ON DUPLICATE KEY UPDATE Nombres='" & SqlTexto(nom_Vendedor) & "',email='" & SqlTexto(mail_Vendedor) & "';")

            'AGREGAR UBICACION CLIENTE 
            id_cliente = hoja.Texto("B8") : Nom_Cliente = hoja.Texto("B9") : dir_Cliente = hoja.Texto("B10") : mail_Cliente = hoja.Texto("B11")
            If id_cliente.Length = 0 Then MsgBox("El formato no cuenta con información de cliente", MsgBoxStyle.Critical, "NANO Invoice") : Exit Sub
            ' The client must already exist in tbl_clientes; an empty result stops the load with
            ' the vendor upsert already done.
            Dim RucClienteVal As String = BuscarDato("select ruc from tbl_clientes where ruc='" & SqlTexto(id_cliente) & "'", 0)
            If RucClienteVal.Length = 0 Then MsgBox("Ingrese el cliente antes de cargar sus pedidos", MsgBoxStyle.Critical, "NANO Invoice") : Exit Sub
            ' ListaP is the client's price list id, used unquoted in the header insert and in
            ' every price lookup below.
            ListaP = BuscarDato("select id_listaprecios from tbl_clientes where ruc='" & SqlTexto(id_cliente) & "'", 0)

            'Auto generar campos iniciales
            num_Pedido = Nothing
            id_almacen = Nothing
            Dim DocumentoCli As String = "03"
            ' Document type defaults to "03" and becomes "01" only when ValidationRUC accepts the
            ' client id.
            If ValidationRUC(id_cliente) = True Then DocumentoCli = "01"

            ' Resets the terminal's correlativo to the highest id_venta already stored for this
            ' series, or 0 when none exist. The next number is therefore derived from saved
            ' orders: if the max is 41, num_Pedido becomes 42.
            UpdateRegistrosS("UPDATE tbl_terminales set correlativo=(Select ifnull((select max(id_venta) from tbl_pedidoh where id_terminal=" & serie & "),0))  where id=" & serie & " AND TIPDOC='PD';")
            Dim DatosSet As DataSet = CargaDS("select id,Correlativo,id_almacen,t.direccion, listprecios from tbl_terminales t where t.tipdoc='PD' and t.id=" & serie & "")
            ' With no matching PD terminal row, no order is saved.
            If DatosSet.Tables(0).Rows.Count = 1 Then num_Pedido = (DatosSet.Tables(0).Rows(0).Item(1).ToString + 1) : id_almacen = DatosSet.Tables(0).Rows(0).Item(2).ToString
            ' Exactly one PD terminal row is required; zero or several rows leave num_Pedido and
            ' id_almacen at 0 and stop before the header insert.
            Dim terminalValido As Boolean = DatosSet.Tables(0).Rows.Count = 1
            DatosSet.Dispose()
            ' Past this check, the header is inserted with the computed number, the warehouse, the
            ' document type, ListaP and the vendor, with dispatch date set to the current date.
            If Not terminalValido Then MsgBox("La serie no tiene terminal de pedidos", MsgBoxStyle.Critical, "NANO Invoice") : Exit Sub

            'GUARDANDO DATA PEDIDO.

            UpdateRegistrosS("INSERT INTO tbl_pedidoh (id_terminal,id_venta,id_cliente,Cliente,id_usuario,id_almacen,Estado,TipDoc, Id_listaprecios, id_vendedor, diferido,fechadespacho,id_moneda, Id_condPago,oc, comentarios, dirEntrega, id_camion, id_chofer) " &
                            " VALUES (" & CInt(serie) & "," & num_Pedido & ",'" & SqlTexto(id_cliente) & "','" & SqlTexto(Nom_Cliente) & "'," & UsuarioParaSql() & "," & id_almacen & ",3,'" & DocumentoCli & "'," & ListaP & ",'" & SqlTexto(id_Vendedor) & "',1,current_date,1,1,'','',0, 0,0)")

            ' Item rows start at sheet row 15, with the article id in column 1 and the quantity in
            ' column 3. If UltimaFila is below 15, the order has a header and no lines.
            For fila As Integer = 15 To hoja.UltimaFila 'Inicializa Linea de inicio de pedido 
                ' Reset per row, unlike Id_Tax, FacInventario, Precio and PorcDescuento.
                Dim id_Articulo As String = ""
                Dim CantPedido As Double = 0

                '(INSERT DETALLE DE PEDIDO)
                If hoja.Valor(fila, 1) IsNot Nothing AndAlso hoja.Texto(fila, 1).Length > 0 Then
                    ' Rows whose column 1 is empty or blank are skipped without any lookup.
                    id_Articulo = hoja.Texto(fila, 1)
                    '(---) BUSCANDO LOS DEMAS PARAMETROS DEL ARTICULO 
                    Dim DatosSet2 As New DataSet
                    DatosSet2 = CargaDS("select id,0,0,id_tax, inventariable, 0,descripcion,Umedida from vw_articulos where id='" & SqlTexto(id_Articulo) & "' ")
                    ' Id_Tax, FacInventario, Precio and PorcDescuento are form fields and are not
                    ' reset per row. When the article or its price is not found, the row adds no
                    ' detail line.
                    If DatosSet2.Tables(0).Rows.Count = 1 Then Id_Tax = DatosSet2.Tables(0).Rows(0).Item(3).ToString : FacInventario = DatosSet2.Tables(0).Rows(0).Item(4).ToString
                    Dim articuloValido As Boolean = DatosSet2.Tables(0).Rows.Count = 1
                    DatosSet2.Dispose()
                    '(---) BUSCANDO EL PRECIO Y DESCUENTO SEGUN LA LISTA DE PRECIOS  
                    Dim DatoLista As New DataSet
                    ' Price and discount come from ListaP's entry for this article; the other
                    ' selected columns are not read here.
                    DatoLista = CargaDS("select precio,dscto, 1 MedidaVenta,Last_Price(id_articulo,'" & SqlTexto(id_cliente) & "') Ultimo from tbl_listadepreciosdn where id_articulo='" & SqlTexto(id_Articulo) & "' and id=" & ListaP & "")
                    If DatoLista.Tables(0).Rows.Count = 1 Then Precio = DatoLista.Tables(0).Rows(0).Item(0).ToString : PorcDescuento = DatoLista.Tables(0).Rows(0).Item(1).ToString
                    articuloValido = articuloValido AndAlso DatoLista.Tables(0).Rows.Count = 1
                    DatoLista.Dispose()
                    '(---) iNSERTAMOS EL DETALLE SI EL ARTICULO EXISTE 
                    If articuloValido AndAlso hoja.Valor(fila, 3) IsNot Nothing AndAlso Double.TryParse(Convert.ToString(hoja.Valor(fila, 3), System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, CantPedido) Then
                        ' Quantity is converted with the invariant culture, so text cells need "."
                        ' as the decimal separator. A row with an article but no column-3 value,
                        ' or with a value that does not parse, adds no detail line.
                        Bonifica = "P"
                        '----> VALIDACION DE SECUENCIA 
                        Dim idsecuencia As String = SqlMaxSecuencia("tbl_pedidod", "id_terminal=" & serie & " and id_venta=" & num_Pedido)
                        ' Secuencia is the SQL maximum plus 1. In this statement Total and
                        ' descuentos refer to columns set earlier in the same row, and Flag is
                        ' always 'P'. For quantity 3, price 10 and discount 5, this gives Total 30
                        ' and descuentos 1.5. Compromiso is the quantity only when FacInventario
                        ' is 1, otherwise 0.
                        UpdateRegistrosS("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre, id_oferta, Flag, Inventario, id_tax, Cantidad, Precio,Total,Porc_descuento,descuentos,Compromiso) " & _
                                         " VALUES (" & serie & ", " & num_Pedido & ", " & idsecuencia & "+1  , '" & SqlTexto(id_Articulo) & "', '" & SqlTexto(id_Articulo) & "', 0, '" & Bonifica & "'," & FacInventario & ", " & Id_Tax & ", " & CantPedido.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & Precio.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",IF(Flag='P',(cantidad*precio),0)," & PorcDescuento.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",(total*(porc_descuento/100))," & If(FacInventario = 1, CantPedido, 0).ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
                        '---> VALIDA CONTENEDOR
                        Dim IdCompoVal As String = "select id_padre from tbl_artcomponente  where id_padre='" & SqlTexto(id_Articulo) & "' group by id_padre"
                        ' Articles listed as a parent in tbl_artcomponente also get one line per
                        ' component.
                        If VerificarRegistro(IdCompoVal) = True Then
                            ' idsecuencia is SQL run here, so its maximum already counts the parent line.
                            UpdateRegistrosS("SET @numero=" & idsecuencia & ";")
                            ' (---) verif si existe detalle 
                            UpdateRegistrosS("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre, id_oferta, Flag, Inventario, id_tax, Cantidad, Precio,Total,Porc_descuento,descuentos) " &
                        "select " & serie & ", " & num_Pedido & ", @numero:=@numero+1 Secuencia, c.id_articulo, c.id_padre, 0 id_oferta, 'S' Flag, Inventariable, id_tax, (Cantidad*" & CantPedido.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")," & Precio.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Precio,0 Total, 0 Porc_descuento, 0 descuentos  " &
                        "from (tbl_artcomponente c inner join tbl_articulos a on c.id_articulo=a.id)  where id_padre='" & SqlTexto(id_Articulo) & "'")
                        End If
                    End If
                End If
            Next
            'Evalua montos por descuento
            PromocionxMonto(ListaP)
        End If
    End Sub

    ''' <summary>
    ''' Clearing the box only refocuses it; a non-numeric series leaves LblSerie unchanged.
    ''' Otherwise the label shows the PD terminal's description, or whatever BuscarDato returns when
    ''' there is no match.
    ''' </summary>
    Private Sub TxtSerie_TextChanged(sender As Object, e As EventArgs) Handles TxtSerie.TextChanged
        If TxtSerie.Text.Trim.Length = 0 Then TxtSerie.Focus() : Exit Sub
        Dim serie As String = SerieNumerica()
        If serie.Length = 0 Then Exit Sub
        LblSerie.Text = BuscarDato("select descripcion from tbl_terminales t where t.tipdoc='PD' and t.id=" & serie & "", 0)
    End Sub
End Class
