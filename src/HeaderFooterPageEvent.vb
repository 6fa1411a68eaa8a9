' Builds the printed layout of a sales document (FACTURA, BOLETA DE VENTA, NOTA DE CRÉDITO or NOTA
' DE DÉBITO) as an iTextSharp page event, reading every value from the database by document type,
' series and number. OnOpenDocument reserves a small template for the total page count.
' OnStartPage queries company, customer, sale lines, advances and totals, writes the header table
' straight onto the page and rebuilds the body table held in _cuerpo. OnEndPage stamps "Página X
' de" next to the reserved template, and OnCloseDocument fills that template once the page count
' is known. The body is exposed through CuerpoDelDocumento, and BloqueFinal separately builds the
' reception stamp, the Yape QR and the payment text.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports RalraLio.BDTools

''' <summary>
''' One instance serves one document. The three key properties are fixed in the constructor, and
''' _cuerpo and AlturaEncabezado are overwritten on each OnStartPage call.
''' </summary>
Public Class HeaderFooterPageEvent

    Implements iTextSharp.text.pdf.IPdfPageEvent

    ''' <summary>
    ''' Compared as text against tipdoc. "01", "03", "07" and "08" select the title, the series
    ''' letter, which totals rows appear and the legend; any other value gets the generic texts.
    ''' </summary>
    Public Property TipoDocumento As String
    ''' <summary>
    ''' Used as id_terminal/serie in every query and zero-padded to three digits in the printed
    ''' number.
    ''' </summary>
    Public Property Serie As Integer
    ''' <summary>
    ''' Used as id_venta/documento in every query and zero-padded to seven digits in the printed
    ''' number.
    ''' </summary>
    Public Property Documento As Integer
    ''' <summary>
    ''' Replaced with a new four-column table each time OnStartPage finds sale rows. It stays
    ''' Nothing until that happens, and when a page finds no rows it keeps the table from an earlier
    ''' page.
    ''' </summary>
    Private _cuerpo As PdfPTable = Nothing
    ''' <summary>
    ''' Set to True at the end of every OnStartPage, whether or not any rows were found.
    ''' </summary>
    Private _cuerpoArmado As Boolean = False

    ' Alto reservado para el pie de página
    Public Const ALTO_PIE As Single = 220.0F

    ' Plantilla donde se escribe el número total de páginas
    Private _tplTotalPaginas As PdfTemplate
    ' Ancho reservado al final del footer para el número total
    Private Const ANCHO_TOTAL_PAGINAS As Single = 24.0F
    ' Separación entre "Pág X de" y el número reservado
    Private Const SEPARACION_TOTAL As Single = 3.0F

    ''' <summary>
    ''' Baseline height of the footer text and of the total-pages template. The same 10 points also
    ''' serve as the QR title font size and as the left padding of the description and bonus cells.
    ''' </summary>
    Public Const MARGEN_ABAJO As Single = 10.0F

    ' Alto de la plantilla del número total de páginas
    Private Const AIRE_SOBRE_PIE As Single = 12.0F

    ' Altura base reservada para el bloque final
    Public Const BASE_BLOQUE_FINAL As Single = 22.0F

    ' Espacios alrededor de la cabecera
    Private Const AIRE_BAJO_CABECERA As Single = 8.0F
    ''' <summary>
    ''' Highest point the header may reach: OnStartPage caps the header's top at this distance below
    ''' the page's upper edge.
    ''' </summary>
    Private Const AIRE_SOBRE_CABECERA As Single = 14.0F

    ' Márgenes de página
    Public Const MARGEN_IZQUIERDO As Single = 56.7F
    ''' <summary>
    ''' Right margin is narrower than the left one, so page content is not centred horizontally.
    ''' </summary>
    Public Const MARGEN_DERECHO As Single = 28.35F
    ''' <summary>
    ''' Alias of the left margin, so code using it follows any change to MARGEN_IZQUIERDO.
    ''' </summary>
    Public Const MARGEN_LATERAL As Single = MARGEN_IZQUIERDO
    ''' <summary>
    ''' A tall top margin leaves room for the header, which OnStartPage draws above the margin line
    ''' rather than inside the page's content area.
    ''' </summary>
    Public Const MARGEN_ARRIBA As Single = 175.0F

    ' Altura real del encabezado en puntos, medida al armar la cabecera.
    Public AlturaEncabezado As Single = 0

    ' Dimensiones del QR de Yape impreso en el bloque final
    Public Const LADO_QR_YAPE As Single = 120.0F
    ''' <summary>
    ''' Height of the QR block: the 120-point square plus 14 points, presumably for its title row;
    ''' this code does not use the value itself.
    ''' </summary>
    Public Const ALTO_BLOQUE_QR As Single = 134.0F


    ''' <summary>
    ''' The three values become the keys of every query: Tipo against tipdoc, Ser against
    ''' id_terminal or serie, Doc against id_venta or documento.
    ''' </summary>
    Public Sub New(Tipo As String, Ser As Integer, Doc As Integer)
        TipoDocumento = Tipo
        Serie = Ser
        Documento = Doc
    End Sub

    ''' <summary>
    ''' Returns the body built by the most recent OnStartPage, or Nothing if no page has found sale
    ''' rows yet. Reading it before the first page starts yields Nothing.
    ''' </summary>
    Public Function CuerpoDelDocumento() As PdfPTable

        Return _cuerpo

    End Function

    ' Cuánto me reservo en el footer para no pisar el contenido
    Public Function AltoDelPie(anchoUtil As Single) As Single
        ' The reserve is a fixed 30 points.
        Return 30.0F
    End Function


    ''' <summary>
    ''' Runs as each page is finished. It writes the page-number prefix and places the shared total
    ''' template. Because one template instance is placed on every page, the number written into it
    ''' by OnCloseDocument shows on all pages at once.
    ''' </summary>
    Public Sub OnEndPage(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnEndPage
        ' ── Footer: "Pág X de" + número total ──────────────────────────────────
        ' Se escribe el prefijo por página y se reserva un cuadro al final del
        ' footer para el TOTAL, que OnCloseDocument completa con el número ya conocido.
        Dim finFooter As Single = document.PageSize.Width - document.RightMargin
        ' Box for the total sits at the right edge of the content area. With a 595-point page and
        ' a 28.35 right margin, finFooter is 566.65 and the box starts at 542.65.
        Dim inicioTotalPag As Single = finFooter - ANCHO_TOTAL_PAGINAS
        ' Right alignment at inicioTotalPag makes the prefix end exactly where the reserved box
        ' begins, whatever the length of the page number.
        ColumnText.ShowTextAligned(
            writer.DirectContent, Element.ALIGN_RIGHT,
            New Phrase(String.Format("Página {0} de", writer.PageNumber), FontBody),
            inicioTotalPag, MARGEN_ABAJO, 0)
        ' The template exists only if OnOpenDocument ran first; without it the prefix still
        ' prints, just with no total after it.
        If _tplTotalPaginas IsNot Nothing Then
            ' Shifted right by SEPARACION_TOTAL so the number does not touch "de". In the example
            ' above it lands at 545.65, on the same baseline as the prefix.
            writer.DirectContent.AddTemplate(_tplTotalPaginas, inicioTotalPag + SEPARACION_TOTAL, MARGEN_ABAJO)
        End If


    End Sub

    ' Construye el bloque final con sello de recepción, QR de Yape y datos de pago.
    Public Function BloqueFinal(anchoUtil As Single) As PdfPTable

        ' Only the first TBL_EMPRESA row is used. If the table is empty the method returns
        ' Nothing, so callers must check for that before adding the block.
        Dim dsEmp As DataSet = CargaDS("SELECT * FROM TBL_EMPRESA")
        If dsEmp.Tables(0).Rows.Count = 0 Then Return Nothing

        Dim row As DataRow = dsEmp.Tables(0).Rows(0)
        Dim empNombre As String = row("Nombre").ToString()
        Dim empRuc As String = "R.U.C. " & row("id").ToString()
        Dim empDir As String = row("Direccion").ToString() & vbCrLf & row("Dir2").ToString()
        Dim empComercial As String = row("NomComercial").ToString()
        Dim empTelefono As String = row("Telefonos").ToString()
        Dim empEmail As String = row("Email").ToString()
        ' Read for use in the block along with the other company fields. Convert.ToBoolean accepts
        ' a boolean or numeric column value.
        Dim esElectronica As Boolean = Convert.ToBoolean(row("Electronica"))
        ' Upper-cased because it is printed as the bank-account text under "PAGAR EN CUENTA
        ' BANCARIA A NOMBRE DE:".
        Dim condiciones As String = row("Condiciones").ToString().ToUpper()

        ' Safe to dispose here because every needed value has already been copied into local
        ' strings.
        dsEmp.Dispose()

        ' ── Tabla externa de 1 columna ──────────────────────────────────────────
        Dim bloque As New PdfPTable(1)
        ' Absolute width taken from the caller's usable width; the nested tables below copy this
        ' same width.
        bloque.TotalWidth = anchoUtil
        bloque.DefaultCell.Border = 0

        ' One empty row whose default cell has a 0.5-point bottom border in the header colour. It
        ' prints as a thin rule above the block.
        Dim infotable = New PdfPTable(1)
        infotable.TotalWidth = bloque.TotalWidth
        infotable.DefaultCell.Border = 0
        infotable.DefaultCell.BorderWidthBottom = 0.5
        infotable.DefaultCell.PaddingBottom = 5
        infotable.DefaultCell.BorderColorBottom = TabelHeaderBackGroundColor
        infotable.AddCell("")

        bloque.AddCell(New PdfPCell(infotable) With {.Border = 0, .PaddingBottom = 5})

        ' Three columns of roughly equal relative width: reception stamp, Yape QR, and
        ' payment/user text, in the order the cells are added below.
        Dim infotable2 As New PdfPTable(3)
        infotable2.TotalWidth = bloque.TotalWidth
        infotable2.SetWidths({33, 34, 33})
        infotable2.DefaultCell.Border = 0


        Dim t1 = New PdfPTable(2)
        ' Relative widths 13:25 give the label column about 34% and the blank value column about
        ' 66% of the stamp.
        t1.SetWidths({13, 25})
        t1.WidthPercentage = 100

        ' Border 15 is iText's full box (left, right, top and bottom). Colspan 2 makes the title
        ' span both columns, on the header-colour background.
        t1.AddCell(CreateCell("SELLO DE RECEPCIÓN", FontDocument, 15, 2, Element.ALIGN_CENTER, TabelHeaderBackGroundColor))
        t1.AddCell(CreateCell("NOMBRE", FontDocument))
        t1.AddCell(CreateCell("", FontBody))
        t1.AddCell(CreateCell("DNI", FontDocument))
        t1.AddCell(CreateCell("", FontBody))
        t1.AddCell(CreateCell("FECHA", FontDocument))
        t1.AddCell(CreateCell("", FontBody))
        t1.AddCell(CreateCell("TELÉFONO", FontDocument))
        t1.AddCell(CreateCell("", FontBody))

        ' Minimum height leaves a blank 66-point box for the signature. Bottom alignment puts the
        ' caption at the foot of that box.
        Dim alturaHueco As Single = 66.0F
        Dim hueco = New PdfPCell(New Phrase("FIRMA Y SELLO Y/O HUELLA DIGITAL", FontDocument))
        hueco.Colspan = 2
        hueco.Border = 15
        hueco.BorderColor = TabelHeaderBackGroundColor
        hueco.HorizontalAlignment = Element.ALIGN_CENTER
        hueco.VerticalAlignment = Element.ALIGN_BOTTOM
        hueco.MinimumHeight = alturaHueco
        hueco.PaddingBottom = 4
        t1.AddCell(hueco)

        ' Wrapped in a borderless cell so the stamp's own boxed cells are the only borders drawn
        ' in that column.
        infotable2.AddCell(New PdfPCell(t1) With {.Border = 0})

        ' ── QR: Yape ──────────────────────────────────────────────────────
        Dim tablaYape As PdfPTable = CreateQrTable(
            LADO_QR_YAPE, LADO_QR_YAPE, $"YAPE: {empNombre}", "")
        ' Second column of the three. If the company has no Yape content, the returned table holds
        ' only the "YAPE: <name>" title.
        infotable2.AddCell(tablaYape)


        ' Takes the part of id_usuario before '@' from the first detail row of this document. For
        ' example, "ana@host" gives "ana", which is printed upper-cased as the generator.
        Dim usu As String = BuscarDato($"SELECT SUBSTRING_INDEX(id_usuario,'@',1) usuario FROM vw_detalleventa WHERE tipdoc='{TipoDocumento}' AND Serie={Serie} AND documento={Documento} LIMIT 1", 0)
        Dim phr = New Phrase()
        ' Line breaks are embedded in the chunks, so the whole payment text stays in one
        ' left-aligned cell.
        phr.Add(New Chunk("PAGAR EN CUENTA BANCARIA A NOMBRE DE:" & vbCrLf, Fontheaders))
        phr.Add(New Chunk(condiciones, FontDocument))
        phr.Add(New Chunk(vbCrLf, FontDocument))
        phr.Add(New Chunk(vbCrLf, FontDocument))
        phr.Add(New Chunk($"GENERADO POR: {usu.ToUpper()}" & vbCrLf, FontDocument))
        ' Shows the user taken from _usuarioLogueado, upper-cased, next to the user who created
        ' the sale.
        phr.Add(New Chunk($"IMPRESO POR: {_usuarioLogueado.ToUpper()}", FontDocument))
        infotable2.AddCell(New PdfPCell(phr) With {.HorizontalAlignment = Element.ALIGN_LEFT, .Border = 0})


        bloque.AddCell(New PdfPCell(infotable2) With {.Border = 0, .PaddingTop = 5})

        ' Pads an unfinished last row with default cells so iText renders it. Here every row
        ' already holds its single cell.
        bloque.CompleteRow()
        Return bloque

    End Function
    ''' <summary>
    ''' Shared cell factory. The defaults give a full box border (15), one column, left alignment, a
    ''' border in the header colour and no background.
    ''' </summary>
    Private Function CreateCell(text As String, font As Font, Optional border As Integer = 15,
                                Optional colspan As Integer = 1, Optional alignment As Integer = Element.ALIGN_LEFT,
                                Optional bgColor As BaseColor = Nothing) As PdfPCell
        Dim cell As New PdfPCell(New Phrase(text, font)) With {.Border = border, .Colspan = colspan, .HorizontalAlignment = alignment, .BorderColor = TabelHeaderBackGroundColor}

        ' Nothing leaves the cell's background unset, which prints no fill.
        If bgColor IsNot Nothing Then cell.BackgroundColor = bgColor
        ' Leading 0 fixed plus 1 times the font size keeps lines as tight as the font itself. This
        ' is what lets label and value rows line up in the two-column tables.
        cell.SetLeading(0, 1)
        Return cell
    End Function

    ''' <summary>
    ''' Crea una tabla continua (1 columna) con título y QR de Yape
    ''' para incrustar en el bloque final del documento.
    ''' No declara margen alguno y ocupa el ancho total de su celda contenedora.
    ''' </summary>
    Public Shared Function CreateQrTable(
    Optional width As Single = 120,
    Optional height As Single = 120,
    Optional title As String = "",
    Optional footer As String = "") As PdfPTable
        ' Single column with no own border or spacing, so the QR sits flush inside whatever cell
        ' contains it.
        Dim tabla As New PdfPTable(1)
        tabla.DefaultCell.Border = 0
        ' Percentage width makes the table follow its container, so no absolute width is needed.
        tabla.WidthPercentage = 100 ' ocupa toda la celda contenedora
        tabla.SpacingBefore = 0
        tabla.SpacingAfter = 0

        ' Any failure, whether in the lookup or in the barcode, is turned into a red message cell.
        ' The method therefore still returns a table, possibly holding just the title and the
        ' error.
        Try

            If Not String.IsNullOrEmpty(title) Then
                ' The title uses MARGEN_ABAJO as its font size (10 points), in bold dark grey.
                Dim celdaTitulo As New PdfPCell(New Phrase(title, FontFactory.GetFont("Helvetica-Bold", MARGEN_ABAJO, BaseColor.DarkGray)))
                celdaTitulo.Border = 0
                celdaTitulo.HorizontalAlignment = Element.ALIGN_CENTER
                celdaTitulo.PaddingBottom = 0
                tabla.AddCell(celdaTitulo)
            End If

            ' Content comes from the company's 'Yape' extension row, keyed by RucdeEmpresa. A
            ' blank value skips both the QR and the footer, leaving only the title.
            Dim qrTextYape As String = BuscarDato($"SELECT Contenido FROM tbl_extensiones_empresa WHERE id='{RucdeEmpresa}' AND extension='Yape'", 0)
            If qrTextYape.Trim.Length > 0 Then
                ' The code is generated at 200×200 and then scaled to width×height points. Unequal
                ' width and height therefore stretch the image rather than crop it.
                Dim qr As New BarcodeQRCode(qrTextYape, 200, 200, Nothing)
                Dim imagen As iTextSharp.text.Image = qr.GetImage()
                imagen.ScaleAbsolute(width, height)
                Dim celdaQR As New PdfPCell(imagen)
                celdaQR.HorizontalAlignment = Element.ALIGN_CENTER
                celdaQR.Border = 0
                celdaQR.Padding = 0
                tabla.AddCell(celdaQR)

                ' The footer is printed only under an actual QR, never under the title alone.
                If Not String.IsNullOrEmpty(footer) Then
                    Dim celdaFooter As New PdfPCell(New Phrase(footer, FontFactory.GetFont("Helvetica", 8, BaseColor.DarkGray)))
                    celdaFooter.Border = 0
                    celdaFooter.HorizontalAlignment = Element.ALIGN_CENTER
                    tabla.AddCell(celdaFooter)
                End If
            End If

        Catch ex As Exception
            ' The exception text goes into the PDF instead of propagating, so a QR problem never
            ' stops the document from rendering.
            Dim celdaError As New PdfPCell(New Phrase("Error generando QR: " & ex.Message, FontFactory.GetFont("Helvetica", 8, BaseColor.RED)))
            celdaError.Border = 15
            celdaError.BorderColor = TabelHeaderBackGroundColor
            tabla.AddCell(celdaError)
        End Try

        Return tabla
    End Function
    ''' <summary>
    ''' Runs when each page starts. It builds the header table (srctable) and a fresh body (_cuerpo)
    ''' from the sale's rows, appends the comments/legend/QR block to the body, draws the optional
    ''' watermark, and writes the header at the top of the page. The body is rebuilt from the
    ''' database on every page, not carried over.
    ''' </summary>
    Public Sub OnStartPage(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnStartPage

        Dim condPago As String = ""
        Dim pagoBonificado As Boolean = False
        Dim sc, nomComer, ciaruc, sdireccion As String
        sc = "" : nomComer = "" : ciaruc = "" : sdireccion = ""
        Dim sTelefono, sEmail As String
        sTelefono = "" : sEmail = ""
        Dim electronica As Boolean = False
        Dim Condiciones As String = ""
        Dim comentar As String = ""
        Dim direccionPedido As String = ""
        Dim zonaEntrega As String = ""
        ' Three columns with relative widths 24:41:35: logo, company data, and the
        ' RUC/document-number box.
        Dim srctable As New PdfPTable(3)
        ' An absolute width is required here because WriteSelectedRows at the end of the method
        ' places the table at fixed coordinates.
        srctable.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        srctable.SetWidths(New Single() {24,
                                                41,
                                                35})
        srctable.DefaultCell.Border = 0

        ' Keeps only flags P, B, R and V. The CASE turns P into 'A' so P rows sort first and then
        ' B, R and V alphabetically, each group ordered by SECU_PADRE and secuencia. This ordering
        ' lets the bonus banner in the line loop appear once, just before the first non-P line.
        Dim archivo As String = "select * from vw_detalleventa where tipdoc='" & TipoDocumento & "' and serie=" & Serie & " and documento=" & Documento & " AND flag in('P','B','R','V')  ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"

        ' Becomes True once the bonus banner has been added, so the banner appears at most once
        ' per page build.
        Dim vaBoni As Boolean = False

        Dim ds As DataSet = New DataSet()
        ds = CargaDS(archivo)
        Dim tram2 As String = ""
        ' With no sale rows the whole header and body section is skipped. srctable stays empty,
        ' _cuerpo is left unchanged, and only the comments/QR block below is still built.
        If ds.Tables(0).Rows.Count > 0 Then

            ' Taken from the first row and printed later after "COMENTARIOS:". It stays empty when
            ' there are no rows.
            tram2 = ds.Tables(0).Rows(0)("tramo2").ToString()

            Dim ds0 As DataSet = New DataSet()
            ds0 = CargaDS("SELECT * FROM TBL_EMPRESA ")
            ' Exactly one company row is required; otherwise every company field stays an empty
            ' string and electronica stays False.
            If ds0.Tables(0).Rows.Count = 1 Then
                ' Columns are read by position (0 id, 1 name, 2 and 3 address lines, 4 the line
                ' shown under the name, 5 phone, 6 email). Reordering TBL_EMPRESA's columns
                ' changes what is printed here.
                nomComer = ds0.Tables(0).Rows(0)(1).ToString()
                ciaruc = "R.U.C. " + ds0.Tables(0).Rows(0)(0).ToString()
                sdireccion = ds0.Tables(0).Rows(0)(2).ToString() + vbCrLf + ds0.Tables(0).Rows(0)(3).ToString()
                sc = ds0.Tables(0).Rows(0)(4).ToString()
                sEmail = ds0.Tables(0).Rows(0)(6).ToString()
                sTelefono = ds0.Tables(0).Rows(0)(5).ToString()
                electronica = CBool(ds0.Tables(0).Rows(0)("Electronica").ToString())
                Condiciones = ds0.Tables(0).Rows(0)("Condiciones").ToString().ToUpper()

            End If
            ds0.Dispose()

            ''cuadro logo
            Dim logoTable As PdfPCell

            ' Determinar ruta del logo
            Dim rutaLogo As String = If(String.IsNullOrEmpty(LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logo.png", LogoEmpresaPath)

            ' A missing logo file is not an error: the company name is printed in its place.
            If System.IO.File.Exists(rutaLogo) Then
                Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(rutaLogo)
                ' Logo may take 26% of the header width minus 8, but never less than 40. With a
                ' 509.95-point header that is 124.59; ScaleToFit then keeps the aspect ratio
                ' inside 124.59×58.
                Dim anchoMaxLogo As Single = (srctable.TotalWidth * 0.26F) - 8
                If anchoMaxLogo < 40 Then anchoMaxLogo = 40
                img.ScaleToFit(anchoMaxLogo, 58)
                logoTable = New PdfPCell(img)
            Else
                ' Sin logo: mostrar nombre de empresa en su lugar
                logoTable = New PdfPCell(New Phrase(nomComer, FontTitle))
            End If

            logoTable.HorizontalAlignment = Element.ALIGN_LEFT
            logoTable.Border = 0
            logoTable.BorderColorBottom = TabelHeaderBackGroundColor
            ' With Border 0, setting only the bottom width draws just a bottom rule under the logo
            ' column.
            logoTable.BorderWidthBottom = 0.8F
            srctable.AddCell(logoTable)

            ''cuadro de dtos empresa
            Dim infotable1 As PdfPCell
            Dim sCelTable As New Phrase()

            ' NOMBRE / RAZON SOCIAL
            sCelTable.Add(New Chunk(nomComer & vbCrLf, FontTitle))

            ' DATOS DE LA EMPRESA
            sCelTable.Add(New Chunk(sc & vbCrLf, Fontheaders))
            sCelTable.Add(New Chunk(sdireccion & vbCrLf, FontBody))
            sCelTable.Add(New Chunk(sEmail & vbCrLf, FontBody))
            sCelTable.Add(New Chunk(sTelefono, FontBody))

            infotable1 = New PdfPCell(New Phrase(sCelTable))
            infotable1.Border = 0
            ' Name, line from column 4, address, email and phone are stacked by the line breaks in
            ' the chunks, all centred in the middle column.
            infotable1.HorizontalAlignment = Element.ALIGN_CENTER
            ''
            infotable1.PaddingLeft = 6
            infotable1.PaddingRight = 6
            srctable.AddCell(infotable1)
            ''
            '===============================================================
            Dim tramo3 As String() = ds.Tables(0).Rows(0)("comentarios").ToString().Split(":"c)

            ' The first row's comentarios must hold ':' followed by "<terminal>-<order>". For
            ' example, "X:12-345" gives terminal 12 and order 345. A text without ':', or without
            ' '-' after it, leaves the order blank.
            Dim partesPedido As String() = If(tramo3.Length > 1, tramo3(1), "").Split("-"c)
            Dim pedidotxt As String = If(partesPedido.Length > 1, partesPedido(1), "")
            Dim vpedido As Integer
            Dim vterminal As Integer
            Dim respuesta As Boolean

            respuesta = Integer.TryParse(pedidotxt, vpedido) AndAlso Integer.TryParse(partesPedido(0), vterminal)  ' Guardará true y propagará el numero válido

            If respuesta Then
                Dim ds02 = New DataSet()
                ' The dispatch view must return exactly one row for the address, zone and
                ' correlative to be filled; zero or several rows leave all three empty.
                ds02 = CargaDS($"select * from vw_pedido_despachos_zona where id_terminal={vterminal} and id_venta={vpedido}")
                If ds02.Tables(0).Rows.Count = 1 Then
                    direccionPedido = $"{ds02.Tables(0).Rows(0)("direccion").ToString()} - {ds02.Tables(0).Rows(0)("region").ToString()} - {ds02.Tables(0).Rows(0)("provincia").ToString()} - {ds02.Tables(0).Rows(0)("distrito").ToString()}"
                    zonaEntrega = ds02.Tables(0).Rows(0)("zona").ToString()
                    ' Stored in comentar and printed in bold under the commercial data. It stays
                    ' empty when the view has no single match.
                    comentar = ds02.Tables(0).Rows(0)("Id").ToString()
                End If

                ds02.Dispose()
            End If

            ' Fallback al dato directo de tbl_pedidoentrega cuando vw_pedido_despachos_zona
            ' no devuelve dirección.
            If String.IsNullOrWhiteSpace(direccionPedido) AndAlso respuesta Then
                Try
                    Dim dsPed = CargaDS("SELECT IFNULL(Direccion,'') Direccion, IFNULL(Distrito,'') Distrito, " &
                                        "IFNULL(referencia,'') referencia, IFNULL(Telefono,'') Telefono " &
                                        $"FROM tbl_pedidoentrega WHERE id_terminal={vterminal} AND id_venta={vpedido} LIMIT 1")
                    ' The query has LIMIT 1, so the count is 0 or 1; an address that is blank
                    ' after trimming is ignored.
                    If dsPed IsNot Nothing AndAlso dsPed.Tables(0).Rows.Count = 1 Then
                        Dim dirPed As String = dsPed.Tables(0).Rows(0)("Direccion").ToString().Trim()
                        If dirPed.Length > 0 Then
                            Dim distritoPed As String = dsPed.Tables(0).Rows(0)("Distrito").ToString().Trim()
                            Dim referPed As String = dsPed.Tables(0).Rows(0)("referencia").ToString().Trim()
                            Dim telPed As String = dsPed.Tables(0).Rows(0)("Telefono").ToString().Trim()
                            ' Optional parts are appended only when non-empty. For example, "Av.
                            ' Sol 1", "Miraflores", no reference and "999" give "Av. Sol 1 -
                            ' Miraflores - Tel: 999".
                            direccionPedido = dirPed
                            If distritoPed.Length > 0 Then direccionPedido &= " - " & distritoPed
                            If referPed.Length > 0 Then direccionPedido &= " - Ref: " & referPed
                            If telPed.Length > 0 Then direccionPedido &= " - Tel: " & telPed
                        End If
                    End If
                    dsPed.Dispose()
                Catch
                    ' Error al consultar la entrega; continuar sin detener la impresión
                End Try
            End If

            '===============================================================
            ''cuadro 3
            Dim infoTableEmp2 As New PdfPTable(1)
            infoTableEmp2.SetWidths(New Single() {30})
            infoTableEmp2.WidthPercentage = 100
            Dim infotable3 As PdfPCell

            ' The RUC box is filled with the header colour and has its border drawn in the same
            ' colour.
            infotable3 = New PdfPCell(New Phrase(ciaruc & vbCrLf, FontTitle))
            infotable3.BackgroundColor = TabelHeaderBackGroundColor
            infotable3.HorizontalAlignment = Element.ALIGN_CENTER
            infotable3.VerticalAlignment = Element.ALIGN_MIDDLE
            infotable3.Border = 15
            infotable3.BorderColor = TabelHeaderBackGroundColor
            infotable3.PaddingTop = 5
            infotable3.PaddingBottom = 5
            infoTableEmp2.AddCell(infotable3)

            Dim textoTipoDoc As String = ""
            Dim textoElectronica As String = ""
            Dim serieTipoDoc As String = ""

            ' Any value other than True leaves the word ELECTRÓNICA out of the title.
            If electronica = True Then
                textoElectronica = "ELECTRÓNICA"
            End If

            ' 01 uses letter F and 03 uses B. 07 and 08 take their letter from the first character
            ' of the sale's comentarios. Any other type gets neither a title nor a letter.
            Select Case TipoDocumento
                Case "01"
                    textoTipoDoc = "FACTURA " + textoElectronica
                    serieTipoDoc = "F"

                Case "03"
                    textoTipoDoc = "BOLETA DE VENTA " + textoElectronica
                    serieTipoDoc = "B"

                Case "07"
                    textoTipoDoc = "NOTA DE CRÉDITO " + textoElectronica
                    serieTipoDoc = BuscarDato($"select left(comentarios,1) from tbl_ventah where id_terminal={Serie} and id_venta={Documento} and tipdoc='{TipoDocumento}'", 0)

                Case "08"
                    textoTipoDoc = "NOTA DE DÉBITO " + textoElectronica
                    serieTipoDoc = BuscarDato($"select left(comentarios,1) from tbl_ventah where id_terminal={Serie} and id_venta={Documento} and tipdoc='{TipoDocumento}'", 0)

            End Select


            Dim shead As String = textoTipoDoc
            ' Zero-padding gives, for type 01, series 1 and number 345, "F001-0000345". PadLeft
            ' never truncates, so series 1234 prints as "F1234".
            Dim snumdoc As String = $"{serieTipoDoc}{Serie.ToString().PadLeft(3, "0"c)}-{Documento.ToString().PadLeft(7, "0"c)}"
            Dim infoPhrase = New Phrase()

            infoPhrase.Add(New Chunk(shead & vbCrLf, Fontheaders))
            infoPhrase.Add(New Chunk(snumdoc, Fontheaders))

            Dim infotable4 = New PdfPCell(New Phrase(infoPhrase))
            infotable4.Border = 15
            infotable4.BorderColor = TabelHeaderBackGroundColor
            infotable4.HorizontalAlignment = Element.ALIGN_CENTER
            infotable4.VerticalAlignment = Element.ALIGN_MIDDLE
            infotable4.PaddingTop = 9
            infotable4.PaddingBottom = 9

            ' The same infotable4 cell object is added again to srtable2 further down, so the
            ' document-number box appears in two places.
            infoTableEmp2.AddCell(infotable4)
            ''
            srctable.AddCell(infoTableEmp2)
            ''
            '============================================================================


            '===CUADRO GRANDE CUERPO DE LA HOJA =========================================================


            _cuerpo = New PdfPTable(4)
            ' A new body replaces the previous one on every page start. Relative widths are
            ' 20:40:10:30.
            _cuerpo.WidthPercentage = 100
            _cuerpo.SetWidths(New Single() {20,
                                        40,
                                        10,
                                        30})
            _cuerpo.DefaultCell.Border = 0

            ''

            Dim srtable2 As New PdfPTable(2)
            ' Holds, in order, the customer table, the commercial-data table and the
            ' document-number box, across two relative columns 50:30.
            srtable2.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
            srtable2.SetWidths(New Single() {50,
                                        30})
            srtable2.DefaultCell.Border = 0

            srtable2.DefaultCell.BorderColor = TabelHeaderBackGroundColor

            ''cuadro de dtos clientes
            Dim itableCli As New PdfPTable(2)
            ' Label column 10 against value column 55, so the values get about 85% of the width.
            itableCli.SetWidths(New Single() {10,
                                        55})
            itableCli.WidthPercentage = 100
            itableCli.SpacingAfter = 0

            Dim nomcli, rucCli, direccionEntrega, telCli, vendedor, dirvendedor,
            contectoCliente, fechasys, monedasys, simbmoneda As String

            ' SOLES and "S/ " are the defaults, kept when the currency lookup does not return
            ' exactly one row.
            nomcli = "" : rucCli = "" : direccionEntrega = "" : telCli = "" : vendedor = "" : dirvendedor = "" : contectoCliente = "" : fechasys = "" : monedasys = "SOLES" : simbmoneda = "S/ "
            Dim tipoDoc As Integer = 0
            Dim obsAvnz As String
            ' IFNULL around the scalar subquery gives an empty string both when comentarios is
            ' null and when no header row matches.
            obsAvnz = BuscarDato("Select ifnull((select comentarios from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & TipoDocumento & "'),'')", 0)
            Dim ds2 As DataSet = New DataSet()
            ' Positional reads below depend on this column list: 0 ruc, 1 nombre, 2 direccion, 3
            ' id_ubigeo. Named reads use the other columns.
            ds2 = CargaDS("SELECT ruc,nombre,direccion,id_ubigeo,contacto,telefonos,cast(FechaHora as date) Fecha,TIME_FORMAT(fechahora, '%h:%i %p') Hora, id_moneda,p.Id_condPago,email,ID_TIPDOC, comercial, contacto1, id_vendedor FROM (tbl_ventah p INNER JOIN TBL_CLIENTES  c ON p.id_cliente=c.ruc) where  id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & TipoDocumento & "'")
            ' Exactly one header row is required; otherwise every customer field keeps its default
            ' and the payment condition stays empty.
            If ds2.Tables(0).Rows.Count = 1 Then
                nomcli = ds2.Tables(0).Rows(0)(1).ToString() & vbCrLf & ds2.Tables(0).Rows(0)("Comercial").ToString()
                rucCli = ds2.Tables(0).Rows(0)(0).ToString()
                tipoDoc = ds2.Tables(0).Rows(0)("id_tipdoc")
                telCli = ds2.Tables(0).Rows(0)("telefonos").ToString()
                vendedor = BuscarDato("select nombres from tbl_vendedores where id='" & ds2.Tables(0).Rows(0)("id_vendedor") & "'", 0)
                ' Spaces are removed from id_ubigeo and the first six characters are kept. For
                ' example, "15 01 01" becomes "150101", and the district/province/region/country
                ' text is appended to the address.
                Dim reper As String = BuscarDato("select concat(' ',distrito,' ',provincia,' ',region,' ',pais) codpos from vw_ubigeo where id='" + Left(ds2.Tables(0).Rows(0)(3).ToString.Replace(" ", ""), 6) + "'", 0)
                direccionEntrega = ds2.Tables(0).Rows(0)(2).ToString() & " - " & reper
                dirvendedor = "Teléfono: " & ds2.Tables(0).Rows(0)("telefonos").ToString() & " / Email: " & ds2.Tables(0).Rows(0)("email").ToString()
                ' "MMM" prints the month abbreviation of the current culture, followed by the
                ' 12-hour time from the query.
                fechasys = Format(ds2.Tables(0).Rows(0)("Fecha"), "dd/MMM/yyyy") & " " & ds2.Tables(0).Rows(0)("Hora").ToString()
                contectoCliente = ds2.Tables(0).Rows(0)("Contacto1").ToString()

                Dim ds1 As DataSet = New DataSet()
                ds1 = CargaDS("select descripcion, simbolo from tbl_monedas where id=" & ds2.Tables(0).Rows(0)("id_moneda") & "")
                If ds1.Tables(0).Rows.Count = 1 Then
                    monedasys = ds1.Tables(0).Rows(0)("descripcion").ToString()
                    simbmoneda = ds1.Tables(0).Rows(0)("simbolo").ToString()
                End If
                ds1.Dispose()
                Dim ds3 As DataSet = New DataSet()
                ds3 = CargaDS("select id,descripcion from tbl_condpago where id=" & ds2.Tables(0).Rows(0)("Id_condPago") & "")
                If ds3.Tables(0).Rows.Count = 1 Then
                    condPago = ds3.Tables(0).Rows(0)(1).ToString()
                    ' Payment-condition id 11 sets pagoBonificado. That flag highlights the
                    ' condition cell and adds the diagonal watermark later on.
                    If ds3.Tables(0).Rows(0)(0) = 11 Then
                        pagoBonificado = True
                    End If

                End If
                ds3.Dispose()
            End If
            ds2.Dispose()
            Dim celTitulo As New PdfPCell(New Phrase("INFORMACIÓN DEL CLIENTE", FontDocument))
            celTitulo.BackgroundColor = TableDetailBackGroundColor
            celTitulo.SetLeading(0, 1)
            celTitulo.Colspan = 4
            celTitulo.HorizontalAlignment = Element.ALIGN_CENTER
            celTitulo.BorderColor = TabelHeaderBackGroundColor
            celTitulo.Border = 15
            itableCli.AddCell(celTitulo)


            Dim nombreEtiqueta As String = "CLIENTE"
            Dim ncfEtiqueta As String = "CÓDIGO"

            ' The labels follow the customer's document type. Any type other than 6, 1, 4 or 7
            ' keeps CLIENTE and CÓDIGO.
            Select Case tipoDoc
                Case 6  ' RUC
                    nombreEtiqueta = "CLIENTE"
                    ncfEtiqueta = "R.U.C."

                Case 1  ' DNI
                    nombreEtiqueta = "NOMBRE"
                    ncfEtiqueta = "D.N.I."

                Case 4  ' CARNET DE EXTRANJERIA
                    nombreEtiqueta = "NOMBRE"
                    ncfEtiqueta = "C.E."

                Case 7  ' PASAPORTE
                    nombreEtiqueta = "NOMBRE"
                    ncfEtiqueta = "PASAPORTE"
            End Select

            'NOMBRE DEL CLIENTE
            itableCli.AddCell(CreateCell(nombreEtiqueta, FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            itableCli.AddCell(CreateCell(nomcli, FontBody))

            'R.U.C CLIENTE
            itableCli.AddCell(CreateCell(ncfEtiqueta, FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            itableCli.AddCell(CreateCell(rucCli, FontBody))

            'DIRECCIÓN FISCAL
            itableCli.AddCell(CreateCell("D. FISCAL", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            itableCli.AddCell(CreateCell(direccionEntrega, FontBody))

            'TELÉFONO
            itableCli.AddCell(CreateCell("TELÉFONO", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            itableCli.AddCell(CreateCell(telCli, FontBody))

            'VENDEDOR
            itableCli.AddCell(CreateCell("VENDEDOR", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            itableCli.AddCell(CreateCell(vendedor, FontBody))

            ' The contact row is added only when the contact text is not blank.
            If contectoCliente.Trim().Length > 0 Then
                itableCli.AddCell(CreateCell("CONTACTO", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
                itableCli.AddCell(CreateCell(contectoCliente, FontBody))
            End If

            ' Mesa, Mesero y Cajero consultado por documento
            Dim dsMesasDoc As New DataSet()
            ' The join decodes the sale's comentarios the same way as tramo3: the text after the
            ' last ':' is split on '-' into terminal and order, which are matched against
            ' tbl_pedidomesa.
            dsMesasDoc = CargaDS($"SELECT CONCAT(descripcion,' ', AREA) Mesa, id_Vendedor, SUBSTRING_INDEX(id_usuario,'@',1) Cajero " &
                $"FROM ((tbl_pedidomesa m INNER JOIN tbl_ventah v ON m.id_terminal=SUBSTRING_INDEX(SUBSTRING_INDEX(comentarios,':',-1),'-',1) " &
                $"AND m.id_venta= SUBSTRING_INDEX(SUBSTRING_INDEX(comentarios,':',-1),'-',-1) )INNER JOIN vw_mesas r ON m.id_mesa=r.id) " &
                $"WHERE v.id_terminal={Serie} and v.id_venta={Documento} and v.tipdoc='{TipoDocumento}' " &
                $"group BY id_caja,AREA ORDER BY AREA,descripcion")

            ' The three table-service rows appear only when the query returns exactly one group.
            ' Several areas produce no rows at all.
            If dsMesasDoc.Tables(0).Rows.Count = 1 Then

                ' Unlike the other labels, MESA uses the header colour as its background.
                itableCli.AddCell(CreateCell("MESA", FontDocument, 15, 1, Element.ALIGN_LEFT, TabelHeaderBackGroundColor))
                itableCli.AddCell(CreateCell(dsMesasDoc.Tables(0).Rows(0)(0).ToString(), FontBody))

                itableCli.AddCell(CreateCell("Mesero(a)", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
                itableCli.AddCell(CreateCell(dsMesasDoc.Tables(0).Rows(0)(1).ToString(), FontBody))

                itableCli.AddCell(CreateCell("Cajero(a)", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
                itableCli.AddCell(CreateCell(dsMesasDoc.Tables(0).Rows(0)(2).ToString(), FontBody))

            End If

            dsMesasDoc.Dispose()

            ' The delivery address and zone rows are added only for types 01 and 03.
            If TipoDocumento = "01" Or TipoDocumento = "03" Then
                itableCli.AddCell(CreateCell("ENTREGA", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
                itableCli.AddCell(CreateCell(direccionPedido, FontBody))

                itableCli.AddCell(CreateCell("ZONA", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
                itableCli.AddCell(CreateCell(zonaEntrega.ToUpper(), FontDocument, 15))

            End If

            srtable2.AddCell(itableCli)

            '============================================================================
            ''CUADRO PARA DATOS COMERCIALES
            '============================================================================
            Dim itableComer As New PdfPTable(2)
            itableComer.SetWidths(New Single() {13,
                                        25})
            itableComer.WidthPercentage = 100
            itableComer.SpacingAfter = 0

            Dim celTitulo2 As New PdfPCell(New Phrase("DATOS COMERCIALES", FontDocument))
            celTitulo2.BackgroundColor = TableDetailBackGroundColor
            celTitulo2.SetLeading(0, 1)
            celTitulo2.Colspan = 2
            celTitulo2.HorizontalAlignment = Element.ALIGN_CENTER
            celTitulo2.BorderColor = TabelHeaderBackGroundColor
            celTitulo2.Border = 15
            itableComer.AddCell(celTitulo2)

            'FECHA DE EMISION
            itableComer.AddCell(CreateCell("FECHA DE EMISIÓN", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            itableComer.AddCell(CreateCell(fechasys, FontBody))

            'CONDICION DE PAGO
            itableComer.AddCell(CreateCell("CONDICIÓN DE PAGO", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            Dim celBoni = CreateCell(condPago, FontBody)
            If pagoBonificado Then
                celBoni.BackgroundColor = ResaltaCelda
            End If
            itableComer.AddCell(celBoni)

            'MONEDA
            itableComer.AddCell(CreateCell("MONEDA", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            itableComer.AddCell(CreateCell(monedasys & " " & simbmoneda, FontBody))

            'REFERENCIA
            itableComer.AddCell(CreateCell("REFERENCIA", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            Dim oc As String = ""
            If ds.Tables(0).Rows(0)("OC").ToString().Length > 0 Then
                oc = "OC:" & ds.Tables(0).Rows(0)("OC").ToString()
            End If
            ' Finds the shipping guide whose comentarios equals the sale's comentarios.
            ' Backslashes and single quotes are doubled so the text stays inside the SQL literal.
            Dim guia As String = BuscarDato("SELECT CONCAT('Guia: T',LPAD(id_terminal,3,'0'),'-',LPAD(id_venta,7,'0')) Guia FROM tbl_guiash WHERE comentarios='" & obsAvnz.Replace("\", "\\").Replace("'", "''") & "'", 0)
            Dim partes As New List(Of String)

            Dim vsRef() As String = {obsAvnz, oc, guia}

            ' Blank parts are dropped and the rest are joined by line breaks. For example,
            ' comentarios "X:12-345", OC "778" and no guide give two lines: "X:12-345" and
            ' "OC:778".
            For Each parte In vsRef
                If Not String.IsNullOrWhiteSpace(parte) Then
                    partes.Add(parte.Trim())
                End If
            Next
            itableComer.AddCell(CreateCell(String.Join(vbCrLf, partes), FontBody))

            ' Bold correlative from the dispatch view, spanning both columns under the commercial
            ' data.
            Dim SCorrelativo As New PdfPCell(New Phrase(comentar, CType(FontResalt, Font)))
            SCorrelativo.Colspan = 2
            SCorrelativo.Border = 0
            SCorrelativo.HorizontalAlignment = Element.ALIGN_CENTER
            SCorrelativo.VerticalAlignment = Element.ALIGN_MIDDLE
            SCorrelativo.PaddingTop = 6
            itableComer.AddCell(SCorrelativo)

            srtable2.AddCell(itableComer)

            ''Cuadro numero de documento
            srtable2.AddCell(infotable4)

            ' Colspan 4 is requested in the three-column header, so this cell continues on a new
            ' row after the logo, company and RUC cells.
            Dim celcuadro2 As New PdfPCell(srtable2)
            celcuadro2.Border = 0
            celcuadro2.Colspan = 4
            celcuadro2.HorizontalAlignment = Element.ALIGN_CENTER
            srctable.AddCell(celcuadro2)

            ''CABECERA DEL DETALLE

            Dim itableCab As New PdfPTable(8)
            itableCab.WidthPercentage = 100
            ' Eight relative widths, one per column added below: code, description, unit,
            ' quantity, volume, price, discount and amount.
            itableCab.SetWidths(New Single() {20, 65, 10, 15, 15, 15, 24, 15})
            itableCab.SpacingAfter = 0

            ' FILA: DETALLE DEL DOCUMENTO (título de sección)
            Dim celTituloDoc As New PdfPCell(New Phrase("DETALLE DEL DOCUMENTO", Fontheaders))
            celTituloDoc.BackgroundColor = TableDetailBackGroundColor
            celTituloDoc.BorderColor = TabelHeaderBackGroundColor
            celTituloDoc.HorizontalAlignment = Element.ALIGN_CENTER
            celTituloDoc.Colspan = 8
            celTituloDoc.Border = 15
            itableCab.AddCell(celTituloDoc)

            ' Se calcula el Volumen total para mostrarlo en el encabezado
            Dim totalVolumen As Double = 0
            ' Every selected row counts, including B, R and V lines. The sum is shown in the
            ' VOLUMEN column title.
            For Each producto In ds.Tables(0).Rows
                Dim volReve As Double = CDbl(producto("Volumen"))
                totalVolumen += volReve
            Next

            ' Accumulated inside the line loop and used afterwards for the totals rows and the SUB
            ' TOTAL shown outside types 01/07/08.
            Dim totalDescuento As Double = 0.0

            ' FILA: Etiquetas de columna con fondo gris (una sola vez, al inicio del cuerpo)
            itableCab.AddCell(CreateCell("CÓDIGO", FontDocument, 15, 1, Element.ALIGN_CENTER, TableDetailBackGroundColor))
            itableCab.AddCell(CreateCell("DESCRIPCIÓN", FontDocument, 15, 1, Element.ALIGN_LEFT, TableDetailBackGroundColor))
            itableCab.AddCell(CreateCell("UM", FontDocument, 15, 1, Element.ALIGN_CENTER, TableDetailBackGroundColor))
            itableCab.AddCell(CreateCell("CANTIDAD", FontDocument, 15, 1, Element.ALIGN_CENTER, TableDetailBackGroundColor))
            itableCab.AddCell(CreateCell("VOLUMEN" & vbCrLf & "(" & Format(totalVolumen, "##,##0.00") & ")", FontDocument, 15, 1, Element.ALIGN_CENTER, TableDetailBackGroundColor))
            itableCab.AddCell(CreateCell("PRECIO", FontDocument, 15, 1, Element.ALIGN_CENTER, TableDetailBackGroundColor))
            itableCab.AddCell(CreateCell("DSCTO", FontDocument, 15, 1, Element.ALIGN_CENTER, TableDetailBackGroundColor))
            itableCab.AddCell(CreateCell("IMPORTE", FontDocument, 15, 1, Element.ALIGN_CENTER, TableDetailBackGroundColor))
            ''
            '                    START DE LOS ARTICULOS EN LA TABLA
            ValorDecimal = (ds.Tables(0).Rows.Count - 1) / 60
            ' Sets the shared TotalPge at 60 lines per page, counted from rows minus one. 30 rows
            ' give 29/60 = 0.48, so 1 page; 61 rows give exactly 1.0, so 1 page; 122 rows give
            ' 2.02, so 3 pages. A single row gives 0, matches no branch and leaves TotalPge
            ' unchanged.
            ParteEntera = CLng(Int(ValorDecimal))
            ParteDecimal = ValorDecimal - ParteEntera


            If ((ParteEntera = 0) And (ParteDecimal > 0)) Then
                TotalPge = 1
            End If
            If ((ParteEntera > 0) And (ParteDecimal > 0)) Then
                TotalPge = ParteEntera + 1
            End If
            If ((ParteEntera > 0) And (ParteDecimal = 0)) Then
                TotalPge = ParteEntera
            End If


            Dim it As Integer = 1
            '==================================================================================
            For Each producto In ds.Tables(0).Rows


                ' Thanks to the query's ordering, the first B, R or V row marks the end of the P
                ' rows. The banner is inserted there once, spanning all eight columns.
                If producto("flag").ToString() = "B" Or producto("flag").ToString() = "R" Or producto("flag").ToString() = "V" Then
                    If vaBoni = False Then
                        Dim textoBonificacionTransferenciaGratuita As New Phrase()
                        textoBonificacionTransferenciaGratuita.Add(New Chunk("BONIFICACION - TRANSFERENCIA GRATUITA" & vbCrLf, CType(EmailFont, Font)))
                        textoBonificacionTransferenciaGratuita.Add(New Chunk("(Art. 2 Núm. 3 del reglamento de ley del IGV)", FontBody))
                        Dim celBonificacion As New PdfPCell(textoBonificacionTransferenciaGratuita)
                        celBonificacion.HorizontalAlignment = Element.ALIGN_CENTER
                        celBonificacion.PaddingLeft = MARGEN_ABAJO
                        celBonificacion.Colspan = 8
                        celBonificacion.BorderColor = TabelHeaderBackGroundColor
                        celBonificacion.Border = 15
                        itableCab.AddCell(celBonificacion)
                        vaBoni = True
                    End If
                End If

                itableCab.AddCell(CreateCell(producto("id_Articulo").ToString(), FontBody, 15, 1, Element.ALIGN_CENTER))


                ' La descripcion y los comentarios se agrupan en la misma celda.

                Dim obssec As New Phrase()
                Dim obsfor As String = producto("DESCRIPCION").ToString().Trim()
                obssec.Add(New Chunk(obsfor, FontBody))

                ' Los comentarios sólo se imprimen para los artículos 000000A, NC01 y ND01.
                If producto("comentarios").ToString().Trim.Length > 0 And (producto("id_Articulo").ToString() = "000000A" Or producto("id_Articulo").ToString() = "NC01" Or producto("id_Articulo").ToString() = "ND01") Then
                    obssec.Add(New Chunk(vbCrLf & producto("comentarios").ToString().Trim.Replace(":", vbCrLf) & vbCrLf & ds.Tables(0).Rows(0)("observaciones").ToString(), CType(EmailFont, Font)))

                End If

                Dim celdasDescrip = New PdfPCell(obssec)
                celdasDescrip.HorizontalAlignment = Element.ALIGN_LEFT
                celdasDescrip.PaddingLeft = MARGEN_ABAJO
                celdasDescrip.BorderColor = TabelHeaderBackGroundColor
                celdasDescrip.Border = 15
                itableCab.AddCell(celdasDescrip)


                itableCab.AddCell(CreateCell(producto("umedida").ToString().Trim(), FontBody, 15, 1, Element.ALIGN_CENTER))

                ' Quantity uses two decimals with thousands separators. Right alignment makes the
                ' padding irrelevant for display.
                itableCab.AddCell(CreateCell(Format(CDbl(producto("Cantidad")), "##,##0.00").Trim().PadLeft(6, " "c), FontBody, 15, 1, Element.ALIGN_RIGHT))

                '======Agrega el volumen
                Dim VolReve As Double = producto("Volumen")
                ' Volume per line uses the same two-decimal format as the total in the column
                ' title.
                itableCab.AddCell(CreateCell(Format(VolReve, "##,##0.00").Trim().PadLeft(6, " "c), FontBody, 15, 1, Element.ALIGN_RIGHT))

                ' Discount per unit is precioO minus precio. When precio exceeds precioO, the
                ' price column shows precio and the discount is 0. Example: precioO 10.00, precio
                ' 8.50 and quantity 4 give price 10.000 and discount "6.00 (15.0%)", and 6.00 is
                ' added to totalDescuento.
                Dim DNeto As Double = producto("precioO") - producto("precio")
                Dim CampoPrecio As String = "PrecioO"
                Dim descuentoUnitario As Double = DNeto
                If DNeto < 0 Then
                    CampoPrecio = "Precio"
                    descuentoUnitario = 0
                End If

                ' Price is shown with three decimals. It normally shows precioO, the price before
                ' discount.
                itableCab.AddCell(CreateCell(Format(CDbl(producto(CampoPrecio)), "##,##0.000").Trim().PadLeft(10, " "c), FontBody, 15, 1, Element.ALIGN_RIGHT))

                Dim precioSi As Double = producto("precioO")
                Dim cantSi As Double = producto("Cantidad")
                ' Discount per line is the unit discount times the quantity; it is 0 whenever
                ' precio exceeds precioO.
                Dim totDsctoV As Double = descuentoUnitario * cantSi
                Dim txtDscto As String = Format(totDsctoV, "##,##0.00")

                ' The percentage and the running total totalDescuento only count lines with a positive
                ' discount and price; a zero discount prints "0.00".
                If descuentoUnitario > 0 AndAlso precioSi > 0 Then
                    Dim porcdscto As Double = (descuentoUnitario / precioSi) * 100
                    txtDscto = txtDscto & " (" & Format(porcdscto, "##0.0") & "%)"
                    totalDescuento = totalDescuento + totDsctoV
                End If
                itableCab.AddCell(CreateCell(txtDscto, FontBody, 15, 1, Element.ALIGN_RIGHT))

                ' Amount is printed from the row's Importe as stored; it is not recomputed from
                ' price, quantity and discount.
                itableCab.AddCell(CreateCell(Format(CDbl(producto("Importe")), "##,##0.00").Trim().PadLeft(10, " "c), FontBody, 15, 1, Element.ALIGN_RIGHT))
                it = it + 1

            Next

            ''************Buscando si hay anticipos aplicados
            Dim dsAnticipos As New DataSet()
            dsAnticipos = CargaDS("select concat('ANTICIPO ',(select concat(td,' ',Documento) as doc from tbl_anticipos a where a.corr=SUBSTRING_INDEX(SUBSTRING_INDEX(b.corr, '-', 1), '-', -1))) doc, Monto from tbl_antiaplicados b where id_terminal=" & Serie & " and id_venta=" & Documento & " and TD=" & TipoDocumento & "")
            If dsAnticipos.Tables(0).Rows.Count > 0 Then

                For Each anti In dsAnticipos.Tables(0).Rows
                    Dim cant = New Phrase()

                    cant.Add(New Chunk(anti("doc").ToString().Trim(), CType(EmailFont, Font)))
                    Dim celCant = New PdfPCell(cant)
                    celCant.HorizontalAlignment = Element.ALIGN_CENTER
                    celCant.BorderColor = TabelHeaderBackGroundColor
                    celCant.Border = 15
                    ' Description spans seven columns and the amount takes the eighth, keeping the
                    ' row aligned with the line items.
                    celCant.Colspan = 7
                    itableCab.AddCell(celCant)
                    ' For type 03 the advance is grossed up with FactorIGV before being negated:
                    ' amount 100 with FactorIGV 18 prints -118.00. Other types print the stored
                    ' amount negated.
                    Dim vala As String = 0
                    If TipoDocumento = "03" Then
                        vala = Format(CDbl(anti("monto")) * (1 + FactorIGV / 100) * -1, "##,##0.00")
                    Else
                        vala = Format(CDbl(anti("monto")) * -1, "##,##0.00").Trim().PadLeft(10, " "c)

                    End If

                    Dim cant1 = New PdfPCell(New Phrase(vala, CType(NegaFont, Font)))
                    cant1.Border = 15
                    cant1.HorizontalAlignment = Element.ALIGN_RIGHT
                    cant1.BorderColor = TabelHeaderBackGroundColor
                    itableCab.AddCell(cant1)

                Next
            End If
            dsAnticipos.Dispose()
            '*****Fin busqueda de anticipos

            Dim celCabecera As New PdfPCell(itableCab)
            celCabecera.Border = 0
            celCabecera.Colspan = 4
            celCabecera.HorizontalAlignment = Element.ALIGN_CENTER
            ' The whole line-items table goes in as one cell spanning all four body columns.
            _cuerpo.AddCell(celCabecera)

            Dim itableFin As New PdfPTable(8)
            ' Amount-in-words cell spans five columns, and each totals row uses two label columns
            ' and one value column: 5 + 2 + 1 fills all eight.
            itableFin.SetWidths({25, 50, 10, 15, 15, 15, 15, 20})
            itableFin.WidthPercentage = 100
            itableFin.SpacingAfter = 0

            ' Venta is rounded to two decimals before Enletras converts it to words. For example,
            ' 118.456 becomes 118.46, followed by the currency description.
            Dim sacon As String = "SON: " + Enletras(CDec(Format(CDbl(ds.Tables(0).Rows(0)("Venta")), "#######0.00"))) + " " + monedasys
            Dim infoFact = New Phrase()
            infoFact.Add(New Chunk(sacon, FontDocument))

            ' Totales del documento; los descuentos se muestran con signo negativo
            Dim mdt As Boolean = totalDescuento > 0
            Dim bvts As Double = CDbl(ds.Tables(0).Rows(0)("SubTotal"))
            ' totalDescuento includes tax, so it is divided back to a net amount. With FactorIGV 18,
            ' totalDescuento 11.80 gives bvtd 10.00. A SubTotal of 100.00 then shows SUB TOTAL 110.00,
            ' DESCUENTOS -10.00 and VALOR VENTA 100.00.
            Dim bvtd As Double = totalDescuento / (1 + FactorIGV / 100)
            Dim bvta As Double = bvts + bvtd

            ' bloque de tabla derecho (Sub Total, descuentos, valor venta, impuestos y total)
            Dim tamCelda As Integer = 5
            Dim sales = New PdfPCell(infoFact)
            sales.HorizontalAlignment = Element.ALIGN_LEFT
            sales.VerticalAlignment = Element.ALIGN_MIDDLE
            sales.Colspan = 5
            If TipoDocumento = "01" Or TipoDocumento = "07" Or TipoDocumento = "08" Then
                sales.Rowspan = tamCelda

            Else
                sales.Rowspan = 3
            End If
            sales.BorderColor = TabelHeaderBackGroundColor
            sales.Border = 15
            itableFin.AddCell(sales)

            If TipoDocumento = "01" Or TipoDocumento = "07" Or TipoDocumento = "08" Then
                itableFin.AddCell(CreateCell("SUB TOTAL " & simbmoneda, FontDocument, 15, 2, Element.ALIGN_RIGHT, TableDetailBackGroundColor))
                itableFin.AddCell(CreateCell(Format(bvta, "###,##0.00"), FontDocument, 15, 1, Element.ALIGN_RIGHT))
                itableFin.AddCell(CreateCell("DESCUENTOS " & simbmoneda, FontDocument, 15, 2, Element.ALIGN_RIGHT, TableDetailBackGroundColor))
                itableFin.AddCell(CreateCell(If(mdt, "-", "") & Format(bvtd, "###,##0.00"), FontDocument, 15, 1, Element.ALIGN_RIGHT))
                itableFin.AddCell(CreateCell("VALOR VENTA " & simbmoneda, FontDocument, 15, 2, Element.ALIGN_RIGHT, TableDetailBackGroundColor))
                itableFin.AddCell(CreateCell(Format(bvts, "###,##0.00"), FontDocument, 15, 1, Element.ALIGN_RIGHT))
                itableFin.AddCell(CreateCell("IMPUESTOS " & simbmoneda, FontDocument, 15, 2, Element.ALIGN_RIGHT, TableDetailBackGroundColor))
                itableFin.AddCell(CreateCell(Format(CDbl(ds.Tables(0).Rows(0)("Impuestos")), "###,##0.00"), FontDocument, 15, 1, Element.ALIGN_RIGHT))
            Else
                ' Outside 01/07/08 the amounts are shown with tax: the gross is Venta plus totalDescuento.
                Dim vtaSi As Double = CDbl(ds.Tables(0).Rows(0)("Venta")) + totalDescuento
                itableFin.AddCell(CreateCell("SUB TOTAL " & simbmoneda, FontDocument, 15, 2, Element.ALIGN_RIGHT, TableDetailBackGroundColor))
                itableFin.AddCell(CreateCell(Format(vtaSi, "###,##0.00"), FontDocument, 15, 1, Element.ALIGN_RIGHT))
                itableFin.AddCell(CreateCell("DESCUENTOS " & simbmoneda, FontDocument, 15, 2, Element.ALIGN_RIGHT, TableDetailBackGroundColor))
                itableFin.AddCell(CreateCell(If(mdt, "-", "") & Format(totalDescuento, "###,##0.00"), FontDocument, 15, 1, Element.ALIGN_RIGHT))
            End If
            itableFin.AddCell(CreateCell("TOTAL " & simbmoneda, FontDocument, 15, 2, Element.ALIGN_RIGHT, TableDetailBackGroundColor))
            ' TOTAL is always the row's Venta, for every document type.
            itableFin.AddCell(CreateCell(Format(CDbl(ds.Tables(0).Rows(0)("Venta")), "###,##0.00"), FontDocument, 15, 1, Element.ALIGN_RIGHT))

            Dim celFooter As New PdfPCell(itableFin)
            ' Border 1 is iText's top side only, giving a single rule above the totals block.
            celFooter.Border = 1
            celFooter.BorderColor = TabelHeaderBackGroundColor
            celFooter.Colspan = 8
            _cuerpo.AddCell(celFooter)

        End If
        ' Runs whether or not rows were found; everything below uses only tram2, the key
        ' properties and the database.
        ds.Dispose()


        ''
        Dim stableobser = New PdfPTable(2)
        stableobser.SetWidths(New Single() {80, 20})
        ' tram2 is empty when the sale had no rows, leaving just the label.
        Dim cellb = New PdfPCell(New Phrase("COMENTARIOS: " + tram2, FontDocument))
        cellb.Colspan = 2
        cellb.Border = 0
        cellb.HorizontalAlignment = Element.ALIGN_LEFT
        stableobser.AddCell(cellb)

        Dim cellc = New PdfPCell(New Phrase(" ", FontDocument))
        cellc.Colspan = 2
        cellc.Border = 0
        cellc.HorizontalAlignment = Element.ALIGN_CENTER
        stableobser.AddCell(cellc)

        ' Leyenda de representación impresa según el tipo de documento
        Dim ftext As String
        ' Any type outside 01, 03, 07 and 08 falls back to the generic electronic-receipt wording.
        Select Case TipoDocumento
            Case "01"
                ftext = "LA FACTURA ELECTRÓNICA"
            Case "03"
                ftext = "LA BOLETA DE VENTA ELECTRÓNICA"
            Case "07"
                ftext = "LA NOTA DE CRÉDITO ELECTRÓNICA"
            Case "08"
                ftext = "LA NOTA DE DÉBITO ELECTRÓNICA"
            Case Else
                ftext = "EL COMPROBANTE DE PAGO ELECTRÓNICO"
        End Select

        Dim cellrepsunat = New PdfPCell(New Phrase($"ESTA ES UNA REPRESENTACIÓN IMPRESA DE {ftext}", FontDocument))
        cellrepsunat.Colspan = 2
        cellrepsunat.Border = 0
        cellrepsunat.HorizontalAlignment = Element.ALIGN_CENTER
        stableobser.AddCell(cellrepsunat)


        '---CREA EL CODIGO QR PARA LOS DOCUMENTOS ELECTRONICOS
        Dim cadenaqr As String = RucdeEmpresa + "|" + BuscarDato($"sELECT concat(tipdoc,'|',concat(case when tipdoc='01' then 'F' when tipdoc in ('07','08') then left(a.comentarios,1) else 'B' end, lpad(id_terminal,3,'0')),'|',id_venta,'|', round(Impuestos,2),'|',round(venta,2),'|',cast(fechahora as date),'|',id_tipdoc,'|',a.id_cliente,'|') resumen FROM (TBL_VENTAH a inner join tbl_clientes b on a.id_cliente=b.ruc) WHERE ID_TERMINAL={Serie} AND ID_VENTA={Documento} AND TIPDOC='{TipoDocumento}'", 0)

        ' The QR text is RucdeEmpresa followed by the pipe-separated sale summary. In that summary
        ' the series letter is F for tipdoc 01, the first character of comentarios for 07 and 08,
        ' and B for every other type, as in the serieTipoDoc used in the printed number.
        Dim textoQr As String = cadenaqr

        ' A single QR is generated at 150×150 from the summary string and centred across both
        ' columns.
        Dim imageqr = New BarcodeQRCode(textoQr, 150, 150, Nothing)
        Dim qr As iTextSharp.text.Image = imageqr.GetImage()
        Dim celqr As PdfPCell
        celqr = New PdfPCell(qr)
        celqr.Border = 0
        celqr.HorizontalAlignment = Element.ALIGN_CENTER
        celqr.VerticalAlignment = Element.ALIGN_MIDDLE
        celqr.Colspan = 2
        stableobser.AddCell(celqr)

        '---FIN CODIGO QR

        Dim cellg As PdfPCell
        cellg = New PdfPCell(stableobser)

        cellg.Colspan = 8
        cellg.Border = 0
        cellg.HorizontalAlignment = Element.ALIGN_CENTER
        ' When no page has yet found sale rows there is no body, and this comments/QR block is
        ' discarded for that page.
        If _cuerpo IsNot Nothing Then _cuerpo.AddCell(cellg)

        ' The watermark is the payment condition's description in 60-point light grey, rotated 45°
        ' and centred at (300, 310) on the page.
        If pagoBonificado = True Then
            Dim f As New Font(Font.HELVETICA, 60, Font.NORMAL, BaseColor.LightGray)
            Dim rotation As Double = 45
            'agrega marca de agua a la hoja
            ColumnText.ShowTextAligned(writer.DirectContent, Element.ALIGN_CENTER, New Phrase(condPago, f), 300, 310, rotation)
        End If

        ' ════════════════════════════════════════════════════════════════════════════════
        ' ENCABEZADO ANCLADO AL TOPE DE LA HOJA
        ' ════════════════════════════════════════════════════════════════════════════════

        ' Y de inicio del encabezado: pegado al borde superior de la hoja
        Dim yCab As Single = writer.PageSize.GetTop(document.TopMargin) + srctable.TotalHeight + AIRE_BAJO_CABECERA
        ' Cap on the header top, keeping 14 points of paper above it.
        Dim yEnc As Single = document.PageSize.Height - AIRE_SOBRE_CABECERA
        ' Example with page height 842, top margin 175 and a 150-point header: yCab is 667 + 150 +
        ' 8 = 825 and the cap is 828, so 825 stands. The header ends at 675 and AlturaEncabezado
        ' becomes 842 - 675 + 8 = 175. A 200-point header would be capped at 828.
        If yCab > yEnc Then yCab = yEnc
        ' Rows are written from yCab downward at the left margin on the page's direct content,
        ' outside the flow of document content.
        srctable.WriteSelectedRows(0, -1, document.LeftMargin, yCab, writer.DirectContent)

        ' Medimos la altura real que ocupó el encabezado.
        AlturaEncabezado = document.PageSize.Height - (yCab - srctable.TotalHeight) + AIRE_BAJO_CABECERA

        ' Marcamos el cuerpo como armado
        _cuerpoArmado = True

    End Sub
    ' ── Eventos de capa estructural que ITextSharp requiere implementar ────────

    Public Sub OnCloseDocument(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnCloseDocument
        ' Escribe el TOTAL de páginas ya conocido en la plantilla reservada.
        Try
            ' Without the template reserved in OnOpenDocument there is nothing to fill.
            If _tplTotalPaginas Is Nothing Then Exit Sub
            ' The writer's page number at close time is taken as the total; it is raised to 1 if
            ' lower.
            Dim totPag As Integer = writer.PageNumber
            If totPag < 1 Then totPag = 1
            With _tplTotalPaginas
                .BeginText()
                ' Uses FontBody's base font and size so the total matches the "Página X de" prefix
                ' written in OnEndPage.
                .SetFontAndSize(FontBody.GetCalculatedBaseFont(False), FontBody.CalculatedSize)
                .ShowText(totPag.ToString())
                .EndText()
            End With
        Catch ex As Exception
            ' Silencioso: la numeración no es crítica para el documento
        End Try
    End Sub

    ' Implementaciones mínimas obligatorias (sin lógica)
    Public Sub OnParagraph(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnParagraph
    End Sub
    Public Sub OnParagraphEnd(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnParagraphEnd
    End Sub
    Public Sub OnChapter(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single, title As iTextSharp.text.Paragraph) Implements iTextSharp.text.pdf.IPdfPageEvent.OnChapter
    End Sub
    Public Sub OnChapterEnd(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnChapterEnd
    End Sub
    Public Sub OnSection(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single, depth As Integer, title As iTextSharp.text.Paragraph) Implements iTextSharp.text.pdf.IPdfPageEvent.OnSection
    End Sub
    Public Sub OnSectionEnd(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnSectionEnd
    End Sub
    ''' <summary>
    ''' Like the other empty handlers, tagged chunks trigger no extra drawing.
    ''' </summary>
    Public Sub OnGenericTag(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, rect As iTextSharp.text.Rectangle, text As String) Implements iTextSharp.text.pdf.IPdfPageEvent.OnGenericTag
    End Sub

    ' ── Paginación dinámica: Pág X de TOTAL ──────────────────────────────────────

    Public Sub OnOpenDocument(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnOpenDocument
        ' Reserva el cuadro para el TOTAL de páginas, que se completa en OnCloseDocument.
        _tplTotalPaginas = writer.DirectContent.CreateTemplate(ANCHO_TOTAL_PAGINAS, AIRE_SOBRE_PIE)
    End Sub


End Class
