' Builds an A4 purchase-order PDF from three database reads and saves it in the given folder,
' returning the full file path or "" on any failure. The reads are the order header joined to its
' supplier and incoterm, the order's detail lines, and the company record. The function stops
' early with a message if the order or its lines are missing. Otherwise it opens the document and
' stacks tables in a fixed order: logo and company header, title band, general data grid, supplier
' block, item table, totals, optional remarks, signatures and footer. The private helpers build
' cells and format values, turning DBNull into "-" or "" so gaps in the data leave blanks instead
' of breaking the layout.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

''' <summary>
''' Generador de PDF para Órdenes de Compra.
'''
''' USO:
'''   Dim ruta As String = PdfOrdenCompra(idOC, rutaSalida, imprimir:=False)
'''
''' La función devuelve la ruta al PDF generado (o "" si hubo error).
''' </summary>
Module PdfOrdenCompraDoc

    ''' <summary>
    ''' Genera el PDF de una Orden de Compra y retorna la ruta del archivo.
    ''' </summary>
    ''' <param name="idOC">ID de la orden de compra en BD.</param>
    ''' <param name="ruta">Carpeta donde se guardará el PDF.</param>
    ''' <param name="imprimir">Reservado; la impresión la realiza el llamador.</param>
    Public Function PdfOrdenCompra(ByVal idOC As Integer,
                                   ByVal ruta As String,
                                   Optional ByVal imprimir As Boolean = False) As String
        ' Everything runs inside this Try, so any exception is logged and shown in the Catch, and
        ' the caller gets "" as the single failure signal.
        Try
            ' ── 1. Datos de la OC ─────────────────────────────────────────────
            Dim sqlOC As String =
                "SELECT o.*, p.nombre AS prov_nombre, p.rfc AS prov_ruc," &
                "        p.direccion AS prov_dir, p.telefono AS prov_tel," &
                "        p.email AS prov_email, p.contacto_principal AS prov_contacto," &
                "        i.codigo_incoterm, i.descripcion AS incoterm_desc" &
                "   FROM tbl_oc_ordenes_compra o" &
                "   LEFT JOIN tbl_oc_proveedores p ON p.id_proveedor = o.id_proveedor" &
                "   LEFT JOIN tbl_oc_incoterms i  ON i.id_incoterm  = o.id_incoterm" &
                "  WHERE o.id_oc = " & idOC

            ' An absent DataSet or an empty first table is treated as an unknown order; only the
            ' first row is used afterwards.
            Dim dsOC As DataSet = BDTools.CargaDS(sqlOC)
            If dsOC Is Nothing OrElse dsOC.Tables(0).Rows.Count = 0 Then
                MsgBox("Orden de compra no encontrada (id=" & idOC & ").", MsgBoxStyle.Exclamation, "PdfOrdenCompra")
                Return ""
            End If
            ' The row carries the order columns plus the prov_* and incoterm aliases; because both
            ' joins are LEFT JOINs, those extra columns are DBNull when no supplier or incoterm
            ' matches, hence the IsDBNull checks below.
            Dim rOC As DataRow = dsOC.Tables(0).Rows(0)

            ' ── 2. Detalles de la OC ──────────────────────────────────────────
            Dim sqlDet As String =
                "SELECT * FROM tbl_oc_detalles WHERE id_oc=" & idOC &
                " ORDER BY id_detalle"
            ' Lines come back ordered by id_detalle, which fixes the order in which they are
            ' printed and numbered.
            Dim dsDet As DataSet = BDTools.CargaDS(sqlDet)
            If dsDet Is Nothing OrElse dsDet.Tables(0).Rows.Count = 0 Then
                MsgBox("La OC no tiene ítems. No se puede generar PDF.", MsgBoxStyle.Exclamation, "PdfOrdenCompra")
                Return ""
            End If

            ' ── 3. Datos de la empresa ────────────────────────────────────────
            Dim dsEmp As DataSet = BDTools.CargaDS("SELECT * FROM tbl_empresa")
            ' The company row is optional; without it, the right header cell is still added, only
            ' empty.
            Dim rEmp As DataRow = Nothing
            If dsEmp IsNot Nothing AndAlso dsEmp.Tables(0).Rows.Count > 0 Then
                rEmp = dsEmp.Tables(0).Rows(0)
            End If

            ' ── 4. Fuentes ────────────────────────────────────────────────────
            Dim fTitulo As Font = FontFactory.GetFont("VERDANA", 14, Font.BOLD, BaseColor.BLACK)
            ' White bold text is meant for the dark blue title band; fLabel is used for captions
            ' and fTxt for values throughout.
            Dim fSubT As Font = FontFactory.GetFont("VERDANA", 10, Font.BOLD, BaseColor.WHITE)
            Dim fLabel As Font = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
            Dim fTxt As Font = FontFactory.GetFont("VERDANA", 8, Font.NORMAL, BaseColor.BLACK)
            Dim fSmall As Font = FontFactory.GetFont("VERDANA", 7, Font.NORMAL, BaseColor.DarkGray)
            Dim fBold As Font = FontFactory.GetFont("VERDANA", 10, Font.BOLD, BaseColor.BLACK)

            ' Colores
            Dim azulEmp As BaseColor = New BaseColor(33, 73, 117)
            ' Light gray shades the caption cells of the info grid; grisCab shades section and
            ' column headers.
            Dim grisClaro As BaseColor = New BaseColor(240, 240, 240)
            Dim grisCab As BaseColor = New BaseColor(220, 220, 220)

            ' ── 5. Ruta de salida ────────────────────────────────────────────
            Dim numStr As String = rOC("numero_oc").ToString()
            ' Slashes in the order number become hyphens so they cannot act as folder separators,
            ' and idOC is appended to tell apart orders sharing a number; e.g. number "A/15" with
            ' id 7 gives "OC-A-15-7.pdf". FileMode.Create below overwrites a file of that name.
            Dim rutaPdf As String = Path.Combine(ruta, $"OC-{numStr.Replace("/", "-").Replace("\", "-")}-{idOC}.pdf")

            ' ── 6. Documento A4 margen ajustado ─────────────────────────────
            Dim doc As New Document(PageSize.A4, 30, 30, 30, 30)
            Dim fsPdf As New FileStream(rutaPdf, FileMode.Create, FileAccess.Write)
            ' The writer has to be bound to the document before Open, and content can only be
            ' added after Open.
            Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fsPdf)
            doc.Open()

            ' ─ ENCABEZADO: Logo + Datos empresa ──────────────────────────────
            Dim tHead As New PdfPTable(2)
            tHead.WidthPercentage = 100
            ' Relative widths: the logo takes 30% of the page width and company data 70%.
            tHead.SetWidths({30.0F, 70.0F})

            ' Logo
            Dim cLogo As New PdfPCell() With {.Border = 0, .VerticalAlignment = Element.ALIGN_MIDDLE}
            ' When no logo path is configured, logos\logog.png under the application folder is
            ' tried.
            Dim logoPath As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath),
                My.Application.Info.DirectoryPath & "\logos\logog.png", Declaraciones.LogoEmpresaPath)
            If File.Exists(logoPath) Then
                ' Any failure loading or scaling the image is swallowed, so a bad logo leaves the
                ' cell blank instead of aborting the PDF; ScaleToFit keeps the aspect ratio within
                ' 120 by 60 points.
                Try
                    Dim img As Image = Image.GetInstance(logoPath)
                    img.ScaleToFit(120, 60)
                    cLogo.AddElement(img)
                Catch : End Try
            End If
            ' The cell is added even without a logo so the two-column row stays complete.
            tHead.AddCell(cLogo)

            ' Datos empresa
            Dim cEmp As New PdfPCell() With {.Border = 0, .VerticalAlignment = Element.ALIGN_MIDDLE}
            If rEmp IsNot Nothing Then
                ' Company fields are read by column position, not by name: 0 tax id, 1 business
                ' name, 2 address, 5 email, 6 phone. ItemOrEmpty returns "" for a missing index or
                ' null value.
                Dim razonSoc As String = ItemOrEmpty(rEmp, 1)
                Dim ruc As String = ItemOrEmpty(rEmp, 0)
                Dim direc As String = ItemOrEmpty(rEmp, 2)
                Dim email As String = ItemOrEmpty(rEmp, 5)
                Dim telefono As String = ItemOrEmpty(rEmp, 6)
                cEmp.AddElement(New Paragraph(razonSoc, FontFactory.GetFont("VERDANA", 12, Font.BOLD, BaseColor.BLACK)))
                cEmp.AddElement(New Paragraph("R.U.C. " & ruc, fTxt))
                cEmp.AddElement(New Paragraph(direc, fTxt))
                cEmp.AddElement(New Paragraph("Tel: " & telefono & "   " & email, fTxt))
            End If
            tHead.AddCell(cEmp)
            doc.Add(tHead)

            ' ─ TÍTULO DE LA OC (banda de color) ──────────────────────────────
            Dim tTit As New PdfPTable(1)
            tTit.WidthPercentage = 100
            tTit.SpacingBefore = 8

            ' Single full-width cell with the order number on the blue band.
            Dim cTit As New PdfPCell(New Phrase("ORDEN DE COMPRA  N°  " & numStr, fSubT))
            cTit.BackgroundColor = azulEmp
            cTit.HorizontalAlignment = Element.ALIGN_CENTER
            cTit.Padding = 8
            cTit.Border = 0
            tTit.AddCell(cTit)
            doc.Add(tTit)

            ' ─ BLOQUE DATOS GENERALES ────────────────────────────────────────
            Dim tInfo As New PdfPTable(4)
            ' Four columns so each AddInfoRow call fills exactly one row of caption, value,
            ' caption, value.
            tInfo.WidthPercentage = 100
            tInfo.SetWidths({20.0F, 30.0F, 20.0F, 30.0F})
            tInfo.SpacingBefore = 6

            AddInfoRow(tInfo, "Tipo Compra:", rOC("tipo_compra").ToString(),
                       "Estado:", rOC("estado").ToString(), fLabel, fTxt, grisClaro)

            ' Dates print as dd/MM/yyyy, or "-" when null.
            AddInfoRow(tInfo, "Fecha Emisión:", FmtFecha(rOC("fecha_emision")),
                       "Fecha Entrega:", FmtFecha(rOC("fecha_entrega_estimada")), fLabel, fTxt, grisClaro)

            ' The exchange rate keeps four decimals; e.g. 3.7512 prints as "3.7512", and null as
            ' "-".
            AddInfoRow(tInfo, "Moneda:", rOC("moneda").ToString(),
                       "Tipo Cambio:", FmtNum(rOC("tipo_cambio"), "###,##0.0000"), fLabel, fTxt, grisClaro)

            ' A null delivery term shows "-", otherwise the number followed by " días", e.g. "15
            ' días".
            AddInfoRow(tInfo, "Plazo Entrega:",
                       If(IsDBNull(rOC("plazo_entrega_dias")), "-", rOC("plazo_entrega_dias").ToString() & " días"),
                       "Prioridad:", rOC("prioridad").ToString(), fLabel, fTxt, grisClaro)

            ' Incoterm y centro de costo — solo si vienen con valor
            If rOC.Table.Columns.Contains("incoterm_desc") AndAlso Not IsDBNull(rOC("incoterm_desc")) Then
                ' This row appears only when the incoterm description has a value, so the cost
                ' center is also printed only for orders with an incoterm.
                AddInfoRow(tInfo, "Incoterm:", rOC("codigo_incoterm").ToString() & " - " & rOC("incoterm_desc").ToString(),
                           "Centro Costo:", If(IsDBNull(rOC("centro_costo")), "-", rOC("centro_costo").ToString()), fLabel, fTxt, grisClaro)
            End If

            doc.Add(tInfo)

            ' ─ BLOQUE PROVEEDOR ──────────────────────────────────────────────

            Dim tProv As New PdfPTable(1)
            tProv.WidthPercentage = 100
            tProv.SpacingBefore = 6

            ' Gray header row followed by one detail cell holding stacked paragraphs.
            Dim cProvH As New PdfPCell(New Phrase("PROVEEDOR", fLabel))
            cProvH.BackgroundColor = grisCab
            cProvH.Padding = 5
            tProv.AddCell(cProvH)

            Dim cProvD As New PdfPCell()
            cProvD.Padding = 5
            ' DBNull.ToString gives an empty string, so an order without a matching supplier
            ' prints a blank name.
            cProvD.AddElement(New Paragraph(rOC("prov_nombre").ToString(),
                FontFactory.GetFont("VERDANA", 9, Font.BOLD, BaseColor.BLACK)))
            ' Each null field becomes "" so the RUC, Tel and Email captions always print.
            cProvD.AddElement(New Paragraph(
                "RUC: " & (If(IsDBNull(rOC("prov_ruc")), "", rOC("prov_ruc").ToString())) &
                "   Tel: " & (If(IsDBNull(rOC("prov_tel")), "", rOC("prov_tel").ToString())) &
                "   Email: " & (If(IsDBNull(rOC("prov_email")), "", rOC("prov_email").ToString())), fTxt))
            cProvD.AddElement(New Paragraph("Dirección: " &
                (If(IsDBNull(rOC("prov_dir")), "", rOC("prov_dir").ToString())), fTxt))

            ' The contact line is added only when the column holds non-empty text.
            If Not IsDBNull(rOC("prov_contacto")) AndAlso rOC("prov_contacto").ToString().Length > 0 Then
                cProvD.AddElement(New Paragraph("Contacto: " & rOC("prov_contacto").ToString(), fTxt))
            End If

            tProv.AddCell(cProvD)
            doc.Add(tProv)

            ' ─ TABLA DE ÍTEMS ────────────────────────────────────────────────
            Dim tItems As New PdfPTable(8)
            tItems.WidthPercentage = 100
            ' Eight widths match the eight headers and the eight AddCell calls per line; if these
            ' counts drift apart, cells spill into the following rows.
            tItems.SetWidths({4.0F, 12.0F, 35.0F, 8.0F, 8.0F, 11.0F, 6.0F, 16.0F})
            tItems.SpacingBefore = 10

            ' Encabezados
            Dim cols() As String = {"#", "Código", "Descripción", "Cant.", "U/M", "P. Unit.", "IGV%", "Importe"}
            For Each col In cols
                Dim c As New PdfPCell(New Phrase(col, fLabel))
                c.BackgroundColor = grisCab
                c.Padding = 5
                c.HorizontalAlignment = Element.ALIGN_CENTER
                tItems.AddCell(c)
            Next

            ' contador is the printed line number, 1 to n, independent of id_detalle.
            Dim contador As Integer = 0
            For Each rDet As DataRow In dsDet.Tables(0).Rows
                contador += 1

                ' Alignment codes follow iTextSharp Element constants: 0 left, 1 center, 2 right.
                tItems.AddCell(NewCell(contador.ToString(), fTxt, 1))
                tItems.AddCell(NewCell(If(IsDBNull(rDet("codigo_producto")), "", rDet("codigo_producto").ToString()), fTxt, 0))
                tItems.AddCell(NewCell(rDet("descripcion").ToString(), fTxt, 0))
                ' Quantity and unit price use the four-decimal default of FmtNum; the VAT rate
                ' uses two decimals plus "%", e.g. 18 becomes "18.00%".
                tItems.AddCell(NewCell(FmtNum(rDet("cantidad")), fTxt, 2))
                tItems.AddCell(NewCell(If(IsDBNull(rDet("unidad_medida")), "", rDet("unidad_medida").ToString()), fTxt, 1))
                tItems.AddCell(NewCell(FmtNum(rDet("precio_unitario")), fTxt, 2))
                tItems.AddCell(NewCell(FmtNum(rDet("iva_porcentaje"), "##0.00") & "%", fTxt, 2))
                ' The line amount is printed as stored, and the totals below come from the
                ' header's subtotal, iva and total columns rather than from a sum of these lines.
                tItems.AddCell(NewCell(FmtNum(rDet("total_linea"), "###,##0.00"), fTxt, 2))
            Next
            doc.Add(tItems)

            ' ─ TOTALES ───────────────────────────────────────────────────────
            Dim tTot As New PdfPTable(4)
            tTot.WidthPercentage = 100
            tTot.SetWidths({50.0F, 20.0F, 15.0F, 15.0F})
            tTot.SpacingBefore = 4
            tTot.DefaultCell.Border = 0

            ' Celda vacía izquierda
            tTot.AddCell(NewCell("", fTxt, 0, 0))

            ' Cuadro de totales (3 columnas fusionadas)
            Dim cTot As New PdfPCell()
            ' A borderless spacer fills the left 50%, and this cell spans the other three columns
            ' (20+15+15) so the totals box sits on the right half.
            cTot.Colspan = 3
            ' Border is a bit mask and 1 is the top edge, so only a rule above the totals is
            ' drawn.
            cTot.Border = 1

            Dim moneda As String = rOC("moneda").ToString()

            ' Each LineaTotal call returns a nested two-column table, so the three amounts stack
            ' as right-aligned rows inside the box; TOTAL uses the bold font for caption and
            ' amount.
            cTot.AddElement(LineaTotal("Subtotal (" & moneda & ")", FmtNum(rOC("subtotal"), "###,##0.00"), fLabel, fTxt))
            cTot.AddElement(LineaTotal("IVA / IGV (" & moneda & ")", FmtNum(rOC("iva"), "###,##0.00"), fLabel, fTxt))
            cTot.AddElement(LineaTotal("TOTAL (" & moneda & ")", FmtNum(rOC("total"), "###,##0.00"), fBold, fBold))
            tTot.AddCell(cTot)
            doc.Add(tTot)

            ' ─ OBSERVACIONES ──────────────────────────────────────────────────
            If Not IsDBNull(rOC("observaciones")) AndAlso rOC("observaciones").ToString().Trim().Length > 0 Then
                ' Remarks are printed only when the text is non-blank after trimming.
                Dim tObs As New PdfPTable(1)
                tObs.WidthPercentage = 100
                tObs.SpacingBefore = 8

                Dim cObsH As New PdfPCell(New Phrase("OBSERVACIONES", fLabel))
                cObsH.BackgroundColor = grisCab
                cObsH.Padding = 5
                tObs.AddCell(cObsH)

                Dim cObsD As New PdfPCell(New Phrase(rOC("observaciones").ToString(), fTxt))
                cObsD.Padding = 6
                tObs.AddCell(cObsD)
                doc.Add(tObs)
            End If

            ' ─ BLOQUE DE FIRMAS ──────────────────────────────────────────────
            Dim tFirm As New PdfPTable(2)
            tFirm.WidthPercentage = 100
            ' The large spacing plus the leading blank lines and top padding in each cell leave
            ' room above the lines for handwritten signatures.
            tFirm.SpacingBefore = 30
            tFirm.SetWidths({50.0F, 50.0F})

            Dim cF1 As New PdfPCell(New Phrase(vbCrLf & vbCrLf &
                "_______________________________" & vbCrLf &
                "Solicitante / Comprador", fTxt))
            cF1.Border = 0 : cF1.HorizontalAlignment = Element.ALIGN_CENTER : cF1.PaddingTop = 15
            tFirm.AddCell(cF1)

            Dim cF2 As New PdfPCell(New Phrase(vbCrLf & vbCrLf &
                "_______________________________" & vbCrLf &
                "Aprobado por", fTxt))
            cF2.Border = 0 : cF2.HorizontalAlignment = Element.ALIGN_CENTER : cF2.PaddingTop = 15
            tFirm.AddCell(cF2)
            doc.Add(tFirm)

            ' ─ PIE DE PÁGINA ─────────────────────────────────────────────────
            Dim pFoot As New Paragraph("Generado: " & DateTime.Now.ToString("dd/MM/yyyy HH:mm") &
                                       "  -  Usuario: " & If(String.IsNullOrEmpty(BDTools._usuarioLogueado), Environment.UserName, BDTools._usuarioLogueado),
                                       fSmall)
            ' The footer records local generation time and the logged-in user, falling back to the
            ' Windows account name when none is set.
            pFoot.Alignment = Element.ALIGN_RIGHT
            pFoot.SpacingBefore = 20
            doc.Add(pFoot)

            ' Close writes the PDF trailer; the file is not a complete PDF until this runs.
            doc.Close()
            ' This iTextSharp build flushes but does not close the stream it was given.
            fsPdf.Dispose()

            ' ── 7. Impresión ─────────────────────────────────────────────────
            If imprimir Then
                ' La impresión la realiza el llamador; aquí solo se genera el archivo.
            End If

            ' The path is returned only once the document has been closed.
            Return rutaPdf

        Catch ex As Exception
            ' The order id is logged with the exception to identify which order failed.
            EventLogHelper.LogError("PdfOrdenCompra", ex, "id_oc=" & idOC)
            MsgBox("Error generando PDF de OC: " & ex.Message, MsgBoxStyle.Critical, "PdfOrdenCompra")
            Return ""
        End Try
    End Function

    ' ════════════════════════════════════════════════════════════════════════
    '  HELPERS PRIVADOS
    ' ════════════════════════════════════════════════════════════════════════

    Private Sub AddInfoRow(tbl As PdfPTable,
                           l1 As String, v1 As String,
                           l2 As String, v2 As String,
                           fLabel As Font, fTxt As Font, bg As BaseColor)
        ' Always adds exactly four cells: captions shaded with bg, values unshaded, all with the
        ' same padding.
        Dim c1 As New PdfPCell(New Phrase(l1, fLabel)) : c1.BackgroundColor = bg : c1.Padding = 4
        tbl.AddCell(c1)
        Dim c2 As New PdfPCell(New Phrase(v1, fTxt)) : c2.Padding = 4
        tbl.AddCell(c2)
        Dim c3 As New PdfPCell(New Phrase(l2, fLabel)) : c3.BackgroundColor = bg : c3.Padding = 4
        tbl.AddCell(c3)
        Dim c4 As New PdfPCell(New Phrase(v2, fTxt)) : c4.Padding = 4
        tbl.AddCell(c4)
    End Sub

    Private Function NewCell(text As String, fnt As Font, align As Integer,
                              Optional border As Integer = -1) As PdfPCell
        ' The default border of -1 means keep the PdfPCell default border; any other value, such
        ' as 0, replaces it.
        Dim c As New PdfPCell(New Phrase(text, fnt))
        c.HorizontalAlignment = align
        c.Padding = 4
        If border <> -1 Then c.Border = border
        Return c
    End Function

    Private Function LineaTotal(lbl As String, val As String,
                                 fLbl As Font, fVal As Font) As PdfPTable
        ' A 60/40 inner table with borderless, right-aligned cells, so each total lines up under
        ' the previous one.
        Dim t As New PdfPTable(2)
        t.WidthPercentage = 100
        t.SetWidths({60.0F, 40.0F})

        Dim cLbl As New PdfPCell(New Phrase(lbl, fLbl))
        cLbl.Border = 0 : cLbl.HorizontalAlignment = Element.ALIGN_RIGHT : cLbl.Padding = 2
        t.AddCell(cLbl)

        Dim cVal As New PdfPCell(New Phrase(val, fVal))
        cVal.Border = 0 : cVal.HorizontalAlignment = Element.ALIGN_RIGHT : cVal.Padding = 2
        t.AddCell(cVal)

        Return t
    End Function

    Private Function ItemOrEmpty(row As DataRow, idx As Integer) As String
        Try
            ' An absent row or an out-of-range index yields "", and the Catch turns any other
            ' error into "" too, so this never throws.
            If row Is Nothing OrElse idx < 0 OrElse idx >= row.Table.Columns.Count Then Return ""
            Dim obj = row(idx)
            If obj Is Nothing OrElse IsDBNull(obj) Then Return ""
            Return obj.ToString()
        Catch
            Return ""
        End Try
    End Function

    Private Function FmtFecha(o As Object) As String
        ' Null gives "-"; a value that cannot be read as a date falls back to its raw text.
        If o Is Nothing OrElse IsDBNull(o) Then Return "-"
        Try
            Return Convert.ToDateTime(o).ToString("dd/MM/yyyy")
        Catch
            Return o.ToString()
        End Try
    End Function

    Private Function FmtNum(o As Object, Optional fmt As String = "###,##0.0000") As String
        If o Is Nothing OrElse IsDBNull(o) Then Return "-"
        Try
            ' The value is converted to Decimal and formatted with the current culture's
            ' separators; e.g. 1234.5 under the default format gives "1,234.5000" where comma
            ' groups thousands, and non-numeric text is returned as it is.
            Return Convert.ToDecimal(o).ToString(fmt)
        Catch
            Return o.ToString()
        End Try
    End Function

End Module
