' Draws the header and footer repeated on every page of a PDF listing the documents still owed for
' one seller, as an iTextSharp page event. Each time a page ends, OnEndPage reads the company row
' and the seller's rows with a non-zero balance from the database. It builds a header table with
' the logo, the company block, the listing title and the heading rows of the pending-documents
' table, and writes it into the top margin. It then computes a page total from the row count,
' keeps it in shared fields on Declaraciones, and writes a footer below the bottom margin with a
' continuation or end note and "Página n de total".
Imports iTextSharp.text
Imports iTextSharp.text.pdf
''' <summary>
''' The header and footer appear only through OnEndPage, so an instance must be set as the writer's
''' page event before any page is finished.
''' </summary>
Public Class PdfCobrarVendedor
    Implements IPdfPageEvent
    ''' <summary>
    ''' Seller id, matched against the Vendedor column of vw_cuentasxcobrar and printed in the
    ''' listing title.
    ''' </summary>
    Public Property v_Id_Vendedor As String
    Sub New(ByVal Vendedor As String)
        v_Id_Vendedor = Vendedor
    End Sub
    Public Sub OnStartPage(ByVal writer As PdfWriter, ByVal document As Document) Implements IPdfPageEvent.OnStartPage

    End Sub
    Public Sub OnEndPage(ByVal writer As PdfWriter, ByVal document As Document) Implements IPdfPageEvent.OnEndPage 'cada hoja
        ' Every company field starts empty, so the header prints blank lines when the company data
        ' below is not loaded.
        Dim vEmpresa, vRuc, vDireccion, vUrbanizacion, vTipoAfectacion, vCiudadPais As String : vEmpresa = "" : vRuc = "" : vDireccion = "" : vUrbanizacion = "" : vTipoAfectacion = "" : vCiudadPais = ""
        Dim lConEInv As Boolean = False
        Dim dsEmpresa As DataSet = New DataSet
        ' The company table is read again on every page end, and the fields below are taken by
        ' column position, so reordering its columns changes what is printed.
        dsEmpresa = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA ")
        ' Only exactly one company row fills the fields; zero or several rows leave every string
        ' empty and lConEInv False.
        If dsEmpresa.Tables(0).Rows.Count = 1 Then
            vEmpresa = dsEmpresa.Tables(0).Rows(0).Item(1).ToString
            vRuc = "R.U.C. " + dsEmpresa.Tables(0).Rows(0).Item(0).ToString
            ' The address combines columns 2 and 3 on two separate lines.
            vDireccion = dsEmpresa.Tables(0).Rows(0).Item(2).ToString + vbNewLine + dsEmpresa.Tables(0).Rows(0).Item(3).ToString
            vUrbanizacion = dsEmpresa.Tables(0).Rows(0).Item(4).ToString
            vTipoAfectacion = dsEmpresa.Tables(0).Rows(0).Item(6).ToString
            vCiudadPais = dsEmpresa.Tables(0).Rows(0).Item(5).ToString
            ' The Electronica column is read as text and converted with CBool, so a value CBool
            ' cannot convert throws and the page is not finished.
            lConEInv = CBool(dsEmpresa.Tables(0).Rows(0).Item("Electronica").ToString)
        End If
        dsEmpresa.Dispose()
        '-----------------------------------------------------------TABLA ENCABEZADO----------------------------------------
        Dim headerTable As New PdfPTable(2)
        ' An absolutely positioned table needs TotalWidth for TotalHeight and WriteSelectedRows;
        ' it is set to the content width between the margins.
        headerTable.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        ' Relative widths: the logo column gets 30% and the company block 70%.
        headerTable.SetWidths({30, 70})

        ' Falls back to Logos\logo.png under the application folder when no logo path is
        ' configured.
        Dim logoPath As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath + "\Logos\logo.png", Declaraciones.LogoEmpresaPath)
        Dim img As Image = Image.GetInstance(logoPath)
        ' ScaleToFit keeps the aspect ratio; for example, a 400 by 100 image becomes 100 by 25
        ' points.
        img.ScaleToFit(100, 35)
        Dim ImgCell As PdfPCell = New PdfPCell(img)
        ImgCell.HorizontalAlignment = Element.ALIGN_LEFT
        ImgCell.Border = 0
        ImgCell.BorderColorBottom = New BaseColor(Color.White)
        ImgCell.BorderWidthBottom = 0.8F
        headerTable.AddCell(ImgCell)

        Dim phrase As Phrase = New Phrase()
        ' Each chunk except the last ends with a line break, so the five company values stack as
        ' lines in the right-aligned cell.
        phrase.Add(New Chunk(vEmpresa + vbNewLine, Declaraciones.FontTitle))
        phrase.Add(New Chunk(vUrbanizacion + vbNewLine, Declaraciones.Fontheaders))
        phrase.Add(New Chunk(vDireccion + vbNewLine, Declaraciones.FontBody))
        phrase.Add(New Chunk(vTipoAfectacion + vbNewLine, Declaraciones.FontBody))
        phrase.Add(New Chunk(vCiudadPais, Declaraciones.FontBody))
        Dim DatosEmpresaCell As PdfPCell = New PdfPCell(New Phrase(phrase))
        DatosEmpresaCell.Border = 0
        DatosEmpresaCell.HorizontalAlignment = Element.ALIGN_RIGHT
        headerTable.AddCell(DatosEmpresaCell)

        '-----------------------------------------------------------TABLA DOCUMENTOS PENDIENTES -------------------------------
        Dim table As New PdfPTable(1)
        table.SetWidths({100})
        table.WidthPercentage = 100
        table.SpacingAfter = 0.0F
        ' Backslashes and single quotes in the seller id are doubled before it is placed inside
        ' the SQL literal; for example, O'Neil becomes O''Neil.
        Dim sSql As String = "SELECT * FROM vw_cuentasxcobrar WHERE saldo<>0 and Vendedor='" & Replace(Replace(v_Id_Vendedor, "\", "\\"), "'", "''") & "' ORDER BY vendedor, tipdoc,serie,documento"
        Dim lMostrarTitulo As Boolean = False
        Dim dsCliente As DataSet = New DataSet
        dsCliente = BDTools.CargaDS(sSql)
        ' With no pending rows, the header holds only the logo and company cells, and TotalPge
        ' keeps whatever value it already had.
        If dsCliente.Tables(0).Rows.Count > 0 Then
            Dim tableLins As New PdfPTable(1)
            tableLins.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
            tableLins.SetWidths({100})
            tableLins.DefaultCell.Border = 0
            Dim tbc As New PdfPTable(2)
            tbc.SetWidths({20, 80})
            tbc.WidthPercentage = 100
            tbc.SpacingAfter = 0
            Dim sAlmacen, sVendedor, sRef, sRazonSocial, sRuc, sRemitente As String
            sAlmacen = ""
            sVendedor = ""
            sRef = ""
            sRazonSocial = ""
            sRuc = ""
            sRemitente = ""
            Dim sMoneda As String = "SOLES"
            Dim sSimbolo As String = "S/ "
            Dim sTotLetras As String = ""
            Dim lItems As Integer = 0
            Dim sClienteActual As String = ""
            ' The title spans both columns of tbc, which is nested in tableLins and then in a
            ' headerTable cell, so it starts a new header row after the logo and company cells.
            Dim cellAlmacen As PdfPCell = New PdfPCell(New Phrase("LISTADO DE DOCUMENTOS POR COBRAR DE  " & v_Id_Vendedor, Declaraciones.Fontheaders))
            cellAlmacen.BackgroundColor = Declaraciones.TabelHeaderBackGroundColor
            cellAlmacen.SetLeading(0, 1.0)
            cellAlmacen.Colspan = 2
            cellAlmacen.HorizontalAlignment = Element.ALIGN_CENTER
            cellAlmacen.Border = 0

            tbc.AddCell(cellAlmacen)

            tableLins.AddCell(tbc)
            Dim celllins As New PdfPCell(tableLins)
            celllins.Border = 0
            celllins.Colspan = 5
            celllins.HorizontalAlignment = Element.ALIGN_CENTER
            headerTable.AddCell(celllins)

            'agregamos los items del detalle
            Dim tbl As New PdfPTable(10) 'tabla del detalle
            ' The pending-documents grid spans the full width of the header cell that holds it.
            tbl.WidthPercentage = 100

            ' Widths are relative and total 160, so Razón Social gets 30/160, about 18.75% of the
            ' width, and each of the last eight columns gets 6.25%.
            tbl.SetWidths({30, 20, 10, 10, 10, 10, 10, 10, 10, 10})
            tbl.SpacingAfter = 0

            ' The title spans all ten columns, and the ten label cells that follow fill the next
            ' row left to right, so their order decides which column each heading sits over.
            Dim cellBodega As PdfPCell = New PdfPCell(New Phrase("DOCUMENTOS PENDIENTES", Declaraciones.FontDocument))
            cellBodega.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellBodega.BorderColor = Declaraciones.BorderColor
            cellBodega.HorizontalAlignment = Element.ALIGN_CENTER
            cellBodega.Colspan = 10
            tbl.AddCell(cellBodega)

            Dim cellDoc As PdfPCell = New PdfPCell(New Phrase("Razón Social", Declaraciones.FontDocument))
            cellDoc.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellDoc.BorderColor = Declaraciones.BorderColor
            cellDoc.HorizontalAlignment = Element.ALIGN_LEFT
            tbl.AddCell(cellDoc)
            Dim cellClaseVenta As PdfPCell = New PdfPCell(New Phrase("Clase de venta", Declaraciones.FontDocument))
            cellClaseVenta.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellClaseVenta.BorderColor = Declaraciones.BorderColor
            cellClaseVenta.HorizontalAlignment = Element.ALIGN_LEFT
            tbl.AddCell(cellClaseVenta)
            Dim cellTDoc As PdfPCell = New PdfPCell(New Phrase("T. Doc.", Declaraciones.FontDocument))
            cellTDoc.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellTDoc.BorderColor = Declaraciones.BorderColor
            cellTDoc.HorizontalAlignment = Element.ALIGN_LEFT
            tbl.AddCell(cellTDoc)

            Dim cellDocumento As PdfPCell = New PdfPCell(New Phrase("Documento", Declaraciones.FontDocument))
            cellDocumento.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellDocumento.BorderColor = Declaraciones.BorderColor
            cellDocumento.HorizontalAlignment = Element.ALIGN_LEFT
            tbl.AddCell(cellDocumento)
            Dim cellFEmi As PdfPCell = New PdfPCell(New Phrase("F. Emisión", Declaraciones.FontDocument))
            cellFEmi.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellFEmi.BorderColor = Declaraciones.BorderColor
            cellFEmi.HorizontalAlignment = Element.ALIGN_LEFT
            tbl.AddCell(cellFEmi)
            Dim cellFVen As PdfPCell = New PdfPCell(New Phrase("F. Vencimiento", Declaraciones.FontDocument))
            cellFVen.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellFVen.BorderColor = Declaraciones.BorderColor
            cellFVen.HorizontalAlignment = Element.ALIGN_LEFT
            tbl.AddCell(cellFVen)

            Dim cellMoneda As PdfPCell = New PdfPCell(New Phrase("Moneda", Declaraciones.FontDocument))
            cellMoneda.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellMoneda.BorderColor = Declaraciones.BorderColor
            cellMoneda.HorizontalAlignment = Element.ALIGN_LEFT
            tbl.AddCell(cellMoneda)

            Dim cellTotal As PdfPCell = New PdfPCell(New Phrase("Total", Declaraciones.FontDocument))
            cellTotal.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellTotal.BorderColor = Declaraciones.BorderColor
            cellTotal.HorizontalAlignment = Element.ALIGN_CENTER
            tbl.AddCell(cellTotal)
            Dim cellAbono As PdfPCell = New PdfPCell(New Phrase("Abono", Declaraciones.FontDocument))
            cellAbono.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellAbono.BorderColor = Declaraciones.BorderColor
            cellAbono.HorizontalAlignment = Element.ALIGN_CENTER
            tbl.AddCell(cellAbono)

            Dim cellSaldo As PdfPCell = New PdfPCell(New Phrase("Saldo por cobrar", Declaraciones.FontDocument))
            cellSaldo.BackgroundColor = Declaraciones.TableDetailBackGroundColor
            cellSaldo.BorderColor = Declaraciones.BorderColor
            cellSaldo.HorizontalAlignment = Element.ALIGN_CENTER
            tbl.AddCell(cellSaldo)

            ' Putting the heading rows into a headerTable cell makes them repeat with the header
            ' on every page.
            Dim celltbl As New PdfPCell(tbl)
            celltbl.Border = 0
            celltbl.Colspan = 5
            celltbl.HorizontalAlignment = Element.ALIGN_CENTER
            headerTable.AddCell(celltbl)

            ' Assumes 60 rows per page, rounded up. With 31 rows, 31 / 60 = 0.52, giving
            ' ParteEntera 0 and TotalPge 1; 61 rows give 2.
            Declaraciones.ValorDecimal = (dsCliente.Tables(0).Rows.Count) / 60
            Declaraciones.ParteEntera = Int(Declaraciones.ValorDecimal)
            Declaraciones.ParteDecimal = Declaraciones.ValorDecimal - Declaraciones.ParteEntera
            ' Together the three branches cover every positive row count; a count of zero never
            ' reaches them because of the check above.
            If (Declaraciones.ParteEntera = 0) And (Declaraciones.ParteDecimal > 0) Then
                Declaraciones.TotalPge = 1
            End If
            If (Declaraciones.ParteEntera > 0) And (Declaraciones.ParteDecimal > 0) Then
                Declaraciones.TotalPge = Declaraciones.ParteEntera + 1
            End If
            ' With exactly 120 rows, 120 / 60 = 2.0, so ParteEntera is 2, ParteDecimal is 0, and
            ' TotalPge becomes 2.
            If (Declaraciones.ParteEntera > 0) And (Declaraciones.ParteDecimal = 0) Then
                Declaraciones.TotalPge = Declaraciones.ParteEntera
            End If
            '------------------------------------------------------------------------------------------------

            Dim pag As Integer = 1
        End If
        dsCliente.Dispose()
        ' WriteSelectedRows takes the top edge of the table, so adding TotalHeight to the
        ' top-margin line puts the table's bottom edge on that line, inside the top margin.
        headerTable.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetTop(document.TopMargin) + headerTable.TotalHeight, writer.DirectContent)

        Dim footerTable As New PdfPTable(1)
        ' The footer also needs an explicit TotalWidth to be measured and written at an absolute
        ' position.
        footerTable.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        footerTable.SetWidths({100})
        footerTable.DefaultCell.Border = 0
        footerTable.DefaultCell.VerticalAlignment = 6
        'paginacion
        Dim mensaje As String = ""
        ' With TotalPge 2, page 1 gets the continuation note, page 2 gets "Final de Documento",
        ' and any later page gets no note but still shows the page number.
        If writer.PageNumber < Declaraciones.TotalPge Then
            If Declaraciones.TotalPge > writer.PageNumber Then mensaje = "El documento continúa en la siguiente página"
        ElseIf (writer.PageNumber = Declaraciones.TotalPge) Then
            mensaje = "Final de Documento"
        End If
        ' The note is added on every page that has a message, including the last page.
        If mensaje <> "" Then
            Dim docCell As PdfPCell
            docCell = New PdfPCell(New Phrase(mensaje, Declaraciones.FontDocument))
            docCell.Border = 1
            docCell.HorizontalAlignment = Element.ALIGN_RIGHT
            docCell.BorderColor = Declaraciones.BorderColor
            docCell.Colspan = 3
            footerTable.AddCell(docCell)
        End If

        Dim fillColumnCell As PdfPCell
        ' This blank row separates the note from the page number.
        fillColumnCell = New PdfPCell(New Phrase(" ", Declaraciones.FontBody))
        fillColumnCell.Border = 0
        footerTable.AddCell(fillColumnCell)

        Dim pageNumberCell As PdfPCell
        ' The page count comes from the shared TotalPge computed above in this same call, or left
        ' over from an earlier call when there were no rows.
        pageNumberCell = New PdfPCell(New Phrase(vbNewLine + "Página " + writer.PageNumber.ToString + " de " + Declaraciones.TotalPge.ToString, Declaraciones.FontBody))
        pageNumberCell.HorizontalAlignment = Element.ALIGN_RIGHT
        pageNumberCell.Border = 0
        footerTable.AddCell(pageNumberCell)

        ' The y value is the table's top edge, so the footer's top starts one footer height below
        ' the bottom-margin line.
        footerTable.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetBottom(document.BottomMargin) - footerTable.TotalHeight, writer.DirectContent)
    End Sub
    ''' <summary>
    ''' This handler and the remaining interface handlers have empty bodies, so opening or closing
    ''' the document, paragraphs, chapters, sections and generic tags add nothing to the output.
    ''' </summary>
    Public Sub OnCloseDocument(ByVal writer As PdfWriter, ByVal document As Document) Implements IPdfPageEvent.OnCloseDocument

    End Sub
    Public Sub OnParagraph(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single) Implements IPdfPageEvent.OnParagraph

    End Sub
    Public Sub OnParagraphEnd(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single) Implements IPdfPageEvent.OnParagraphEnd

    End Sub
    Public Sub OnChapter(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single, ByVal title As Paragraph) Implements IPdfPageEvent.OnChapter

    End Sub
    Public Sub OnChapterEnd(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single) Implements IPdfPageEvent.OnChapterEnd

    End Sub
    Public Sub OnSection(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single, ByVal depth As Integer, ByVal title As Paragraph) Implements IPdfPageEvent.OnSection

    End Sub
    Public Sub OnSectionEnd(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single) Implements IPdfPageEvent.OnSectionEnd

    End Sub
    Public Sub OnGenericTag(ByVal writer As PdfWriter, ByVal document As Document, ByVal rect As Rectangle, ByVal text As String) Implements IPdfPageEvent.OnGenericTag

    End Sub
    ''' <summary>
    ''' Because nothing runs on open, the first header and page total come from the first OnEndPage
    ''' call.
    ''' </summary>
    Public Sub OnOpenDocument(ByVal writer As PdfWriter, ByVal document As Document) Implements IPdfPageEvent.OnOpenDocument

    End Sub
End Class
