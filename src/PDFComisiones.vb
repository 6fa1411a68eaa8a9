Imports iTextSharp.text
Imports iTextSharp.text.pdf
''' <summary>
''' Page-event handler that stamps each page of a commission settlement PDF for one seller: a
''' company header with logo, the seller's code, name and commission total, the heading row of the
''' document table, and a footer with page numbering. It holds only the four constructor values; the
''' page total lives in TotalPge, outside this class, and is recomputed on every OnEndPage call.
''' </summary>
Public Class PDFComisiones
    Implements iTextSharp.text.pdf.IPdfPageEvent

    ''' <summary>
    ''' SQL condition appended after "AND" in both the row query and the commission sum, and also
    ''' printed after the settlement title text.
    ''' </summary>
    Public Property v_ConsultaComisiones As String
    Public Property v_Id_Vendedor As String
    ''' <summary>
    ''' Table or view name placed directly after FROM in the row query and the commission sum.
    ''' </summary>
    Public Property v_Vista As String
    ''' <summary>
    ''' Text used as the heading of the second column of the document table.
    ''' </summary>
    Public Property v_Campo As String

    ''' <summary>
    ''' Only stores the values; no query runs until iText raises OnEndPage for the first finished
    ''' page.
    ''' </summary>
    Public Sub New(ByVal ConsultaComisiones As String, ByVal Id_Vendedor As String, ByVal Vista As String, ByVal Campo As String)
        v_Id_Vendedor = Id_Vendedor
        v_ConsultaComisiones = ConsultaComisiones
        v_Vista = Vista
        v_Campo = Campo
    End Sub

    ''' <summary>
    ''' Doubles backslashes and single quotes so a value can sit inside a quoted SQL literal, e.g.
    ''' O'Neil becomes O''Neil and a\b becomes a\\b. It is applied to the seller id only, not to
    ''' v_Vista or v_ConsultaComisiones.
    ''' </summary>
    Private Shared Function EscaparTexto(ByVal Valor As String) As String
        Return Replace(Replace(Valor, "\", "\\"), "'", "''")
    End Function

    ''' <summary>
    ''' These IPdfPageEvent members do nothing; all drawing happens in OnEndPage, once per finished
    ''' page.
    ''' </summary>
    Public Sub OnStartPage(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnStartPage

    End Sub

    ''' <summary>
    ''' Runs once per page, so all three database reads and the page-total computation repeat for
    ''' every page. It builds the header table, writes it above the top margin, then builds and
    ''' writes the footer below the bottom margin, straight onto DirectContent.
    ''' </summary>
    Public Sub OnEndPage(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnEndPage
        Dim v_EmpresaNombre As String = ""
        Dim v_EmpresaNIT As String = ""
        Dim v_EmpresaDireccion As String = ""
        Dim v_EmpresaWeb As String = ""
        Dim v_EmpresaTelf As String = ""
        Dim v_EmpresaEmail As String = ""
        Dim v_Electronica As Boolean = False

        Dim Ds As New DataSet
        Ds = CargaDS("SELECT * FROM TBL_EMPRESA ")
        ' Company data is read only when TBL_EMPRESA has exactly one row; with none or several,
        ' the header shows empty texts and the bare "R.U.C. " prefix is not added.
        If Ds.Tables(0).Rows.Count = 1 Then
            ' Columns are read by position: 0 tax id, 1 name, 2 and 3 address lines, 4 web, 5
            ' phone, 6 email, so the table's column order must stay fixed.
            v_EmpresaNombre = Ds.Tables(0).Rows(0).Item(1).ToString
            v_EmpresaNIT = "R.U.C. " + Ds.Tables(0).Rows(0).Item(0).ToString
            v_EmpresaDireccion = Ds.Tables(0).Rows(0).Item(2).ToString + vbCrLf + Ds.Tables(0).Rows(0).Item(3).ToString
            v_EmpresaWeb = Ds.Tables(0).Rows(0).Item(4).ToString
            v_EmpresaEmail = Ds.Tables(0).Rows(0).Item(6).ToString
            v_EmpresaTelf = Ds.Tables(0).Rows(0).Item(5).ToString
            ' The column's text is converted to Boolean implicitly, so it must hold a value VB can
            ' convert, such as True or False.
            v_Electronica = Ds.Tables(0).Rows(0).Item("Electronica").ToString
        End If

        Ds.Dispose()

        Dim Cabecera As PdfPTable
        Cabecera = New PdfPTable(2)
        ' Header width spans exactly the area between the left and right margins, which
        ' WriteSelectedRows needs because it draws at an absolute position.
        Cabecera.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        Cabecera.SetWidths(New Single() {30.0F, 70.0F})

        ' Uses LogoEmpresaPath when it has text, otherwise Logos\logo.png under the application
        ' folder; GetInstance fails if the chosen file cannot be read.
        Dim Logo As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(If(String.IsNullOrEmpty(LogoEmpresaPath),
            My.Application.Info.DirectoryPath & "\Logos\logo.png", LogoEmpresaPath))
        ' Scales the logo to fit inside 180 by 60 points while keeping its aspect ratio.
        Logo.ScaleToFit(180.0F, 60.0F)
        Dim Celda As New PdfPCell(Logo)
        Celda.HorizontalAlignment = Element.ALIGN_LEFT
        Celda.Border = 0
        Celda.BorderColorBottom = New BaseColor(System.Drawing.Color.White)
        Celda.BorderWidthBottom = 0.8
        Cabecera.AddCell(Celda)

        Dim EncabezadoEmpresa As New Phrase
        EncabezadoEmpresa.Add(New Chunk(v_EmpresaNombre & vbCrLf, FontTitle))
        EncabezadoEmpresa.Add(New Chunk(v_EmpresaWeb & vbCrLf, Fontheaders))
        EncabezadoEmpresa.Add(New Chunk(v_EmpresaDireccion & vbCrLf, FontBody))
        EncabezadoEmpresa.Add(New Chunk(v_EmpresaEmail & vbCrLf, FontBody))
        EncabezadoEmpresa.Add(New Chunk(v_EmpresaTelf, FontBody))
        Dim CeldaEmpresa As New PdfPCell(New Phrase(EncabezadoEmpresa))
        CeldaEmpresa.Border = 0
        CeldaEmpresa.HorizontalAlignment = Element.ALIGN_RIGHT
        Cabecera.AddCell(CeldaEmpresa)

        Dim TableEmisor As New PdfPTable(1)
        TableEmisor.SetWidths(New Single() {100.0F})
        TableEmisor.WidthPercentage = 100
        TableEmisor.SpacingAfter = 0.0F

        ' Row query for this seller; its rows are only counted below to derive the page total, and
        ' it decides whether the seller and detail blocks appear at all.
        Dim QSql = "select * from " + v_Vista + " where id_vendedor='" + EscaparTexto(v_Id_Vendedor) + "' and " + v_ConsultaComisiones

        Dim Presencia As Boolean = False
        Dim ds2 As New DataSet
        ds2 = CargaDS(QSql)
        ' With no matching rows, the seller block and document heading are omitted and TotalPge
        ' keeps whatever value it already had.
        If ds2.Tables(0).Rows.Count > 0 Then
            Dim TbTituloComisiones As New PdfPTable(1)
            TbTituloComisiones.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
            TbTituloComisiones.SetWidths(New Single() {100.0F})
            TbTituloComisiones.DefaultCell.Border = 0

            Dim tbComision As New PdfPTable(2)
            tbComision.SetWidths(New Single() {20.0F, 80.0F})
            tbComision.WidthPercentage = 100
            tbComision.SpacingAfter = 0.0F

            Dim NombreCliente As String = ""
            Dim CodigoCliente As String = ""
            Dim DireccionCliente As String = ""
            ' These currency and address values are set but never placed in the table.
            Dim Moneda As String = "SOLES"
            Dim Signo As String = "S/ "
            Dim MonedaOrigen As String = ""

            Dim _LiquidacionComision As New PdfPCell(New Phrase("LIQUIDACIÓN DE COMISIÓNES: " & v_ConsultaComisiones, Fontheaders))
            _LiquidacionComision.BackgroundColor = TabelHeaderBackGroundColor
            _LiquidacionComision.SetLeading(0.0F, 1.0F)
            _LiquidacionComision.Colspan = 2
            _LiquidacionComision.HorizontalAlignment = Element.ALIGN_CENTER
            _LiquidacionComision.Border = 0
            tbComision.AddCell(_LiquidacionComision)

            Dim tituloCliente = "NOMBRE"
            Dim tituloCodigo = "CODIGO"
            Dim ds1_cliente As New DataSet
            ' Seller code and name come from TBL_VENDEDORES and are shown only when exactly one
            ' row matches the id; otherwise both cells stay empty.
            ds1_cliente = CargaDS("SELECT Id, Nombres, email FROM TBL_VENDEDORES WHERE id='" & EscaparTexto(v_Id_Vendedor) & "'")
            If ds1_cliente.Tables(0).Rows.Count = 1 Then
                CodigoCliente = ds1_cliente.Tables(0).Rows(0).Item(0).ToString
                NombreCliente = ds1_cliente.Tables(0).Rows(0).Item(1).ToString
            End If
            ds1_cliente.Dispose()

            Dim tituloCodigoCliente As New PdfPCell(New Phrase(tituloCodigo, FontDocument))
            tituloCodigoCliente.SetLeading(0.0F, 1.0F)
            tituloCodigoCliente.Border = 0
            tituloCodigoCliente.HorizontalAlignment = Element.ALIGN_LEFT
            tbComision.AddCell(tituloCodigoCliente)

            Dim celdaCodigoCliente As New PdfPCell(New Phrase(CodigoCliente, FontBody))
            celdaCodigoCliente.SetLeading(0.0F, 1.0F)
            celdaCodigoCliente.Border = 0
            celdaCodigoCliente.HorizontalAlignment = Element.ALIGN_LEFT
            tbComision.AddCell(celdaCodigoCliente)

            Dim tituloNombreCliente As New PdfPCell(New Phrase(tituloCliente, FontDocument))
            tituloNombreCliente.SetLeading(0.0F, 1.0F)
            tituloNombreCliente.HorizontalAlignment = Element.ALIGN_LEFT
            tituloNombreCliente.Border = 0
            tbComision.AddCell(tituloNombreCliente)

            Dim NombreLabCliente As New PdfPCell(New Phrase(NombreCliente, FontBody))
            NombreLabCliente.SetLeading(0.0F, 1.0F)
            NombreLabCliente.HorizontalAlignment = Element.ALIGN_LEFT
            NombreLabCliente.Border = 0
            tbComision.AddCell(NombreLabCliente)

            Dim _TotalComision As New PdfPCell(New Phrase("COMISIÓN", Fontheaders))
            _TotalComision.SetLeading(0.0F, 1.0F)
            _TotalComision.Border = 0
            _TotalComision.HorizontalAlignment = Element.ALIGN_LEFT
            tbComision.AddCell(_TotalComision)

            ' Sums the Comision column over the same filter as the row query, so the shown total
            ' matches the listed documents. BuscarDato is given 0 as its second argument.
            Dim comision As Double = BuscarDato("SELECT sum(Comision) Saldo from " & v_Vista & " WHERE id_vendedor='" & EscaparTexto(v_Id_Vendedor) & "' AND " & v_ConsultaComisiones, 0)

            ' The format keeps at least two integer digits and two decimals with thousands
            ' grouping: 1234.5 prints as 1,234.50 and 5 prints as 05.00.
            Dim _ImporteComision As New PdfPCell(New Phrase(Format(comision, "###,#00.00"), FontBody))
            _ImporteComision.SetLeading(0.0F, 1.0F)
            _ImporteComision.Border = 0
            _ImporteComision.HorizontalAlignment = Element.ALIGN_LEFT
            tbComision.AddCell(_ImporteComision)

            ' The two-column seller table is nested inside a one-column table, which is then added
            ' to the header as a single cell.
            TbTituloComisiones.AddCell(tbComision)

            Dim _TbTituloComisiones As New PdfPCell(TbTituloComisiones)
            _TbTituloComisiones.Border = 0
            _TbTituloComisiones.Colspan = 3
            _TbTituloComisiones.HorizontalAlignment = Element.ALIGN_CENTER
            Cabecera.AddCell(_TbTituloComisiones)

            ' Seven columns with relative widths 20:10:10:10:10:50:40, so of a 150 total the first
            ' takes 20/150 of the width. Only the spanning title row and the column heading row
            ' are built here; document rows are not added by this method.
            Dim TbDetalleComisiones As New PdfPTable(7)
            TbDetalleComisiones.WidthPercentage = 100
            TbDetalleComisiones.SetWidths(New Single() {20.0F, 10.0F, 10.0F, 10.0F, 10.0F, 50.0F, 40.0F})
            TbDetalleComisiones.SpacingAfter = 0.0F

            Dim item_Documentos As New PdfPCell(New Phrase("DOCUMENTOS LIQUIDADOS", FontDocument))
            item_Documentos.BackgroundColor = TableDetailBackGroundColor
            item_Documentos.BorderColor = BorderColor
            item_Documentos.HorizontalAlignment = Element.ALIGN_CENTER
            item_Documentos.Colspan = 7
            TbDetalleComisiones.AddCell(item_Documentos)

            Dim item_Numero_Doc As New PdfPCell(New Phrase("Nro. de documento", FontDocument))
            item_Numero_Doc.BackgroundColor = TableDetailBackGroundColor
            item_Numero_Doc.BorderColor = BorderColor
            item_Numero_Doc.HorizontalAlignment = Element.ALIGN_LEFT
            TbDetalleComisiones.AddCell(item_Numero_Doc)

            Dim item_Numero_DOCALERT = New PdfPCell(New Phrase(v_Campo, FontDocument))
            item_Numero_DOCALERT.BackgroundColor = TableDetailBackGroundColor
            item_Numero_DOCALERT.BorderColor = BorderColor
            item_Numero_DOCALERT.HorizontalAlignment = Element.ALIGN_LEFT
            TbDetalleComisiones.AddCell(item_Numero_DOCALERT)

            Dim item_moneda As New PdfPCell(New Phrase("Moneda", FontDocument))
            item_moneda.BackgroundColor = TableDetailBackGroundColor
            item_moneda.BorderColor = BorderColor
            item_moneda.HorizontalAlignment = Element.ALIGN_LEFT
            TbDetalleComisiones.AddCell(item_moneda)

            Dim item_valorvent As New PdfPCell(New Phrase("Valor Venta", FontDocument))
            item_valorvent.BackgroundColor = TableDetailBackGroundColor
            item_valorvent.BorderColor = BorderColor
            item_valorvent.HorizontalAlignment = Element.ALIGN_LEFT
            TbDetalleComisiones.AddCell(item_valorvent)

            Dim item_ComisionV As New PdfPCell(New Phrase("Comisión", FontDocument))
            item_ComisionV.BackgroundColor = TableDetailBackGroundColor
            item_ComisionV.BorderColor = BorderColor
            item_ComisionV.HorizontalAlignment = Element.ALIGN_LEFT
            TbDetalleComisiones.AddCell(item_ComisionV)

            Dim item_CLiente As New PdfPCell(New Phrase("Cliente", FontDocument))
            item_CLiente.BackgroundColor = TableDetailBackGroundColor
            item_CLiente.BorderColor = BorderColor
            item_CLiente.HorizontalAlignment = Element.ALIGN_LEFT
            TbDetalleComisiones.AddCell(item_CLiente)

            Dim item_Comentarios As New PdfPCell(New Phrase("Comentarios", FontDocument))
            item_Comentarios.BackgroundColor = TableDetailBackGroundColor
            item_Comentarios.BorderColor = BorderColor
            item_Comentarios.HorizontalAlignment = Element.ALIGN_LEFT
            TbDetalleComisiones.AddCell(item_Comentarios)

            Dim _TbDetalleComisiones As New PdfPCell(TbDetalleComisiones)
            _TbDetalleComisiones.Border = 0
            _TbDetalleComisiones.Colspan = 5
            _TbDetalleComisiones.HorizontalAlignment = Element.ALIGN_CENTER
            Cabecera.AddCell(_TbDetalleComisiones)

            ' Splits the row count by 60 rows per page. For 130 rows, 130/60 = 2.1667, giving a
            ' whole part of 2 and a fraction of 0.1667, so TotalPge = 3. For 120 rows the fraction
            ' is 0, so TotalPge = 2. For 45 rows the whole part is 0, so TotalPge = 1.
            ValorDecimal = ds2.Tables(0).Rows.Count / 60
            ParteEntera = Int(ValorDecimal)
            ParteDecimal = ValorDecimal - ParteEntera

            If ParteEntera = 0 And ParteDecimal > 0 Then TotalPge = 1
            If ParteEntera > 0 And ParteDecimal > 0 Then TotalPge = ParteEntera + 1
            If ParteEntera > 0 And ParteDecimal = 0 Then TotalPge = ParteEntera

            Presencia = True
        End If
        ds2.Dispose()
        ' Draws all header rows with the top edge 110 points above the top of the content area
        ' (page top minus top margin), in the margin space above the body.
        Cabecera.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetTop(document.TopMargin) + 110, writer.DirectContent)

        Dim PieDePagina As PdfPTable
        PieDePagina = New PdfPTable(1)
        PieDePagina.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        PieDePagina.SetWidths(New Single() {100.0F})
        PieDePagina.DefaultCell.Border = 0

        PieDePagina.DefaultCell.VerticalAlignment = Element.ALIGN_BOTTOM
        Dim Texto As String = ""

        ' Pages before TotalPge say the document continues and the page equal to TotalPge says it
        ' ends. A page number beyond TotalPge gets no notice, but still gets its page count line.
        If writer.PageNumber < TotalPge AndAlso TotalPge > writer.PageNumber Then
            Texto = "El documento continúa en la siguiente página"
        ElseIf writer.PageNumber = TotalPge Then
            Texto = "Final de Documento"
        End If

        If Texto <> "" Then
            Dim celda_letras As New PdfPCell(New Phrase(Texto, FontDocument))
            ' Only the top border is drawn, giving a rule above the notice text.
            celda_letras.Border = Rectangle.TOP_BORDER
            celda_letras.HorizontalAlignment = Element.ALIGN_RIGHT
            celda_letras.BorderColor = BorderColor
            celda_letras.Colspan = 3
            PieDePagina.AddCell(celda_letras)
        End If

        ' A blank one-space row keeps a gap between the notice and the page count.
        Dim Celda_Vacia As New PdfPCell(New Phrase(" ", FontBody))
        Celda_Vacia.Border = PdfPCell.NO_BORDER
        PieDePagina.AddCell(Celda_Vacia)

        ' Uses the TotalPge value as it stands when this page ends, so "de" shows the count
        ' derived from the row query rather than iText's real page count.
        Dim Celda_Pge As New PdfPCell(New Phrase(vbCrLf & "Página " & writer.PageNumber & " de " & TotalPge, FontBody))
        Celda_Pge.HorizontalAlignment = Element.ALIGN_RIGHT
        Celda_Pge.Border = 0

        PieDePagina.AddCell(Celda_Pge)

        ' Draws the footer with its top edge 20 points below the bottom of the content area (page
        ' bottom plus bottom margin).
        PieDePagina.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetBottom(document.BottomMargin) - 20, writer.DirectContent)

    End Sub

    ''' <summary>
    ''' Empty handler; no extra content is added when the document closes. The paragraph, chapter,
    ''' section, tag and open events below are empty for the same reason.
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
