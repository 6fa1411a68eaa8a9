' Builds the whole printed page of a sales order ("pedido") as a PDF page event: on every page end
' it queries the database and draws a company header, client and order blocks, the item detail
' table, the totals and a footer. Serie and Documento, given to the constructor, are the keys that
' every order query is built from. OnEndPage first fills shared colours and fonts declared outside
' this class, then reads company, detail, client, currency and payment-term rows, builds nested
' iTextSharp tables and writes them at fixed positions on writer.DirectContent. The page total
' used by the footer comes from the detail row count, so it is worked out in the header section
' before the footer reads it. All other IPdfPageEvent handlers are empty.
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Public Class HeaderPedidoPageEvent
    Implements IPdfPageEvent

    ''' <summary>
    ''' Terminal/series key of the order; it is concatenated into the detail, client and reference
    ''' queries as serie and id_terminal. Changing it after construction affects the next page
    ''' drawn.
    ''' </summary>
    Public Property Serie As Integer
    ''' <summary>
    ''' Order number key, used as documento in the detail view and as id_venta in tbl_pedidoh.
    ''' </summary>
    Public Property Documento As Integer
    Public Sub New(Ser As Integer, Doc As Integer)
        Serie = Ser
        Documento = Doc
    End Sub

    ''' <summary>
    ''' Does nothing, so all drawing for a page happens in OnEndPage after that page's own content
    ''' has been laid out.
    ''' </summary>
    Public Sub OnStartPage(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnStartPage

    End Sub

    ''' <summary>
    ''' Runs once per finished page and redraws everything from scratch, so every page repeats all
    ''' database queries and the full header, detail and totals block. The footer reads TotalPge,
    ''' which the detail section of this same call sets, so the header part must run first.
    ''' </summary>
    Public Sub OnEndPage(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnEndPage

        ' =============================================================================
        ' PALETA DE COLORES — AZUL
        ' =============================================================================

        ' Azul medio para fondo de cabeceras
        Dim TabelHeaderBackGroundColor_v As BaseColor = New BaseColor(220, 228, 238)

        ' Azul muy pálido para fondo de filas de detalle (casi blanco azulado)
        Dim TableDetailBackGroundColor_v As BaseColor = New BaseColor(241, 246, 252)

        ' Borde de tablas: gris azulado suave, elegante
        Dim BorderColor_v As BaseColor = New BaseColor(180, 195, 215)

        ' Color de texto principal: azul marino oscuro
        Dim TextDarkColor_v As BaseColor = New BaseColor(35, 50, 75)

        ' --- Asignación al sistema global ---
        TabelHeaderBackGroundColor = TabelHeaderBackGroundColor_v
        ' These assignments and the font assignments below write names that are not declared in
        ' this class. Other code that reads TabelHeaderBackGroundColor, BorderColor or the Font*
        ' values afterwards sees this blue palette. In the GetFont calls, style 1 is bold and 0 is
        ' normal.
        TableDetailBackGroundColor = TableDetailBackGroundColor_v
        BorderColor = BorderColor_v

        ' --- Fuentes: VERDANA ---
        ' Nombre de empresa: negrita, tamaño 13
        FontTitle = FontFactory.GetFont("VERDANA", 13, 1, TextDarkColor_v)
        ' Razón social y dirección: negrita, tamaño 11
        Fontheaders = FontFactory.GetFont("VERDANA", 11, 1, TextDarkColor_v)
        ' Sección/serie-número: negrita, tamaño 8
        FontDocument = FontFactory.GetFont("VERDANA", 8, 1, TextDarkColor_v)
        ' Cuerpo informativo (teléfono, email, etc.): normal tamaño 9, gris oscuro
        FontBody = FontFactory.GetFont("VERDANA", 9, 0, New BaseColor(40, 40, 40))

        ' =============================================================================
        ' 1. DATOS DE LA EMPRESA
        ' =============================================================================

        Dim nombrecomercial As String = ""
        Dim razon As String = ""
        Dim ructxt As String = ""
        Dim direcct As String = ""
        Dim emailEmpresa As String = ""
        Dim tlft As String = ""
        Dim elec As Boolean = False
        Dim empresa As DataSet = New DataSet
        ' Values are read by column position (0 RUC, 1 trade name, 2 and 3 address lines, 4 legal
        ' name, 5 phone, 6 email), so the column order of TBL_EMPRESA matters for SELECT *.
        empresa = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA ")
        ' Only exactly one company row is used; with zero or several rows every company string
        ' stays empty and the header and footer print blank company text.
        If empresa.Tables(0).Rows.Count() = 1 Then
            nombrecomercial = empresa.Tables(0).Rows(0)(1).ToString
            ructxt = "R.U.C. " & empresa.Tables(0).Rows(0)(0).ToString
            direcct = empresa.Tables(0).Rows(0)(2).ToString & vbCrLf & empresa.Tables(0).Rows(0)(3).ToString
            razon = empresa.Tables(0).Rows(0)(4).ToString
            emailEmpresa = empresa.Tables(0).Rows(0)(6).ToString
            tlft = empresa.Tables(0).Rows(0)(5).ToString
            elec = CBool(empresa.Tables(0).Rows(0)("Electronica").ToString)
        End If
        empresa.Dispose()

        ' =============================================================================
        ' TABLA DE CABECERAS: LOGO | DATOS EMPRESA | SERIE-NUMERO
        ' =============================================================================

        Dim tblHeaders As PdfPTable = New PdfPTable(3)
        ' WriteSelectedRows needs an absolute TotalWidth, so the outer table is set to the usable
        ' width between the left and right margins; nested tables instead use WidthPercentage 100
        ' of the cell they sit in.
        tblHeaders.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        ' Relative widths: logo 20%, company data 50%, RUC/number block 30%.
        tblHeaders.SetWidths(New Single() {20, 50, 30})

        Dim logoEmpresaImagen As Image
        ' With no custom logo path set, a logo.png under the Logos folder next to the executable
        ' is loaded; a missing file there makes Image.GetInstance fail and the page is not drawn.
        If String.IsNullOrEmpty(LogoEmpresaPath) Then
            ' Aqui pondremos la ruta por defecto del logo que no hay logo propio
            logoEmpresaImagen = Image.GetInstance(My.Application.Info.DirectoryPath & "\Logos\logo.png")
        Else
            ' Cargar logo propio
            logoEmpresaImagen = Image.GetInstance(LogoEmpresaPath)
        End If
        ' ScaleToFit keeps the aspect ratio while fitting the logo inside 180 by 60 points.
        logoEmpresaImagen.ScaleToFit(180, 60)

        Dim imageCell As PdfPCell = New PdfPCell(logoEmpresaImagen)
        imageCell.HorizontalAlignment = Element.ALIGN_LEFT
        imageCell.Border = PdfPCell.NO_BORDER
        imageCell.BorderColorBottom = New BaseColor(Color.White)
        imageCell.BorderWidthBottom = 0.8
        tblHeaders.AddCell(imageCell)

        ' Celda central: datos de la empresa (nombre en negrita, resto normal)
        Dim phrasedatosnombre As Phrase = New Phrase()
        ' Each chunk ends with a line break except the last, so trade name, legal name, the two
        ' address lines, email and phone stack one per line in the centre cell.
        phrasedatosnombre.Add(New Chunk(nombrecomercial & vbCrLf, FontTitle))
        phrasedatosnombre.Add(New Chunk(razon & vbCrLf, Fontheaders))
        phrasedatosnombre.Add(New Chunk(direcct & vbCrLf, FontBody))
        phrasedatosnombre.Add(New Chunk(emailEmpresa & vbCrLf, FontBody))
        phrasedatosnombre.Add(New Chunk(tlft, FontBody))
        Dim cellcentro As PdfPCell = New PdfPCell(New Phrase(phrasedatosnombre))
        cellcentro.Border = PdfPCell.NO_BORDER
        cellcentro.HorizontalAlignment = Element.ALIGN_CENTER

        tblHeaders.AddCell(cellcentro)

        ' =============================================================================
        ' TABLA INTERNA: RUC + SERIE-NUMERO (dos filas compactas a la derecha)
        ' =============================================================================

        Dim tblnumeros As PdfPTable = New PdfPTable(1)
        ' One-column table placed in the third header column: the RUC cell on top and, when the
        ' order has detail rows, the document type and number cell below.
        tblnumeros.SetWidths(New Single() {30})
        tblnumeros.WidthPercentage = 100
        tblnumeros.SpacingAfter = 0

        ' Celda del RUC con fondo azul suave y texto azul marino grande
        Dim cell2 As PdfPCell = New PdfPCell(New Phrase(ructxt, FontTitle))
        ' The RUC cell takes the header background colour set at the top of this method.
        cell2.BackgroundColor = TabelHeaderBackGroundColor
        cell2.HorizontalAlignment = Element.ALIGN_CENTER
        cell2.VerticalAlignment = Element.ALIGN_MIDDLE
        cell2.Border = PdfPCell.NO_BORDER
        tblnumeros.AddCell(cell2)

        ' Celda del numero de pedido
        Dim strSerie As String = "select * from vw_detallepedido where serie=" & Serie & " and documento=" & Documento & " AND flag in('P','B','R','V')  ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"
        Dim bonificacionImpresa As Boolean = False
        Dim nropedido As DataSet = New DataSet
        ' The view query keeps flags P, B, R and V and sorts P as 'A', so ordinary lines come
        ' first, then B, R and V lines, each group ordered by SECU_PADRE and secuencia. The banner
        ' logic in the detail loop depends on this order.
        nropedido = BDTools.CargaDS(strSerie)
        ' When the order has no detail rows, only the RUC cell fills the third header column;
        ' the number cell, the client and order blocks, the items and the totals are skipped.
        If nropedido.Tables(0).Rows.Count > 0 Then
            ' codigotpoDoc is always the fixed text PEDIDO here; nuevodoc and codisunat are not
            ' read later in this method.
            Dim tipoDoc = "PEDIDO"
            Dim nuevodoc = ""
            Dim codisunat = ""
            Dim codigotpoDoc As String = tipoDoc
            ' Zero-padded series and number: Serie 5 and Documento 1234 give "005-0001234".
            Dim serieNrodoc As String = Serie.ToString.PadLeft(3, "0") & "-" & Documento.ToString.PadLeft(7, "0")
            Dim phraseserie As Phrase = New Phrase()
            phraseserie.Add(New Chunk(vbCrLf & codigotpoDoc & vbCrLf, Fontheaders))
            phraseserie.Add(New Chunk(serieNrodoc & vbCrLf, Fontheaders))

            ' The document type and number phrase is wrapped in a new Phrase so the cell gets its
            ' own copy of the chunks.
            Dim cell3 As PdfPCell = New PdfPCell(New Phrase(phraseserie))
            cell3.Border = PdfPCell.NO_BORDER
            cell3.HorizontalAlignment = Element.ALIGN_CENTER
            cell3.VerticalAlignment = Element.ALIGN_MIDDLE
            tblnumeros.AddCell(cell3)
            ' Adding tblnumeros here completes the first row of the three-column header table.
            tblHeaders.AddCell(tblnumeros)

            ' =============================================================================
            ' 2. TABLA DE DATOS DEL CLIENTE Y DEL PEDIDO (dos bloques lado a lado)
            ' =============================================================================


            Dim tblTotales As PdfPTable = New PdfPTable(2)
            ' Two-column table holding the client block and the order block side by side; it also
            ' needs an absolute width before it is wrapped in a cell.
            tblTotales.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
            tblTotales.SetWidths(New Single() {50, 30})
            tblTotales.DefaultCell.Border = PdfPCell.NO_BORDER

            ' --- Bloque izquierdo: Información del cliente ---
            Dim tblcliente As PdfPTable = New PdfPTable(2)
            ' Label column 10 against value column 55 in relative units, giving about 15% and 85%.
            tblcliente.SetWidths(New Single() {10, 55}) ' campo (label) | valor
            tblcliente.WidthPercentage = 100
            tblcliente.SpacingAfter = 0


            Dim ClienteNombre As String = ""
            Dim ClienteRuc As String = ""
            Dim ClienteDir As String = ""
            Dim Telefono As String = ""
            Dim FechaPedido As String = ""
            ' These defaults are printed when the client, currency or payment-term lookups do not
            ' return exactly one row: currency shows SOLES with S/, and the other fields stay
            ' blank.
            Dim Moneda As String = "SOLES"
            Dim Simbolo As String = "S/ "
            Dim CondicionPago As String = ""
            ' Filled by BuscarDato from the order header comments; ifnull turns a missing or null
            ' comment into an empty string, so the REFERENCIA cell is never given Nothing.
            Dim Referencia As String
            Dim tipodoc_ As Integer = 0
            Dim LabelCliente As String = "CLIENTE"
            Dim LabelCodigoCliente As String = "CÓDIGO"

            ' Referencia del pedido
            Referencia = BuscarDato("Select ifnull((select comentarios from tbl_pedidoh where id_terminal=" & Serie & " and id_venta=" & Documento & "),'')", 0)


            Dim cliente = New DataSet
            ' Joins the order header to the client on id_cliente = ruc; the date is cast to a date
            ' and the time is formatted by the database in 12-hour form with AM/PM.
            cliente = BDTools.CargaDS("SELECT ruc,nombre,direccion,id_ubigeo,contacto,telefonos,cast(FechaHora as date) Fecha,TIME_FORMAT(fechahora, '%h:%i %p') Hora, id_moneda,p.Id_condPago,email,ID_TIPDOC FROM (tbl_pedidoh p INNER JOIN TBL_CLIENTES  c ON p.id_cliente=c.ruc) where  id_terminal=" & Serie & " and id_venta=" & Documento & "")
            ' The whole client block is filled only when exactly one joined row exists; otherwise
            ' the labels print with empty values and tipodoc_ stays 0.
            If cliente.Tables(0).Rows.Count = 1 Then
                ClienteNombre = cliente.Tables(0).Rows(0)(1).ToString()
                ClienteRuc = cliente.Tables(0).Rows(0)(0).ToString()
                ' The identity document type chooses the labels in the Select Case below.
                tipodoc_ = cliente.Tables(0).Rows(0)("id_tipdoc")
                ' The ubigeo id has all spaces removed before lookup, and the result begins with a
                ' space before district, province, region and country.
                Dim CodPos As String = BuscarDato("select concat(' ',distrito,' ',provincia,' ',region,' ',pais) codpos from vw_ubigeo where id='" & cliente.Tables(0).Rows(0)(3).ToString.Replace(" ", "") & "'", 0)
                ' Gives "street - district province region country"; when the ubigeo lookup finds
                ' nothing the text still ends with " - ".
                ClienteDir = cliente.Tables(0).Rows(0)(2).ToString & " - " & CodPos
                Telefono = "Teléfono: " & cliente.Tables(0).Rows(0)("telefonos").ToString & " / Email: " & cliente.Tables(0).Rows(0)("email").ToString
                ' Day, abbreviated month name and four-digit year from Format under the current
                ' culture, then the hour text built by the query.
                FechaPedido = Format(cliente.Tables(0).Rows(0)("Fecha"), "dd/MMM/yyyy") & " " & cliente.Tables(0).Rows(0)("Hora").ToString
                ' Moneda y condición de pago
                Dim MonedaB = New DataSet
                ' Currency description and symbol replace the SOLES / S/ defaults only when
                ' exactly one row matches id_moneda.
                MonedaB = BDTools.CargaDS("select descripcion, simbolo from tbl_monedas where id=" & cliente.Tables(0).Rows(0)("id_moneda") & "")
                ' The symbol found here is reused in the MONEDA cell and in the SUB TOTAL,
                ' IMPUESTOS and TOTAL labels.
                If MonedaB.Tables(0).Rows.Count = 1 Then
                    Moneda = MonedaB.Tables(0).Rows(0)("descripcion").ToString
                    Simbolo = MonedaB.Tables(0).Rows(0)("simbolo").ToString
                End If
                MonedaB.Dispose()

                Dim CondpagoB = New DataSet
                ' Payment term text is column 1 (descripcion); when there is no single match
                ' CONDICIÓN DE PAGO prints blank.
                CondpagoB = BDTools.CargaDS("select id,descripcion from tbl_condpago where id=" & cliente.Tables(0).Rows(0)("Id_condPago") & "")
                If CondpagoB.Tables(0).Rows.Count = 1 Then
                    CondicionPago = CondpagoB.Tables(0).Rows(0)(1).ToString
                End If
                CondpagoB.Dispose()
            End If
            cliente.Dispose()

            ' Encabezado "INFORMACIÓN DEL CLIENTE" (ocupa las 2 columnas, fondo azul suave)
            Dim cliente_tbl_label As PdfPCell = New PdfPCell(New Phrase("INFORMACIÓN DEL CLIENTE", FontDocument))
            cliente_tbl_label.BackgroundColor = TabelHeaderBackGroundColor
            cliente_tbl_label.SetLeading(0.0F, 1.0F)
            cliente_tbl_label.Colspan = 2
            cliente_tbl_label.HorizontalAlignment = Element.ALIGN_CENTER
            cliente_tbl_label.Border = PdfPCell.NO_BORDER
            tblcliente.AddCell(cliente_tbl_label)

            ' Document type 6 shows CLIENTE / R.U.C.; 1, 4 and 7 show NOMBRE with D.N.I., C.E. or
            ' PASAPORTE; any other value, including 0 when no client row was read, keeps CLIENTE /
            ' CÓDIGO.
            Select Case tipodoc_
                Case 6
                    LabelCliente = "CLIENTE"
                    LabelCodigoCliente = "R.U.C."
                Case 1
                    LabelCliente = "NOMBRE"
                    LabelCodigoCliente = "D.N.I."
                Case 4
                    LabelCliente = "NOMBRE"
                    LabelCodigoCliente = "C.E."
                Case 7
                    LabelCliente = "NOMBRE"
                    LabelCodigoCliente = "PASAPORTE"

            End Select

            ' Cells below go in label/value pairs, so each pair fills one row of the two-column
            ' client table.
            Dim cliente_tbl_label_r As PdfPCell = New PdfPCell(New Phrase(LabelCliente, FontDocument))
            cliente_tbl_label_r.SetLeading(0.0F, 1.0F)
            cliente_tbl_label_r.HorizontalAlignment = Element.ALIGN_LEFT
            cliente_tbl_label_r.Border = PdfPCell.NO_BORDER
            tblcliente.AddCell(cliente_tbl_label_r)


            Dim cliente_tbl_row_r As PdfPCell = New PdfPCell(New Phrase(ClienteNombre, FontBody))
            cliente_tbl_row_r.SetLeading(0.0F, 1.0F)
            cliente_tbl_row_r.HorizontalAlignment = Element.ALIGN_LEFT
            cliente_tbl_row_r.Border = PdfPCell.NO_BORDER
            tblcliente.AddCell(cliente_tbl_row_r)

            Dim cliente_tbl_label_r2 As PdfPCell = New PdfPCell(New Phrase(LabelCodigoCliente, FontDocument))
            cliente_tbl_label_r2.SetLeading(0.0F, 1.0F)
            cliente_tbl_label_r2.Border = PdfPCell.NO_BORDER
            cliente_tbl_label_r2.HorizontalAlignment = Element.ALIGN_LEFT
            tblcliente.AddCell(cliente_tbl_label_r2)


            Dim cliente_tbl_row_r2 As PdfPCell = New PdfPCell(New Phrase(ClienteRuc, FontBody))
            cliente_tbl_row_r2.SetLeading(0.0F, 1.0F)
            cliente_tbl_row_r2.Border = PdfPCell.NO_BORDER
            cliente_tbl_row_r2.HorizontalAlignment = Element.ALIGN_LEFT
            tblcliente.AddCell(cliente_tbl_row_r2)

            Dim cliente_tbl_label_r3 As PdfPCell = New PdfPCell(New Phrase("D. FISCAL", FontDocument))
            cliente_tbl_label_r3.SetLeading(0.0F, 1.0F)
            cliente_tbl_label_r3.Border = PdfPCell.NO_BORDER
            cliente_tbl_label_r3.HorizontalAlignment = Element.ALIGN_LEFT

            tblcliente.AddCell(cliente_tbl_label_r3)
            Dim cliente_tbl_row_r3 As PdfPCell = New PdfPCell(New Phrase(ClienteDir, FontBody))
            cliente_tbl_row_r3.SetLeading(0.0F, 1.0F)
            cliente_tbl_row_r3.Border = PdfPCell.NO_BORDER
            cliente_tbl_row_r3.HorizontalAlignment = Element.ALIGN_LEFT
            tblcliente.AddCell(cliente_tbl_row_r3)

            tblTotales.AddCell(tblcliente)


            ' --- Bloque derecho: Datos del pedido ---
            Dim tblpedido As PdfPTable = New PdfPTable(2)
            ' Order block label column 13 against value column 25, about 34% and 66%.
            tblpedido.SetWidths(New Single() {13, 25}) ' campo | valor
            tblpedido.WidthPercentage = 100
            tblpedido.SpacingAfter = 0

            ' Encabezado "DATOS DEL PEDIDO" (ocupa las 2 columnas, fondo azul suave, texto azul marino)
            Dim pedido_tbl_label As PdfPCell = New PdfPCell(New Phrase("DATOS DEL PEDIDO", FontDocument))
            pedido_tbl_label.BackgroundColor = TabelHeaderBackGroundColor
            pedido_tbl_label.SetLeading(0.0F, 1.0F)
            pedido_tbl_label.Colspan = 2
            pedido_tbl_label.HorizontalAlignment = Element.ALIGN_CENTER
            pedido_tbl_label.Border = PdfPCell.NO_BORDER
            tblpedido.AddCell(pedido_tbl_label)


            Dim pedido_tbl_label_r As PdfPCell = New PdfPCell(New Phrase("FECHA DE PEDIDO", FontDocument))
            pedido_tbl_label_r.SetLeading(0.0F, 1.0F)
            pedido_tbl_label_r.HorizontalAlignment = Element.ALIGN_LEFT
            pedido_tbl_label_r.Border = PdfPCell.NO_BORDER
            tblpedido.AddCell(pedido_tbl_label_r)


            Dim pedido_tbl_row_r As PdfPCell = New PdfPCell(New Phrase(FechaPedido, FontBody))
            pedido_tbl_row_r.SetLeading(0.0F, 1.0F)
            pedido_tbl_row_r.Border = PdfPCell.NO_BORDER
            pedido_tbl_row_r.HorizontalAlignment = Element.ALIGN_LEFT
            tblpedido.AddCell(pedido_tbl_row_r)

            Dim pedido_tbl_label_r2 As PdfPCell = New PdfPCell(New Phrase("CONDICIÓN DE PAGO", FontDocument))
            pedido_tbl_label_r2.SetLeading(0.0F, 1.0F)
            pedido_tbl_label_r2.HorizontalAlignment = Element.ALIGN_LEFT
            pedido_tbl_label_r2.Border = PdfPCell.NO_BORDER
            tblpedido.AddCell(pedido_tbl_label_r2)

            Dim pedido_tbl_row_r2 As PdfPCell = New PdfPCell(New Phrase(CondicionPago, FontBody))
            pedido_tbl_row_r2.SetLeading(0.0F, 1.0F)
            pedido_tbl_row_r2.Border = PdfPCell.NO_BORDER
            pedido_tbl_row_r2.HorizontalAlignment = Element.ALIGN_LEFT
            tblpedido.AddCell(pedido_tbl_row_r2)

            Dim pedido_tbl_label_r3 As PdfPCell = New PdfPCell(New Phrase("MONEDA", FontDocument))
            pedido_tbl_label_r3.SetLeading(0.0F, 1.0F)
            pedido_tbl_label_r3.HorizontalAlignment = Element.ALIGN_LEFT
            pedido_tbl_label_r3.Border = PdfPCell.NO_BORDER
            tblpedido.AddCell(pedido_tbl_label_r3)

            ' Shows the currency name followed by its symbol, such as "SOLES S/ " with the
            ' defaults.
            Dim pedido_tbl_row_r3 As PdfPCell = New PdfPCell(New Phrase(Moneda & " " & Simbolo, FontBody))
            pedido_tbl_row_r3.SetLeading(0.0F, 1.0F)
            pedido_tbl_row_r3.Border = PdfPCell.NO_BORDER
            pedido_tbl_row_r3.HorizontalAlignment = Element.ALIGN_LEFT
            tblpedido.AddCell(pedido_tbl_row_r3)

            Dim pedido_tbl_label_r5 As PdfPCell = New PdfPCell(New Phrase("REFERENCIA", FontDocument))
            pedido_tbl_label_r5.SetLeading(0.0F, 1.0F)
            pedido_tbl_label_r5.HorizontalAlignment = Element.ALIGN_LEFT
            pedido_tbl_label_r5.Border = PdfPCell.NO_BORDER
            tblpedido.AddCell(pedido_tbl_label_r5)

            Dim pedido_tbl_row_r5 As PdfPCell = New PdfPCell(New Phrase(Referencia, FontBody))
            pedido_tbl_row_r5.SetLeading(0.0F, 1.0F)
            pedido_tbl_row_r5.Border = PdfPCell.NO_BORDER
            pedido_tbl_row_r5.HorizontalAlignment = Element.ALIGN_LEFT
            tblpedido.AddCell(pedido_tbl_row_r5)


            tblTotales.AddCell(tblpedido)
            tblTotales.AddCell(cell3)

            ' Fusión de bloques en una tabla de 3 columnas
            Dim cellObjeto As PdfPCell = New PdfPCell(tblTotales)
            ' The merged client and order block spans the full width of the three-column header.
            cellObjeto.Border = PdfPCell.NO_BORDER
            ' Colspan 3 makes this block fill a full row of tblHeaders below the logo row.
            cellObjeto.Colspan = 3
            cellObjeto.HorizontalAlignment = Element.ALIGN_CENTER
            tblHeaders.AddCell(cellObjeto)

            ' =============================================================================
            ' 3. TABLA DE DETALLE DE ARTICULOS
            ' =============================================================================

            Dim tblDetalles As PdfPTable = New PdfPTable(7)
            ' The detail table fills its parent cell; the seven relative widths are shared with
            ' the totals table so the columns line up.
            tblDetalles.WidthPercentage = 100
            tblDetalles.SetWidths(New Single() {25, 50, 10, 20, 20, 15, 20})
            tblDetalles.SpacingAfter = 0

            ' Encabezado "DETALLE" en fila ancha, fondo azul suave, texto azul marino
            Dim det_tbl_label As PdfPCell = New PdfPCell(New Phrase("DETALLE DEL PEDIDO", Fontheaders))
            ' The title row spans all 7 columns and uses the pale detail background, not the
            ' header blue.
            det_tbl_label.BackgroundColor = TableDetailBackGroundColor
            det_tbl_label.BorderColor = BorderColor
            det_tbl_label.HorizontalAlignment = Element.ALIGN_CENTER
            det_tbl_label.Colspan = 7
            tblDetalles.AddCell(det_tbl_label)

            ' Cabeceras de las columnas de la tabla de detalle
            Dim codigo_det_tbl_label As PdfPCell = New PdfPCell(New Phrase("CÓDIGO", FontDocument))
            ' Column headings follow the same order as the cells added per row in the loop below:
            ' code, description, unit, quantity, price, discount, amount.
            codigo_det_tbl_label.BackgroundColor = TableDetailBackGroundColor
            codigo_det_tbl_label.BorderColor = BorderColor
            codigo_det_tbl_label.HorizontalAlignment = Element.ALIGN_CENTER
            tblDetalles.AddCell(codigo_det_tbl_label)

            Dim des_det_tbl_label As PdfPCell = New PdfPCell(New Phrase("DESCRIPCIÓN", FontDocument))
            des_det_tbl_label.BackgroundColor = TableDetailBackGroundColor
            des_det_tbl_label.BorderColor = BorderColor
            des_det_tbl_label.HorizontalAlignment = Element.ALIGN_LEFT
            tblDetalles.AddCell(des_det_tbl_label)

            Dim um_det_tbl_label As PdfPCell = New PdfPCell(New Phrase("UM", FontDocument))
            um_det_tbl_label.BackgroundColor = TableDetailBackGroundColor
            um_det_tbl_label.BorderColor = BorderColor
            um_det_tbl_label.HorizontalAlignment = Element.ALIGN_CENTER
            tblDetalles.AddCell(um_det_tbl_label)

            Dim cantidad_det_tbl_label As PdfPCell = New PdfPCell(New Phrase("CANTIDAD", FontDocument))
            cantidad_det_tbl_label.BackgroundColor = TableDetailBackGroundColor
            cantidad_det_tbl_label.BorderColor = BorderColor
            cantidad_det_tbl_label.HorizontalAlignment = Element.ALIGN_CENTER
            tblDetalles.AddCell(cantidad_det_tbl_label)

            Dim precio_det_tbl_label As PdfPCell = New PdfPCell(New Phrase("PRECIO", FontDocument))
            precio_det_tbl_label.BackgroundColor = TableDetailBackGroundColor
            precio_det_tbl_label.BorderColor = BorderColor
            precio_det_tbl_label.HorizontalAlignment = Element.ALIGN_CENTER
            tblDetalles.AddCell(precio_det_tbl_label)

            Dim dsct_det_tbl_label As PdfPCell = New PdfPCell(New Phrase("DSCTO", FontDocument))
            dsct_det_tbl_label.BackgroundColor = TableDetailBackGroundColor
            dsct_det_tbl_label.BorderColor = BorderColor
            dsct_det_tbl_label.HorizontalAlignment = Element.ALIGN_CENTER
            tblDetalles.AddCell(dsct_det_tbl_label)

            Dim importe_det_tbl_label As PdfPCell = New PdfPCell(New Phrase("IMPORTE", FontDocument))
            importe_det_tbl_label.BackgroundColor = TableDetailBackGroundColor
            importe_det_tbl_label.BorderColor = BorderColor
            importe_det_tbl_label.HorizontalAlignment = Element.ALIGN_CENTER
            tblDetalles.AddCell(importe_det_tbl_label)


            ' ===================================================================
            ' CÁLCULO DE PAGINAS RECORRIENDO VENTAS DE 60 EN 60
            ' ===================================================================
            ' SE RECORRE CANTIDAD EN VENTAS DEL DETALLE  
            ValorDecimal = nropedido.Tables(0).Rows.Count / 60
            ' Pages are counted at 60 detail rows each: 130 rows give 2.1666..., so ParteEntera is
            ' 2 and ParteDecimal is 0.1666; 120 rows give exactly 2.0; 45 rows give 0.75.
            ParteEntera = Int(ValorDecimal)
            ParteDecimal = ValorDecimal - ParteEntera

            ' --- Calculo de la cantidad de paginas 
            If ParteEntera = 0 And ParteDecimal > 0 Then TotalPge = 1
            ' With the examples above, 45 rows give 1 page, 130 rows give 3 and 120 rows give 2.
            ' This branch only runs with at least one row, so one of the three cases always sets
            ' TotalPge.
            If ParteEntera > 0 And ParteDecimal > 0 Then TotalPge = (ParteEntera + 1)
            If ParteEntera > 0 And ParteDecimal = 0 Then TotalPge = ParteEntera

            ' ___________________________________________________________________
            ' generar detalle 
            Dim numerornglocal As Integer = 1
            ' Each detail row adds exactly seven cells, so the table stays aligned at one full row
            ' per order line.
            For Each row2 In nropedido.Tables(0).Rows
                ' Bonus lines (B, R or V) get a single banner row above the first of them; because
                ' of the query order, every bonus line follows the banner.
                If row2("flag").ToString = "B" Or row2("flag").ToString = "R" Or row2("flag").ToString = "V" Then
                    If Not (bonificacionImpresa) Then
                        Dim anexostxt = New Phrase()
                        anexostxt.Add(New Chunk("BONIFICACION - TRANSFERENCIA GRATUITA" & vbCrLf, EmailFont))
                        anexostxt.Add(New Chunk("(Art. 2 Núm. 3 del reglamento de ley del IGV)", FontBody))

                        Dim cell32 As PdfPCell = New PdfPCell(anexostxt)
                        cell32.HorizontalAlignment = Element.ALIGN_CENTER
                        cell32.PaddingLeft = 10
                        cell32.Colspan = 7
                        cell32.BorderColor = BorderColor
                        ' In iTextSharp, TOP is 1, BOTTOM is 2, LEFT is 4 and RIGHT is 8, so 12 +
                        ' 1 + 2 draws all four sides of the banner box.
                        cell32.Border = 12 + 1 + 2 ' IZQ + DER + TOP + BOTTOM
                        tblDetalles.AddCell(cell32)

                        bonificacionImpresa = True
                    End If
                End If

                Dim cell21 As PdfPCell = New PdfPCell(New Phrase(row2("id_Articulo").ToString, FontBody))
                cell21.HorizontalAlignment = Element.ALIGN_CENTER
                cell21.PaddingLeft = 10
                cell21.BorderColor = BorderColor
                ' 8 + 4 draws only the right and left sides, so the detail rows form vertical
                ' column lines without lines between rows.
                cell21.Border = 8 + 4 'DER + IZQ
                tblDetalles.AddCell(cell21)

                '--------------------------------------------------------------------------
                Dim descripTV = New Phrase()
                descripTV.Add(New Chunk(row2("DESCRIPCION").ToString.Trim, FontBody))
                ' Line comments are printed under the description only for article 000000A and
                ' only when they are non-blank after trimming.
                If row2("comentarios").ToString.Trim.Length > 0 And row2("id_Articulo").ToString = "000000A" Then descripTV.Add(New Chunk(vbCrLf & row2("comentarios").ToString.Trim, EmailFont))

                Dim cell22 As PdfPCell = New PdfPCell(descripTV)
                cell22.HorizontalAlignment = Element.ALIGN_LEFT
                cell22.PaddingLeft = 10
                cell22.BorderColor = BorderColor
                cell22.Border = 8 + 4
                tblDetalles.AddCell(cell22)
                '--------------------------------------------------------------------------


                Dim cell23 As PdfPCell = New PdfPCell(New Phrase(row2("umedida").ToString.Trim, FontBody))
                cell23.HorizontalAlignment = Element.ALIGN_CENTER
                cell23.PaddingLeft = 10
                cell23.BorderColor = BorderColor
                cell23.Border = 8 + 4
                tblDetalles.AddCell(cell23)


                ' Quantities and money use "##,##0.00", so 1234.5 becomes "1,234.50"; the padding
                ' adds nothing to the layout because the cell is right-aligned.
                Dim cell24 As PdfPCell = New PdfPCell(New Phrase(Format(CDbl(row2("Cantidad")), "##,##0.00").Trim.PadLeft(6, " "), FontBody))
                cell24.HorizontalAlignment = Element.ALIGN_RIGHT
                cell24.PaddingLeft = 10
                cell24.BorderColor = BorderColor
                cell24.Border = 8 + 4
                tblDetalles.AddCell(cell24)

                Dim cell25 As PdfPCell = New PdfPCell(New Phrase(Format(CDbl(row2("precioO")), "##,##0.00").Trim.PadLeft(10, " "), FontBody))
                cell25.HorizontalAlignment = Element.ALIGN_RIGHT
                cell25.PaddingLeft = 10
                cell25.BorderColor = BorderColor
                cell25.Border = 8 + 4 'DER + IZQ
                tblDetalles.AddCell(cell25)
                ' The discount column is the original price minus the sold price for one unit, not
                ' multiplied by quantity.
                Dim cell26 As PdfPCell = New PdfPCell(New Phrase(Format(CDbl(row2("precioO") - row2("precio")), "##,##0.00").Trim.PadLeft(10, " "), FontBody))
                cell26.HorizontalAlignment = Element.ALIGN_RIGHT
                cell26.PaddingLeft = 10
                cell26.BorderColor = BorderColor
                cell26.Border = 8 + 4 'DER + IZQ
                tblDetalles.AddCell(cell26)

                Dim cell27 As PdfPCell = New PdfPCell(New Phrase(Format(CDbl(row2("Importe")), "##,##0.00").Trim.PadLeft(10, " "), FontBody))
                cell27.HorizontalAlignment = Element.ALIGN_RIGHT
                cell27.Border = 8 + 4 ' derecha izquierda
                cell27.BorderColor = BorderColor
                tblDetalles.AddCell(cell27)

                numerornglocal = numerornglocal + 1
            Next
            ' The detail table goes into a borderless full-width cell of the header table, so it
            ' is written together with the header.
            Dim doc As PdfPCell = New PdfPCell(tblDetalles)
            doc.Border = 0
            doc.Colspan = 3
            doc.HorizontalAlignment = Element.ALIGN_CENTER

            tblHeaders.AddCell(doc)

            '=============================================================================
            ' TOTALES
            '=============================================================================

            Dim tblDetallesTotales As PdfPTable = New PdfPTable(7)
            ' Same seven widths as the detail table, so the totals values sit under the IMPORTE
            ' column.
            tblDetallesTotales.SetWidths(New Single() {25, 50, 10, 20, 20, 15, 20})
            tblDetallesTotales.WidthPercentage = 100
            tblDetallesTotales.SpacingAfter = 0

            ' The amount in words comes from Enletras, given the TOTAL without thousands
            ' separators ("#######0.00", such as 1234.50), and is prefixed with SON: and followed
            ' by the currency name.
            Dim importenombre As String = "SON: " & Enletras(Format(CDbl(nropedido.Tables(0).Rows(0)("Venta")), "#######0.00")) & " " & Moneda
            Dim phrasecodes As Phrase = New Phrase()
            phrasecodes.Add(New Chunk(importenombre, FontDocument))
            Dim cell51 As PdfPCell = New PdfPCell(phrasecodes)
            cell51.HorizontalAlignment = Element.ALIGN_LEFT
            cell51.VerticalAlignment = Element.ALIGN_MIDDLE
            cell51.Colspan = 4
            ' The words cell spans 4 columns and 3 rows; each totals row adds a 2-column label and
            ' a 1-column value, so 4 + 2 + 1 fills all 7 columns on each of the three rows.
            cell51.Rowspan = 3
            cell51.Border = 0
            tblDetallesTotales.AddCell(cell51)

            Dim cell52 As PdfPCell = New PdfPCell(New Phrase("SUB TOTAL " & Simbolo, FontDocument))
            cell52.Border = 0
            cell52.HorizontalAlignment = Element.ALIGN_RIGHT
            cell52.Colspan = 2
            tblDetallesTotales.AddCell(cell52)

            ' Subtotal, taxes and total are read from the first detail row only, so the view must
            ' carry the order totals on each row.
            Dim cell62 As PdfPCell = New PdfPCell(New Phrase(Format(CDbl(nropedido.Tables(0).Rows(0)("SubTotal")), "###,##0.00"), FontDocument))
            cell62.Border = 0
            cell62.HorizontalAlignment = Element.ALIGN_RIGHT
            tblDetallesTotales.AddCell(cell62)


            Dim cell53 As PdfPCell = New PdfPCell(New Phrase("IMPUESTOS " & Simbolo, FontDocument))
            cell53.Border = 0
            cell53.HorizontalAlignment = Element.ALIGN_RIGHT
            cell53.Colspan = 2
            tblDetallesTotales.AddCell(cell53)

            Dim cell63 As PdfPCell = New PdfPCell(New Phrase(Format(CDbl(nropedido.Tables(0).Rows(0)("Impuestos")), "###,##0.00"), FontDocument))
            cell63.Border = 0
            cell63.HorizontalAlignment = Element.ALIGN_RIGHT
            tblDetallesTotales.AddCell(cell63)

            Dim cell54 As PdfPCell = New PdfPCell(New Phrase("TOTAL " & Simbolo, FontDocument))
            cell54.Border = 0
            cell54.HorizontalAlignment = Element.ALIGN_RIGHT
            cell54.Colspan = 2
            tblDetallesTotales.AddCell(cell54)

            Dim cell64 As PdfPCell = New PdfPCell(New Phrase(Format(CDbl(nropedido.Tables(0).Rows(0)("Venta")), "###,##0.00"), FontDocument))
            cell64.Border = 0
            cell64.HorizontalAlignment = Element.ALIGN_RIGHT
            tblDetallesTotales.AddCell(cell64)


            Dim cell65 As PdfPCell = New PdfPCell(tblDetallesTotales)
            ' Border 1 is the top side only, drawing one line between the detail and the totals.
            cell65.Border = 1
            cell65.BorderColor = BorderColor
            cell65.Colspan = 7
            tblHeaders.AddCell(cell65)
        Else
            ' With no detail rows, tblnumeros holds only the RUC cell and closes the first row; no
            ' client, order, detail or totals blocks are drawn, and TotalPge keeps its earlier
            ' value.
            tblHeaders.AddCell(tblnumeros)
        End If
        ' Disposed only after the totals, which still read from its first row.
        nropedido.Dispose()


        ' Writes every row of the header table starting 135 points above the top margin line,
        ' downward, directly on the page canvas, so it is drawn over the page and does not take
        ' part in the document flow.
        tblHeaders.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetTop(document.TopMargin) + 135, writer.DirectContent)

        ' =================================================================================================
        ' PIE DE PÁGINA: AVISO DE CONTINUIDAD, EMPRESA Y NÚMERO DE PÁGINA
        ' =================================================================================================

        Dim tblLeyendaInferior As PdfPTable = New PdfPTable(3)
        ' The footer table needs an absolute width like the header before it can be written at a
        ' fixed position.
        tblLeyendaInferior.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        tblLeyendaInferior.SetWidths(New Single() {30, 40, 30})
        tblLeyendaInferior.DefaultCell.Border = PdfPCell.NO_BORDER
        tblLeyendaInferior.DefaultCell.VerticalAlignment = Element.ALIGN_MIDDLE

        ' Separador fino
        Dim cellSep As PdfPCell = New PdfPCell(New Phrase(" ", FontBody))
        ' First row: a 4-point-high full-width cell whose only border is a thin grey top line,
        ' used as a separator.
        cellSep.Border = PdfPCell.TOP_BORDER
        cellSep.BorderWidthTop = 0.5F
        cellSep.BorderColorTop = New BaseColor(180, 180, 180)
        cellSep.Colspan = 3
        ' FixedHeight keeps the separator at 4 points whatever the font height of the blank
        ' phrase.
        cellSep.FixedHeight = 4.0F
        tblLeyendaInferior.AddCell(cellSep)

        ' Columna izquierda: aviso de continuidad
        Dim txtContinua As String = ""
        Dim grayStyle As BaseColor = New BaseColor(120, 120, 120)
        ' Pages before TotalPge get the "continues" notice and the page equal to TotalPge gets the
        ' closing notice; any page beyond TotalPge gets an empty cell.
        If writer.PageNumber < TotalPge Then
            txtContinua = "→ El pedido continúa en la siguiente página"
        ElseIf writer.PageNumber = TotalPge Then
            txtContinua = "— Final del pedido —"
        End If
        Dim cellLeft As PdfPCell = New PdfPCell(New Phrase(txtContinua,
            FontFactory.GetFont("VERDANA", 7, 2, grayStyle)))
        cellLeft.Border = PdfPCell.NO_BORDER
        cellLeft.HorizontalAlignment = Element.ALIGN_LEFT
        tblLeyendaInferior.AddCell(cellLeft)

        ' Columna central: marca de agua / nombre empresa reducido
        Dim phraseAgua As Phrase = New Phrase()
        ' The centre footer shows the trade name in bold grey and the RUC text from the header
        ' query; both are empty when no single company row was found.
        phraseAgua.Add(New Chunk(nombrecomercial, FontFactory.GetFont("VERDANA", 7, 1, New BaseColor(100, 100, 100))))
        phraseAgua.Add(New Chunk("   ·   " & ructxt, FontFactory.GetFont("VERDANA", 7, 0, New BaseColor(140, 140, 140))))
        Dim cellAgua As PdfPCell = New PdfPCell(phraseAgua)
        cellAgua.Border = PdfPCell.NO_BORDER
        cellAgua.HorizontalAlignment = Element.ALIGN_CENTER
        tblLeyendaInferior.AddCell(cellAgua)

        ' Columna derecha: número de página
        Dim cellPageNum As PdfPCell = New PdfPCell(
            New Phrase(String.Format("Página {0} de {1}", writer.PageNumber, TotalPge),
                       FontFactory.GetFont("VERDANA", 8, 0, New BaseColor(80, 80, 80))))
        ' Page text such as "Página 2 de 3" uses writer.PageNumber and the TotalPge computed
        ' earlier in this call.
        cellPageNum.HorizontalAlignment = Element.ALIGN_RIGHT
        cellPageNum.Border = PdfPCell.NO_BORDER
        ' This third cell completes the footer row; the table is then written 25 points above the
        ' bottom margin line, with rows going downward from there.
        tblLeyendaInferior.AddCell(cellPageNum)

        ' Colocar la tabla en la parte inferior del área útil de la página
        tblLeyendaInferior.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetBottom(document.BottomMargin) + 25, writer.DirectContent)

    End Sub

    ''' <summary>
    ''' This handler and the remaining ones are empty, so opening or closing the document,
    ''' paragraphs, chapters, sections and generic tags draw nothing.
    ''' </summary>
    Public Sub OnCloseDocument(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnCloseDocument

    End Sub

    Public Sub OnParagraph(writer As PdfWriter, document As Document, paragraphPosition As Single) Implements IPdfPageEvent.OnParagraph

    End Sub

    Public Sub OnParagraphEnd(writer As PdfWriter, document As Document, paragraphPosition As Single) Implements IPdfPageEvent.OnParagraphEnd

    End Sub

    Public Sub OnChapter(writer As PdfWriter, document As Document, paragraphPosition As Single, title As Paragraph) Implements IPdfPageEvent.OnChapter

    End Sub

    Public Sub OnChapterEnd(writer As PdfWriter, document As Document, paragraphPosition As Single) Implements IPdfPageEvent.OnChapterEnd

    End Sub

    Public Sub OnSection(writer As PdfWriter, document As Document, paragraphPosition As Single, depth As Integer, title As Paragraph) Implements IPdfPageEvent.OnSection

    End Sub

    Public Sub OnSectionEnd(writer As PdfWriter, document As Document, paragraphPosition As Single) Implements IPdfPageEvent.OnSectionEnd

    End Sub

    Public Sub OnGenericTag(writer As PdfWriter, document As Document, rect As Rectangle, text As String) Implements IPdfPageEvent.OnGenericTag

    End Sub

    Public Sub OnOpenDocument(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnOpenDocument

    End Sub
End Class
