' Builds the sections of a cash-closing report as iTextSharp PdfPTable objects and appends them to
' a Document supplied by the caller. Every section follows one pattern: a table with fixed
' relative column widths, a title cell spanning all columns, gray header cells, then a query
' through BDTools.CargaDS whose rows become one cell per column, or a single placeholder row when
' nothing comes back. Cells fill the table left to right, so each row's cells and colspans must
' add up to the column count. All sections except the sales detail finish with a blank paragraph
' for spacing. RegistrarError writes a message to tbl_eventos.
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class CierredeCaja

#Region "Métodos de INFORMES (Metodos Originales)"

    ''' <summary>
    ''' Lists the terminal's orders up to fechaCaja that are still open. It then adds two total
    ''' rows, one for the day's orders and one for the outstanding balance. The query comes from
    ''' ObtenerQueryPedidosPendientesOriginal, and its column names (fecha, id_terminal, id_venta,
    ''' Cliente, Venta, Anticipo, Saldo) must match the reads below.
    ''' </summary>
    Private Sub AgregarPedidosPendientes(ByRef documentoPDF As Document, idCaja As Integer, fechaCaja As DateTime)
        Dim tablaPedidosPendientes As New PdfPTable(6)
        tablaPedidosPendientes.WidthPercentage = 100
        ' The relative widths add up to 200, so the Cliente column gets half the table width and
        ' each of the other five gets a tenth.
        tablaPedidosPendientes.SetWidths({20, 20, 100, 20, 20, 20})

        Me.AgregarCeldaTitulo(tablaPedidosPendientes, "INFORME DE PEDIDOS PENDIENTES DE FACTURAR", 6, BaseColor.CYAN)

        Dim fuenteEncabezado = FontFactory.GetFont("Helvetica-Bold", 7)
        Me.AgregarCeldaConFormato(tablaPedidosPendientes, "Fecha", fuenteEncabezado, BaseColor.LightGray, 1)
        Me.AgregarCeldaConFormato(tablaPedidosPendientes, "Pedido", fuenteEncabezado, BaseColor.LightGray, 1)
        Me.AgregarCeldaConFormato(tablaPedidosPendientes, "Cliente", fuenteEncabezado, BaseColor.LightGray, 1)
        ' Alignment 2 is iTextSharp's right alignment, which keeps the money headers over
        ' right-aligned figures.
        Me.AgregarCeldaConFormato(tablaPedidosPendientes, "Total", fuenteEncabezado, BaseColor.LightGray, 2, 1)
        Me.AgregarCeldaConFormato(tablaPedidosPendientes, "Anticipo", fuenteEncabezado, BaseColor.LightGray, 2, 1)
        Me.AgregarCeldaConFormato(tablaPedidosPendientes, "Saldo", fuenteEncabezado, BaseColor.LightGray, 2, 1)

        Dim sql As String = Me.ObtenerQueryPedidosPendientesOriginal(idCaja, fechaCaja)
        Using dsDatos As DataSet = BDTools.CargaDS(sql)
            If dsDatos.Tables(0).Rows.Count > 0 Then
                Dim fuenteDetalle = FontFactory.GetFont("Courier", 6)
                For Each row As DataRow In dsDatos.Tables(0).Rows
                    ' Only the alignment is named here, so colorFondo stays Nothing and the cell
                    ' keeps its default background.
                    Me.AgregarCeldaConFormato(tablaPedidosPendientes, Format(CDate(row("fecha")), "dd/MM/yyyy"), fuenteDetalle, alineacion:=0)
                    ' Builds the order number by zero-padding the terminal to 3 digits and the
                    ' sale to 6. For example, terminal 2 and sale 145 give "002-000145".
                    Me.AgregarCeldaConFormato(tablaPedidosPendientes, $"{row("id_terminal").ToString.PadLeft(3, "0"c)}-{row("id_venta").ToString.PadLeft(6, "0"c)}", fuenteDetalle, alineacion:=0)
                    Me.AgregarCeldaConFormato(tablaPedidosPendientes, row("Cliente").ToString, fuenteDetalle, alineacion:=0)
                    ' CDbl then "###,##0.00" forces two decimals and group separators. For
                    ' example, 1234.5 becomes "1,234.50" and 0 becomes "0.00", using the current
                    ' culture's separators.
                    Me.AgregarCeldaConFormato(tablaPedidosPendientes, Format(CDbl(row("Venta")), "###,##0.00"), fuenteDetalle, BaseColor.WHITE, 2)
                    Me.AgregarCeldaConFormato(tablaPedidosPendientes, Format(CDbl(row("Anticipo")), "###,##0.00"), fuenteDetalle, BaseColor.WHITE, 2)
                    Me.AgregarCeldaConFormato(tablaPedidosPendientes, Format(CDbl(row("Saldo")), "###,##0.00"), fuenteDetalle, BaseColor.WHITE, 2)
                Next

                Dim fuenteTotales = FontFactory.GetFont("Helvetica-Bold", 7)
                ' This total uses fechaCaja as the day. It
                ' counts every order of the terminal for that day except those with estado 99,
                ' whether invoiced or not. ifnull turns "no orders" into 0 so CDbl never sees a
                ' null.
                Dim totalPedidos As Double = CDbl(Conexion.BuscarDato($"select ifnull((select sum(Venta) Total from tbl_pedidoh p where CAST(fechahora AS DATE)= '{fechaCaja:yyyy-MM-dd}' and id_terminal={Conexion.Lblterminal} and estado<>99),0)", 0))
                ' The label spans 5 columns and the value takes 1, which fills exactly one
                ' 6-column row.
                Me.AgregarCeldaConFormato(tablaPedidosPendientes, "TOTAL PEDIDOS DEL DIA", fuenteTotales, BaseColor.WHITE, 0, 5)
                Me.AgregarCeldaConFormato(tablaPedidosPendientes, Format(totalPedidos, "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)

                ' This total sums each order's balance (Venta minus payments) over all of the
                ' terminal's orders with estado<=2. It has no date filter, so it is not derived
                ' from the rows listed above.
                Dim totalPedidosPendientes As Double = CDbl(Conexion.BuscarDato(Me.ObtenerQueryTotalPedidosPendientesOriginal(idCaja, fechaCaja), 0))
                Me.AgregarCeldaConFormato(tablaPedidosPendientes, "TOTAL PEDIDOS POR FACTURAR", fuenteTotales, BaseColor.WHITE, 0, 5)
                Me.AgregarCeldaConFormato(tablaPedidosPendientes, Format(totalPedidosPendientes, "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)
            Else
                ' One centered cell spanning all 6 columns replaces both the detail rows and the
                ' total rows when the query is empty.
                Dim font = FontFactory.GetFont("Courier", 6)
                Me.AgregarCeldaConFormato(tablaPedidosPendientes, "**** NO HAY PEDIDOS PENDIENTES ****", font, BaseColor.WHITE, 1, 6)
            End If
        End Using

        ' The table is added only after it is fully built, and the single-space paragraph adds
        ' vertical space before the next section.
        documentoPDF.Add(tablaPedidosPendientes)
        documentoPDF.Add(New Paragraph(" "))
    End Sub

    ''' <summary>
    ''' Picks the estado cutoff from BDTools.ModoTrabajo. Mode 1 keeps orders with estado&lt;=1, and
    ''' any other mode keeps estado&lt;=2. The date filter is cumulative (on or before fechaCaja),
    ''' not that day only. Anticipo sums the tbl_pagoacuenta amounts for the same terminal and
    ''' order, and ifnull makes it 0 when there are no payments. For example, Venta 500 with
    ''' payments of 200 and 100 gives Anticipo 300 and Saldo 200.
    ''' </summary>
    Private Function ObtenerQueryPedidosPendientesOriginal(idCaja As Integer, fechaCaja As DateTime) As String
        If BDTools.ModoTrabajo = 1 Then
            Return $"select id_terminal, Id_venta, cliente, cast(fechahora as date) Fecha, Venta, ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0) Anticipo, (Venta-ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0)) Saldo from tbl_pedidoh p where id_terminal={Conexion.Lblterminal} and cast(fechahora as date)<='{fechaCaja:yyyy-MM-dd}' and estado<=1"
        Else
            Return $"select id_terminal, Id_venta, cliente, cast(fechahora as date) Fecha, Venta, ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0) Anticipo, (Venta-ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0)) Saldo from tbl_pedidoh p where id_terminal={Conexion.Lblterminal} and cast(fechahora as date)<='{fechaCaja:yyyy-MM-dd}' and estado<=2"
        End If
    End Function

    ''' <summary>
    ''' The outer ifnull returns 0 when no order matches, so the CDbl in the caller always receives
    ''' a number.
    ''' </summary>
    Private Function ObtenerQueryTotalPedidosPendientesOriginal(idCaja As Integer, fechaCaja As DateTime) As String
        Return $"select ifnull((select sum((Venta-ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0))) Total from tbl_pedidoh p where id_terminal={Conexion.Lblterminal} and estado<=2),0)"
    End Function

    ''' <summary>
    ''' Shows the top ten articles by sold amount for the whole calendar month that contains
    ''' fechaCaja. The table is half the page width.
    ''' </summary>
    Private Sub AgregarProductosMasVendidos(ByRef documentoPDF As Document, fechaCaja As DateTime)
        Dim tablaVendidos As New PdfPTable(3)
        tablaVendidos.WidthPercentage = 50
        tablaVendidos.SetWidths({150, 30, 50})

        Me.AgregarCeldaTitulo(tablaVendidos, "LOS 10 MÁS VENDIDOS DEL MES", 3, BaseColor.CYAN)

        Dim fuenteEncabezado = FontFactory.GetFont("Helvetica-Bold", 7)
        ' With no alignment given, the header uses the default of 0 (left).
        Me.AgregarCeldaConFormato(tablaVendidos, "DESCRIPCIÓN", fuenteEncabezado, BaseColor.LightGray)
        Me.AgregarCeldaConFormato(tablaVendidos, "Cantidad", fuenteEncabezado, BaseColor.LightGray, 2, 1)
        Me.AgregarCeldaConFormato(tablaVendidos, "Monto", fuenteEncabezado, BaseColor.LightGray, 2, 1)

        ' The filters compare only the year and month of Fecha. For example, a fechaCaja of 15
        ' March includes every March sale of that year, even those after the 15th. Rows are
        ' grouped by article id and description, ordered by amount descending, and cut to 10, so
        ' fewer articles produce fewer rows.
        Dim sql As String = $"select id_articulo, descripcion, Sum(Cantidad) Cantidad, sum(Importe) Venta from vw_detalleventa where estado<99 and year(Fecha)= year('{fechaCaja:yyyy-MM-dd}') and month(Fecha)= month('{fechaCaja:yyyy-MM-dd}') group by id_articulo, descripcion order by Venta desc limit 10"
        Using dsDatos As DataSet = BDTools.CargaDS(sql)
            If dsDatos.Tables(0).Rows.Count > 0 Then
                Dim fuenteDetalle = FontFactory.GetFont("Courier", 6)
                For Each row As DataRow In dsDatos.Tables(0).Rows
                    Me.AgregarCeldaConFormato(tablaVendidos, row("descripcion").ToString, fuenteDetalle)
                    ' "##,##0.00" prints the same as the "###,##0.00" pattern used elsewhere, for
                    ' example 12.5 becomes "12.50".
                    Me.AgregarCeldaConFormato(tablaVendidos, Format(CDbl(row("Cantidad")), "##,##0.00"), fuenteDetalle, BaseColor.WHITE, 2, 1)
                    Me.AgregarCeldaConFormato(tablaVendidos, Format(CDbl(row("Venta")), "##,##0.00"), fuenteDetalle, BaseColor.WHITE, 2, 1)
                Next
            Else
                Dim font = FontFactory.GetFont("Courier", 6)
                Me.AgregarCeldaConFormato(tablaVendidos, "**** NO HAY INFORMACIÓN ****", font, BaseColor.WHITE, 1, 3)
            End If
        End Using

        documentoPDF.Add(tablaVendidos)
        documentoPDF.Add(New Paragraph(" "))
    End Sub

    ''' <summary>
    ''' Summarizes stock movements dated exactly fechaCaja. Quantities are summed per movement
    ''' class, movement type and unit-plus-description label.
    ''' </summary>
    Private Sub AgregarMovimientosInventario(ByRef documentoPDF As Document, fechaCaja As DateTime)
        Dim tablaMovimientos As New PdfPTable(4)
        tablaMovimientos.WidthPercentage = 50
        tablaMovimientos.SetWidths({50, 100, 150, 50})

        ' This title uses a gray background instead of the cyan used by the sales sections.
        Me.AgregarCeldaTitulo(tablaMovimientos, "RESUMEN DE MOVIMIENTO DE STOCK DEL DIA", 4, BaseColor.LightGray)

        Dim fuenteEncabezado = FontFactory.GetFont("Helvetica-Bold", 7)
        Me.AgregarCeldaConFormato(tablaMovimientos, "Clase", fuenteEncabezado, BaseColor.LightGray)
        Me.AgregarCeldaConFormato(tablaMovimientos, "Tipo de Movimiento", fuenteEncabezado, BaseColor.LightGray)
        Me.AgregarCeldaConFormato(tablaMovimientos, "Descripción", fuenteEncabezado, BaseColor.LightGray)
        Me.AgregarCeldaConFormato(tablaMovimientos, "Cantidad", fuenteEncabezado, BaseColor.LightGray, 2, 1)

        ' The label joins the unit and the description with a dash, for example "UND" and "Azucar"
        ' give "UND-Azucar". It is repeated in the GROUP BY so identical labels collapse into one
        ' summed row.
        Dim sqlInventario As String = $"select clasemov, tipmov, concat(umedida,'-',descripcion) descripcion, sum(cantidad) Cantidad from vw_inventad where fecha='{fechaCaja:yyyy-MM-dd}' group by clasemov, tipmov, concat(umedida,'-',descripcion) order by clasemov, tipmov, descripcion"
        Using dsDatos As DataSet = BDTools.CargaDS(sqlInventario)
            If dsDatos.Tables(0).Rows.Count > 0 Then
                Dim fuenteDetalle = FontFactory.GetFont("Courier", 6)
                For Each row As DataRow In dsDatos.Tables(0).Rows
                    Me.AgregarCeldaConFormato(tablaMovimientos, row("clasemov").ToString, fuenteDetalle)
                    Me.AgregarCeldaConFormato(tablaMovimientos, row("tipmov").ToString, fuenteDetalle)
                    Me.AgregarCeldaConFormato(tablaMovimientos, row("descripcion").ToString, fuenteDetalle)
                    Me.AgregarCeldaConFormato(tablaMovimientos, Format(CDbl(row("Cantidad")), "##,##0.00"), fuenteDetalle, BaseColor.WHITE, 2, 1)
                Next
            Else
                Dim font = FontFactory.GetFont("Courier", 6)
                ' The placeholder spans all 4 columns and is centered.
                Me.AgregarCeldaConFormato(tablaMovimientos, "**** NO REGISTRA MOVIMIENTOS ****", font, BaseColor.WHITE, 1, 4)
            End If
        End Using

        documentoPDF.Add(tablaMovimientos)
        documentoPDF.Add(New Paragraph(" "))
    End Sub

    ''' <summary>
    ''' Prints a current stock snapshot with no date involved. Only rows with stock_real greater
    ''' than 0 appear, so items at zero or below are left out. The query has no ORDER BY, so rows
    ''' come in the order the view returns them.
    ''' </summary>
    Private Sub AgregarStockActual(ByRef documentoPDF As Document)
        Dim tablaStock As New PdfPTable(3)
        tablaStock.WidthPercentage = 50
        tablaStock.SetWidths({100, 150, 50})

        ' A white background sets this title apart from the colored titles of the other sections.
        Me.AgregarCeldaTitulo(tablaStock, "STOCK - EXISTENCIA DE MERCADERIA, INSUMOS Y SUMINISTROS", 3, BaseColor.WHITE)

        Dim fuenteEncabezado = FontFactory.GetFont("Helvetica-Bold", 7)
        Me.AgregarCeldaConFormato(tablaStock, "Almacen", fuenteEncabezado, BaseColor.LightGray)
        Me.AgregarCeldaConFormato(tablaStock, "Descripción", fuenteEncabezado, BaseColor.LightGray)
        Me.AgregarCeldaConFormato(tablaStock, "Cantidad", fuenteEncabezado, BaseColor.LightGray, 2, 1)

        ' The view's stock_real column is renamed Cantidad so the row loop below can read it under
        ' that name.
        Dim sqlStock As String = "SELECT almacen, concat(umedida,'-',descripcion) descripcion, stock_real Cantidad FROM vw_stock where stock_real>0"
        Using dsDatos As DataSet = BDTools.CargaDS(sqlStock)
            If dsDatos.Tables(0).Rows.Count > 0 Then
                Dim fuenteDetalle = FontFactory.GetFont("Courier", 6)
                For Each row As DataRow In dsDatos.Tables(0).Rows
                    Me.AgregarCeldaConFormato(tablaStock, row("almacen").ToString, fuenteDetalle)
                    Me.AgregarCeldaConFormato(tablaStock, row("descripcion").ToString, fuenteDetalle)
                    Me.AgregarCeldaConFormato(tablaStock, Format(CDbl(row("Cantidad")), "##,##0.00"), fuenteDetalle, BaseColor.WHITE, 2, 1)
                Next
            Else
                Dim font = FontFactory.GetFont("Courier", 6)
                Me.AgregarCeldaConFormato(tablaStock, "**** NO REGISTRA STOCK ****", font, BaseColor.WHITE, 1, 3)
            End If
        End Using

        documentoPDF.Add(tablaStock)
        documentoPDF.Add(New Paragraph(" "))
    End Sub

    ''' <summary>
    ''' For every document of the given cash session with estado&lt;99, adds a yellow client and
    ''' seller band, a repeated header row, the document's lines, and its totals. All of this goes
    ''' into one 10-column table that is added to the PDF at the end, with no trailing blank
    ''' paragraph.
    ''' </summary>
    Private Sub AgregarDetalleCompletoVentas(ByRef documentoPDF As Document, idCaja As Integer)
        Dim tablaDetalle As New PdfPTable(10)
        tablaDetalle.WidthPercentage = 100

        ' Ajuste final de anchos de columna
        tablaDetalle.SetWidths({50, 20, 50, 200, 40, 50, 50, 50, 50, 80})

        Me.AgregarCeldaTitulo(tablaDetalle, "INFORME DETALLADO DE COMPROBANTES EMITIDOS", 10, BaseColor.CYAN)

        ' The GROUP BY on client, terminal, sale number and document type gives one row per
        ' document. The ORDER BY lists the documents by terminal, then sale number, then type.
        Dim sqlDocumentos As String = $"select id_cliente, Cliente, id_terminal, id_venta, tipdoc, id_vendedor from tbl_ventah where estado<99 and id_caja IN ({idCaja}) group by id_cliente, id_terminal, id_venta, tipdoc order by id_terminal, id_venta, tipdoc"

        Using dsDocumentos As DataSet = BDTools.CargaDS(sqlDocumentos)
            If dsDocumentos.Tables(0).Rows.Count > 0 Then
                For Each fila As DataRow In dsDocumentos.Tables(0).Rows
                    ' Obtener el nombre del vendedor
                    Dim nombreVendedor As String = Conexion.BuscarDato($"select ifnull((SELECT NOMBRES FROM tbl_vendedores WHERE ID='{fila("id_vendedor")}'),'')", 0)

                    ' Añadir fila con información del cliente y vendedor
                    Dim celdaInfoCliente As New PdfPCell(New Phrase($"CLIENTE: {fila("CLIENTE")}          VENDEDOR: {nombreVendedor}", FontFactory.GetFont("Helvetica-Bold", 7)))
                    ' The band is built directly instead of through AgregarCeldaConFormato so it
                    ' can use a yellow fill and a 0.5 border. Its colspan of 10 makes it take a
                    ' full row.
                    celdaInfoCliente.BackgroundColor = BaseColor.YELLOW
                    celdaInfoCliente.Colspan = 10
                    celdaInfoCliente.BorderWidth = 0.5
                    tablaDetalle.AddCell(celdaInfoCliente)

                    ' Añadir encabezados del detalle
                    Dim fuenteEncDet = FontFactory.GetFont("Helvetica-Bold", 7)
                    ' The ten header cells match the ten columns. Text columns are left-aligned
                    ' and numeric columns right-aligned, and the header is repeated under every
                    ' document band.
                    AgregarCeldaConFormato(tablaDetalle, "Fecha", fuenteEncDet, BaseColor.LightGray, alineacion:=0)
                    AgregarCeldaConFormato(tablaDetalle, "TD", fuenteEncDet, BaseColor.LightGray, alineacion:=0)
                    AgregarCeldaConFormato(tablaDetalle, "Doc", fuenteEncDet, BaseColor.LightGray, alineacion:=0)
                    AgregarCeldaConFormato(tablaDetalle, "ARTICULO", fuenteEncDet, BaseColor.LightGray, alineacion:=0)
                    AgregarCeldaConFormato(tablaDetalle, "Cant.", fuenteEncDet, BaseColor.LightGray, 2, 1)
                    AgregarCeldaConFormato(tablaDetalle, "Prec.", fuenteEncDet, BaseColor.LightGray, 2, 1)
                    AgregarCeldaConFormato(tablaDetalle, "Prec.L.", fuenteEncDet, BaseColor.LightGray, 2, 1)
                    AgregarCeldaConFormato(tablaDetalle, "%Dcto", fuenteEncDet, BaseColor.LightGray, 2, 1)
                    AgregarCeldaConFormato(tablaDetalle, "Subtotal", fuenteEncDet, BaseColor.LightGray, 2, 1)
                    AgregarCeldaConFormato(tablaDetalle, "Comentarios", fuenteEncDet, BaseColor.LightGray, 0, 1)

                    ' Agregar el detalle del documento
                    AgregarDetalleDocumentoVentaCorregido(tablaDetalle, fila("id_terminal"), fila("id_venta"), CStr(fila("tipdoc")))
                Next
            Else
                Dim font = FontFactory.GetFont("Courier", 6)
                AgregarCeldaConFormato(tablaDetalle, "**** NO HAY DETALLE DE VENTA ****", font, BaseColor.WHITE, 1, 10)
            End If
        End Using

        documentoPDF.Add(tablaDetalle)
    End Sub

    ''' <summary>
    ''' Adds the lines of one document, matching vw_detalleventa's serie and documento to the
    ''' terminal and sale number plus the document type. The precio&gt;0 filter drops zero-price
    ''' lines. tipdoc '01' is shown as FC and any other value as BV. Doc is zero-padded, for example
    ''' "001-000145". Totals are added only when at least one line is found, so a document with no
    ''' priced lines shows its band and header but no totals.
    ''' </summary>
    Private Sub AgregarDetalleDocumentoVentaCorregido(ByRef tabla As PdfPTable, idTerminal As Object, idVenta As Object, tipDoc As String)
        Dim sqlDetalleVenta As String = $"select Fecha, case when tipdoc='01' then 'FC' ELSE 'BV' END TIPO, concat(lpad(Serie,3,'0'),'-',lpad(Documento,6,'0') )Doc, concat(id_articulo,'-',descripcion) articulo, cantidad, precio, subtot, porc_descuento porc, PrecioO, compedido from vw_detalleventa where estado<99 AND precio>0 and serie={idTerminal} and documento={idVenta} and tipdoc='{tipDoc}'"

        Using dsDetalleVenta As DataSet = BDTools.CargaDS(sqlDetalleVenta)
            If dsDetalleVenta.Tables(0).Rows.Count > 0 Then
                Dim fuenteDetalle = FontFactory.GetFont("Courier", 6)

                ' Llenar las filas del detalle
                For Each fila As DataRow In dsDetalleVenta.Tables(0).Rows
                    ' The empty argument leaves colorFondo as Nothing, so the detail cells have no
                    ' fill. Alignment 0 is left and colspan is 1.
                    Me.AgregarCeldaConFormato(tabla, Format(CDate(fila("fecha")), "dd/MM/yyyy"), fuenteDetalle, , 0, 1)
                    Me.AgregarCeldaConFormato(tabla, fila("tipo").ToString, fuenteDetalle, , 0, 1)
                    Me.AgregarCeldaConFormato(tabla, fila("doc").ToString, fuenteDetalle, , 0, 1)
                    Me.AgregarCeldaConFormato(tabla, fila("articulo").ToString, fuenteDetalle, , 0, 1)
                    Me.AgregarCeldaConFormato(tabla, Format(CDbl(fila("cantidad")), "###,##0.00"), fuenteDetalle, BaseColor.WHITE, 2, 1)
                    Me.AgregarCeldaConFormato(tabla, Format(CDbl(fila("precio")), "###,##0.00"), fuenteDetalle, BaseColor.WHITE, 2, 1)
                    Me.AgregarCeldaConFormato(tabla, Format(CDbl(fila("PrecioO")), "###,##0.00"), fuenteDetalle, BaseColor.WHITE, 2, 1)
                    Me.AgregarCeldaConFormato(tabla, Format(CDbl(fila("porc")), "###,##0.00"), fuenteDetalle, BaseColor.WHITE, 2, 1)
                    Me.AgregarCeldaConFormato(tabla, Format(CDbl(fila("subtot")), "###,##0.00"), fuenteDetalle, BaseColor.WHITE, 2, 1)
                    Me.AgregarCeldaConFormato(tabla, fila("compedido").ToString, fuenteDetalle, , 0, 1)
                Next

                ' Añadir los totales del documento
                AgregarTotalesDocumentoCorregidos(tabla, idTerminal, idVenta, tipDoc)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Adds five total rows for one document, and only when exactly one header row matches. Each
    ''' row is a right-aligned label spanning 8 columns, the value under Subtotal, and an empty
    ''' Comentarios cell, so 8+1+1 fills the 10 columns.
    ''' </summary>
    Private Sub AgregarTotalesDocumentoCorregidos(ByRef tabla As PdfPTable, idTerminal As Object, idVenta As Object, tipDoc As String)
        Dim sqlTotales As String = $"select subtotal, anticipos, subtotalB, Impuestos, Venta from tbl_ventah where id_terminal={idTerminal} and id_venta={idVenta} and tipdoc='{tipDoc}'"

        Using dsTotales As DataSet = BDTools.CargaDS(sqlTotales)
            If dsTotales.Tables(0).Rows.Count = 1 Then
                Dim row As DataRow = dsTotales.Tables(0).Rows(0)

                Dim fuenteTotales = FontFactory.GetFont("Helvetica-Bold", 7)

                ' Sub Total
                Me.AgregarCeldaConFormato(tabla, "Sub Total", fuenteTotales, BaseColor.WHITE, 2, 8)
                Me.AgregarCeldaConFormato(tabla, Format(CDbl(row("subtotal")), "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)
                Me.AgregarCeldaConFormato(tabla, "", fuenteTotales, BaseColor.WHITE, 0, 1) ' Comentarios vacío
                ' Anticipos
                Me.AgregarCeldaConFormato(tabla, "Anticipos", fuenteTotales, BaseColor.WHITE, 2, 8)
                ' Anticipos is negated so it reads as a deduction, for example 50 is printed as
                ' "-50.00".
                Me.AgregarCeldaConFormato(tabla, Format(CDbl(row("anticipos")) * -1, "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)
                Me.AgregarCeldaConFormato(tabla, "", fuenteTotales, BaseColor.WHITE, 0, 1) ' Comentarios vacío
                ' Valor venta
                Me.AgregarCeldaConFormato(tabla, "Valor venta", fuenteTotales, BaseColor.WHITE, 2, 8)
                Me.AgregarCeldaConFormato(tabla, Format(CDbl(row("subtotalB")), "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)
                Me.AgregarCeldaConFormato(tabla, "", fuenteTotales, BaseColor.WHITE, 0, 1) ' Comentarios vacío
                ' Impuestos
                Me.AgregarCeldaConFormato(tabla, "Impuestos", fuenteTotales, BaseColor.WHITE, 2, 8)
                Me.AgregarCeldaConFormato(tabla, Format(CDbl(row("Impuestos")), "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)
                Me.AgregarCeldaConFormato(tabla, "", fuenteTotales, BaseColor.WHITE, 0, 1) ' Comentarios vacío
                ' Total
                Me.AgregarCeldaConFormato(tabla, "Total", fuenteTotales, BaseColor.WHITE, 2, 8)
                Me.AgregarCeldaConFormato(tabla, Format(CDbl(row("Venta")), "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)
                Me.AgregarCeldaConFormato(tabla, "", fuenteTotales, BaseColor.WHITE, 0, 1) ' Comentarios vacío

            End If
        End Using
    End Sub

#End Region

#Region "Métodos AUXILIARES para INFORMES"

    ''' <summary>
    ''' Builds the section heading: Helvetica-Bold 8, centered, padding 5 and a thin border. The
    ''' colspan is expected to equal the table's column count so the title takes the whole first
    ''' row.
    ''' </summary>
    Private Sub AgregarCeldaTitulo(ByRef tabla As PdfPTable, texto As String, colspan As Integer, colorFondo As BaseColor)
        Dim fuenteTitulo = FontFactory.GetFont("Helvetica-Bold", 8)
        Dim celdaTitulo As New PdfPCell(New Phrase(texto, fuenteTitulo))
        celdaTitulo.HorizontalAlignment = Element.ALIGN_CENTER
        celdaTitulo.BackgroundColor = colorFondo
        celdaTitulo.Colspan = colspan
        celdaTitulo.BorderWidth = 0.2
        celdaTitulo.Padding = 5
        tabla.AddCell(celdaTitulo)
    End Sub

    ''' <summary>
    ''' alineacion takes iTextSharp's integer alignment constants: 0 for left, 1 for center and 2
    ''' for right. A Nothing colorFondo leaves the cell's default background. A colspan larger than
    ''' the columns left in the current row would push the cell out of line with the headers.
    ''' </summary>
    Private Sub AgregarCeldaConFormato(ByRef tabla As PdfPTable, texto As String, fuente As iTextSharp.text.Font, Optional colorFondo As BaseColor = Nothing, Optional alineacion As Integer = 0, Optional colspan As Integer = 1)
        Dim celda As New PdfPCell(New Phrase(texto, fuente))
        celda.HorizontalAlignment = alineacion
        ' Vertical middle alignment keeps short cells centered when another cell in the same row
        ' wraps onto several lines.
        celda.VerticalAlignment = Element.ALIGN_MIDDLE
        If colorFondo IsNot Nothing Then celda.BackgroundColor = colorFondo
        celda.Colspan = colspan
        celda.BorderWidth = 0.2
        celda.Padding = 2
        tabla.AddCell(celda)
    End Sub

    Private Sub RegistrarError(mensaje As String, ex As Exception)
        ' Backslashes are doubled, then single quotes are doubled, so the text can sit inside a
        ' single-quoted SQL literal without ending it early. For example, C:\temp's becomes
        ' C:\\temp''s.
        Dim mensajeSeguro As String = Replace(Replace(mensaje, "\", "\\"), "'", "''")
        Dim detalleSeguro As String = Replace(Replace(ex.Message, "\", "\\"), "'", "''")
        ' The timestamp comes from the database's NOW(), not the client clock. The stored text is
        ' "ERROR - " followed by the message, a colon and the exception message.
        BDTools.UpdateRegistrosS($"INSERT INTO tbl_eventos (Evento, FechaHora) VALUES('ERROR - {mensajeSeguro}: {detalleSeguro}', NOW())")
    End Sub
#End Region


End Class
