' Builds a narrow receipt-style PDF that lists the pending orders of one terminal, and returns the
' path of the written file. GenerarTicket opens the document over a file stream and then calls the
' header, order-list and footer helpers in that order. The sum returned by the list is passed on
' to the footer. Company and order data come from BDTools.CargaDS. Any error is logged with the
' terminal number and rethrown to the caller.
Imports System.IO
Imports System.Data.Common
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Public Class PdfPedidosPendientesTicket

    Public Function GenerarTicket(ByVal terminal As Integer) As String
        Try
            ' The width of 226.8 points is 80 mm (226.8 / 72 × 25.4). The height is fixed at 1500
            ' points, so a long list continues on further pages of the same size.
            Dim posSize As New Rectangle(226.8F, 1500.0F)

            ' The name carries a timestamp down to the second, for example PENDIENTES-T3- followed
            ' by 14 digits. Two tickets for the same terminal in the same second share a name, and
            ' FileMode.Create overwrites the earlier file.
            Dim rutaSalida As String = Path.Combine(
            Declaraciones.RutaEnviadosSunat,
            $"PENDIENTES-T{terminal}-{Now:yyyyMMddHHmmss}.pdf")

            Directory.CreateDirectory(Path.GetDirectoryName(rutaSalida))

            Using doc As New Document(posSize, 4, 4, 4, 4)
                Using fs As New FileStream(rutaSalida, FileMode.Create)
                    ' Binding the writer to the document must happen before Open, or nothing is
                    ' written to the stream.
                    PdfWriter.GetInstance(doc, fs)
                    doc.Open()

                    AgregarEncabezado(doc, terminal)
                    Dim totalGeneral As Decimal = AgregarListaPedidos(doc, terminal)
                    AgregarPie(doc, totalGeneral)

                    ' Close finishes the PDF while the stream is still open, so the returned path
                    ' points to a complete file.
                    doc.Close()
                End Using
            End Using

            Return rutaSalida

        Catch ex As Exception
            EventLogHelper.LogError("PdfPedidosPendientesTicket.GenerarTicket", ex,
            $"terminal={terminal}")
            ' A bare Throw keeps the original stack trace after logging.
            Throw
        End Try
    End Function

    Private Sub AgregarEncabezado(ByVal doc As Document, ByVal terminal As Integer)
        Dim fH1 As Font = FontFactory.GetFont("Helvetica-Bold", 9)
        Dim fP As Font = FontFactory.GetFont("Helvetica", 6.5F)
        Dim fB As Font = FontFactory.GetFont("Helvetica-Bold", 7.5F)

        Dim sqlEmpresa As String = "SELECT * FROM TBL_EMPRESA"

        Using dsEmpresa As DataSet = BDTools.CargaDS(sqlEmpresa)
            ' Name and RUC print only when exactly one company row exists. The columns are read by
            ' position, so index 1 is printed as the name and index 0 as the RUC.
            If dsEmpresa.Tables(0).Rows.Count = 1 Then
                Dim dr = dsEmpresa.Tables(0).Rows(0)

                Dim razon As New Paragraph(dr.Item(1).ToString.ToUpper, fH1) With {
                .Alignment = Element.ALIGN_CENTER
            }
                doc.Add(razon)
                Dim Ruc As New Paragraph($"RUC: {dr.Item(0)}", fP) With {
                .Alignment = Element.ALIGN_CENTER
            }
                doc.Add(Ruc)
            End If
        End Using

        doc.Add(New Paragraph(New String("-"c, 42), fP))

        Dim titulo As New Paragraph("PEDIDOS PENDIENTES", fB) With {.Alignment = Element.ALIGN_CENTER}
        doc.Add(titulo)

        Dim sub1 As New Paragraph($"Terminal: {terminal}    Generado: {Now:dd/MM/yyyy HH:mm}", fP) With {.Alignment = Element.ALIGN_CENTER}
        doc.Add(sub1)

        doc.Add(New Paragraph(New String("-"c, 42), fP))
    End Sub

    Private Function AgregarListaPedidos(ByVal doc As Document, ByVal terminal As Integer) As Decimal
        Dim fHead As Font = FontFactory.GetFont("Helvetica-Bold", 7)
        Dim fCell As Font = FontFactory.GetFont("Helvetica", 7)
        Dim fTotal As Font = FontFactory.GetFont("Helvetica-Bold", 7.5F)

        Dim tbl As New PdfPTable(4)
        tbl.WidthPercentage = 100
        ' The widths are relative and sum to 100, so they act as percentages of the full table
        ' width.
        tbl.SetWidths(New Single() {20.0F, 20.0F, 34.0F, 26.0F})

        ' Border 2 draws only a bottom rule under the headers. Alignment 0 is left, 1 is centre
        ' and 2 is right.
        Dim hPed = New PdfPCell(New Phrase("Pedido", fHead)) With {.HorizontalAlignment = 0, .Border = 2, .PaddingBottom = 2}
        tbl.AddCell(hPed)
        Dim hFec = New PdfPCell(New Phrase("Fecha", fHead)) With {.HorizontalAlignment = 0, .Border = 2, .PaddingBottom = 2}
        tbl.AddCell(hFec)
        Dim hCli = New PdfPCell(New Phrase("Cliente", fHead)) With {.HorizontalAlignment = 0, .Border = 2, .PaddingBottom = 2}
        tbl.AddCell(hCli)
        Dim hTot = New PdfPCell(New Phrase("Total", fHead)) With {.HorizontalAlignment = 2, .Border = 2, .PaddingBottom = 2}
        tbl.AddCell(hTot)

        ' States 0, 1, 2 and 7 count as pending here. COALESCE turns a null total into 0, so the
        ' conversion below never sees DBNull. The newest orders come first.
        Dim sql As String = "SELECT h.id_terminal, h.id_venta, h.cliente, h.fechahora, COALESCE(h.total,0) AS total " &
            "  FROM tbl_pedidoh h " &
            " WHERE h.id_terminal = " & terminal &
            "   AND h.estado IN (0,1,2,7) " &
            " ORDER BY h.id_venta DESC"

        Dim ds = BDTools.CargaDS(sql)
        Dim granTotal As Decimal = 0D

        ' With no result or no rows, the table gets one centred cell across all four columns, and
        ' the returned total stays 0.
        If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                ' For example, terminal 3 and sale 1542 give "003-001542".
                Dim pedStr As String = $"{Convert.ToInt32(dr("id_terminal")):000}-{Convert.ToInt32(dr("id_venta")):000000}"
                Dim cli As String = dr("cliente").ToString().Trim()
                ' Longer names become 17 characters plus an ellipsis, 18 in all. NoWrap on the
                ' cell keeps each row on one line.
                If cli.Length > 18 Then cli = cli.Substring(0, 17) & "…"
                Dim tot As Decimal = Convert.ToDecimal(dr("total"))
                Dim fecha As String = ""
                If Not IsDBNull(dr("fechahora")) Then fecha = Convert.ToDateTime(dr("fechahora")).ToString("dd/MM/yyyy")
                granTotal += tot

                Dim c1 = New PdfPCell(New Phrase(pedStr, fCell)) With {.Border = 0, .PaddingBottom = 1}
                c1.HorizontalAlignment = 0
                tbl.AddCell(c1)
                Dim c2 = New PdfPCell(New Phrase(fecha, fCell)) With {.Border = 0, .PaddingBottom = 1}
                c2.HorizontalAlignment = 0
                tbl.AddCell(c2)
                Dim c3 = New PdfPCell(New Phrase(cli, fCell)) With {.Border = 0, .PaddingBottom = 1, .NoWrap = True}
                c3.HorizontalAlignment = 0
                tbl.AddCell(c3)
                ' N2 uses the current culture's separators, as does the footer total.
                Dim c4 = New PdfPCell(New Phrase(tot.ToString("N2"), fTotal)) With {.Border = 0, .PaddingBottom = 1}
                c4.HorizontalAlignment = 2
                tbl.AddCell(c4)
            Next
        Else
            Dim vacio = New PdfPCell(New Phrase("Sin pedidos pendientes.", fCell)) With {.Colspan = 4, .Border = 0, .PaddingTop = 8, .PaddingBottom = 8}
            vacio.HorizontalAlignment = 1
            tbl.AddCell(vacio)
        End If

        doc.Add(tbl)
        Return granTotal
    End Function

    Private Sub AgregarPie(ByVal doc As Document, ByVal totalGeneral As Decimal)
        Dim fP As Font = FontFactory.GetFont("Helvetica", 6.5F)
        Dim fTotal As Font = FontFactory.GetFont("Helvetica-Bold", 9)

        doc.Add(New Paragraph(New String("-"c, 42), fP))

        Dim total As New Paragraph($"TOTAL PENDIENTE: S/ {totalGeneral:N2}", fTotal) With {.Alignment = Element.ALIGN_RIGHT}
        doc.Add(total)

        doc.Add(New Paragraph(New String("-"c, 42), fP))

        ' The three blank paragraphs leave empty space below the total at the end of the ticket.
        doc.Add(New Paragraph(" ", fP))
        doc.Add(New Paragraph(" ", fP))
        doc.Add(New Paragraph(" ", fP))
    End Sub

End Class
