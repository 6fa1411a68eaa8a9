Imports iTextSharp.text
Imports iTextSharp.text.pdf.draw
Imports iTextSharp.text.pdf

Imports System.Drawing.Printing
Imports System.IO

Imports System.IO.File
Imports Microsoft.Win32

Module PDFTicket80mm

    ''' <summary>
    ''' Builds the ticket PDF for one sale, identified by Serie (terminal id), Correlativo (sale
    ''' number) and tipdoc, and writes it under the Ruta folder. It can then send the file to
    ''' Impresora through printPDF, and it returns the file path whether or not it printed. The
    ''' ticket is built from four tables (header, detail, totals, payments/delivery) and a QR/footer
    ''' table, added to the document in that order.
    ''' </summary>
    Public Function PdfTickets80mm(Serie As Integer, Correlativo As Integer, tipdoc As String, Impresora As String, PaperSizeO As Integer, Optional Prin As Boolean = True) As String

        Dim EmpNomComer As String = ""
        Dim EmpDirecc As String = ""
        Dim EmpRuc As String = ""
        Dim EmpTelef As String = ""
        Dim EmpLema As String = ""
        Dim EmpCodSucursal = ""
        Dim Wd As Single = 1
        Dim Electronica As Boolean = False
        Dim dsEmp As New DataSet
        ' Company data is read by column position from SELECT *, so the ticket depends on
        ' TBL_EMPRESA keeping its column order: 0 RUC, 1 trade name, 2 and 3 phones, 4 address, 5
        ' branch code, 6 motto.
        dsEmp = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA ")
        ' These fields are filled only when the table has exactly one row. With zero or several
        ' rows they stay empty and Electronica stays False, so the title loses the ELECTRÓNICA
        ' suffix.
        If dsEmp.Tables(0).Rows.Count = 1 Then
            EmpNomComer = dsEmp.Tables(0).Rows(0).Item(1).ToString
            EmpRuc = "R.U.C. " & dsEmp.Tables(0).Rows(0).Item(0).ToString
            ' The two phone columns are printed on separate lines of the header cell.
            EmpTelef = dsEmp.Tables(0).Rows(0).Item(2).ToString & vbNewLine & dsEmp.Tables(0).Rows(0).Item(3).ToString
            EmpDirecc = dsEmp.Tables(0).Rows(0).Item(4).ToString
            EmpLema = dsEmp.Tables(0).Rows(0).Item(6).ToString
            EmpCodSucursal = dsEmp.Tables(0).Rows(0).Item(5).ToString
            ' The column value is converted implicitly from its string form to Boolean.
            Electronica = dsEmp.Tables(0).Rows(0).Item("Electronica").ToString
        End If
        dsEmp.Dispose()

        Dim nom_Comp As String = ""
        Dim elect As String = ""
        Dim tip_serie As String = ""

        If Electronica Then
            elect = "ELECTRÓNICA"
        End If

        ' Any tipdoc other than 01, 03 or 07 leaves both the title and the series letter empty, so
        ' the number prints without a prefix letter.
        Select Case tipdoc
            Case "01"
                nom_Comp = "FACTURA " & elect
                tip_serie = "F"
            Case "03"
                nom_Comp = "BOLETA DE VENTA " & elect
                tip_serie = "B"
            Case "07"
                nom_Comp = "NOTA DE CRÉDITO " & elect
                tip_serie = "N"
        End Select

        Dim tit_pdf = nom_Comp
        ' Example: tipdoc "03", Serie 1 and Correlativo 25 give "B001-00000025" and a file named
        ' 03-B001-00000025.pdf in the Ruta folder. PadLeft only pads, so a Serie of 1234 prints as
        ' four digits rather than being cut. This same text is later used as the comprobante key
        ' for the card-payment voucher lookup.
        Dim nom_pdf = tip_serie & Serie.ToString.PadLeft(3, "0") & "-" & Correlativo.ToString.PadLeft(8, "0")
        Dim dirf = Ruta & "\"
        Dim nompdf As String = dirf & tipdoc & "-" & nom_pdf & ".pdf"

        '*********************************************************************
        'Impresión de PDF para Tickets
        '*********************************************************************

        Dim PWmm As Single = 204.0945F ' 72 mm en puntos
        ' The 297 mm height is a fixed page length; a longer ticket continues on another page of
        ' the same size.
        Dim PLmm As Single = 841.8898F ' 297 mm en puntos
        Dim ps = New iTextSharp.text.Rectangle(PWmm, PLmm)

        'creo el documento

        '*********************************************************************
        'Todo debe ser iniciado antes que se abra el documento, Ej. Font, BaseColor, etc
        'Crear Margenes MarginLeft,MarginRight,MarginTop,MarginBottom
        '*********************************************************************
        Dim doc As New Document(ps, 6, 6, 10, 6)
        'Indico donde va a quedar el archivo
        Dim fs As New IO.FileStream(nompdf, IO.FileMode.Create)
        ' FileMode.Create overwrites an existing PDF for the same document, so reprinting a ticket
        ' regenerates the file in place.
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)
        'abro el documento 
        Dim pdfDest = New PdfDestination(PdfDestination.XYZ, 0, doc.PageSize.Height, 1.0F)
        ' The open action set after Open makes viewers show page 1 at its top edge (left 0, top
        ' equal to the page height) at 100% zoom.
        doc.Open()
        'Creo un objeto PdfAction GotoLocalPage

        Dim action = PdfAction.GotoLocalPage(1, pdfDest, writer)
        'Agrego el objeto action al objeto writer.
        writer.SetOpenAction(action)

        '*********************************************************************
        ' Cargar imagen logo
        '*********************************************************************

        Dim tablaT As New PdfPTable(4)
        'Agrego las columnas a la primera tabla
        tablaT.SetWidths(New Single() {20, 30, 20, 30})
        ' Relative widths 20/30/20/30 let each header row pair a short label column with a wider
        ' value column, e.g. FECHA, date, HORA, time in one row.
        tablaT.WidthPercentage = 100

        'LOGO LOAD
        Dim logoPath As String = Declaraciones.LogoEmpresaPath
        ' An empty configured path falls back to logos\logog.png beside the executable. If neither
        ' file exists, the logo row is skipped entirely.
        If String.IsNullOrEmpty(logoPath) Then
            logoPath = My.Application.Info.DirectoryPath & "\logos\logog.png"
        End If

        If System.IO.File.Exists(logoPath) Then
            Dim png2 As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(logoPath)
            ' ScaleToFit keeps the aspect ratio while fitting the image inside 150 x 50 points.
            ' The 150 is below the usable width of about 192 points (204 minus the 6-point side
            ' margins).
            png2.ScaleToFit(150, 50)
            Dim cellpng2 As New PdfPCell(png2)

            ' Colspan 4 makes the cell fill a whole row of the four-column table; horizontal
            ' alignment 1 is centered in iTextSharp.
            cellpng2.Colspan = 4

            cellpng2.HorizontalAlignment = 1
            cellpng2.Border = 0
            cellpng2.BorderColorBottom = New BaseColor(System.Drawing.Color.White)
            cellpng2.BorderWidthBottom = 0.8F
            tablaT.AddCell(cellpng2)
        End If

        '*********************************************************************
        'Nombre de la empresa
        '*********************************************************************
        Dim nom_tienda As String = ""
        Dim Direc_Tienda As String = ""
        Dim ds_tienda As New DataSet
        ' The store name and address come from tbl_terminales, keyed by Serie as terminal id, with
        ' tipdoc fixed to '03' for every document type. Without exactly one match, both lines
        ' print blank.
        ds_tienda = BDTools.CargaDS("select descripcion, direccion from tbl_terminales where tipdoc='03' and id=" & Serie)
        If ds_tienda.Tables(0).Rows.Count = 1 Then
            nom_tienda = ds_tienda.Tables(0).Rows(0).Item(0).ToString
            Direc_Tienda = ds_tienda.Tables(0).Rows(0).Item(1).ToString
        End If
        ds_tienda.Dispose()

        Dim phraseTitle As New Phrase

        ' All seven header lines share one cell and one font, and each ends in a newline, so a
        ' blank value still leaves an empty line.
        phraseTitle.Add(New Chunk(EmpNomComer & vbNewLine, FontDeatilTikN))
        phraseTitle.Add(New Chunk(EmpDirecc & vbNewLine, FontDeatilTikN))
        phraseTitle.Add(New Chunk(EmpRuc & vbNewLine, FontDeatilTikN))
        phraseTitle.Add(New Chunk(EmpTelef & vbNewLine, FontDeatilTikN))
        phraseTitle.Add(New Chunk(EmpLema & vbNewLine, FontDeatilTikN))
        phraseTitle.Add(New Chunk(nom_tienda & vbNewLine, FontDeatilTikN))
        phraseTitle.Add(New Chunk(Direc_Tienda & vbNewLine, FontDeatilTikN))
        Dim celltitle = New PdfPCell(phraseTitle)
        celltitle.Colspan = 4
        celltitle.Border = 0
        celltitle.HorizontalAlignment = 1
        tablaT.AddCell(celltitle)

        ' Dash 2 and Gap 1 draw 2 points of line then 1 point of space. LineWidth 0 asks for the
        ' thinnest line the output device can draw.
        Dim customSump4 As New CustomDashedLineSeparator
        customSump4.Dash = 2
        customSump4.Gap = 1
        customSump4.LineWidth = 0

        Dim linedash As New Chunk(customSump4)
        Dim celldash As New PdfPCell(New Phrase(linedash))
        ' A leading of 0 fixed plus 0.3 times the font size keeps the separator row very short.
        celldash.SetLeading(0.0F, 0.3F)
        celldash.Border = 0
        celldash.Colspan = 4
        ' This one separator cell is reused as the divider in every table below, so changing its
        ' settings changes every divider.
        tablaT.AddCell(celldash)

        Dim cellnumnota As New PdfPCell(New Phrase(tit_pdf & vbNewLine & nom_pdf, FontDeatilTikN))

        cellnumnota.Colspan = 4
        cellnumnota.Border = 0
        cellnumnota.HorizontalAlignment = 1
        tablaT.AddCell(cellnumnota)

        ' A second divider closes the document-number block before the date and time rows.
        tablaT.AddCell(celldash)

        ' These defaults print when the sale header is not found: today's date, the current time
        ' of day as raw TimeSpan text, soles, and no payment condition.
        Dim fechHoy As Date = Now.Date 'formato Date dd/mm/yyyy
        Dim horHoy As String = Now.TimeOfDay.ToString
        Dim rucCli As String = ""
        Dim SimMonda = "S/"
        Dim nomMoneda = "SOLES"
        Dim CondPago = ""

        Dim dsVenta As New DataSet
        ' Date and time are split from fechahora in SQL. The query must return exactly one row for
        ' the currency and payment-condition lookups to run.
        dsVenta = BDTools.CargaDS("select cast(fechahora as date) Fecha, Cast(fechahora as time) Hora, id_cliente, Id_moneda, Id_condPago from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and tipdoc='" & tipdoc & "'")
        If dsVenta.Tables(0).Rows.Count = 1 Then
            fechHoy = dsVenta.Tables(0).Rows(0).Item(0)
            ' "hh:mm tt" gives 12-hour time with the culture's AM/PM designator, e.g. 14:05
            ' becomes 02:05 PM. It is upper-cased when printed.
            horHoy = Format(CDate(dsVenta.Tables(0).Rows(0).Item(1).ToString), "hh:mm tt")
            rucCli = dsVenta.Tables(0).Rows(0).Item(2).ToString
            Dim dsMon As New DataSet
            ' The currency name and symbol replace the S/ and SOLES defaults only when the id
            ' matches exactly one row.
            dsMon = BDTools.CargaDS("select descripcion,simbolo  from tbl_monedas where id=" & dsVenta.Tables(0).Rows(0).Item(3) & "")
            If dsMon.Tables(0).Rows.Count = 1 Then
                nomMoneda = dsMon.Tables(0).Rows(0).Item(0).ToString
                SimMonda = dsMon.Tables(0).Rows(0).Item(1).ToString
            End If
            dsMon.Dispose()
            Dim dsPag As New DataSet
            dsPag = BDTools.CargaDS("select id,descripcion from tbl_condpago where id=" & dsVenta.Tables(0).Rows(0).Item("Id_condPago") & "")
            If dsPag.Tables(0).Rows.Count = 1 Then
                CondPago = dsPag.Tables(0).Rows(0).Item(1).ToString
            End If
            dsPag.Dispose()

        End If
        dsVenta.Dispose()

        Dim CellFechaT As New Phrase
        CellFechaT.Add(New Chunk("FECHA", FontHeaderTik))
        Dim cellFechaTit = New PdfPCell(CellFechaT)
        ' SetLeading(0, 0.5) sets line spacing to half the font size, packing these label rows
        ' tightly. The same value recurs on most data cells below.
        cellFechaTit.SetLeading(0.0F, 0.5F)
        cellFechaTit.Border = 0
        cellFechaTit.HorizontalAlignment = 0
        tablaT.AddCell(cellFechaTit)
        Dim PhraseFecha As New Phrase
        ' The Date is turned into text by implicit conversion, so its format follows the current
        ' culture rather than a fixed pattern.
        PhraseFecha.Add(New Chunk(fechHoy, FontHeaderTik))
        Dim cellFecha = New PdfPCell(PhraseFecha)
        cellFecha.SetLeading(0.0F, 0.5F)
        cellFecha.Border = 0
        cellFecha.HorizontalAlignment = 0
        tablaT.AddCell(cellFecha)
        Dim CellHoraT As New Phrase
        CellHoraT.Add(New Chunk("HORA", FontHeaderTik))
        Dim cellHoraTit = New PdfPCell(CellHoraT)
        cellHoraTit.SetLeading(0.0F, 0.5F)
        cellHoraTit.Border = 0
        cellHoraTit.HorizontalAlignment = 0
        tablaT.AddCell(cellHoraTit)
        Dim PhraseHora As New Phrase
        PhraseHora.Add(New Chunk(horHoy.ToUpper, FontHeaderTik))
        Dim cellHora = New PdfPCell(PhraseHora)
        cellHora.SetLeading(0.0F, 0.5F)
        cellHora.Border = 0
        cellHora.HorizontalAlignment = 0
        tablaT.AddCell(cellHora)

        Dim CellPagoT As New Phrase
        CellPagoT.Add(New Chunk("C. PAGO", FontHeaderTik))
        Dim cellPagoTit = New PdfPCell(CellPagoT)
        cellPagoTit.SetLeading(0.0F, 0.5F)
        cellPagoTit.Border = 0
        cellPagoTit.HorizontalAlignment = 0
        tablaT.AddCell(cellPagoTit)
        Dim PhrasePago As New Phrase
        PhrasePago.Add(New Chunk(CondPago.ToUpper, FontHeaderTik))
        Dim cellPago = New PdfPCell(PhrasePago)
        cellPago.SetLeading(0.0F, 0.5F)
        cellPago.Border = 0
        ' The payment condition spans the remaining three columns, so long descriptions are not
        ' squeezed into a single value column.
        cellPago.Colspan = 3
        cellPago.HorizontalAlignment = 0
        tablaT.AddCell(cellPago)

        '*********************************************************************
        'Nombre y dirección del cliente 
        '*********************************************************************

        Dim nombre As String = ""
        Dim direcc As String = ""
        Dim ubigeo As String = ""
        Dim ds1 As New DataSet
        ' The correlated subquery joins district, province, region and country with '|' so they
        ' come back as one column. The fourth column, id_tipdoc, holds the client's document type
        ' code.
        ds1 = BDTools.CargaDS("select Nombre,Direccion,(select Concat(distrito,'|', provincia,'|', region, '|',pais) from vw_ubigeo where id=id_ubigeo LIMIT 1) Distrito, id_tipdoc from tbl_clientes where ruc='" & rucCli & "'")
        ' Only a single matching client fills these fields; otherwise the name and address print
        ' empty and the document label stays COD.
        If ds1.Tables(0).Rows.Count = 1 Then
            ' Inside this block any runtime error is skipped and the next statement runs, so a
            ' failing read leaves that field at its previous value. On Error GoTo 0 switches
            ' normal error raising back on.
            On Error Resume Next
            nombre = ds1.Tables(0).Rows(0).Item(0).ToString
            Dim ubigeoa = ds1.Tables(0).Rows(0).Item(2).ToString.Split("|")
            direcc = ds1.Tables(0).Rows(0).Item(1).ToString
            ' When the subquery finds no row the text is empty, Split yields one element, and only
            ' the street address prints.
            If ubigeoa.Length >= 4 Then
                direcc &= " " & ubigeoa(0).ToString & " " & ubigeoa(1).ToString & " " & ubigeoa(2).ToString & " - " & ubigeoa(3).ToString
            End If
            ubigeo = ds1.Tables(0).Rows(0).Item(3).ToString
            On Error GoTo 0

        End If

        ds1.Dispose()

        Dim clidwc As String = "CLI. "
        Dim clidtipdw As String = "COD."
        ' Val turns the stored code into a number. Codes 6, 1, 4 and 7 select the RUC, DNI, C.E.
        ' and PAS. labels; any other value, including empty text, keeps COD.
        Select Case Val(ubigeo)
            Case 6
                clidwc = "CLI. "
                clidtipdw = "RUC. "
            Case 1
                clidwc = "CLI. "
                clidtipdw = "DNI. "
            Case 4
                clidwc = "CLI. "
                clidtipdw = "C.E. "
            Case 7
                clidwc = "CLI. "
                clidtipdw = "PAS. "
        End Select
        Dim phraseNombre As New Phrase
        phraseNombre.Add(New Chunk(clidtipdw, FontHeaderTik))
        phraseNombre.Add(New Chunk(rucCli & vbNewLine, FontHeaderTik))
        phraseNombre.Add(New Chunk(clidwc, FontHeaderTik))
        phraseNombre.Add(New Chunk(nombre & vbNewLine, FontHeaderTik))
        phraseNombre.Add(New Chunk("DIR: ", FontHeaderTik))
        phraseNombre.Add(New Chunk(direcc & vbNewLine, FontHeaderTik))
        Dim cellPhrase = New PdfPCell(phraseNombre)
        cellPhrase.Colspan = 4
        cellPhrase.Border = 0
        cellPhrase.HorizontalAlignment = 0
        tablaT.AddCell(cellPhrase)

        '*********************************************************************
        'Comentario: datos de entrega (Tienda, Pedidos, etc.)
        '*********************************************************************
        Dim dsEntrega As DataSet = BDTools.CargaDS(
            "SELECT IFNULL(e.Direccion,'') AS Direccion, IFNULL(e.Distrito,'') AS Distrito," &
            "       IFNULL(e.referencia,'') AS referencia, IFNULL(e.Telefono,'') AS Telefono, IFNULL(e.Nombres,'') AS Nombres " &
            " FROM tbl_ventah v " &
            " INNER JOIN tbl_pedidoentrega e ON e.id_terminal = SUBSTRING_INDEX(SUBSTRING_INDEX(v.comentarios,':',-1),'-',1)" &
            "                                AND e.id_venta    = SUBSTRING_INDEX(SUBSTRING_INDEX(v.comentarios,':',-1),'-',-1)" &
            " WHERE v.id_terminal=" & Serie &
            " AND v.id_venta=" & Correlativo &
            " AND v.tipdoc='" & tipdoc & "'" &
            "   AND v.comentarios LIKE 'Pedido:%'" &
            " LIMIT 1"
        )
        ' Sales whose comments do not start with "Pedido:" return no row, so the whole delivery
        ' block is skipped.
        If dsEntrega IsNot Nothing AndAlso dsEntrega.Tables(0).Rows.Count > 0 Then
            Dim e = dsEntrega.Tables(0).Rows(0)
            Dim tDir = e("Direccion").ToString().Trim()
            ' The delivery block and its separator print only when the delivery address is not
            ' blank. Each optional line below is added only if its trimmed value is non-empty.
            If tDir.Length > 0 Then
                ' separador visual
                tablaT.AddCell(celldash)
                Dim phraseEntrega As New Phrase()
                phraseEntrega.Add(New Chunk("DIRECCION DE ENTREGA" & vbNewLine, FontDeatilTikN))
                ' Dirección
                phraseEntrega.Add(New Chunk("DIR: " & tDir & vbNewLine, FontHeaderTik))
                ' Distrito (opcional)
                Dim tDist = e("Distrito").ToString().Trim()
                If tDist.Length > 0 Then
                    phraseEntrega.Add(New Chunk("DIST: " & tDist & vbNewLine, FontHeaderTik))
                End If
                ' Referencia
                Dim tRef = e("referencia").ToString().Trim()
                If tRef.Length > 0 Then
                    phraseEntrega.Add(New Chunk("REF: " & tRef & vbNewLine, FontHeaderTik))
                End If
                ' Nombre de quien recibe
                Dim tNom = e("Nombres").ToString().Trim()
                If tNom.Length > 0 Then
                    phraseEntrega.Add(New Chunk("RECIBE: " & tNom & vbNewLine, FontHeaderTik))
                End If
                ' Teléfono (opcional)
                Dim tTel = e("Telefono").ToString().Trim()
                If tTel.Length > 0 Then
                    phraseEntrega.Add(New Chunk("TELEF: " & tTel & vbNewLine, FontHeaderTik))
                End If

                Dim cellEntrega = New PdfPCell(phraseEntrega)
                cellEntrega.Colspan = 4
                cellEntrega.Border = 0
                cellEntrega.HorizontalAlignment = 0
                tablaT.AddCell(cellEntrega)
            End If
            dsEntrega.Dispose()
        End If


        'agrego mi tabla al documento 
        doc.Add(tablaT)

        '*********************************************************************
        ' Detalle de Productos
        '*********************************************************************
        Dim tableDet = New PdfPTable(4)
        'Agrego las columnas a la primera tabla
        tableDet.SetWidths(New Single() {30, 10, 15, 15})
        ' Relative widths 30/10/15/15 sum to 70, so the first column takes about 43% of the row
        ' and quantity about 14%.
        tableDet.WidthPercentage = 100

        ' Dividers above and below the column headings frame them; the loop's rows follow
        ' directly.
        tableDet.AddCell(celldash)

        Dim cellcodigo = New PdfPCell(New Phrase("DESCRIPCIÓN", FontDeatilTikN))
        cellcodigo.HorizontalAlignment = 0
        cellcodigo.Border = 0
        tableDet.AddCell(cellcodigo)
        Dim cellCantidad = New PdfPCell(New Phrase("CAN.", FontDeatilTikN))
        cellCantidad.HorizontalAlignment = 1
        cellCantidad.Border = 0
        tableDet.AddCell(cellCantidad)

        Dim cellPrecio = New PdfPCell(New Phrase("PRE.", FontDeatilTikN))
        cellPrecio.HorizontalAlignment = 1
        cellPrecio.Border = 0
        tableDet.AddCell(cellPrecio)

        Dim cellMonto = New PdfPCell(New Phrase("IMP.", FontDeatilTikN))
        cellMonto.HorizontalAlignment = 1
        cellMonto.Border = 0
        tableDet.AddCell(cellMonto)

        tableDet.AddCell(celldash)

        '*********************************************************************
        ' Llenar los items del detalle, totales e impuestos
        '*********************************************************************

        Dim sonLetras = ""
        Dim subTotalF = ""
        Dim impuestosF = ""
        Dim totalVentaF = ""
        Dim descuentoTotal As Double = 0
        ' Only flags P, B, R and V are read. The ORDER BY maps P to 'A', so regular lines sort
        ' first and the free lines follow in the order B, R, V. Within a flag, lines follow
        ' SECU_PADRE and then secuencia.
        Dim sqlDet As String = "select * from vw_detalleventa where tipdoc='" & tipdoc & "' and serie=" & Serie & " and documento=" & Correlativo & " AND flag in('P','B','R','V')  ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"
        ' Flag para controlar el encabezado de bonificación
        Dim bonifHeaderWritten As Boolean = False

        Dim dsT As New DataSet
        dsT = BDTools.CargaDS(sqlDet)

        ' Document totals are read from the first detail row only. With no rows, the totals and
        ' the amount in words stay empty and print blank.
        If dsT.Tables(0).Rows.Count > 0 Then
            ' The total is rounded to two decimals through Format before CDec, e.g. 1234.567
            ' becomes 1234.57. It is then converted to words with the currency name appended.
            sonLetras = MoneyToText.Enletras(CDec(Format(CDbl(dsT.Tables(0).Rows(0).Item("Venta")), "#######0.00"))) & " " & nomMoneda
            ' The format string puts the symbol and four spaces as literal text before the number
            ' pattern, e.g. 1500.5 with S/ gives "S/    1,500.50".
            subTotalF = Format(CDbl(dsT.Tables(0).Rows(0).Item("SubTotal")), SimMonda & Space(4) & "##,##0.00")
            impuestosF = Format(CDbl(dsT.Tables(0).Rows(0).Item("Impuestos")), SimMonda & Space(4) & "##,##0.00")
            totalVentaF = Format(CDbl(dsT.Tables(0).Rows(0).Item("Venta")), SimMonda & Space(4) & "##,##0.00")
            For Each row In dsT.Tables(0).Rows
                ' Because free lines sort after all regular ones, the bonus heading is written
                ' once, just before the first B, R or V line, and bonifHeaderWritten stops it
                ' repeating.
                If row("flag").ToString = "B" Or row("flag").ToString = "R" Or row("flag").ToString = "V" Then
                    If Not bonifHeaderWritten Then
                        Dim phraseFooA As New Phrase
                        phraseFooA.Add(New Chunk("BONIFICACION - TRANSFERENCIA GRATUITA" & vbNewLine, FontDeatilTikN))
                        phraseFooA.Add(New Chunk("(Art. 2 Núm. 3 del reglamento de ley del IGV)", FontDeatilTik))

                        Dim cellFooA = New PdfPCell(phraseFooA)
                        cellFooA.HorizontalAlignment = 1
                        cellFooA.Colspan = 4
                        cellFooA.Border = 0
                        tableDet.AddCell(cellFooA)

                        bonifHeaderWritten = True
                    End If
                End If


                ' Each item takes two table rows: first the article code with quantity, unit price
                ' and amount in the four columns, then the trimmed description across all four
                ' columns.
                Dim phrase1 As New Phrase
                phrase1.Add(New Chunk(row("id_Articulo").ToString, FontHeaderTik))
                Dim cell1 = New PdfPCell(phrase1)
                cell1.SetLeading(0.0F, 0.5F)
                cell1.HorizontalAlignment = 0
                cell1.Border = 0
                tableDet.AddCell(cell1)

                cell1 = New PdfPCell(New Phrase(Format(CDbl(row("Cantidad")), "##,##0.00"), FontDeatilTik))
                cell1.SetLeading(0.0F, 0.5F)
                ' Alignment 2 right-aligns the numbers so the decimals line up in each column.
                cell1.HorizontalAlignment = 2
                cell1.Border = 0
                tableDet.AddCell(cell1)

                cell1 = New PdfPCell(New Phrase(Format(CDbl(row("precio")), "##,##0.00"), FontDeatilTik))
                cell1.SetLeading(0.0F, 0.5F)
                cell1.HorizontalAlignment = 2
                cell1.Border = 0
                tableDet.AddCell(cell1)

                cell1 = New PdfPCell(New Phrase(Format(CDbl(row("Importe")), "##,##0.00"), FontDeatilTik))
                cell1.SetLeading(0.0F, 0.5F)
                cell1.HorizontalAlignment = 2
                cell1.Border = 0
                tableDet.AddCell(cell1)

                Dim phrased = New Phrase
                phrased.Add(New Chunk(row("DESCRIPCION").ToString.Trim, FontHeaderTik))
                cell1 = New PdfPCell(phrased)

                cell1.SetLeading(0.0F, 0.5F)
                cell1.HorizontalAlignment = 0
                cell1.Border = 0
                cell1.Colspan = 4
                tableDet.AddCell(cell1)

                '‑‑ nuevo bloque de descuento 
                Dim precio1 As Double = CDbl(row("precioO"))
                Dim precio2 As Double = CDbl(row("precio"))
                Dim descUnit As Double = precio1 - precio2
                ' A line with no discount, a price above list, or a zero list price prints no
                ' discount row, which also avoids dividing by zero in the percentage.
                If descUnit > 0 AndAlso precio1 > 0 Then
                    Dim pct As Double = (descUnit / precio1) * 100       ' %
                    Dim redTot As Double = descUnit * CDbl(row("Cantidad"))  ' ahorro total
                    descuentoTotal += redTot
                    Dim phrased2 = New Phrase
                    phrased2.Add(New Chunk($"   Lista {Format(precio1, "##,##0.00")}   -{Format(pct, "##0.0")}%   ahorro {Format(redTot, "##,##0.00")}", FontDeatilTik))
                    cell1 = New PdfPCell(phrased2)
                    cell1.SetLeading(0.0F, 0.5F)
                    cell1.HorizontalAlignment = 0
                    cell1.Border = 0
                    cell1.Colspan = 4
                    tableDet.AddCell(cell1)

                End If
            Next
        End If
        ' This divider closes the item list and comes before any applied advances, so advances
        ' appear under their own separator.
        tableDet.AddCell(celldash)
        '*********************************************************************
        'Detalle de anticipos aplicados
        '*********************************************************************
        Dim dsa As New DataSet
        ' Each applied advance is labelled ANTICIPO plus B or F and its document number. The
        ' document is found in tbl_anticipos by the part of corr before the first '-'.
        dsa = BDTools.CargaDS("select concat('ANTICIPO ',(select concat(case when td='BV' then 'B' ELSE 'F' END,Documento) as doc from tbl_anticipos a where a.corr=SUBSTRING_INDEX(SUBSTRING_INDEX(b.corr, '-', 1), '-', -1))) doc, Monto from tbl_antiaplicados b where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and TD=" & tipdoc & "")
        If dsa.Tables(0).Rows.Count > 0 Then
            For Each rowa In dsa.Tables(0).Rows
                Dim phrased = New Phrase
                phrased.Add(New Chunk(rowa("doc").ToString.Trim, FontDeatilTikN))
                Dim cell1 = New PdfPCell(phrased)
                cell1.SetLeading(0.0F, 0.5F)
                cell1.HorizontalAlignment = 1
                cell1.Border = 0
                ' The label spans three columns, leaving the fourth column for the amount.
                cell1.Colspan = 3
                tableDet.AddCell(cell1)
                Dim ddz As String = 0
                ' The stored amount is treated as net of tax: it is grossed up by FactorIGV as a
                ' percentage and negated. For example, 100 with FactorIGV 18 prints as a deduction
                ' of 118.00.
                ddz = Format(CDbl(rowa("monto")) * (1 + FactorIGV / 100) * -1, SimMonda & Space(4) & "##,##0.00")
                cell1 = New PdfPCell(New Phrase(ddz, FontDeatilTikN))
                cell1.SetLeading(0.0F, 0.5F)
                cell1.HorizontalAlignment = 2
                cell1.Border = 0
                tableDet.AddCell(cell1)
            Next
        End If
        '*********************************************************************
        ' Agrego mi tabla Detalle al documento 
        '*********************************************************************
        dsa.Dispose()
        doc.Add(tableDet)

        '*********************************************************************
        ' Tabla de totales, impuestos e importes 
        '*********************************************************************

        Dim tableTot = New PdfPTable(4)
        'Agrego las columnas a la primera tabla
        tableTot.SetWidths(New Single() {40, 10, 10, 10})
        ' Relative widths 40/10/10/10, with every cell spanning two columns, give labels 50/70 of
        ' the row and amounts 20/70, both right-aligned.
        tableTot.WidthPercentage = 100
        tableTot.SpacingAfter = 0

        ' The DESCUENTO row appears only when at least one line had a list price above its charged
        ' price. Its value is the sum of the savings computed in the detail loop.
        If descuentoTotal > 0 Then
            Dim cell4 = New PdfPCell(New Phrase("DESCUENTO", FontDeatilTikN))
            cell4.SetLeading(0.0F, 0.5F)
            cell4.HorizontalAlignment = 2
            cell4.Colspan = 2
            cell4.Border = 0
            tableTot.AddCell(cell4)

            cell4 = New PdfPCell(New Phrase("-" & Format(descuentoTotal, SimMonda & Space(4) & "##,##0.00"), FontHeaderTik))
            cell4.SetLeading(0.0F, 0.5F)
            cell4.HorizontalAlignment = 2
            cell4.Colspan = 2
            cell4.Border = 0
            tableTot.AddCell(cell4)
        End If
        '*********************************************************************
        ' Agrego mi tabla  Totales al documento 
        '*********************************************************************

        If tipdoc = "01" Then
            Dim cell4 = New PdfPCell(New Phrase("SUB TOTAL", FontDeatilTikN))
            cell4.SetLeading(0.0F, 0.5F)
            cell4.HorizontalAlignment = 2
            cell4.Colspan = 2
            cell4.Border = 0
            tableTot.AddCell(cell4)

            cell4 = New PdfPCell(New Phrase(subTotalF, FontHeaderTik))
            cell4.SetLeading(0.0F, 0.5F)
            cell4.HorizontalAlignment = 2
            cell4.Colspan = 2
            cell4.Border = 0
            tableTot.AddCell(cell4)

            ' The IGV label embeds FactorIGV directly, e.g. "IGV 18% ".
            cell4 = New PdfPCell(New Phrase("IGV " & FactorIGV & "% ", FontDeatilTikN))
            cell4.SetLeading(0.0F, 0.5F)
            cell4.HorizontalAlignment = 2
            cell4.Colspan = 2
            cell4.Border = 0
            tableTot.AddCell(cell4)

            cell4 = New PdfPCell(New Phrase(impuestosF, FontHeaderTik))
            cell4.SetLeading(0.0F, 0.5F)
            cell4.HorizontalAlignment = 2
            cell4.Colspan = 2
            cell4.Border = 0
            tableTot.AddCell(cell4)
        End If

        Dim cell5 = New PdfPCell(New Phrase("TOTAL ", FontDeatilTikN))
        cell5.SetLeading(0.0F, 0.5F)
        cell5.HorizontalAlignment = 2
        cell5.Colspan = 2
        cell5.Border = 0
        tableTot.AddCell(cell5)

        cell5 = New PdfPCell(New Phrase(totalVentaF, FontHeaderTik))
        cell5.SetLeading(0.0F, 0.5F)
        cell5.HorizontalAlignment = 2
        cell5.Colspan = 2
        cell5.Border = 0
        tableTot.AddCell(cell5)

        Dim phrasea = New Phrase
        phrasea.Add(New Chunk("SON:", FontDeatilTikN))
        ' sonLetras is empty when the sale had no detail rows, leaving only the SON: label.
        phrasea.Add(New Chunk(sonLetras & vbNewLine, FontHeaderTik))
        Dim cella = New PdfPCell(phrasea)
        cella.HorizontalAlignment = 0
        cella.Colspan = 4
        cella.Border = 0
        tableTot.AddCell(cella)

        doc.Add(tableTot)

        '*********************************************************************
        ' Tabla de comentarios, información bancaria, pie-pagina 
        '*********************************************************************
        Dim tableComent = New PdfPTable(4)
        'Agrego las columnas a la primera tabla
        tableComent.SetWidths(New Single() {25, 25, 25, 25})
        tableComent.WidthPercentage = 100
        tableComent.SpacingAfter = 0
        tableComent.SpacingBefore = 0

        tableComent.AddCell(celldash)
        '*********************************************************************
        ' Detalle de pagos forma de pago 
        '*********************************************************************
        Dim dsf As New DataSet
        ' Payment lines are listed in secuencia order. Pasarela is the method description looked
        ' up from tbl_metodos.
        dsf = BDTools.CargaDS("select secuencia,(select descripcion from tbl_metodos where id=id_tpago) Pasarela,  referencia, Monto Saldo,Pago Abono , Dinero, Cambio  from  tbl_pagos where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and tipdoc=" & tipdoc & " order by secuencia")
        If dsf.Tables(0).Rows.Count > 0 Then

            Dim cellfpt = New PdfPCell(New Phrase("FORMA DE PAGO", FontDeatilTikN))
            cellfpt.SetLeading(0.0F, 0.5F)
            cellfpt.HorizontalAlignment = 1
            cellfpt.Colspan = 4
            cellfpt.Border = 0
            tableComent.AddCell(cellfpt)
            For Each row In dsf.Tables(0).Rows
                Dim cellfp = New PdfPCell(New Phrase(row("Pasarela").ToString & " " & row("referencia").ToString, FontHeaderTik))
                cellfp.SetLeading(0.0F, 0.5F)
                cellfp.HorizontalAlignment = 0
                cellfp.Colspan = 3
                cellfp.Border = 0
                tableComent.AddCell(cellfp)

                ' The amount column shows Dinero, the amount handed over, with the symbol and
                ' three spaces before the number.
                Dim dineroF = Format(CDbl(row("dinero").ToString), SimMonda & Space(3) & "##,##0.00")
                Dim cellfp1 = New PdfPCell(New Phrase(dineroF, FontHeaderTik))
                cellfp1.SetLeading(0.0F, 0.5F)
                cellfp1.HorizontalAlignment = 2
                cellfp1.Colspan = 1
                cellfp1.Border = 0
                tableComent.AddCell(cellfp1)

                ' The string value is compared numerically with 0, so the VUELTO row appears only
                ' when the change is positive.
                If row("cambio").ToString > 0 Then
                    Dim vueltoF = Format(CDbl(row("cambio").ToString), SimMonda & Space(3) & "##,##0.00")
                    cellfp = New PdfPCell(New Phrase("VUELTO ", FontHeaderTik))
                    cellfp.SetLeading(0.0F, 0.5F)
                    cellfp.HorizontalAlignment = 2
                    cellfp.Colspan = 3
                    cellfp.Border = 0
                    tableComent.AddCell(cellfp)

                    cellfp1 = New PdfPCell(New Phrase(vueltoF, FontHeaderTik))
                    cellfp1.SetLeading(0.0F, 0.5F)
                    cellfp1.HorizontalAlignment = 2
                    cellfp1.Colspan = 1
                    cellfp1.Border = 0
                    tableComent.AddCell(cellfp1)

                End If

            Next

        End If


        dsf.Dispose()


        '*********************************************************************
        ' Detalle de pedido ( Direción de entrega) 
        '*********************************************************************

        Dim Pedido As DataSet = Nothing

        ' The recipient comes from the order linked to this invoice through tbl_pedidofactura,
        ' limited to orders whose tipoori is 'PD'.
        Pedido = BDTools.CargaDS("select Nombres, Direccion, Distrito, Provincia, Region, Referencia, FechaDespacho , Telefono, Email, diferido " &
                               " from ((tbl_pedidoentrega d inner join tbl_pedidoh p on d.id_terminal=p.id_terminal and d.id_venta=p.id_venta) inner join tbl_pedidofactura c on d.id_terminal=c.id_serped and d.id_venta=id_pedido) where c.id_serfac=" & Serie & " and c.id_factura=" & Correlativo & " and c.tipdoc='" & tipdoc & "' and tipoori='PD' ")

        ' This block needs exactly one matching order with Diferido equal to 1. With no match,
        ' several matches, or a non-deferred order, nothing is printed here.
        If Pedido IsNot Nothing AndAlso Pedido.Tables.Count > 0 AndAlso Pedido.Tables(0).Rows.Count = 1 Then
            If Pedido.Tables(0).Rows(0).Item("Diferido") = 1 Then
                tableComent.AddCell(celldash)

                Dim cellfpc = New PdfPCell(New Phrase("DESTINATARIO DE MERCANCÍAS" & vbNewLine & vbNewLine, FontDeatilTikN))
                cellfpc.SetLeading(0.0F, 0.5F)
                cellfpc.Colspan = 4
                cellfpc.Border = 0
                cellfpc.HorizontalAlignment = 1
                tableComent.AddCell(cellfpc)

                Dim phrasefc = New Phrase
                phrasefc.Add(New Chunk("FECHA" & vbNewLine, FontDeatilTikN))
                phrasefc.Add(New Chunk("NOMBRE" & vbNewLine, FontDeatilTikN))
                phrasefc.Add(New Chunk("TELEFONO" & vbNewLine, FontDeatilTikN))
                phrasefc.Add(New Chunk("EMAIL" & vbNewLine, FontDeatilTikN))
                ' The labels in this cell and the values in the next follow the same order (FECHA,
                ' NOMBRE, TELEFONO, EMAIL), so each value sits beside its label.
                Dim cellfcol = New PdfPCell(phrasefc)
                cellfcol.SetLeading(0.0F, 1.0F)
                cellfcol.Border = 0
                cellfcol.HorizontalAlignment = 0
                tableComent.AddCell(cellfcol)

                Dim phrasefc1 = New Phrase
                ' FechaDespacho must convert to a date. It prints as dd/MM/yyyy regardless of
                ' culture.
                phrasefc1.Add(New Chunk(Format(CDate(Pedido.Tables(0).Rows(0).Item("FechaDespacho")), "dd/MM/yyyy") & vbNewLine, FontDeatilTik))
                phrasefc1.Add(New Chunk(Pedido.Tables(0).Rows(0).Item("Nombres").ToString.ToUpper & vbNewLine, FontDeatilTik))
                phrasefc1.Add(New Chunk(Pedido.Tables(0).Rows(0).Item("Telefono").ToString.ToUpper & vbNewLine, FontDeatilTik))
                phrasefc1.Add(New Chunk(Pedido.Tables(0).Rows(0).Item("Email").ToString.ToUpper & vbNewLine, FontDeatilTik))
                Dim cellfc1 = New PdfPCell(phrasefc1)
                cellfc1.Colspan = 3
                cellfc1.SetLeading(0.0F, 1.0F)
                cellfc1.Border = 0
                cellfc1.HorizontalAlignment = 0
                tableComent.AddCell(cellfc1)

                Dim cellfp3 = New PdfPCell(New Phrase("DIRECCIÓN DE ENTREGA" & vbNewLine & vbNewLine, FontDeatilTikN))
                cellfp3.SetLeading(0.0F, 0.5F)
                cellfp3.Colspan = 4
                cellfp3.Border = 0
                cellfp3.HorizontalAlignment = 0
                tableComent.AddCell(cellfp3)

                ' Address, district, province and region are joined with commas and upper-cased;
                ' an empty part still leaves its commas.
                Dim direccionPE As String = Pedido.Tables(0).Rows(0).Item("Direccion").ToString().Trim().ToUpper() & ", " & Pedido.Tables(0).Rows(0).Item("Distrito").ToString().Trim().ToUpper() & ", " & Pedido.Tables(0).Rows(0).Item("Provincia").ToString().ToUpper() & ", " & Pedido.Tables(0).Rows(0).Item("Region").ToString().ToUpper()

                Dim cellfc3 = New PdfPCell(New Phrase(direccionPE, FontDeatilTik))
                cellfc3.SetLeading(0.0F, 1.0F)
                cellfc3.Colspan = 4
                cellfc3.Border = 0
                cellfc3.HorizontalAlignment = 0
                tableComent.AddCell(cellfc3)

                ' The REFERENCIA heading and text appear only when the reference is not blank.
                If Pedido.Tables(0).Rows(0).Item("Referencia").ToString().Trim().Length > 0 Then
                    Dim cellfp4 = New PdfPCell(New Phrase("REFERENCIA" & vbNewLine & vbNewLine, FontDeatilTikN))
                    cellfp4.SetLeading(0.0F, 1.0F)
                    cellfp4.Colspan = 4
                    cellfp4.Border = 0
                    cellfp4.HorizontalAlignment = 0
                    tableComent.AddCell(cellfp4)

                    Dim cellfc4 = New PdfPCell(New Phrase(Pedido.Tables(0).Rows(0).Item("Referencia").ToString().ToUpper(), FontDeatilTik))
                    cellfc4.SetLeading(0.0F, 0.5F)
                    cellfc4.Colspan = 4
                    cellfc4.Border = 0
                    cellfc4.HorizontalAlignment = 0
                    tableComent.AddCell(cellfc4)

                End If
            End If
        End If
        If Pedido IsNot Nothing Then Pedido.Dispose()

        tableComent.AddCell(celldash)

        doc.Add(tableComent)
        '*********************************************************************
        ' Detalle QR digital 
        '*********************************************************************

        ' **** INICIO GENERAR QR digital  ****
        Dim CodQr = EmpRuc & "|" & Conexion.BuscarDato("sELECT concat(tipdoc,'|',concat(case when tipdoc='01' then 'F' else 'B' end, lpad(id_terminal,3,'0')),'|',id_venta,'|', round(Impuestos,2),'|',round(venta,2),'|',cast(fechahora as date),'|',id_tipdoc,'|',a.id_cliente,'|') resumen FROM (TBL_VENTAH a inner join tbl_clientes b on a.id_cliente=b.ruc) WHERE ID_TERMINAL=" & Serie & " AND ID_VENTA=" & Correlativo & " AND TIPDOC='" & tipdoc & "'", 0)


        Dim elTexto As String = CodQr
        Dim vectorTexto() As String = CodQr.Split("|")

        Dim tableQR = New PdfPTable(1)
        tableQR.SetWidths(New Single() {50})
        tableQR.WidthPercentage = 100

        ' Crear el código QR

        Dim codigoQR = New pdf.BarcodeQRCode(elTexto, 100, 100, Nothing)
        Dim imagenCodigoQR As iTextSharp.text.Image = codigoQR.GetImage()
        Dim mCellQR = New PdfPCell(imagenCodigoQR)
        mCellQR.Border = 0
        mCellQR.HorizontalAlignment = 1
        ' Vertical alignment 5 is middle and horizontal alignment 1 is centered in iTextSharp's
        ' constants.
        mCellQR.VerticalAlignment = 5
        mCellQR.Colspan = 2
        tableQR.AddCell(mCellQR)

        'parrafo 1
        Dim txt1 As String = String.Empty
        ' Only boletas and facturas get a document name here; for any other tipdoc, txt1 stays
        ' empty.
        Select Case tipdoc
            Case "03"
                txt1 = "LA BOLETA DE VENTA ELECTRÓNICA"
            Case "01"
                txt1 = "LA FACTURA DE VENTA ELECTRÓNICA"
        End Select

        Dim ParrafoInfo = New PdfPCell(New Phrase("ESTA ES UNA REPRESENTACIÓN IMPRESA DE " & txt1 & ".", FontDeatilTik))
        ParrafoInfo.HorizontalAlignment = 1
        ParrafoInfo.Colspan = 4
        ParrafoInfo.Border = 0
        tableQR.AddCell(ParrafoInfo)
        ' INICIO: MENSAJE CUPONES
        Dim Cupon As Integer
        ' The number of coupons tied to this sale decides whether the coupon notice is printed.
        Cupon = Conexion.BuscarDato($"SELECT count(id_cupon) FROM tbl_cuponh WHERE id_terminal={Serie} AND id_venta={Correlativo} AND tipdoc='{tipdoc}'", 0)
        If Cupon > 0 Then
            Dim cellCupon = New PdfPCell(New Phrase("ESTA COMPRA LE HA OTORGADO UN CUPÓN DE DESCUENTO, SOLICITELO ANTES DE RETIRARSE DE TIENDA.", Fontheaders))
            cellCupon.HorizontalAlignment = 1
            cellCupon.Colspan = 4
            cellCupon.Border = 0
            tableQR.AddCell(cellCupon)
        End If
        ' FIN:    MENSAJE CUPONES
        ' recibo IZI PAY
        Dim _dPagos As New DataSet
        ' Card vouchers are found by the printed document number (e.g. "B001-00000025"), keeping
        ' only rows whose ecr_transaccion is '01', in approval_code order. Each one is cleaned by
        ' ticket and printed centered between separators.
        _dPagos = BDTools.CargaDS(" select print_data  from  tbl_izipaylog where comprobante='" & nom_pdf & "' and ecr_transaccion='01' order by approval_code")
        If _dPagos IsNot Nothing AndAlso _dPagos.Tables.Count > 0 AndAlso _dPagos.Tables(0).Rows.Count > 0 Then

            tableQR.AddCell(celldash)
            For Each row In _dPagos.Tables(0).Rows
                Dim MessageVoucher As String = ticket(row("print_data").ToString).ToString


                Dim cellComVoucher = New PdfPCell(New Phrase(MessageVoucher, FontDeatilTik))
                cellComVoucher.HorizontalAlignment = 1
                cellComVoucher.Colspan = 4
                cellComVoucher.Border = 0
                tableQR.AddCell(cellComVoucher)
            Next


            tableQR.AddCell(celldash)
        End If
        If _dPagos IsNot Nothing Then _dPagos.Dispose()

        Dim pTxt3 As String = Conexion.BuscarDato("SELECT Agradecimiento FROM  tbl_empresa", 0)
        Dim cellagrade = New PdfPCell(New Phrase(pTxt3 & vbNewLine & vbNewLine, FontDeatilTik))
        ' Alignment 8 is justified-all in iTextSharp; the 3 used below is plain justified.
        cellagrade.HorizontalAlignment = 8
        cellagrade.Colspan = 4
        cellagrade.Border = 0
        tableQR.AddCell(cellagrade)
        Dim pTxt4 As String = Conexion.BuscarDato("SELECT condiciones FROM  tbl_empresa", 0)
        Dim cellpcond = New PdfPCell(New Phrase(pTxt4, FontDeatilTik))
        cellpcond.HorizontalAlignment = 3
        cellpcond.Colspan = 4
        cellpcond.Border = 0
        tableQR.AddCell(cellpcond)
        Dim pTxt5 As String = Conexion.BuscarDato("SELECT sugerencias FROM  tbl_empresa", 0)
        Dim cellpsugerencias = New PdfPCell(New Phrase(pTxt5, FontDeatilTik))
        cellpsugerencias.HorizontalAlignment = 3
        cellpsugerencias.Colspan = 4
        cellpsugerencias.Border = 0
        tableQR.AddCell(cellpsugerencias)

        doc.Add(mCellQR)
        doc.Add(tableQR)
        ' Close finishes writing the PDF. Printing must come after it, because the file is
        ' incomplete until then.
        doc.Close()
        fs.Dispose()
        Dim copias = 1
        Impresora = Impresora
        ' Printing is on by default. Callers that only need the file pass Prin False and still get
        ' the path.
        If Prin = True Then
            printPDF(nompdf, Impresora, copias)
        End If
        Return nompdf


    End Function
    ''' <summary>
    ''' Turns raw voucher print data into plain lines. The text is split at every CR and every LF,
    ''' so a CRLF leaves an empty entry, which the length check skips. The first character of each
    ''' non-blank line is dropped and the rest trimmed. Reading stops at the first line that is
    ''' exactly IZIPAY, which is not included. Lines that are empty after trimming are left out, and
    ''' each kept line ends in CrLf.
    ''' </summary>
    Private Function ticket(print_date As String) As String
        Dim _mRet As String = ""
        Dim ContAux As Integer = 0

        'Recorremos la cadena linea por linea 
        For Each _wLine As String In print_date.Split(ControlChars.Cr, ControlChars.Lf)
            ContAux += 1

            'Quitamos los retornos de linea que hemos obtenido al leer por separador de linea
            If _wLine.Trim.Length > 0 Then
                ' Right with Length - 1 removes the first character, e.g. "xTOTAL 10.00 " becomes
                ' "TOTAL 10.00".
                Dim _LineaxImprimir As String = Right(_wLine, _wLine.Length - 1).Trim
                If Trim(_LineaxImprimir) = "IZIPAY" Then
                    Exit For
                Else
                    If _LineaxImprimir.Trim.Length > 0 Then
                        _mRet += _LineaxImprimir & ControlChars.CrLf

                    End If
                End If


            End If

        Next

        Return _mRet
    End Function

    ''' <summary>
    ''' Sends the PDF to a Windows printer through Ghostscript. The mswinpr2 device renders each
    ''' page and prints it to the printer named after %printer%, at 300 dpi with anti-aliased text
    ''' and graphics, for Copias copies. -dBATCH and -dNOPAUSE make it finish without waiting for
    ''' input, -dSAFER limits file access while the PDF is interpreted, and -sFONTPATH points at the
    ''' Windows fonts folder.
    ''' </summary>
    Private Sub printPDF(ByVal DocName As String, ByVal Impresora As String, ByVal Copias As Integer)
        Dim printerName As String = Impresora
        Dim fileName As String = DocName
        ' Using disposes the Ghostscript processor after the job, even if StartProcessing throws.
        Using processor As Ghostscript.NET.Processor.GhostscriptProcessor = New Ghostscript.NET.Processor.GhostscriptProcessor

            Dim aparams_ As New List(Of String)
            aparams_.Add("-empty")
            aparams_.Add("-dPrinted")
            aparams_.Add("-dBATCH")
            aparams_.Add("-dNOPAUSE")
            aparams_.Add("-dQUIET")
            aparams_.Add("-sFONTPATH=" & System.Environment.GetFolderPath(System.Environment.SpecialFolder.Fonts))
            aparams_.Add("-dSAFER")
            aparams_.Add("-dNumCopies=" & Copias)
            aparams_.Add("-dTextAlphaBits=4")
            aparams_.Add("-dGraphicsAlphaBits=4")
            aparams_.Add("-r300")
            aparams_.Add("-dInterpolateImages=true")
            aparams_.Add("-dNOSUBSTDEVICECOLORS")
            aparams_.Add("-sDEVICE=mswinpr2")
            aparams_.Add("-sOutputFile=%printer%" + printerName)
            aparams_.Add("-f")
            aparams_.Add(fileName)

            'Invocamos el startProcessing y enviamos todos los parametros..
            processor.StartProcessing(aparams_.ToArray, Nothing)

        End Using



    End Sub

    ''' <summary>
    ''' Prints through Acrobat Reader instead. Its path is the default value of the AcroRd32.exe key
    ''' under App Paths in HKLM, and it runs hidden with /t, which prints the file to the named
    ''' printer. Any failure, such as the key being absent, is shown in a message box rather than
    ''' raised.
    ''' </summary>
    Private Sub SendPrintJobTick(ByVal fileName As String, ByVal Impresora As String)

        Try
            Dim rutaAcrobat As String = Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Microsoft").OpenSubKey("Windows").OpenSubKey("CurrentVersion").OpenSubKey("App Paths").OpenSubKey("AcroRd32.exe").GetValue(String.Empty).ToString

            Dim info As New ProcessStartInfo()
            info.Verb = "print"
            info.FileName = rutaAcrobat
            info.Arguments = String.Format("/s /o /h /p /t ""{0}"" ""{1}""", fileName, Impresora)
            info.WindowStyle = ProcessWindowStyle.Hidden
            info.CreateNoWindow = True
            info.UseShellExecute = False

            Dim p As New Process()
            p.StartInfo = info
            p.Start()
            p.WaitForInputIdle()


            ' The fixed four-second wait gives the reader time to spool the job before its window
            ' is closed. If the main window does not accept the close request, the process is
            ' killed.
            System.Threading.Thread.Sleep(4000)
            If False = p.CloseMainWindow() Then p.Kill()
            p.WaitForExit()
            p.Close()


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Dashed separator for the ticket. Draw sets the dash pattern from Dash, the inherited Gap and
    ''' Phase, and the line width before drawing. SaveState and RestoreState keep that pattern from
    ''' affecting anything drawn afterwards.
    ''' </summary>
    Friend Class CustomDashedLineSeparator
        Inherits DottedLineSeparator

        Public Property Dash As Single

        ''' <summary>
        ''' Phase shifts where the dash pattern starts. The ticket code never sets it, so it stays 0
        ''' and each line starts with a full dash.
        ''' </summary>
        Public Property Phase As Single

        Public Overrides Sub Draw(canvas As PdfContentByte, llx As Single, lly As Single, urx As Single, ury As Single, y As Single)

            canvas.SaveState()

            canvas.SetLineWidth(Me.LineWidth)
            canvas.SetLineDash(Dash, Gap, Phase)

            ' DrawLine is the inherited LineSeparator routine that places the line between llx and
            ' urx at height y.
            DrawLine(canvas, llx, urx, y)

            canvas.RestoreState()
        End Sub
    End Class

End Module
