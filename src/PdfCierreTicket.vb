' Builds the cash-register closing report for one box as a PDF sized for 80 mm ticket paper,
' reading every figure from the database through BuscarDato for single values and CargaDS for
' DataSets. GenerarTicket80MM opens one iTextSharp Document and calls the section writers in a
' fixed order: header, daily summary, issued documents, petty-cash expenses, cash count,
' statistics and extra info. Each writer appends paragraphs or PdfPTables to that same document,
' so the call order is the print order. The writers share small cell helpers for 6-point Helvetica
' cells and take their SQL text from the query builders at the bottom, which interpolate the box
' id, its date and Lblterminal. GenerarTicketSoloEsencial writes a much shorter variant, and both
' entry points log failures to tbl_eventos and rethrow.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Windows.Forms.DataVisualization.Charting

Public Class PdfCierreTicket

    ' == tickera 80mm exacto ==
    Private WithEvents Ch As New Chart

    ''' <summary>
    ''' Returns the full path of the written PDF. Any exception from a section is logged with the
    ''' box id and rethrown, so callers see the failure rather than receiving a path.
    ''' </summary>
    Public Function GenerarTicket80MM(ByVal idCaja As Integer) As String
        Try
            ' The box's opening date is read once and passed down to the sections whose filters
            ' are date-based: petty cash, week and month totals, and top product.
            Dim fechaCaja As Date = BuscarDato("SELECT FECHA FROM tbl_cajah WHERE ID=" & idCaja, 0)

            ' ticket 80mm
            Dim tamanoPapel = New iTextSharp.text.Rectangle(226.8F, 3000)
            ' The page is 226.8 points wide, which is 80 mm at 72 points per inch (80 / 25.4 × 72
            ' ≈ 226.8), and 3000 points tall so the sections normally fit on one long page. The
            ' seconds-level timestamp gives each run its own file name, so reprinting a box never
            ' overwrites an earlier ticket.
            Dim rutaArchivo As String = IO.Path.Combine(RutaEnviadosSunat, $"TICKET-{idCaja}-{Now:yyyyMMddHHmmss}.pdf")

            ' CreateDirectory does nothing when the folder already exists. It runs before the
            ' FileStream is opened so the first run on a machine does not fail on a missing
            ' folder.
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(rutaArchivo))

            ' Margins are 3 points on every side to keep as much of the narrow width as possible
            ' for table columns.
            Using documento As New Document(tamanoPapel, 3, 3, 3, 3)
                Using archivoPDF As New FileStream(rutaArchivo, FileMode.Create)
                    ' GetInstance registers the writer with the document, so every later Add is
                    ' rendered into archivoPDF.
                    Dim copiarPDF As PdfWriter = PdfWriter.GetInstance(documento, archivoPDF)
                    ' The document must be opened before any Add call.
                    documento.Open()

                    ' Each section ends with its own spacer or separator line, so reordering these
                    ' calls moves whole blocks intact.
                    AgregarEncabezadoTicket(documento, idCaja, fechaCaja)

                    AgregarResumenCajaTicket(documento, idCaja, fechaCaja)
                    AgregarDocumentosTicket(documento, idCaja)
                    AgregarGastosTicket(documento, idCaja, fechaCaja)
                    AgregarArqueoEfectivoTicket(documento, idCaja)

                    AgregarEstadisticasTicket(documento, idCaja, fechaCaja)
                    AgregarInfoAdicionalTicket(documento, idCaja, fechaCaja)

                    ' Close must run while the FileStream is still open, because the writer
                    ' flushes the final PDF structure into it. Moving it after the inner End Using
                    ' would make the write fail.
                    documento.Close()
                End Using
            End Using

            ' The path is returned only after both Using blocks have finished, when the file is
            ' complete on disk.
            Return rutaArchivo

        Catch ex As Exception
            RegistrarError($"Error ticket 80mm ID: {idCaja}", ex)
            ' A bare Throw keeps the original stack trace for the caller.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The company block is printed only when TBL_EMPRESA has exactly one row; with zero or several
    ''' rows it is skipped, but the box details below are still added. Columns are read by position:
    ''' 0 under the RUC label, 1 in the title and 2 under the phone label.
    ''' </summary>
    Private Sub AgregarEncabezadoTicket(ByRef documentoPDF As Document, ByVal idCaja As Integer, ByVal fechaCaja As Date)
        ' info empresa compacta
        Using tablaDatosEmpresa As DataSet = CargaDS("SELECT * FROM TBL_EMPRESA")
            If tablaDatosEmpresa.Tables(0).Rows.Count = 1 Then
                Dim empresa As DataRow = tablaDatosEmpresa.Tables(0).Rows(0)

                ' titulo
                Dim tituloEmpresa As New Paragraph("CIERRE DE CAJA - " & empresa(1).ToString, FontFactory.GetFont("Helvetica-Bold", 8))
                tituloEmpresa.Alignment = Element.ALIGN_CENTER
                documentoPDF.Add(tituloEmpresa)

                ' ruc y telefono
                Dim infoBasica As New Paragraph($"RUC: {empresa(0)} | Tel: {empresa(2)}", FontFactory.GetFont("Helvetica", 6))
                infoBasica.Alignment = Element.ALIGN_CENTER
                documentoPDF.Add(infoBasica)

                ' A 40-character dash line serves as the horizontal rule throughout the ticket.
                documentoPDF.Add(New Paragraph(New String("-"c, 40)))
            End If
        End Using

        ' info caja compacta
        AgregarInfoCajaCompacta(documentoPDF, idCaja, fechaCaja)
        ' An empty paragraph is the only vertical spacing mechanism used in these sections.
        documentoPDF.Add(New Paragraph(" "))
    End Sub

    ''' <summary>
    ''' Adds a two-column label/value table with the branch, the opening time, the closing time when
    ''' there is one, the logged-in user and the box number. If the box row is not found, nothing is
    ''' added.
    ''' </summary>
    Private Sub AgregarInfoCajaCompacta(ByRef documentoPDF As Document, ByVal idCaja As Integer, ByVal fechaCaja As Date)
        Dim queryInfoBasica As String = $"SELECT h.Serie, Fecha, Horaa, FechaHorac FROM tbl_cajah h WHERE h.id={idCaja}"

        Using tablaBaseCaja As DataSet = CargaDS(queryInfoBasica)
            If tablaBaseCaja.Tables(0).Rows.Count > 0 Then
                Dim caja As DataRow = tablaBaseCaja.Tables(0).Rows(0)

                Dim tablaCaja As New PdfPTable(2)
                tablaCaja.WidthPercentage = 100
                tablaCaja.SetWidths({40.0F, 60.0F})

                ' Sucursal (acortado)
                Dim nombreSucursal As String = BuscarDato($"SELECT descripcion FROM tbl_terminales WHERE id={caja("Serie")} AND tipdoc='03'", 0)
                ' Long branch names are cut to 15 characters to fit the 60% column; for example, a
                ' 22-character name keeps only its first 15 characters. The name is looked up in
                ' tbl_terminales using the box's Serie as the terminal id, restricted to tipdoc
                ' '03'.
                If nombreSucursal.Length > 15 Then nombreSucursal = nombreSucursal.Substring(0, 15)
                AgregarFilaTablaCompacta(tablaCaja, "Sucursal:", nombreSucursal)

                ' Fechas compactas
                Dim fechaApertura As Date = Date.Parse(caja("Fecha").ToString).Date
                ' Horaa is parsed as a TimeSpan. In the format below, hh prints 0–23 hours and the
                ' backslash escapes the colon, so 14:05:30 prints as "14:05".
                Dim horaApertura As TimeSpan = TimeSpan.Parse(caja("Horaa").ToString)
                ' Only the date part of Fecha is kept, so opening prints like "03/07/24 14:05".
                AgregarFilaTablaCompacta(tablaCaja, "Apertura:", $"{fechaApertura:dd/MM/yy} {horaApertura:hh\:mm}")

                ' A box that is still open has no FechaHorac, and in that case the closing row is
                ' omitted entirely.
                If Not IsDBNull(caja("FechaHorac")) Then
                    Dim fechaCierre As Date = Date.Parse(caja("FechaHorac").ToString)
                    AgregarFilaTablaCompacta(tablaCaja, "Cierre:", fechaCierre.ToString("dd/MM/yy HH:mm"))
                End If

                ' Usuario y caja N
                AgregarFilaTablaCompacta(tablaCaja, "Usuario:", _usuarioLogueado)
                ' The user shown is whoever is logged in when the ticket is generated, not a value
                ' read from the box row.
                AgregarFilaTablaCompacta(tablaCaja, "Caja N°:", idCaja.ToString)

                documentoPDF.Add(tablaCaja)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Prints the movement summary from ObtenerQueryMovimientosCajaOriginal, followed by the
    ''' closing total stored on the box header. If the query returns no rows, it prints "Sin
    ''' movimientos" instead of the table and total.
    ''' </summary>
    Private Sub AgregarResumenCajaTicket(ByRef documentoPDF As Document, ByVal idCaja As Integer, ByVal fechaCaja As Date)
        ' tablita resumen
        Dim tituloResumen As New Paragraph("RESUMEN DIARIO DE CAJA", FontFactory.GetFont("Helvetica-Bold", 7))
        tituloResumen.Alignment = Element.ALIGN_CENTER
        documentoPDF.Add(tituloResumen)
        documentoPDF.Add(New Paragraph(" "))

        Dim queryMovimientos As String = ObtenerQueryMovimientosCajaOriginal(idCaja)
        Using tablaMovimientos As DataSet = CargaDS(queryMovimientos)
            If tablaMovimientos.Tables(0).Rows.Count > 0 Then
                Dim tabla As New PdfPTable(3)
                tabla.WidthPercentage = 100
                tabla.SetWidths({10.0F, 60.0F, 30.0F})

                AgregarCeldaCompacta(tabla, "#", True, 1)
                AgregarCeldaCompacta(tabla, "Descripción", True, 0)
                AgregarCeldaCompacta(tabla, "Monto", True, 2)

                ' At most nine rows are printed: with 12 rows the loop runs over indices 0 to
                ' Min(11, 8) = 8, and with 4 rows it covers 0 to 3.
                For i As Integer = 0 To Math.Min(tablaMovimientos.Tables(0).Rows.Count - 1, 8)
                    Dim fila As DataRow = tablaMovimientos.Tables(0).Rows(i)
                    ' Rows from the expense branch of the movement query arrive prefixed with five
                    ' spaces. They are re-indented to two spaces so they still read as sub-items
                    ' in the narrow column.
                    Dim desc As String = fila("DESCRIPCION").ToString

                    ' quitar espacios del principio si hay
                    If desc.StartsWith("     ") Then desc = "  " & desc.Trim
                    ' Truncation runs after re-indenting, so an indented entry keeps 20 characters
                    ' of text.
                    If desc.Length > 22 Then desc = desc.Substring(0, 22)

                    AgregarCeldaCompacta(tabla, (i + 1).ToString, False, 1)
                    AgregarCeldaCompacta(tabla, desc, False, 0)

                    ' The query wraps Total in ifnull, so the implicit conversion to Double does
                    ' not meet DBNull.
                    Dim monto As Double = fila("Total")
                    ' Expense rows come out negative, because the query multiplies by comporta =
                    ' -1, and they are printed in red.
                    Dim colorTexto As BaseColor = If(monto < 0, BaseColor.RED, BaseColor.BLACK)
                    ' For example, -1234.5 formats as "-1,234.50".
                    AgregarCeldaCompacta(tabla, Format(monto, "###,##0.00"), False, 2, colorTexto)
                Next

                documentoPDF.Add(tabla)

                ' total cierre
                Dim totalCierre As Double = BuscarDato($"SELECT ifnull((select total from tbl_cajah d where d.id={idCaja}),0)", 0)
                ' This figure is the total column stored on tbl_cajah and is not recomputed from
                ' the rows above; ifnull yields 0 when the box row is missing.
                Dim totalEjecutivo As New Paragraph($"TOTAL CIERRE: {Format(totalCierre, "###,##0.00")}", FontFactory.GetFont("Helvetica-Bold", 7))
                totalEjecutivo.Alignment = Element.ALIGN_RIGHT
                documentoPDF.Add(totalEjecutivo)
            Else
                documentoPDF.Add(New Paragraph("Sin movimientos", FontFactory.GetFont("Helvetica", 6)))
            End If
        End Using

        documentoPDF.Add(New Paragraph(" "))
        documentoPDF.Add(New Paragraph(New String("-"c, 40)))
    End Sub

    ''' <summary>
    ''' Computes the cash count from five tbl_cajad sums. Outflows are stored as negative amounts,
    ''' so SUM(-Monto) turns them positive before they are subtracted. For example, opening fund 200
    ''' + cash sales 850 − expenses 120 − transfer 300 = 630. This section has its own handler, so
    ''' an error here is logged once with this message and again by GenerarTicket80MM after the
    ''' rethrow.
    ''' </summary>
    Private Sub AgregarArqueoEfectivoTicket(ByRef documentoPDF As Document, ByVal idCaja As Integer)
        ' arqueo efectivo compacto
        Try
            ' 1. Fondo de apertura (Monto anterior)
            Dim fondoApertura As Double = BuscarDato($"SELECT IFNULL(SUM(Monto),0) FROM tbl_cajad WHERE id={idCaja} AND Tipo='AP'", 0)

            ' 2. Ventas en efectivo (id_medio=1)
            Dim ventasEfectivo As Double = BuscarDato($"SELECT IFNULL(SUM(Monto),0) FROM tbl_cajad WHERE id={idCaja} AND id_tipmov=0 AND id_medio=1 AND Tipo<>'AP'", 0)

            ' 3. Gastos en efectivo (excluye caja chica, id_medio=56)
            Dim gastosEfectivo As Double = BuscarDato($"SELECT IFNULL(SUM(-Monto),0) FROM tbl_cajad WHERE id={idCaja} AND id_tipmov=1 AND id_medio<>56", 0)

            ' 4. Salidas a CAJA CHICA (id_medio=56)
            Dim salidasCajaChica As Double = BuscarDato($"SELECT IFNULL(SUM(-Monto),0) FROM tbl_cajad WHERE id={idCaja} AND id_tipmov=1 AND id_medio=56", 0)

            ' 5. Efectivo en caja = Fondo + Ventas - Gastos - Salida a caja chica
            Dim efectivoCaja As Double = fondoApertura + ventasEfectivo - gastosEfectivo - salidasCajaChica

            Dim tituloArqueo As New Paragraph("ARQUEO DE EFECTIVO", FontFactory.GetFont("Helvetica-Bold", 7))
            tituloArqueo.Alignment = Element.ALIGN_CENTER
            documentoPDF.Add(tituloArqueo)

            Dim tablaArqueo As New PdfPTable(2)
            tablaArqueo.WidthPercentage = 100
            ' The label column gets 62% because "= Efectivo en caja:" is the longest label.
            tablaArqueo.SetWidths({62.0F, 38.0F})

            AgregarFilaTablaCompacta(tablaArqueo, "Fondo de apertura:", Format(fondoApertura, "###,##0.00"))
            AgregarFilaTablaCompacta(tablaArqueo, "+ Ventas en efectivo:", Format(ventasEfectivo, "###,##0.00"))
            AgregarFilaTablaCompacta(tablaArqueo, "- Gastos en efectivo:", Format(gastosEfectivo, "###,##0.00"))
            AgregarFilaTablaCompacta(tablaArqueo, "- A CAJA CHICA:", Format(salidasCajaChica, "###,##0.00"))
            AgregarFilaTablaCompacta(tablaArqueo, "= Efectivo en caja:", Format(efectivoCaja, "###,##0.00"))

            documentoPDF.Add(tablaArqueo)
            documentoPDF.Add(New Paragraph(" "))
            documentoPDF.Add(New Paragraph(New String("-"c, 40)))

        Catch ex As Exception
            ' The message names the cash-count section, so a failure here can be told apart in
            ' tbl_eventos from a general ticket failure.
            RegistrarError($"Error arqueo efectivo ticket ID: {idCaja}", ex)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Lists issued sales documents for the box grouped by type and by annulled/active state, then
    ''' prints the sum of active documents only. If there are no sales, only the title and a spacer
    ''' are added.
    ''' </summary>
    Private Sub AgregarDocumentosTicket(ByRef documentoPDF As Document, ByVal idCaja As Integer)
        ' boletas y facturas compacto
        Dim tituloDocumentos As New Paragraph("DOCUMENTOS EMITIDOS", FontFactory.GetFont("Helvetica-Bold", 7))
        tituloDocumentos.Alignment = Element.ALIGN_CENTER
        documentoPDF.Add(tituloDocumentos)

        ' Grouping on the CASE expression splits each document type into at most two rows, one for
        ' estado 99 (ANULADO) and one for everything else (ACTIVO). Any tipdoc other than '03' is
        ' labelled FACTURAS.
        Dim queryDocumentos As String = $"select case when tipdoc='03' then 'BOLETAS' ELSE 'FACTURAS' END TIPO, case when estado=99 then 'ANULADO' ELSE 'ACTIVO' END ESTADO, count(tipdoc) Op, SUM(VENTA) Total from tbl_ventah where id_caja={idCaja} group by tipdoc, case when estado=99 then 99 ELSE 1 end ORDER BY TIPDOC"
        Using tablaDocumentos As DataSet = CargaDS(queryDocumentos)
            If tablaDocumentos.Tables(0).Rows.Count > 0 Then

                ' tabla mas simple
                Dim tabla As New PdfPTable(4)
                tabla.WidthPercentage = 100
                tabla.SetWidths({30.0F, 20.0F, 20.0F, 30.0F})

                AgregarCeldaCompacta(tabla, "Tipo", True, 0)
                AgregarCeldaCompacta(tabla, "Estado", True, 1)
                AgregarCeldaCompacta(tabla, "Cant.", True, 1)
                AgregarCeldaCompacta(tabla, "Total", True, 2)

                Dim totalVentas As Double = 0
                For Each fila As DataRow In tablaDocumentos.Tables(0).Rows
                    Dim tipo As String = fila("TIPO").ToString
                    ' "BOLETAS" → "BOL" y "FACTURAS" → "FACT"
                    If tipo = "BOLETAS" Then tipo = "BOL"
                    ' The type labels are shortened to fit the 30% column.
                    If tipo = "FACTURAS" Then tipo = "FACT"

                    Dim estado As String = fila("ESTADO").ToString
                    ' Left keeps the first three characters, so "ACTIVO" becomes "ACT" and
                    ' "ANULADO" becomes "ANU".
                    Dim estadoCorto As String = Left(estado, 3)

                    AgregarCeldaCompacta(tabla, tipo, False, 0)
                    AgregarCeldaCompacta(tabla, estadoCorto, False, 1)
                    AgregarCeldaCompacta(tabla, fila("Op").ToString, False, 1)
                    AgregarCeldaCompacta(tabla, Format(CDbl(fila("Total")), "##,##0.00"), False, 2)

                    ' da igual si es boleta o factura, solo los que estan activos
                    If fila("ESTADO").ToString = "ACTIVO" Then
                        ' Annulled rows are shown but not added. For example, BOL ACTIVO 500 + BOL
                        ' ANULADO 40 + FACT ACTIVO 1200 gives a total of 1700.
                        totalVentas += CDbl(fila("Total"))
                    End If
                Next
                ' The table is added before the total so the total prints below it, right-aligned.
                documentoPDF.Add(tabla)

                ' total general compacto de la caja, solo documentos activos
                Dim totalVentasGeneral As String = Format(totalVentas, "##,##0.00")
                Dim totalVentasEjecutivo As New Paragraph($"TOTAL VENTA: {totalVentasGeneral}", FontFactory.GetFont("Helvetica-Bold", 7))
                totalVentasEjecutivo.Alignment = Element.ALIGN_RIGHT
                documentoPDF.Add(totalVentasEjecutivo)
            End If
        End Using
        documentoPDF.Add(New Paragraph(" "))
    End Sub

    ''' <summary>
    ''' Prints the petty-cash section only when the box user's petty-cash spending on the box date
    ''' is above zero. When it is, the total appears in the title and up to three expense lines
    ''' follow.
    ''' </summary>
    Private Sub AgregarGastosTicket(ByRef documentoPDF As Document, ByVal idCaja As Integer, ByVal fechaCaja As Date)
        ' gastos caja chica compacto
        Dim totalCajaChica As Double = BuscarDato(ObtenerQueryTotalGastosOriginal(idCaja, fechaCaja), 0)

        If totalCajaChica > 0 Then
            Dim tituloGastos As New Paragraph($"GASTOS CAJA CHICA: {Format(totalCajaChica, "###,##0.00")}", FontFactory.GetFont("Helvetica-Bold", 7))
            tituloGastos.Alignment = Element.ALIGN_CENTER
            documentoPDF.Add(tituloGastos)

            ' solo los top 3 gastos, no todos
            Dim queryGastos As String = ObtenerQueryGastosOriginal(idCaja, fechaCaja) & " LIMIT 3"
            ' LIMIT 3 is appended to a query ordered by Fecha and then referencia, so the lines
            ' printed are the three earliest by date and then by reference text.
            Using tablaGastos As DataSet = CargaDS(queryGastos)
                If tablaGastos.Tables(0).Rows.Count > 0 Then
                    For Each fila As DataRow In tablaGastos.Tables(0).Rows
                        Dim referencia As String = fila("Referencia").ToString
                        ' References are cut to 25 characters to keep each expense on one printed
                        ' line.
                        If referencia.Length > 25 Then referencia = referencia.Substring(0, 25)

                        ' Each line reads like "  03/07: Description = 45.00"; Fecha already falls
                        ' back to the petty-cash header date inside the query.
                        Dim lineaGasto As New Paragraph($"  {Format(CDate(fila("Fecha")), "dd/MM")}: {referencia} = {Format(CDbl(fila("Total")), "###,##0.00")}", FontFactory.GetFont("Helvetica", 6))
                        documentoPDF.Add(lineaGasto)
                    Next
                End If
            End Using

            ' The spacer is added only when the section was printed, so an empty petty-cash
            ' section leaves no gap.
            documentoPDF.Add(New Paragraph(" "))
        End If
    End Sub

    ''' <summary>
    ''' Prints a double-line separator and a two-column table with the average ticket, the week
    ''' number and week total, the month total in bold, and the total petty-cash expenses.
    ''' </summary>
    Private Sub AgregarEstadisticasTicket(ByRef documentoPDF As Document, ByVal idCaja As Integer, ByVal fechaCaja As Date)
        ' estadisticas compactas
        documentoPDF.Add(New Paragraph(New String("="c, 40)))

        Dim tituloEstadisticas As New Paragraph("ESTADÍSTICAS", FontFactory.GetFont("Helvetica-Bold", 7))
        tituloEstadisticas.Alignment = Element.ALIGN_CENTER
        documentoPDF.Add(tituloEstadisticas)

        Dim tablaEstadisticas As New PdfPTable(2)
        tablaEstadisticas.WidthPercentage = 100
        ' Values sit in the 40% column, right-aligned by AgregarFilaEstadistica.
        tablaEstadisticas.SetWidths({60.0F, 40.0F})

        ' ticket promedio
        Dim ticketPromedio As Double = BuscarDato(ObtenerQueryTicketPromedioOriginal(idCaja), 0)
        ' ObtenerQueryTicketPromedioOriginal returns 0 when the box has no documents, so this row
        ' always shows a number.
        AgregarFilaEstadistica(tablaEstadisticas, "Ticket promedio:", Format(ticketPromedio, "###,##0.00"))

        ' acumulados semana y mes
        Dim numeroSemana As Integer = BuscarDato(ObtenerQueryNumeroSemanaOriginal(fechaCaja, idCaja), 0)
        ' The week and month totals include only boxes with estado = 1 and an id up to this box's
        ' id. Reprinting an older box therefore shows the totals as they stood at that box.
        Dim acumSemana As Double = BuscarDato(ObtenerQueryAcumuladoSemanaOriginal(fechaCaja, idCaja), 0)
        ' The week number comes back 0 when no qualifying box exists in that week, and the label
        ' then reads "Acum. semana 0:".
        AgregarFilaEstadistica(tablaEstadisticas, $"Acum. semana {numeroSemana}:", Format(acumSemana, "###,##0.00"))

        Dim acumMes As Double = BuscarDato(ObtenerQueryAcumuladoMesOriginal(fechaCaja, idCaja), 0)
        ' The final True argument prints this row in bold.
        AgregarFilaEstadistica(tablaEstadisticas, "Acum. mensual:", Format(acumMes, "###,##0.00"), True)

        ' gastos totales
        Dim gastosTotales As Double = BuscarDato(ObtenerQueryTotalGastosOriginal(idCaja, fechaCaja), 0)
        ' This uses the same query as AgregarGastosTicket, but here it is printed even when the
        ' value is 0.
        AgregarFilaEstadistica(tablaEstadisticas, "Total gastos:", Format(gastosTotales, "###,##0.00"))

        documentoPDF.Add(tablaEstadisticas)
        documentoPDF.Add(New Paragraph(" "))
    End Sub

    ''' <summary>
    ''' Adds up to three optional one-line notes: the annulled document count, the outstanding
    ''' balance of pending orders, and the best-selling product of the box date. It then closes with
    ''' a double line.
    ''' </summary>
    Private Sub AgregarInfoAdicionalTicket(ByRef documentoPDF As Document, ByVal idCaja As Integer, ByVal fechaCaja As Date)
        ' docs anulados y pedidos si hay
        Dim queryAnulados As String = $"select count(*) from tbl_ventah where estado=99 AND id_caja={idCaja}"
        ' Annulled means estado 99, the same test used in the document summary.
        Dim documentosAnulados As Integer = BuscarDato(queryAnulados, 0)
        If documentosAnulados > 0 Then
            Dim infoAnulados As New Paragraph($"Documentos anulados: {documentosAnulados}", FontFactory.GetFont("Helvetica", 6))
            documentoPDF.Add(infoAnulados)
        End If

        ' The pending-order total is not filtered by box or date, only by the current terminal and
        ' estado.
        Dim pedidosPendientes As Double = BuscarDato(ObtenerQueryTotalPedidosPendientesOriginal(idCaja, fechaCaja), 0)
        If pedidosPendientes > 0 Then
            Dim infoPedidos As New Paragraph($"Pedidos pendientes: {Format(pedidosPendientes, "###,##0.00")}", FontFactory.GetFont("Helvetica", 6))
            documentoPDF.Add(infoPedidos)
        End If

        ' producto mas vendido
        Dim queryTopProducto As String = $"select descripcion, Sum(Cantidad) Cantidad from vw_detalleventa where Fecha='{fechaCaja:yyyy-MM-dd}' group by descripcion order by Cantidad desc limit 1"
        ' The top product is chosen from every sale in vw_detalleventa on the box date, not only
        ' the sales of this box; ties in quantity are resolved by the database.
        Using tablaProductos As DataSet = CargaDS(queryTopProducto)
            If tablaProductos.Tables(0).Rows.Count > 0 Then
                Dim producto As DataRow = tablaProductos.Tables(0).Rows(0)
                Dim nombreProducto As String = producto("descripcion").ToString
                ' Names are cut to 20 characters so the quantity in parentheses stays on the same
                ' line.
                If nombreProducto.Length > 20 Then nombreProducto = nombreProducto.Substring(0, 20)

                Dim infoProducto As New Paragraph($"Más vendido: {nombreProducto} ({producto("Cantidad")})", FontFactory.GetFont("Helvetica", 6))
                documentoPDF.Add(infoProducto)
            End If
        End Using

        ' The double line closes the ticket body.
        documentoPDF.Add(New Paragraph(New String("="c, 40)))
    End Sub

    ''' <summary>
    ''' Adds one label/value pair as two borderless cells, with the label in bold. It fills exactly
    ''' one row only when the table has two columns, which is how every caller builds it.
    ''' </summary>
    Private Sub AgregarFilaTablaCompacta(ByRef tabla As PdfPTable, ByVal etiqueta As String, ByVal valor As String)
        ' tablita ultra compacta
        Dim celdaEtiqueta As New PdfPCell(New Phrase(etiqueta, FontFactory.GetFont("Helvetica-Bold", 6)))
        celdaEtiqueta.BorderWidth = 0
        celdaEtiqueta.Padding = 1
        Dim celdaValor As New PdfPCell(New Phrase(valor, FontFactory.GetFont("Helvetica", 6)))
        celdaValor.BorderWidth = 0
        celdaValor.Padding = 1
        tabla.AddCell(celdaEtiqueta)
        tabla.AddCell(celdaValor)
    End Sub

    ''' <summary>
    ''' The alineacion value is passed straight to HorizontalAlignment, where iText uses 0 for left,
    ''' 1 for center and 2 for right. That is why callers pass those numbers.
    ''' </summary>
    Private Sub AgregarCeldaCompacta(ByRef tabla As PdfPTable, ByVal texto As String, ByVal negrita As Boolean, Optional ByVal alineacion As Integer = 0, Optional ByVal colorTexto As BaseColor = Nothing)
        ' celda mini para la tabla
        Dim fuente As iTextSharp.text.Font = If(negrita, FontFactory.GetFont("Helvetica-Bold", 6), FontFactory.GetFont("Helvetica", 6))
        ' When a color is given, the font is replaced by regular Helvetica in that color, so a
        ' colored cell is never bold even if negrita is True.
        If colorTexto IsNot Nothing Then
            fuente = FontFactory.GetFont("Helvetica", 6, iTextSharp.text.Font.NORMAL, colorTexto)
        End If

        Dim celda As New PdfPCell(New Phrase(texto, fuente))
        celda.HorizontalAlignment = alineacion
        celda.VerticalAlignment = Element.ALIGN_MIDDLE
        ' The thin 0.1-point border draws a light grid, unlike the borderless label/value rows.
        celda.BorderWidth = 0.1
        celda.Padding = 1
        tabla.AddCell(celda)
    End Sub

    ''' <summary>
    ''' Adds a label/value row with the value right-aligned; destacar switches both cells to bold.
    ''' </summary>
    Private Sub AgregarFilaEstadistica(ByRef tabla As PdfPTable, ByVal etiqueta As String, ByVal valor As String, Optional ByVal destacar As Boolean = False)
        ' estadistica en una linea del tamaño de un paramecio
        Dim fuenteEtiqueta As iTextSharp.text.Font = If(destacar, FontFactory.GetFont("Helvetica-Bold", 6), FontFactory.GetFont("Helvetica", 6))
        Dim fuenteValor As iTextSharp.text.Font = If(destacar, FontFactory.GetFont("Helvetica-Bold", 6), FontFactory.GetFont("Helvetica", 6))

        Dim celdaEtiqueta As New PdfPCell(New Phrase(etiqueta, fuenteEtiqueta))
        celdaEtiqueta.BorderWidth = 0
        celdaEtiqueta.Padding = 1
        Dim celdaValor As New PdfPCell(New Phrase(valor, fuenteValor))
        celdaValor.BorderWidth = 0
        celdaValor.HorizontalAlignment = Element.ALIGN_RIGHT
        celdaValor.Padding = 1
        tabla.AddCell(celdaEtiqueta)
        tabla.AddCell(celdaValor)
    End Sub

    ' funciones originales pero para usar aqui
    Private Function ObtenerQueryMovimientosCajaOriginal(ByVal idCaja As Integer) As String
        ' The union yields four kinds of rows: cash sales (id_medio 1, grupo 0), expense methods
        ' of grupo 1 signed negative through monto*Comporta and indented with five spaces, a
        ' single TOTAL EFECTIVO row over type-1 movements or cash, and then non-cash grupo 0
        ' methods. UNION drops exact duplicate rows. With no ORDER BY, the printed order depends
        ' on how the database returns the union.
        Return $"
        SELECT descripcion, Op, ifnull(Total,0) Total FROM (
            SELECT Concat(Space(0), Descripcion) Descripcion, COUNT(m.id) OP, SUM(monto) Total 
            FROM tbl_cajad d 
            INNER JOIN tbl_metodos m ON d.id_medio=m.id 
            WHERE d.id = {idCaja} AND grupo = 0 AND id_medio = 1 
            GROUP BY m.descripcion 
            
            UNION 
            
            SELECT Concat(Space(5), Descripcion) Descripcion, COUNT(m.id) OP, SUM(monto*Comporta) Total 
            FROM tbl_cajad d 
            INNER JOIN tbl_metodos m ON d.id_medio=m.id 
            WHERE d.id = {idCaja} AND comporta=-1 AND grupo = 1 
            GROUP BY m.descripcion
            
            UNION 
            
            SELECT 'TOTAL EFECTIVO' Descripcion, COUNT(d.id) OP, IFNULL(SUM(d.Monto),0) Total
            FROM tbl_cajad d
            WHERE d.id = {idCaja} AND (d.id_tipmov = 1 OR d.id_medio = 1)
            
            UNION 
            
            SELECT Concat(Space(0), Descripcion) Descripcion, COUNT(m.id) OP, SUM(monto) Total 
            FROM tbl_cajad d 
            INNER JOIN tbl_metodos m ON d.id_medio=m.id 
            WHERE d.id = {idCaja} AND grupo = 0 AND id_medio > 1 
            GROUP BY m.descripcion
        ) t"
    End Function
    ''' <summary>
    ''' The average ticket is the rounded SubTotal of detail lines with venta &gt; 0 on the current
    ''' terminal, excluding the listed article ids, divided by the count of every sales header in
    ''' the box. For example, 1500 / 40 = 37.50. NULLIF turns a zero count into NULL instead of a
    ''' division error, and the outer IFNULL then yields 0.
    ''' </summary>
    Private Function ObtenerQueryTicketPromedioOriginal(ByVal idCaja As Integer) As String
        Return $"
SELECT 
    IFNULL(
        (
            SELECT 
                ROUND(SubTotal / NULLIF(Cantidad, 0), 2)
            FROM (
                SELECT 
                    IFNULL(
                        (
                            SELECT COUNT(id_caja) 
                            FROM tbl_ventah h 
                            WHERE h.id_caja = {idCaja}
                        ), 0
                    ) AS Cantidad,
                    ROUND(SUM(d.SubTotal), 2) AS SubTotal
                FROM tbl_ventad d
                INNER JOIN tbl_ventah h 
                    ON d.id_terminal = h.id_terminal
                   AND d.id_venta = h.id_venta
                WHERE h.id_caja = {idCaja}
                  AND d.venta > 0
                  AND d.id_articulo NOT IN ('000000A','6190000001')
                  AND d.id_terminal = {Lblterminal}
            ) t
        ), 0
    ) AS TickProm
"
    End Function
    ''' <summary>
    ''' Returns WEEKOFYEAR of the given date when at least one estado = 1 box with an id up to
    ''' idCaja falls in that week number, and 0 otherwise.
    ''' </summary>
    Private Function ObtenerQueryNumeroSemanaOriginal(ByVal fecha As Date, ByVal idCaja As Integer) As String
        Return $"Select ifnull((SELECT WEEKOFYEAR(Fecha) NumSem from tbl_cajah where WEEKOFYEAR(Fecha)=WEEKOFYEAR('{fecha:yyyy-MM-dd}') and id<={idCaja} and estado=1 limit 1),0) a"
    End Function

    ''' <summary>
    ''' Sums the total of estado = 1 boxes in the same year and week as the date, up to and
    ''' including this box id; ifnull gives 0 when none match.
    ''' </summary>
    Private Function ObtenerQueryAcumuladoSemanaOriginal(ByVal fecha As Date, ByVal idCaja As Integer) As String
        Return $"select ifnull((SELECT sum(total) TotSemana from tbl_cajah where YEAR(fecha)=YEAR('{fecha:yyyy-MM-dd}') and WEEKOFYEAR(Fecha)=WEEKOFYEAR('{fecha:yyyy-MM-dd}') and id<={idCaja} and estado=1),0) b"
    End Function

    ''' <summary>
    ''' The same rule as the weekly total, but matching year and month.
    ''' </summary>
    Private Function ObtenerQueryAcumuladoMesOriginal(ByVal fecha As Date, ByVal idCaja As Integer) As String
        Return $"select ifnull((SELECT sum(total) TotSemana from tbl_cajah where year(Fecha)=year('{fecha:yyyy-MM-dd}') and month(Fecha)=month('{fecha:yyyy-MM-dd}') and id<={idCaja} and estado=1),0) a"
    End Function

    ''' <summary>
    ''' Builds a monthly summary: per-method income (comporta 1), per-method expenses (comporta -1),
    ''' then TOTAL INGRESOS, TOTAL GASTOS and SALDO rows. The petty-cash total is fetched first and
    ''' embedded as a literal number, so it is added to the expenses and subtracted from the
    ''' balance. The fragment from CajaChicaOrigen.ExcluirEntregas, keyed on the methods alias c, is
    ''' appended to the last two parts.
    ''' </summary>
    Private Function ObtenerQueryResumenMensualOriginal(ByVal idCaja As Integer, ByVal fechaCaja As Date) As String
        Dim gastosCajaChica As Double = BuscarDato(ObtenerQueryTotalGastosOriginal(idCaja, fechaCaja), 0)

        Return "SELECT c.descripcion Descripcion, SUM(Monto*comporta) Monto FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}') and comporta=1 " &
               "GROUP BY c.id, c.descripcion UNION " &
               "SELECT c.descripcion Descripcion, SUM(Monto*comporta) Monto FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}') and comporta=-1 " &
               "GROUP BY c.id, c.descripcion UNION " &
               "SELECT 'TOTAL INGRESOS' Descripcion, SUM(Monto*comporta) Monto FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}') and comporta=1 " &
               "UNION " &
               $"SELECT 'TOTAL GASTOS' Descripcion, ifnull(SUM(Monto*comporta),0) + {gastosCajaChica} Monto " &
               "FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}') and comporta=-1 " &
               CajaChicaOrigen.ExcluirEntregas("c") & " UNION " &
               $"SELECT 'SALDO' Descripcion, SUM(Monto*comporta) - {gastosCajaChica} Monto " &
               "FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}')" & CajaChicaOrigen.ExcluirEntregas("c")
    End Function

    ''' <summary>
    ''' Petty-cash detail lines belong to a box when their operation date, falling back to the
    ''' petty-cash header date, is on the box's day and the petty-cash header user is the box user.
    ''' The join to tbl_cajah only supplies those two values.
    ''' </summary>
    Private Function ObtenerQueryGastosOriginal(ByVal idCaja As Integer, ByVal fechaCaja As Date) As String
        Return "SELECT IFNULL(cd.fecha_operacion, ch.Fecha) AS Fecha, cd.Proveedor AS Grupo, cd.Descripcion AS referencia, cd.monto AS Total FROM ((tbl_cajachicah ch INNER JOIN tbl_cajachicad cd ON ch.id=cd.id) " &
               $"INNER JOIN tbl_cajah ca ON ca.id={idCaja}) " &
               "WHERE DATE(IFNULL(cd.fecha_operacion, ch.Fecha)) = DATE(ca.Fecha) AND ch.id_Usuario = ca.Usuario ORDER BY Fecha, referencia"
    End Function
    ''' <summary>
    ''' This applies the same filter as ObtenerQueryGastosOriginal and sums the amounts, giving 0
    ''' when nothing matches.
    ''' </summary>
    Private Function ObtenerQueryTotalGastosOriginal(ByVal idCaja As Integer, ByVal fechaCaja As Date) As String
        Return "SELECT IFNULL(SUM(cd.monto),0) FROM ((tbl_cajachicah ch INNER JOIN tbl_cajachicad cd ON ch.id=cd.id) " &
               $"INNER JOIN tbl_cajah ca ON ca.id={idCaja}) " &
               "WHERE DATE(IFNULL(cd.fecha_operacion, ch.Fecha)) = DATE(ca.Fecha) AND ch.id_Usuario = ca.Usuario"
    End Function

    ''' <summary>
    ''' Lists pending orders on the current terminal up to the box date, with Saldo equal to Venta
    ''' minus the advance payments recorded in tbl_pagoacuenta. ModoTrabajo 1 includes orders with
    ''' estado up to 1; any other mode includes up to 2.
    ''' </summary>
    Private Function ObtenerQueryPedidosPendientesOriginal(ByVal idCaja As Integer, ByVal fechaCaja As Date) As String
        If ModoTrabajo = 1 Then
            Return $"select id_terminal, Id_venta, cliente, cast(fechahora as date) Fecha, Venta, ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0) Anticipo, (Venta-ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0)) Saldo from tbl_pedidoh p where id_terminal={Lblterminal} and cast(fechahora as date)<='{fechaCaja:yyyy-MM-dd}' and estado<=1"
        Else
            Return $"select id_terminal, Id_venta, cliente, cast(fechahora as date) Fecha, Venta, ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0) Anticipo, (Venta-ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0)) Saldo from tbl_pedidoh p where id_terminal={Lblterminal} and cast(fechahora as date)<='{fechaCaja:yyyy-MM-dd}' and estado<=2"
        End If
    End Function

    ''' <summary>
    ''' Sums the Saldo of every order on the current terminal with estado up to 2, with no date or
    ''' mode condition.
    ''' </summary>
    Private Function ObtenerQueryTotalPedidosPendientesOriginal(ByVal idCaja As Integer, ByVal fechaCaja As Date) As String
        Return $"select ifnull((select sum((Venta-ifnull((select sum(monto) from tbl_pagoacuenta pa where pa.id_terminal=p.id_terminal and pedido=p.id_venta),0))) Total from tbl_pedidoh p where id_terminal={Lblterminal} and estado<=2),0)"
    End Function

    Private Sub RegistrarError(ByVal mensaje As String, ByVal ex As Exception)
        ' Backslashes and single quotes are doubled so the message can sit inside the
        ' single-quoted SQL literal below; for example, can't becomes can''t.
        Dim detalle As String = ($"{mensaje}: {ex.Message}").Replace("\", "\\").Replace("'", "''")
        UpdateRegistrosS($"INSERT INTO tbl_eventos (Evento, FechaHora) VALUES('ERROR - {detalle}', NOW())")
    End Sub

    ''' <summary>
    ''' Writes the minimal ticket: a title with the box and date, the stored closing total, the
    ''' count of non-annulled documents per type, and the print time. It logs and rethrows on
    ''' failure just like GenerarTicket80MM.
    ''' </summary>
    Public Function GenerarTicketSoloEsencial(ByVal idCaja As Integer) As String
        Try
            ' EL MÁS CORTO POSIBLE - sin grafico, solo lo esencial
            Dim fechaCaja As Date = BuscarDato("SELECT FECHA FROM tbl_cajah WHERE ID=" & idCaja, 0)

            Dim tamanoPapel = New iTextSharp.text.Rectangle(226.8F, 500) ' altura ajustable
            ' The name has no timestamp, so FileMode.Create replaces the previous short ticket for
            ' the same box. There is no CreateDirectory call here, so the folder must already
            ' exist.
            Dim rutaArchivo As String = IO.Path.Combine(RutaEnviadosSunat, $"TICKET-CORTO-{idCaja}.pdf")

            Using documento As New Document(tamanoPapel, 2, 2, 2, 2)
                Using archivoPDF As New FileStream(rutaArchivo, FileMode.Create)
                    PdfWriter.GetInstance(documento, archivoPDF)
                    documento.Open()

                    ' SOLO LO ESENCIALISIMO
                    Dim titulo As New Paragraph($"CIERRE CAJA {idCaja} - {fechaCaja:dd/MM/yy}", FontFactory.GetFont("Helvetica-Bold", 8))
                    titulo.Alignment = Element.ALIGN_CENTER
                    documento.Add(titulo)
                    documento.Add(New Paragraph(New String("-"c, 40)))

                    ' Total cierre
                    Dim totalCierre As Double = BuscarDato($"SELECT ifnull((select total from tbl_cajah d where d.id={idCaja}),0)", 0)
                    ' This is the same stored tbl_cajah total printed by the full ticket.
                    documento.Add(New Paragraph($"TOTAL: {Format(totalCierre, "###,##0.00")}", FontFactory.GetFont("Helvetica-Bold", 9)))

                    ' Docs emitidos
                    Dim queryDocs As String = $"select case when tipdoc='03' then 'BOL:' ELSE 'FACT:' END TIPO, count(*) Cant from tbl_ventah where id_caja={idCaja} and estado<99 group by tipdoc"
                    ' Only documents with estado below 99 are counted, one line per document type.
                    Using tablaDocs As DataSet = CargaDS(queryDocs)
                        For Each fila As DataRow In tablaDocs.Tables(0).Rows
                            documento.Add(New Paragraph($"{fila("TIPO")} {fila("Cant")}", FontFactory.GetFont("Helvetica", 7)))
                        Next
                    End Using

                    documento.Add(New Paragraph(New String("="c, 40)))
                    ' The timestamp shows when the ticket was printed, not when the box was
                    ' closed.
                    documento.Add(New Paragraph(Date.Now.ToString("dd/MM/yyyy HH:mm"), FontFactory.GetFont("Helvetica", 6)))
                    documento.Add(New Paragraph("NANO Invoice", FontFactory.GetFont("Helvetica", 6)))

                    ' Close runs inside both Using blocks for the same reason as in
                    ' GenerarTicket80MM: the writer needs the stream open to finish the file.
                    documento.Close()
                End Using
            End Using

            Return rutaArchivo

        Catch ex As Exception
            RegistrarError($"Error ticket corto ID: {idCaja}", ex)
            Throw
        End Try
    End Function

End Class
