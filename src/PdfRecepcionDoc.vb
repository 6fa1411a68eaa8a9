' Builds a PDF receiving record for one goods receipt and returns the full path of the written
' file, or an empty string when it cannot be produced. PdfRecepcion reads the receipt header
' (joined with its purchase order, supplier and warehouse), then its lines, then the company row,
' and writes the document top to bottom with iTextSharp. The private helpers add cells and turn
' nulls or unconvertible values into safe text or zero, so a missing field prints as a blank, "-"
' or 0 instead of stopping the document.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Module PdfRecepcionDoc

    ' ========================================================
    ' PDF DE RECEPCIÓN DE MERCADERÍA (acta de recepción).
    ' Documento interno de ingreso de stock: va contra una OC del
    ' proveedor, pero NO es comprobante de pago.
    ' Se muestra lo de la RECEPCIÓN (cantidades solicitadas/recibidas/
    ' rechazadas, costo) más los datos de la OC. Si la línea de la
    ' recepción no tiene costo se usa el precio unitario de la OC.
    ' ========================================================
    Public Function PdfRecepcion(idRecepcion As Integer, ruta As String) As String

        ' Every failure after this point, including database, file or PDF errors, ends in the
        ' Catch below, which logs it, shows a message and returns "".
        Try
            ' ----- Cabecera de la recepción + OC origen + proveedor + almacén -----
            Dim sqlCab As String =
            "SELECT r.*, oc.numero_oc, oc.tipo_compra, oc.moneda, oc.estado AS estado_oc, " &
            "       IFNULL(oc.tipo_cambio,1) AS tipo_cambio, " &
            "       IFNULL(p.nombre,'(sin proveedor)') AS prov_nombre, " &
            "       IFNULL(p.rfc,'') AS prov_ruc, IFNULL(p.direccion,'') AS prov_dir, " &
            "       IFNULL(a.Descripcion, r.almacen_destino) AS almacen_nombre " &
            "  FROM tbl_oc_recepciones r " &
            "  INNER JOIN tbl_oc_ordenes_compra oc ON oc.id_oc = r.id_oc " &
            "  LEFT  JOIN tbl_oc_proveedores p ON p.id_proveedor = oc.id_proveedor " &
            "  LEFT  JOIN tbl_almacenes a ON a.id = r.id_almacen_destino " &
            " WHERE r.id_recepcion = " & idRecepcion
            ' Only the first row of the first table is used; the query is keyed on one
            ' id_recepcion, and the INNER JOIN means a receipt whose purchase order row is missing
            ' also counts as not found.
            Dim ds As DataSet = BDTools.CargaDS(sqlCab)
            ' Callers get "" both here and on error, so an empty return is the only signal that no
            ' file was made.
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then
                MsgBox("Recepción no encontrada (id=" & idRecepcion & ").", vbExclamation, "PdfRecepcion")
                Return ""
            End If
            Dim r As DataRow = ds.Tables(0).Rows(0)

            ' ----- Líneas de la recepción -----
            Dim sqlDet As String =
            "SELECT d.codigo_producto, d.descripcion, d.unidad_medida, " &
            "       dr.cantidad_solicitada, dr.cantidad_recibida, dr.cantidad_rechazada, " &
            "       dr.lote, dr.fecha_caducidad, dr.condiciones_entrega, " &
            "       IFNULL(NULLIF(dr.precio_unitario,0), IFNULL(d.precio_unitario,0)) AS costo " &
            "  FROM tbl_oc_detalles_recepcion dr " &
            "  INNER JOIN tbl_oc_detalles d ON d.id_detalle = dr.id_detalle_oc " &
            " WHERE dr.id_recepcion = " & idRecepcion &
            " ORDER BY d.codigo_producto"
            ' In the line query, NULLIF turns a zero receipt price into NULL so the purchase order
            ' price is used instead, and a missing OC price then becomes 0; e.g. receipt price 0
            ' and OC price 12.5 gives costo 12.5.
            Dim dsDet As DataSet = BDTools.CargaDS(sqlDet)
            ' Lines are required, while the company data below is optional.
            If dsDet Is Nothing OrElse dsDet.Tables(0).Rows.Count = 0 Then
                MsgBox("La recepción no tiene líneas. No se puede generar el PDF.", vbExclamation, "PdfRecepcion")
                Return ""
            End If

            Dim dsEmp As DataSet = BDTools.CargaDS("SELECT * FROM tbl_empresa")
            ' e stays Nothing when tbl_empresa has no rows; ItemOrEmpty then returns "", so the
            ' header prints blank lines and a bare "RUC ".
            Dim e As DataRow = Nothing
            If dsEmp IsNot Nothing AndAlso dsEmp.Tables(0).Rows.Count > 0 Then e = dsEmp.Tables(0).Rows(0)

            ' ===== Fuentes =====
            Dim fTitulo As Font = FontFactory.GetFont("VERDANA", 14, Font.BOLD, BaseColor.BLACK)
            Dim fTHead As Font = FontFactory.GetFont("VERDANA", 9, Font.BOLD, BaseColor.WHITE)
            Dim fInfo As Font = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
            Dim fTxt As Font = FontFactory.GetFont("VERDANA", 8, Font.NORMAL, BaseColor.BLACK)
            Dim fMini As Font = FontFactory.GetFont("VERDANA", 7, Font.NORMAL, BaseColor.DarkGray)
            Dim fTot As Font = FontFactory.GetFont("VERDANA", 10, Font.BOLD, BaseColor.BLACK)
            Dim fAviso As Font = FontFactory.GetFont("VERDANA", 8, Font.BOLD, New BaseColor(192, 57, 43))

            Dim cabColor As New BaseColor(33, 73, 117)
            Dim gris As New BaseColor(220, 220, 220)

            Dim numRec As String = r("numero_recepcion").ToString()
            Dim moneda As String = r("moneda").ToString()
            ' Slashes in the receipt number are replaced so they do not act as path separators,
            ' and the id is appended; e.g. "R/15" with id 42 gives "REC-R-15-42.pdf".
            ' FileMode.Create overwrites an existing file with that name.
            Dim rutaArchivo As String = Path.Combine(ruta, String.Format("REC-{0}-{1}.pdf", numRec.Replace("/", "-").Replace("\", "-"), idRecepcion))
            Dim doc As New Document(PageSize.A4, 30, 30, 30, 30)
            Dim fsPdf As New FileStream(rutaArchivo, FileMode.Create, FileAccess.Write)
            ' The writer must be attached before doc.Open, or nothing is written to the stream.
            PdfWriter.GetInstance(doc, fsPdf)
            doc.Open()

            ' ===== ENCABEZADO: logo + datos empresa =====
            Dim headerTable As New PdfPTable(2)
            headerTable.WidthPercentage = 100
            headerTable.SetWidths(New Single() {30, 70})

            Dim celdaLogo As New PdfPCell() With {.Border = 0, .VerticalAlignment = Element.ALIGN_MIDDLE}
            ' An empty configured path falls back to a logo under the application folder.
            Dim logoPath As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath),
                                     My.Application.Info.DirectoryPath & "\logos\logog.png",
                                     Declaraciones.LogoEmpresaPath)
            If File.Exists(logoPath) Then
                ' A logo that cannot be loaded is ignored; the cell is still added so the
                ' two-column header row stays complete.
                Try
                    Dim img As Image = Image.GetInstance(logoPath)
                    img.ScaleToFit(120, 60)
                    celdaLogo.AddElement(img)
                Catch
                End Try
            End If
            headerTable.AddCell(celdaLogo)

            Dim celdaEmp As New PdfPCell() With {.Border = 0, .HorizontalAlignment = Element.ALIGN_RIGHT}
            ' Company fields are read by column position (1, 0, 2), not by name, so their order in
            ' tbl_empresa decides what is printed here.
            celdaEmp.AddElement(New Paragraph(ItemOrEmpty(e, 1), fInfo) With {.Alignment = Element.ALIGN_RIGHT})
            celdaEmp.AddElement(New Paragraph("RUC " & ItemOrEmpty(e, 0), fTxt) With {.Alignment = Element.ALIGN_RIGHT})
            celdaEmp.AddElement(New Paragraph(ItemOrEmpty(e, 2), fMini) With {.Alignment = Element.ALIGN_RIGHT})
            headerTable.AddCell(celdaEmp)
            doc.Add(headerTable)

            Dim titulo As New Paragraph("ACTA DE RECEPCIÓN DE MERCADERÍA", fTitulo) With {.Alignment = Element.ALIGN_CENTER, .SpacingBefore = 12, .SpacingAfter = 4}
            doc.Add(titulo)
            doc.Add(New Paragraph(numRec, fInfo) With {.Alignment = Element.ALIGN_CENTER, .SpacingAfter = 12})

            ' ===== BLOQUE DATOS DE LA RECEPCIÓN (2 columnas de pares) =====
            Dim tInfo As New PdfPTable(4)
            tInfo.WidthPercentage = 100
            tInfo.SetWidths(New Single() {18, 32, 18, 32})
            AgregarPar(tInfo, "Fecha recepción:", FmtFecha(r("fecha_recepcion")), fInfo, fTxt)
            AgregarPar(tInfo, "Tipo:", r("tipo_recepcion").ToString(), fInfo, fTxt)
            AgregarPar(tInfo, "Estado:", r("estado_recepcion").ToString(), fInfo, fTxt)
            AgregarPar(tInfo, "Almacén destino:", r("almacen_nombre").ToString(), fInfo, fTxt)
            AgregarPar(tInfo, "Orden de compra:", r("numero_oc").ToString(), fInfo, fTxt)
            AgregarPar(tInfo, "Estado de la OC:", r("estado_oc").ToString(), fInfo, fTxt)
            AgregarPar(tInfo, "Proveedor:", r("prov_nombre").ToString(), fInfo, fTxt)
            AgregarPar(tInfo, "RUC proveedor:", r("prov_ruc").ToString(), fInfo, fTxt)
            ' Other null fields print as empty text through ToString; only the invoice number
            ' shows "-".
            AgregarPar(tInfo, "N° factura:", If(IsDBNull(r("numero_factura")), "-", r("numero_factura").ToString()), fInfo, fTxt)
            AgregarPar(tInfo, "Recibido por:", r("usuario_recepcion").ToString(), fInfo, fTxt)
            tInfo.SpacingAfter = 12
            doc.Add(tInfo)

            ' ===== LÍNEAS RECIBIDAS =====
            Dim tDet As New PdfPTable(8)
            tDet.WidthPercentage = 100
            ' The eight widths must match the eight headers and the eight cells added per line.
            tDet.SetWidths(New Single() {10, 28, 8, 9, 9, 9, 13, 14})
            ' Amounts are printed in the purchase order currency as stored, with no conversion
            ' applied.
            Dim cols() As String = {"Código", "Descripción", "U/M", "Solicit.", "Recibido", "Rechaz.",
                                    String.Format("Costo {0}", moneda), String.Format("Total {0}", moneda)}
            For Each c In cols
                tDet.AddCell(New PdfPCell(New Phrase(c, fTHead)) With {.BackgroundColor = cabColor, .HorizontalAlignment = Element.ALIGN_CENTER, .Padding = 4})
            Next

            Dim tRec As Decimal = 0, tRech As Decimal = 0, tVal As Decimal = 0
            Dim sinCosto As Integer = 0
            ' Each line total is received quantity times cost, e.g. 3 × 12.5 = 37.5; rejected
            ' quantities are summed separately and never reduce the value, and requested
            ' quantities are not totaled.
            For Each row As DataRow In dsDet.Tables(0).Rows
                Dim cRec As Decimal = ToDec(row("cantidad_recibida"))
                Dim cCosto As Decimal = ToDec(row("costo"))
                Dim tot As Decimal = cRec * cCosto
                tRec += cRec
                tRech += ToDec(row("cantidad_rechazada"))
                tVal += tot
                ' Only lines that actually received something with no positive cost are counted; a
                ' line with zero received and no cost is not flagged.
                If cCosto <= 0 AndAlso cRec > 0 Then sinCosto += 1

                Celda(tDet, row("codigo_producto").ToString(), fTxt, Element.ALIGN_LEFT)
                Celda(tDet, row("descripcion").ToString(), fTxt, Element.ALIGN_LEFT)
                Celda(tDet, row("unidad_medida").ToString(), fTxt, Element.ALIGN_CENTER)
                Celda(tDet, FmtNum(row("cantidad_solicitada"), "###,##0.###"), fTxt, Element.ALIGN_RIGHT)
                Celda(tDet, FmtNum(row("cantidad_recibida"), "###,##0.###"), fTxt, Element.ALIGN_RIGHT)
                Celda(tDet, FmtNum(row("cantidad_rechazada"), "###,##0.###"), fTxt, Element.ALIGN_RIGHT)
                Celda(tDet, FmtNum(cCosto, "###,##0.0000"), fTxt, Element.ALIGN_RIGHT)
                Celda(tDet, FmtNum(tot, "###,##0.00"), fTxt, Element.ALIGN_RIGHT)
            Next

            ' Fila de totales
            tDet.AddCell(New PdfPCell(New Phrase("TOTALES", fTot)) With {.Colspan = 4, .BackgroundColor = gris, .HorizontalAlignment = Element.ALIGN_RIGHT, .Padding = 4})
            Celda(tDet, FmtNum(tRec, "###,##0.###"), fTot, Element.ALIGN_RIGHT, gris)
            Celda(tDet, FmtNum(tRech, "###,##0.###"), fTot, Element.ALIGN_RIGHT, gris)
            Celda(tDet, "", fTot, Element.ALIGN_RIGHT, gris)
            Celda(tDet, FmtNum(tVal, "###,##0.00"), fTot, Element.ALIGN_RIGHT, gris)
            tDet.SpacingAfter = 8
            doc.Add(tDet)

            ' Warns that lines counted above add zero to the total value.
            If sinCosto > 0 Then
                doc.Add(New Paragraph(
                    String.Format("ATENCIÓN: {0} línea(s) sin costo unitario. Esa mercadería ingresa ", sinCosto) &
                    "al almacén valorizada en cero.", fAviso) With {.SpacingAfter = 8})
            End If

            ' ===== OBSERVACIONES =====
            Dim obs As String = If(IsDBNull(r("observaciones")), "", r("observaciones").ToString())
            ' Notes made only of spaces are skipped.
            If obs.Trim().Length > 0 Then
                doc.Add(New Paragraph("Observaciones:", fInfo))
                doc.Add(New Paragraph(obs, fTxt) With {.SpacingAfter = 10})
            End If

            ' ===== FIRMAS =====
            Dim tFir As New PdfPTable(2)
            tFir.WidthPercentage = 100
            tFir.SpacingBefore = 30
            ' Two signature cells fill the single row of the two-column table.
            For Each quien In {"Entregado por (proveedor / transportista)", "Recibido por (almacén)"}
                Dim cf As New PdfPCell(New Phrase(vbCrLf & vbCrLf & "______________________________" & vbCrLf & quien, fMini))
                cf.Border = 0
                cf.HorizontalAlignment = Element.ALIGN_CENTER
                cf.PaddingTop = 20
                tFir.AddCell(cf)
            Next
            doc.Add(tFir)

            ' The timestamp uses the local clock of the machine that generates the file.
            doc.Add(New Paragraph(String.Format("Generado el {0:dd/MM/yyyy HH:mm} — documento interno, no es comprobante de pago.", DateTime.Now), fMini) With {.Alignment = Element.ALIGN_CENTER, .SpacingBefore = 20})

            ' The document must be closed before the stream so the PDF is completed before the
            ' file is released.
            doc.Close()
            fsPdf.Close()   ' the writer leaves the file open after doc.Close()
            Return rutaArchivo

        Catch ex As Exception
            ' The receipt id is attached to the log entry so the failing record can be found.
            EventLogHelper.LogError("PdfRecepcion", ex, "id_recepcion=" & idRecepcion)
            MsgBox("Error generando el PDF de la recepción: " & ex.Message, vbCritical, "PdfRecepcion")
            Return ""
        End Try
    End Function

    ' Par etiqueta/valor para el bloque de info (4 celdas por fila)
    Private Sub AgregarPar(t As PdfPTable, etiqueta As String, valor As String, fLabel As Font, fTxt As Font)
        ' A Nothing value is printed as an empty cell rather than raising an error.
        t.AddCell(New PdfPCell(New Phrase(etiqueta, fLabel)) With {.Border = 0, .PaddingBottom = 3})
        t.AddCell(New PdfPCell(New Phrase(If(valor, "").Trim(), fTxt)) With {.Border = 0, .PaddingBottom = 3})
    End Sub

    Private Sub Celda(t As PdfPTable, texto As String, f As Font, alineacion As Integer,
                      Optional fondo As BaseColor = Nothing)
        ' The background is set only when a color is passed; body rows keep the default.
        Dim c As New PdfPCell(New Phrase(texto, f)) With {.HorizontalAlignment = alineacion, .Padding = 3}
        If fondo IsNot Nothing Then c.BackgroundColor = fondo
        t.AddCell(c)
    End Sub

    Private Function ToDec(o As Object) As Decimal
        ' Nothing, DBNull and values that cannot be converted all become 0, so bad cost data
        ' counts as zero and can trigger the no-cost warning.
        If o Is Nothing OrElse IsDBNull(o) Then Return 0
        Try
            Return Convert.ToDecimal(o)
        Catch
            Return 0
        End Try
    End Function

    Private Function ItemOrEmpty(ByVal row As DataRow, ByVal idx As Integer) As String
        Try
            ' An index outside the row's columns, a missing row or any read error returns ""
            ' instead of throwing.
            If row IsNot Nothing AndAlso idx >= 0 AndAlso idx < row.Table.Columns.Count Then
                Dim v As Object = row(idx)
                If v Is Nothing OrElse IsDBNull(v) Then Return ""
                Return v.ToString()
            End If
        Catch
        End Try
        Return ""
    End Function

    Private Function FmtFecha(o As Object) As String
        If o Is Nothing OrElse IsDBNull(o) Then Return "-"
        Try
            ' Values that are not dates are printed as their raw text.
            Return Convert.ToDateTime(o).ToString("dd/MM/yyyy")
        Catch
            Return o.ToString()
        End Try
    End Function

    Private Function FmtNum(o As Object, Optional fmt As String = "###,##0.0000") As String
        If o Is Nothing OrElse IsDBNull(o) Then Return "-"
        Try
            ' The format "###,##0.###" shows up to three decimals and drops trailing zeros, e.g.
            ' 2.5 prints "2.5" and 1234 prints "1,234", with separators from the current culture;
            ' unconvertible values print as their raw text.
            Return Convert.ToDecimal(o).ToString(fmt)
        Catch
            Return o.ToString()
        End Try
    End Function

End Module
