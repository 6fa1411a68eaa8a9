' Builds a one-page 150 x 200 mm packing label as a PDF. GenerarPdf opens the file and the
' document, reads the company from TBL_EMPRESA and one tbl_packinglist row selected by IdPacking,
' then calls the Insertar helpers in a fixed order so the blocks stack top to bottom: logo,
' headings, company data, barcode and product lines, and finally the box total beside a QR code.
' The helpers only add elements to the open document they receive. Any error ends in a message
' box: InsertarLogo handles its own, and GenerarPdf catches the rest and returns False.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Public Class PackingClass
    Property IdPacking As String
    ''' <summary>
    ''' Printed as the box count in the bottom-left cell; it must be set before GenerarPdf is
    ''' called, otherwise 10 is printed.
    ''' </summary>
    Property CantidadPedir As Integer = 10

    ' Tamaño de página ajustado a 15x20 (en milímetros)
    Private ReadOnly pageSize As New Rectangle(Utilities.MillimetersToPoints(150), Utilities.MillimetersToPoints(200))

    Public Function GenerarPdf(ByVal filePath As String) As Boolean
        ' Margins are 10 points on every side; pageSize converts to about 425 x 567 points.
        Dim document As New Document(pageSize, 10, 10, 10, 10)
        Dim fs As FileStream = Nothing

        Try
            ' Crear el escritor de PDF
            fs = New FileStream(filePath, FileMode.Create)
            ' The writer must be bound before document.Open, and it is passed on later so the
            ' barcode can draw through its DirectContent.
            Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)

            ' Abrir el documento
            document.Open()
            Dim razon = ""
            Dim RUC = ""
            Dim DireccionEmpresa As String = ""
            Dim dsEmpresa As New DataSet
            Dim sentencia As String = "SELECT * FROM TBL_EMPRESA "
            dsEmpresa = BDTools.CargaDS(sentencia)
            ' Company fields are filled only when exactly one row exists; with zero or several
            ' rows they stay empty and the label prints blank company lines. Column 0 is the RUC,
            ' 1 the name, and 2 and 3 are address lines joined by CRLF.
            If dsEmpresa.Tables(0).Rows.Count = 1 Then
                razon = dsEmpresa.Tables(0).Rows(0).Item(1).ToString
                RUC = "R.U.C. " & dsEmpresa.Tables(0).Rows(0).Item(0).ToString
                DireccionEmpresa = dsEmpresa.Tables(0).Rows(0).Item(2).ToString & vbCrLf & dsEmpresa.Tables(0).Rows(0).Item(3).ToString
            End If
            dsEmpresa.Dispose()

            ' Ruta del logo de la empresa
            Dim logoPath As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logo.png", Declaraciones.LogoEmpresaPath)
            ' Insertar el logo centrado
            InsertarLogo(document, logoPath)

            ' Insertar texto "IMPORTADO POR:" en negrita y alineado a la izquierda
            InsertarTextoNegritaIzquierda(document, "IMPORTADO POR:")

            InsertarInformacionEmpresa(document, razon, RUC, DireccionEmpresa)

            InsertarTextoNegritaIzquierda(document, "HECHO EN CHINA")

            Dim DescripcionProducto As String = ""
            Dim CodigoProducto As String = ""
            Dim ColorProducto As String = ""
            Dim UMPaking As String = ""
            Dim Unidades As Integer = 0
            Dim PrecioProducto As String = ""

            Dim DistributProducto As String = ""

            Dim idValor As Long = 0
            ' When IdPacking is empty or not numeric, TryParse leaves idValor at 0, so the query
            ' looks for Id 0. Interpolating a Long means only digits reach the SQL text.
            Long.TryParse(IdPacking, idValor)
            Dim query = $"SELECT Codigo, Descripcion, Color, UMPaking, Cantidad, UMMinima, Distribucion FROM tbl_packinglist WHERE Id = {idValor};"
            Dim dsPacking As New DataSet
            dsPacking = BDTools.CargaDS(query)
            If Not dsPacking Is Nothing Then
                ' Only the first row is read; with no row every field stays empty and Unidades
                ' stays 0.
                If dsPacking.Tables(0).Rows.Count > 0 Then
                    CodigoProducto = dsPacking.Tables(0).Rows(0).Item("Codigo").ToString
                    DescripcionProducto = dsPacking.Tables(0).Rows(0).Item("Descripcion").ToString
                    ColorProducto = dsPacking.Tables(0).Rows(0).Item("Color").ToString
                    UMPaking = dsPacking.Tables(0).Rows(0).Item("UMPaking").ToString
                    ' A null Cantidad becomes an empty string and CInt throws on it, as it does on
                    ' non-integer text; the Catch then returns False.
                    Unidades = CInt(dsPacking.Tables(0).Rows(0).Item("Cantidad").ToString)
                    PrecioProducto = dsPacking.Tables(0).Rows(0).Item("UMMinima").ToString
                    DistributProducto = dsPacking.Tables(0).Rows(0).Item("Distribucion").ToString
                End If
            End If
            dsPacking.Dispose()

            ' PrecioProducto holds the UMMinima column. For example, UMPaking "CAJA", 12 units and
            ' UMMinima "UND" give "CAJA DE 12 UND".
            Dim pakin1 = UMPaking & " DE " & Unidades & " " & PrecioProducto
            Dim pakin2 = DistributProducto

            InsertarDescripcionProducto(document, writer, CodigoProducto, DescripcionProducto, pakin1, pakin2)

            ' Insertar el total de cajas y el código QR en la misma línea
            Dim BarraDataQR = Declaraciones.RucdeEmpresa & "|" & razon & "|" & DireccionEmpresa & "|" & CodigoProducto & "|" & DescripcionProducto & "|" & UMPaking & "|" & CStr(Unidades) & "|" & PrecioProducto & "|" & DistributProducto
            ' The CRLFs split the cell text into three lines: TOTAL, BOXES and the count.
            InsertarColumnas(document, "TOTAL" & vbCrLf & "BOXES" & vbCrLf & CantidadPedir, BarraDataQR)

            Return True
        Catch ex As Exception
            MessageBox.Show($"Error al generar PDF: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' This runs on success and failure alike; closing the document writes out the PDF
            ' before the stream is released.
            document.Close()
            fs?.Dispose()
        End Try
    End Function

    ' Método para insertar logo centrado
    Private Sub InsertarLogo(ByVal document As Document, ByVal logoPath As String)
        Try
            Dim logo As Image = Image.GetInstance(logoPath)
            Dim maxWidthPoints As Single = Utilities.MillimetersToPoints(60)
            ' The ratio of the 60 mm limit to the image width gives a height bound that keeps
            ' proportions. For example, a 340 x 170 image gets a bound of about 170 x 85 and
            ' scales to that size.
            Dim scalePercent As Single = maxWidthPoints / logo.Width
            logo.ScaleToFit(maxWidthPoints, logo.Height * scalePercent)
            logo.Alignment = Element.ALIGN_CENTER
            document.Add(logo)
        Catch ex As Exception
            ' A missing or unreadable logo only shows this message; GenerarPdf then continues
            ' without a logo.
            MessageBox.Show($"Error al insertar logo: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Método para insertar texto en negrita alineado a la izquierda
    Private Sub InsertarTextoNegritaIzquierda(ByVal document As Document, ByVal texto As String)
        Dim boldChunk As New Chunk(texto, FontFactory.GetFont("Helvetica-Bold", 15))
        Dim paragraph As New Paragraph(boldChunk)
        paragraph.Alignment = Element.ALIGN_LEFT
        document.Add(paragraph)
    End Sub

    ' Método para insertar información de la empresa
    Private Sub InsertarInformacionEmpresa(ByVal document As Document, ByVal nombreEmpresa As String, ByVal rucEmpresa As String, ByVal direccionEmpresa As String)
        Dim font As Font = FontFactory.GetFont("Helvetica", 15)
        Dim paragraph As New Paragraph()
        ' A blank line comes before and after the three lines, and the address can take two lines
        ' because of its CRLF.
        paragraph.Add(Chunk.NEWLINE)
        paragraph.Add(New Phrase(nombreEmpresa, font))
        paragraph.Add(Chunk.NEWLINE)
        paragraph.Add(New Phrase(rucEmpresa, font))
        paragraph.Add(Chunk.NEWLINE)
        paragraph.Add(New Phrase(direccionEmpresa, font))
        paragraph.Add(Chunk.NEWLINE)
        document.Add(paragraph)
    End Sub

    ' Método para insertar descripción del producto
    Private Sub InsertarDescripcionProducto(ByVal document As Document, ByVal writer As PdfWriter, ByVal Codigo As String, ByVal descripcionProducto As String, ByVal pakin1 As String, ByVal pakin2 As String)
        Dim rnormalFont As Font = FontFactory.GetFont("Helvetica", 15)
        Dim rnormalFontBig As Font = FontFactory.GetFont("Helvetica-Bold", 20)

        Dim parprecio As New Paragraph()
        parprecio.Add(Chunk.NEWLINE)

        Dim barcodeCode128 As New Barcode128()
        barcodeCode128.CodeType = Barcode.CODE128
        barcodeCode128.Code = Codigo
        ' The code text is printed under the bars, and both bars and text are black.
        Dim codeImage As Image = barcodeCode128.CreateImageWithBarcode(writer.DirectContent, BaseColor.BLACK, BaseColor.BLACK)
        ' Fits within 150 x 50 points while keeping the aspect ratio.
        codeImage.ScaleToFit(150, 50) ' Reducir el tamaño del código de barras
        codeImage.Alignment = Element.ALIGN_CENTER
        ' Passing True lets the line grow to the image height, so the barcode does not overlap the
        ' description below it.
        parprecio.Add(New Chunk(codeImage, 0, 0, True))
        parprecio.Add(Chunk.NEWLINE)
        parprecio.Add(New Phrase(descripcionProducto, rnormalFontBig)) ' Aumentar el tamaño de la descripción
        parprecio.Add(Chunk.NEWLINE)
        parprecio.Add(Chunk.NEWLINE)
        parprecio.Add(New Phrase(pakin1, rnormalFont))
        parprecio.Add(Chunk.NEWLINE)
        parprecio.Add(New Phrase(pakin2, rnormalFont))
        parprecio.Add(Chunk.NEWLINE)
        document.Add(parprecio)
    End Sub

    Private Sub InsertarColumnas(ByVal document As Document, ByVal Texto As String, ByVal contenidoQR As String)
        Dim table As New PdfPTable(2) ' 2 columnas en una fila
        table.WidthPercentage = 100
        ' Equal weights give each column half of the full page width.
        table.SetWidths(New Integer() {1, 1}) ' Proporción de las columnas

        ' Columna para el texto en negrita
        Dim boldFont As Font = FontFactory.GetFont("Helvetica-Bold", 40)
        ' Each CRLF in Texto starts a new line in the 40-point bold font.
        Dim textCell As New PdfPCell(New Phrase(Texto, boldFont))
        textCell.HorizontalAlignment = Element.ALIGN_CENTER
        textCell.VerticalAlignment = Element.ALIGN_MIDDLE
        textCell.Border = PdfPCell.NO_BORDER
        table.AddCell(textCell)

        ' Generar el código QR
        Dim barcodeQRCode As New BarcodeQRCode(contenidoQR, 200, 200, Nothing)
        Dim qrCodeImage As iTextSharp.text.Image = barcodeQRCode.GetImage()

        ' Columna para el código QR
        Dim qrCell As New PdfPCell(qrCodeImage)
        qrCell.HorizontalAlignment = Element.ALIGN_CENTER
        qrCell.VerticalAlignment = Element.ALIGN_MIDDLE
        qrCell.Border = PdfPCell.NO_BORDER
        table.AddCell(qrCell)

        ' Añadir la tabla al documento
        document.Add(table)
    End Sub

End Class
