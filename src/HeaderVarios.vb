' Draws a header and a footer on each page of an inventory-movement PDF built with iTextSharp,
' using data read from the database. The constructor stores the movement type, warehouse and
' voucher number. OnEndPage runs as each page ends: it reads the company row, the movement header
' view and its detail lines, builds nested PdfPTables and writes them at fixed positions on the
' page's direct content. The tables are rebuilt and re-queried for every page, so each page
' repeats the company block, the movement data and the full item list. The footer reads TotalPge,
' which must already hold the final page count.
Imports iTextSharp.text.pdf
Imports iTextSharp.text

''' <summary>
''' Page-event handler whose only drawing work happens in OnEndPage; the other interface members are
''' empty.
''' </summary>
Public Class HeaderVarios
    Implements IPdfPageEvent
    ''' <summary>
    ''' Dato1, Dato2 and Dato3 filter both view queries as clasemov, id_almacen and Voucher. Dato1
    ''' also appears in the document title, and Dato2 and Dato3 form the series text.
    ''' </summary>
    Public Property Dato1 As String
    Public Property Dato2 As String
    Public Property Dato3 As String
    Public Property Dato4 As String

    ''' <summary>
    ''' Only stores the four values; no query runs until a page ends.
    ''' </summary>
    Public Sub New(Tipo As String, Almacen As String, Voucher As String, FechaHor As String)
        Me.Dato1 = Tipo
        Me.Dato2 = Almacen
        Me.Dato3 = Voucher
        Me.Dato4 = FechaHor

    End Sub

    ''' <summary>
    ''' Doubles backslashes and single quotes so the value can sit inside a quoted SQL literal. For
    ''' example, O'Brien becomes O''Brien and a\b becomes a\\b. A Nothing input gives an empty
    ''' string, so the query still has a valid literal.
    ''' </summary>
    Private Shared Function TextoSql(valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Left empty because everything is drawn after the page content is placed.
    ''' </summary>
    Public Sub OnStartPage(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnStartPage

    End Sub

    Public Sub OnEndPage(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnEndPage

        Dim Titulo As String = ""
        Dim Titulo2 As String = ""
        Dim Ruc As String = ""
        Dim derecha As String = ""
        Dim Empresa_Email As String = ""
        Dim Empresa_Telefonos As String = ""


        Dim electronica As Boolean = False

        Dim dt As New DataSet
        ' The company data is read by column position, so the table's column order matters: 0 is
        ' the RUC, 1 the title, 2 and 3 the address lines, 4 the subtitle, 5 the email and 6 the
        ' phones.
        dt = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA ")

        ' The fields are filled only when exactly one company row exists; otherwise they stay
        ' empty strings and the header prints blank lines.
        If dt.Tables.Item(0).Rows.Count = 1 Then
            Titulo = dt.Tables(0).Rows(0)(1).ToString
            Ruc = "R.U.C. " & dt.Tables(0).Rows(0)(0).ToString
            derecha = dt.Tables(0).Rows(0)(2).ToString & vbNewLine & dt.Tables(0).Rows(0)(3).ToString
            Titulo2 = dt.Tables(0).Rows(0)(4).ToString
            Empresa_Telefonos = dt.Tables(0).Rows(0)(6).ToString
            Empresa_Email = dt.Tables(0).Rows(0)(5).ToString
            electronica = dt.Tables(0).Rows(0).Item("Electronica").ToString
        End If

        ' Safe to dispose here because every needed value was already copied into strings.
        dt.Dispose()



        ' Three columns: logo, company block, and RUC/document box. The absolute TotalWidth is
        ' required by WriteSelectedRows further down. For example, a 595-point page with 36-point
        ' margins gives 523 points, split 20:50:30 into about 104.6, 261.5 and 156.9.
        Dim Encabezado As New PdfPTable(3)
        Encabezado.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin

        Encabezado.SetWidths(New Single() {20, 50, 30})

        ' When LogoEmpresaPath is null or empty, the code falls back to Logos\logo.png under the
        ' application folder.
        Dim logo As Image = Image.GetInstance(If(String.IsNullOrEmpty(LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logo.png", LogoEmpresaPath))

        ' Scales the logo to fit within 180×60 points and keeps its aspect ratio; a 600×300 image
        ' ends up 120×60.
        logo.ScaleToFit(180, 60)

        Dim LogoCell = New PdfPCell(logo)
        LogoCell.HorizontalAlignment = PdfPCell.ALIGN_LEFT
        LogoCell.Border = 0

        LogoCell.BorderColorBottom = New BaseColor(Color.White)
        LogoCell.BorderWidthBottom = 0.8
        Encabezado.AddCell(LogoCell)

        Dim datosEmpresa As New Phrase()

        datosEmpresa.Add(New Chunk(Titulo & vbNewLine, FontTitle))
        datosEmpresa.Add(New Chunk(Titulo2 & vbNewLine, Fontheaders))
        datosEmpresa.Add(New Chunk(derecha & vbNewLine, FontBody))

        datosEmpresa.Add(New Chunk(Empresa_Telefonos & vbNewLine, FontBody))
        datosEmpresa.Add(New Chunk(Empresa_Email, FontBody))

        Dim HeaderCell = New PdfPCell(New Phrase(datosEmpresa))
        HeaderCell.Border = 0
        HeaderCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        Encabezado.AddCell(HeaderCell)

        ' The right column is a nested one-column table. Its first row is the shaded RUC band, and
        ' its second row holds the document type and series.
        Dim Derechoso As New PdfPTable(1)
        Derechoso.SetWidths(New Single() {30})
        Derechoso.WidthPercentage = 100
        Derechoso.SpacingAfter = 0


        Dim RucCell = New PdfPCell(New Phrase(Ruc, FontTitle))

        RucCell.BackgroundColor = TabelHeaderBackGroundColor
        RucCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        RucCell.VerticalAlignment = PdfPCell.ALIGN_MIDDLE
        RucCell.Border = 0
        Derechoso.AddCell(RucCell)

        Dim Serie As String = ""
        Dim tipo_doc As String = "MOVIMIENTO DE ALMACÉN" & vbNewLine & Dato1
        ' Zero-pads the warehouse to 3 digits and the voucher to 7; for example, "1" and "45" give
        ' "001-0000045". Longer values are not cut.
        Serie = Dato2.PadLeft(3, "0") & "-" & Dato3.PadLeft(7, "0")

        Dim SerieAndNumber As New Phrase()

        SerieAndNumber.Add(New Chunk(vbNewLine & tipo_doc & vbNewLine, Fontheaders))
        SerieAndNumber.Add(New Chunk(Serie & vbNewLine, Fontheaders))

        Dim TipoCell = New PdfPCell(New Phrase(SerieAndNumber))
        TipoCell.Border = 0
        TipoCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        TipoCell.VerticalAlignment = PdfPCell.ALIGN_MIDDLE

        Derechoso.AddCell(TipoCell)


        Encabezado.AddCell(Derechoso)

        ' A row below the logo, company and RUC columns: movement info on the left (50) and
        ' movement data on the right (30).
        Dim Docs As New PdfPTable(2)
        Docs.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        Docs.SetWidths(New Single() {50, 30})
        Docs.DefaultCell.Border = 0


        Dim blank = ""

        Dim TOPCell As PdfPCell

        ' Label/value pairs in a 10:55 ratio under a shaded title row.
        Dim Cabeza As New PdfPTable(2)
        Cabeza.SetWidths(New Single() {10, 55})
        Cabeza.WidthPercentage = 100
        Cabeza.SpacingAfter = 0

        Dim dtcab As New DataSet
        ' Uses the same three filters as the detail query further down, so the header and the item
        ' lines refer to the same voucher.
        dtcab = BDTools.CargaDS("SELECT * FROM vw_inventah WHERE id_almacen='" & TextoSql(Dato2) & "' AND clasemov='" & TextoSql(Dato1) & "' AND Voucher='" & TextoSql(Dato3) & "'")


        Dim caja As PdfPCell

        ' Both info blocks are built only when the view returns exactly one row; otherwise Docs
        ' gets no cells.
        If dtcab.Tables.Item(0).Rows.Count = 1 Then

            caja = New PdfPCell(New Phrase("INFORMACIÓN DEL MOVIMIENTO DE INVENTARIO", FontDocument))
            caja.BackgroundColor = TabelHeaderBackGroundColor
            caja.SetLeading(0, 1)
            caja.Colspan = 2
            caja.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            caja.Border = 0
            Cabeza.AddCell(caja)

            ' These labels come from the view's own column names at positions 1, 12, 10 and 11.
            ' Reordering the view's columns changes both the labels and the values shown.
            Dim columnName1 As String = dtcab.Tables(0).Columns(1).ColumnName
            Dim columnName2 As String = dtcab.Tables(0).Columns(12).ColumnName

            caja = New PdfPCell(New Phrase(columnName1, FontDocument))
            caja.SetLeading(0, 1)
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            caja.Border = 0
            Cabeza.AddCell(caja)

            caja = New PdfPCell(New Phrase(dtcab.Tables(0).Rows(0)(1).ToString, FontBody))
            caja.SetLeading(0, 1)
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            caja.Border = 0
            Cabeza.AddCell(caja)

            caja = New PdfPCell(New Phrase(columnName2, FontDocument))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            Cabeza.AddCell(caja)

            caja = New PdfPCell(New Phrase(dtcab.Tables(0).Rows(0)(12).ToString, FontBody))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            Cabeza.AddCell(caja)

            caja = New PdfPCell(New Phrase(dtcab.Tables(0).Columns(10).ColumnName, FontDocument))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            Cabeza.AddCell(caja)

            caja = New PdfPCell(New Phrase(dtcab.Tables(0).Rows(0)(10).ToString, FontBody))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            Cabeza.AddCell(caja)

            caja = New PdfPCell(New Phrase(dtcab.Tables(0).Columns(11).ColumnName, FontDocument))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            Cabeza.AddCell(caja)

            caja = New PdfPCell(New Phrase(dtcab.Tables(0).Rows(0)(11).ToString, FontBody))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            Cabeza.AddCell(caja)

            Docs.AddCell(Cabeza)


            Dim dat As New PdfPTable(2)
            dat.SetWidths(New Single() {13, 25})
            dat.WidthPercentage = 100
            dat.SpacingAfter = 0

            ' Unlike the positional block, this block reads values by column name, with fixed
            ' label text.
            caja = New PdfPCell(New Phrase("DATOS DEL MOVIMIENTO", FontDocument))
            caja.BackgroundColor = TabelHeaderBackGroundColor
            caja.SetLeading(0, 1)
            caja.Colspan = 2
            caja.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            caja.Border = 0
            dat.AddCell(caja)

            caja = New PdfPCell(New Phrase("FECHA DE EMISIÓN", FontDocument))
            caja.SetLeading(0, 1)
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            caja.Border = 0
            dat.AddCell(caja)
            ' Shows Fecha formatted as day/month/year, followed by the Hora text.
            caja = New PdfPCell(New Phrase(Format(dtcab.Tables(0).Rows(0)("Fecha"), "dd/MM/yyyy") & " " & dtcab.Tables(0).Rows(0)("Hora").ToString, FontBody))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            dat.AddCell(caja)

            caja = New PdfPCell(New Phrase("Tipo de Movimiento", FontDocument))
            caja.SetLeading(0, 1)
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            caja.Border = 0
            dat.AddCell(caja)
            caja = New PdfPCell(New Phrase(dtcab.Tables(0).Rows(0)("TipMov").ToString, FontBody))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            dat.AddCell(caja)

            caja = New PdfPCell(New Phrase("Alm. Destino", FontDocument))
            caja.SetLeading(0, 1)
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            caja.Border = 0
            dat.AddCell(caja)
            ' Shown as destination warehouse followed by its voucher in brackets, for example
            ' 02[15].
            caja = New PdfPCell(New Phrase(dtcab.Tables(0).Rows(0)("AlmDestino").ToString & "[" & dtcab.Tables(0).Rows(0)("VouDestino").ToString & "]", FontBody))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            dat.AddCell(caja)


            caja = New PdfPCell(New Phrase("Pedido", FontDocument))
            caja.SetLeading(0, 1)
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            caja.Border = 0
            dat.AddCell(caja)
            caja = New PdfPCell(New Phrase(dtcab.Tables(0).Rows(0)("Referencia3").ToString, FontBody))
            caja.SetLeading(0, 1)
            caja.Border = 0
            caja.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            dat.AddCell(caja)

            Docs.AddCell(dat)
        End If

        dtcab.Dispose()

        ' Puts the two info blocks in a single cell spanning all three header columns.
        TOPCell = New PdfPCell(Docs)
        TOPCell.Border = 0
        TOPCell.Colspan = 3
        TOPCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        Encabezado.AddCell(TOPCell)

        'Detalle de Documento

        Dim Detalle As New PdfPTable(6)
        Detalle.WidthPercentage = 100
        ' Relative widths that sum to 160, so the description takes 70/160, about 44% of the row.
        Detalle.SetWidths(New Single() {20, 70, 10, 20, 20, 20})
        Detalle.SpacingAfter = 0

        ' Title row spanning all six columns, followed by the six column captions.
        TOPCell = New PdfPCell(New Phrase("DETALLE DEL MOVIMIENTO", Fontheaders))
        TOPCell.BackgroundColor = TableDetailBackGroundColor
        TOPCell.BorderColor = BorderColor
        TOPCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        TOPCell.Colspan = 6
        Detalle.AddCell(TOPCell)

        TOPCell = New PdfPCell(New Phrase("CÓDIGO", FontDocument))
        TOPCell.BackgroundColor = TableDetailBackGroundColor
        TOPCell.BorderColor = BorderColor
        TOPCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        Detalle.AddCell(TOPCell)
        TOPCell = New PdfPCell(New Phrase("DESCRIPCIÓN", FontDocument))
        TOPCell.BackgroundColor = TableDetailBackGroundColor
        TOPCell.BorderColor = BorderColor
        TOPCell.HorizontalAlignment = PdfPCell.ALIGN_LEFT
        Detalle.AddCell(TOPCell)

        TOPCell = New PdfPCell(New Phrase("UM", FontDocument))
        TOPCell.BackgroundColor = TableDetailBackGroundColor
        TOPCell.BorderColor = BorderColor
        TOPCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        Detalle.AddCell(TOPCell)

        TOPCell = New PdfPCell(New Phrase("CANTIDAD", FontDocument))
        TOPCell.BackgroundColor = TableDetailBackGroundColor
        TOPCell.BorderColor = BorderColor
        TOPCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        Detalle.AddCell(TOPCell)

        TOPCell = New PdfPCell(New Phrase("COSTO", FontDocument))
        TOPCell.BackgroundColor = TableDetailBackGroundColor
        TOPCell.BorderColor = BorderColor
        TOPCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        Detalle.AddCell(TOPCell)

        TOPCell = New PdfPCell(New Phrase("IMPORTE", FontDocument))
        TOPCell.BackgroundColor = TableDetailBackGroundColor
        TOPCell.BorderColor = BorderColor
        TOPCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        Detalle.AddCell(TOPCell)

        Dim dt1 As New DataSet
        ' Selects exactly the six columns that fill one Detalle row per detail line.
        dt1 = BDTools.CargaDS("SELECT id_articulo,Descripcion,umedida,Cantidad,Costo,Total FROM vw_inventad WHERE id_almacen='" & TextoSql(Dato2) & "' AND clasemov='" & TextoSql(Dato1) & "' AND Voucher='" & TextoSql(Dato3) & "'")

        Dim detail As PdfPCell

        ' Each row adds six cells, which keeps the six-column table aligned. With no rows, only
        ' the title and caption rows appear.
        If dt1.Tables.Item(0).Rows.Count > 0 Then
            For Each Fila1 In dt1.Tables(0).Rows


                ' DataRow lookups by name ignore case, so id_Articulo matches the selected
                ' id_articulo column.
                detail = New PdfPCell(New Phrase(Fila1("id_Articulo").ToString, FontBody))
                detail.HorizontalAlignment = Element.ALIGN_CENTER
                detail.PaddingLeft = 10
                detail.BorderColor = BorderColor
                ' Only left and right borders are set, so the item lines form continuous columns
                ' with no lines between rows.
                detail.Border = iTextSharp.text.Rectangle.LEFT_BORDER Or iTextSharp.text.Rectangle.RIGHT_BORDER
                Detalle.AddCell(detail)

                Dim cdet = New Phrase()

                cdet.Add(New Chunk(Fila1("DESCRIPCION").ToString.Trim, FontBody))

                detail = New PdfPCell(cdet)

                detail.HorizontalAlignment = Element.ALIGN_LEFT
                detail.PaddingLeft = 10
                detail.BorderColor = BorderColor
                detail.Border = iTextSharp.text.Rectangle.LEFT_BORDER Or iTextSharp.text.Rectangle.RIGHT_BORDER
                Detalle.AddCell(detail)

                detail = New PdfPCell(New Phrase(Fila1("umedida").ToString.Trim, FontBody))


                detail.HorizontalAlignment = Element.ALIGN_CENTER
                detail.PaddingLeft = 10
                detail.BorderColor = BorderColor
                detail.Border = iTextSharp.text.Rectangle.LEFT_BORDER Or iTextSharp.text.Rectangle.RIGHT_BORDER
                Detalle.AddCell(detail)

                ' Requires a numeric, non-null Cantidad for CDbl. The format groups thousands and
                ' keeps two decimals, so 1234.5 gives 1,234.50, with separators that depend on the
                ' current culture.
                Dim celda7 = Format(CDbl(Fila1("Cantidad")), "##,##0.00").Trim.PadLeft(6, " ")
                detail = New PdfPCell(New Phrase(celda7, FontBody))


                detail.HorizontalAlignment = Element.ALIGN_RIGHT
                detail.PaddingLeft = 10
                detail.BorderColor = BorderColor
                detail.Border = iTextSharp.text.Rectangle.LEFT_BORDER Or iTextSharp.text.Rectangle.RIGHT_BORDER
                Detalle.AddCell(detail)

                Dim celda8 = Format(CDbl(Fila1("Costo")), "##,##0.00").Trim.PadLeft(6, " ")
                detail = New PdfPCell(New Phrase(celda8, FontBody))

                detail.HorizontalAlignment = Element.ALIGN_RIGHT
                detail.PaddingLeft = 10
                detail.BorderColor = BorderColor
                detail.Border = iTextSharp.text.Rectangle.LEFT_BORDER Or iTextSharp.text.Rectangle.RIGHT_BORDER
                Detalle.AddCell(detail)


                Dim celda12 = Format(CDbl(Fila1("Total")), "##,##0.00").Trim.PadLeft(6, " ")
                detail = New PdfPCell(New Phrase(celda12, FontBody))


                detail.HorizontalAlignment = Element.ALIGN_RIGHT
                detail.PaddingLeft = 10
                detail.BorderColor = BorderColor
                detail.Border = iTextSharp.text.Rectangle.LEFT_BORDER Or iTextSharp.text.Rectangle.RIGHT_BORDER
                Detalle.AddCell(detail)
            Next
        End If

        ' The detail table becomes another full-width row of the header table.
        TOPCell = New PdfPCell(Detalle)
        TOPCell.Border = 0
        TOPCell.Colspan = 3
        TOPCell.HorizontalAlignment = PdfPCell.ALIGN_CENTER
        Encabezado.AddCell(TOPCell)


        ' An empty cell with only a top border, which draws the line closing the detail table.
        TOPCell = New PdfPCell(New Phrase(blank, FontBody))
        TOPCell.HorizontalAlignment = Element.ALIGN_RIGHT
        TOPCell.Colspan = 4
        TOPCell.BorderColor = BorderColor
        TOPCell.Border = iTextSharp.text.Rectangle.TOP_BORDER
        Encabezado.AddCell(TOPCell)

        dt1.Dispose()

        ' Writes all rows (0 to -1), starting 135 points above the top-margin line and flowing
        ' downward. The page's top margin therefore has to leave room for the header content.
        Encabezado.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetTop(document.TopMargin) + 135, writer.DirectContent)

        'footer-----------------------------------------------------------------

        Dim table As New PdfPTable(3)
        ' The footer also needs an absolute width. Its third column (10 of 100) holds the page
        ' counter.
        table.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        table.SetWidths(New Single() {20, 70, 10})
        table.DefaultCell.Border = 0
        table.DefaultCell.VerticalAlignment = Element.ALIGN_BOTTOM

        Dim continua As String = ""

        ' Compares the current page with TotalPge, which must already hold the final page count,
        ' since it is read as each page ends.
        If writer.PageNumber < TotalPge And TotalPge > writer.PageNumber Then
            continua = "El documento continúa en la siguiente página"

        ElseIf writer.PageNumber = TotalPge Then
            continua = "Final de Documento"

        End If


        ' Only pages before the last get the continuation notice, as a full-width row with a top
        ' border above the page counter.
        If writer.PageNumber < TotalPge And TotalPge > writer.PageNumber Then
            Dim Alerta As New PdfPCell(New Phrase(continua, FontDocument))
            Alerta.Border = iTextSharp.text.Rectangle.TOP_BORDER
            Alerta.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
            Alerta.BorderColor = BorderColor
            Alerta.Colspan = 3
            table.AddCell(Alerta)

        End If

        ' The same blank cell fills the first two columns so the page counter falls into the
        ' narrow third column.
        Dim HeaderCell1 = New PdfPCell(New Phrase(" ", FontBody))
        HeaderCell1.Border = 0
        table.AddCell(HeaderCell1)


        table.AddCell(HeaderCell1)

        Dim vienepag As New PdfPCell(New Phrase(vbNewLine & "Página " & writer.PageNumber & " de " & TotalPge, FontBody))
        vienepag.HorizontalAlignment = Element.ALIGN_RIGHT
        ' The negative top padding pulls the text up to offset the leading line break.
        vienepag.PaddingTop = -7
        vienepag.Border = 0

        table.AddCell(vienepag)

        ' Anchored 2 points above the bottom-margin line, so the footer rows extend down into the
        ' margin.
        table.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetBottom(document.BottomMargin) + 2, writer.DirectContent)

    End Sub

    ''' <summary>
    ''' The remaining handlers are required by IPdfPageEvent and do nothing.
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
