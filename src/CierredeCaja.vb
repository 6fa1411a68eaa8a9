Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class CierredeCaja
    Private WithEvents Ch As New Chart

    ''' <summary>
    ''' Genera reporte PDF completo con resumen ejecutivo, análisis, gráficos y tablas
    ''' </summary>
    ''' <param name="idCaja">ID de la caja a reportar</param>
    ''' <param name="carpetaSalida">Carpeta donde se guardará el PDF. Si no se especifica, usa Declaraciones.RutaSunatTempo</param>
    ''' <returns>Ruta completa del archivo PDF generado</returns>
    Public Function GenerarReporteCierreCaja(idCaja As Integer, Optional carpetaSalida As String = "") As String
        Try
            Dim fechaCaja As DateTime = BuscarDato($"SELECT FECHA FROM tbl_cajah WHERE ID={idCaja}", 0)
            ' The suffix is hours, minutes and seconds. For example, 14:05:37 gives 140537, so two
            ' runs for the same box usually get different names.
            Dim nombreOp As String = $"{RucdeEmpresa}-DI-{idCaja}-{fechaCaja:dd-MM-yyyy}-{Now:HHmmss}"

            ' Determinar directorio de salida
            Dim directorioSalida As String
            If carpetaSalida.Trim.Length > 0 Then
                directorioSalida = carpetaSalida
            Else
                ' With no folder given, each report gets its own subfolder named after the file.
                directorioSalida = Path.Combine(RutaSunatTempo, nombreOp)
            End If

            Dim rutaCompletaPDF As String = Path.Combine(directorioSalida, $"{nombreOp}.pdf")

            ' Crear directorio si no existe
            Directory.CreateDirectory(directorioSalida)

            ' Inicializar controles de gráficos
            InicializarControlChart()

            ' Generar PDF con iTextSharp
            Using documentoPDF As New Document(PageSize.A4, 28.0F, 28.0F, 24.0F, 34.0F)
                ' FileMode.Create overwrites any existing file with the same name.
                Using streamPDF As New FileStream(rutaCompletaPDF, FileMode.Create)
                    Dim writer As PdfWriter = PdfWriter.GetInstance(documentoPDF, streamPDF)

                    ' Configurar footer usando PieDeCierre
                    writer.PageEvent = New PieDeCierre()

                    documentoPDF.Open()

                    ' Configurar metadatos del documento
                    documentoPDF.AddAuthor("Sistema NANO Invoice")
                    documentoPDF.AddCreator("NANO Invoice Software")
                    documentoPDF.AddKeywords("Reporte Caja, Cierre Diario, Ventas, Contabilidad")
                    documentoPDF.AddSubject($"Reporte de Cierre de Caja - ID: {idCaja}")
                    documentoPDF.AddTitle("Reporte de Cierre Diario de Caja")
                    documentoPDF.AddCreationDate()

                    ' === PÁGINA 1: RESUMEN EJECUTIVO ===
                    AgregarPaginaResumenEjecutivo(documentoPDF, idCaja, fechaCaja)

                    ' === PÁGINA 2: GRÁFICO DE TENDENCIA DESTACADO ===
                    documentoPDF.NewPage()
                    AgregarGraficoTendenciaCaja(documentoPDF, idCaja, fechaCaja)

                    ' The document must be closed here, inside the FileStream block. The stream is
                    ' disposed before the outer Using disposes the document, so the PDF is flushed
                    ' while the stream is still open.
                    documentoPDF.Close()
                End Using
            End Using

            Return rutaCompletaPDF

        Catch ex As Exception
            RegistrarError($"Error al generar reporte de caja ID: {idCaja}", ex)
            ' The error is logged first, then rethrown. The caller gets an ApplicationException
            ' with the original as InnerException.
            Throw New ApplicationException($"Error al generar reporte de caja: {ex.Message}", ex)
        End Try
    End Function
    Private Sub InicializarControlChart()
        ' Configurar control Chart para gráficos
        If Ch IsNot Nothing Then Ch.Dispose()
        Ch = New Chart()
        Ch.Size = New Size(800, 400)

        ' Configurar área de gráfico
        Dim areaGrafico As New ChartArea("AreaPrincipal")
        areaGrafico.AxisX.Title = "Período"
        areaGrafico.AxisY.Title = "Monto (S/.)"
        areaGrafico.AxisX.LabelStyle.Angle = -45
        ' C0 uses the current culture's currency symbol with no decimals, independent of the axis
        ' title.
        areaGrafico.AxisY.LabelStyle.Format = "C0"
        areaGrafico.AxisY.MajorGrid.LineColor = Color.LightGray
        areaGrafico.AxisX.MajorGrid.LineColor = Color.LightGray
        Ch.ChartAreas.Add(areaGrafico)

        ' Configurar leyenda
        Dim leyenda As New Legend("LeyendaPrincipal")
        leyenda.Docking = Docking.Top
        leyenda.Alignment = StringAlignment.Center
        leyenda.Font = New System.Drawing.Font("Arial", 9, FontStyle.Bold)
        Ch.Legends.Add(leyenda)
    End Sub
    Private Sub AgregarEncabezadoEmpresa(ByRef documentoPDF As Document)
        ' Obtener datos de la empresa
        Using dsEmpresa As DataSet = CargaDS("SELECT * FROM TBL_EMPRESA")
            ' The header is drawn only when TBL_EMPRESA has exactly one row. With zero or several
            ' rows the section is silently omitted. Columns are read by position: 0 RUC, 1 name, 2
            ' phone, 3 email, 4 address.
            If dsEmpresa.Tables(0).Rows.Count = 1 Then
                Dim drEmpresa As DataRow = dsEmpresa.Tables(0).Rows(0)

                Dim tablaEmpresa As New PdfPTable(1) ' 1 columna
                tablaEmpresa.WidthPercentage = 100

                ' Razón Social (Nombre) - 1ra línea
                Dim celdaNombre As New PdfPCell(New Phrase(drEmpresa(1).ToString(), FontFactory.GetFont("Times", 12, Font.BOLD)))
                celdaNombre.HorizontalAlignment = Element.ALIGN_CENTER
                celdaNombre.Border = 0
                celdaNombre.PaddingBottom = 5
                tablaEmpresa.AddCell(celdaNombre)

                ' RUC - 2da línea
                Dim celdaRUC As New PdfPCell(New Phrase($"RUC: {drEmpresa(0).ToString()}", FontFactory.GetFont("Times", 10, Font.BOLD)))
                celdaRUC.HorizontalAlignment = Element.ALIGN_CENTER
                celdaRUC.Border = 0
                tablaEmpresa.AddCell(celdaRUC)

                ' Dirección - 3ra línea
                Dim celdaDireccion As New PdfPCell(New Phrase(drEmpresa(4).ToString(), FontFactory.GetFont("Times", 9, Font.BOLD)))
                celdaDireccion.HorizontalAlignment = Element.ALIGN_CENTER
                celdaDireccion.Border = 0
                tablaEmpresa.AddCell(celdaDireccion)

                ' Teléfono - 4ta línea
                Dim celdaTelefono As New PdfPCell(New Phrase($"Tel: {drEmpresa(2).ToString()}", FontFactory.GetFont("Times", 9, Font.NORMAL)))
                celdaTelefono.HorizontalAlignment = Element.ALIGN_CENTER
                celdaTelefono.Border = 0
                tablaEmpresa.AddCell(celdaTelefono)

                ' Email - 5ta línea
                Dim celdaEmail As New PdfPCell(New Phrase(drEmpresa(3).ToString(), FontFactory.GetFont("Times", 9, Font.NORMAL)))
                celdaEmail.HorizontalAlignment = Element.ALIGN_CENTER
                celdaEmail.Border = 0
                tablaEmpresa.AddCell(celdaEmail)

                documentoPDF.Add(tablaEmpresa)
                documentoPDF.Add(New Paragraph(" ")) ' Espacio después del encabezado
            End If
        End Using
    End Sub
    Private Sub AgregarInformacionCaja(ByRef documentoPDF As Document, idCaja As Integer, fechaCaja As DateTime)
        ' Obtener datos de la caja
        Dim strSQL As String = $"SELECT h.Serie, Fecha, Horaa, FechaHorac FROM tbl_cajah h WHERE h.id={idCaja}"

        Using dsCaja As DataSet = CargaDS(strSQL)
            ' If the cash box row is missing, the whole information block is left out.
            If dsCaja.Tables(0).Rows.Count = 0 Then Exit Sub

            Dim drCaja As DataRow = dsCaja.Tables(0).Rows(0)

            ' Crear tabla de dos columnas
            Dim tablaInfo As New PdfPTable(2) ' 2 columnas: etiqueta y valor
            tablaInfo.WidthPercentage = 50
            ' Labels take 30% and values 70% of half the page width.
            tablaInfo.SetWidths({30.0F, 70.0F}) ' Ancho primera columna = etiquetas más pequeñas

            ' SUCURSAL (Serie convertido a descripción)
            Dim sucursal As String = BuscarDato($"SELECT descripcion FROM tbl_terminales WHERE id={drCaja("Serie")} AND tipdoc='03'", 0)
            AgregarFilaInformacion(tablaInfo, "SUCURSAL:", sucursal)

            ' APERTURA (Fecha + Horaa)
            Dim fechaApertura As DateTime = DateTime.Parse(drCaja("Fecha").ToString()).Date
            Dim horaApertura As TimeSpan = TimeSpan.Parse(drCaja("Horaa").ToString())

            ' CIERRE (FechaHorac)
            Dim fechaCierre As DateTime = If(Not IsDBNull(drCaja("FechaHorac")),
                                      DateTime.Parse(drCaja("FechaHorac").ToString()), DateTime.Now)

            ' For a TimeSpan, hh is the hours component (00-23) and the colon must be escaped.
            AgregarFilaInformacion(tablaInfo, "APERTURA:", $"{fechaApertura:dd/MM/yyyy} {horaApertura:hh\:mm}")
            AgregarFilaInformacion(tablaInfo, "CIERRE:", fechaCierre.ToString("dd/MM/yyyy HH:mm"))

            ' USUARIO
            AgregarFilaInformacion(tablaInfo, "USUARIO:", _usuarioLogueado.ToUpper)

            documentoPDF.Add(tablaInfo)
            documentoPDF.Add(New Paragraph(" ")) ' Espacio
        End Using
    End Sub
    ''' <summary>
    ''' Each call adds exactly two cells, so the table must have two columns or rows will shift.
    ''' </summary>
    Private Sub AgregarFilaInformacion(ByRef tabla As PdfPTable, etiqueta As String, valor As String)
        Dim fuenteEtiqueta As Font = FontFactory.GetFont("Helvetica-Bold", 7)
        Dim fuenteValor As Font = FontFactory.GetFont("Helvetica", 7)

        ' Celda etiqueta - SIN bordes, alineada a la derecha
        Dim celdaEtiqueta As New PdfPCell(New Phrase(etiqueta, fuenteEtiqueta))
        celdaEtiqueta.BorderWidth = 0 ' Sin bordes
        celdaEtiqueta.HorizontalAlignment = Element.ALIGN_RIGHT ' Alineada a la derecha

        ' Celda valor - SIN bordes, alineada a la izquierda
        Dim celdaValor As New PdfPCell(New Phrase(valor, fuenteValor))
        celdaValor.BorderWidth = 0 ' Sin bordes
        celdaValor.HorizontalAlignment = Element.ALIGN_LEFT ' Alineada a la izquierda

        tabla.AddCell(celdaEtiqueta)
        tabla.AddCell(celdaValor)
    End Sub
    Private Sub AgregarResumenCajaDiario(ByRef documentoPDF As Document, idCaja As Integer, fechaCaja As DateTime)
        ' Tabla "INFORME DIARIO DE CAJA"
        Dim tablaCaja As New PdfPTable(3) ' 3 columnas: Op, Descripción, Total
        tablaCaja.WidthPercentage = 50
        ' Widths are relative. 30, 150 and 50 out of 230 give about 13%, 65% and 22% of a table
        ' that is half the page wide.
        tablaCaja.SetWidths({30.0F, 150.0F, 50.0F}) ' Anchos de columnas

        ' Título de la tabla - en verde
        AgregarCeldaTitulo(tablaCaja, "INFORME DIARIO DE CAJA", 3, BaseColor.GREEN)

        Dim fuenteHeader As Font = FontFactory.GetFont("Helvetica-Bold", 7)
        AgregarCeldaConFormato(tablaCaja, "Nro. Op.", fuenteHeader, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tablaCaja, "Descripción", fuenteHeader, BaseColor.LightGray, 0, 1)
        AgregarCeldaConFormato(tablaCaja, "Monto", fuenteHeader, BaseColor.LightGray, 2, 1)

        ' Datos de movimientos de caja
        Dim strSQL As String = ObtenerQueryMovimientosCajaOriginal(idCaja)
        Using dsCaja As DataSet = CargaDS(strSQL)
            If dsCaja.Tables(0).Rows.Count > 0 Then
                For Each dr As DataRow In dsCaja.Tables(0).Rows
                    Dim fuenteFila As Font = FontFactory.GetFont("Courier", 6)
                    AgregarCeldaConFormato(tablaCaja, dr("OP").ToString(), fuenteFila, Nothing, 0, 1)
                    AgregarCeldaConFormato(tablaCaja, dr("DESCRIPCION").ToString(), fuenteFila, Nothing, 0, 1)

                    ' MONTO con rojo si es negativo
                    Dim monto As Double = dr("Total")
                    Dim fuenteMonto As Font = If(monto < 0,
                                            FontFactory.GetFont("Courier", 6, Font.NORMAL, BaseColor.RED),
                                            fuenteFila)
                    ' For example, -1234.5 prints as -1,234.50 in red.
                    AgregarCeldaConFormato(tablaCaja, Format(monto, "###,##0.00"), fuenteMonto, BaseColor.WHITE, 2, 1)
                Next
            Else
                ' No hubo movimientos
                Dim fuenteFila As Font = FontFactory.GetFont("Courier", 6)
                AgregarCeldaConFormato(tablaCaja, "0", fuenteFila, BaseColor.WHITE, 1, 1)
                AgregarCeldaConFormato(tablaCaja, "NO HUBO MOVIMIENTOS DE CAJA", fuenteFila, BaseColor.WHITE, 0, 2)
            End If
        End Using

        ' Agregar totales
        AgregarTotalesCajaCorregidos(tablaCaja, idCaja, fechaCaja)
        documentoPDF.Add(tablaCaja)
        documentoPDF.Add(New Paragraph(" ")) ' Espacio
    End Sub
    Private Function ObtenerQueryMovimientosCajaOriginal(idCaja As Integer) As String
        ' Query que genera números de operación y descripción por método de pago
        ' El signo de los egresos se obtiene via CajaSigno
        Dim sqlMonto As String = CajaSigno.MontoConSigno("monto", "m")
        Dim sqlEgreso As String = CajaSigno.EsEgreso("m")

        ' Column lookups by DataRow name ignore case, so "OP" and "DESCRIPCION" still match Op and
        ' descripcion. UNION drops identical rows, and with no ORDER BY the server decides the row
        ' order. Egress rows are indented with five spaces.
        Return $"
        SELECT descripcion, Op, ifnull(Total,0) Total FROM (
            SELECT Concat(Space(0), Descripcion) Descripcion, COUNT(m.id) OP, SUM(monto) Total
            FROM tbl_cajad d
            INNER JOIN tbl_metodos m ON d.id_medio=m.id
            WHERE d.id = {idCaja} AND grupo = 0 AND id_medio = 1
            GROUP BY m.descripcion

            UNION

            SELECT Concat(Space(5), Descripcion) Descripcion, COUNT(m.id) OP, SUM({sqlMonto}) Total
            FROM tbl_cajad d
            INNER JOIN tbl_metodos m ON d.id_medio=m.id
            WHERE d.id = {idCaja} AND {sqlEgreso} AND grupo = 1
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
    ''' Agrega totales de cierre, ticket promedio y acumulados de semana y mes
    ''' </summary>
    Private Sub AgregarTotalesCajaCorregidos(ByRef tabla As PdfPTable, idCaja As Integer, fechaCaja As DateTime)
        Dim fuenteTotales As Font = FontFactory.GetFont("Helvetica-Bold", 7)

        ' A missing box gives 0 rather than an error.
        Dim Cierre As Double = BuscarDato($"SELECT ifnull((select total from tbl_cajah d where d.id={idCaja}),0)", 0)
        AgregarCeldaConFormato(tabla, $"TOTAL CIERRE CAJA [{idCaja}]", fuenteTotales, BaseColor.WHITE, 0, 2)
        AgregarCeldaConFormato(tabla, Format(Cierre, "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)

        ' TICKET PROMEDIO
        Dim tickProm As Double = BuscarDato(ObtenerQueryTicketPromedioOriginal(idCaja), 0)
        AgregarCeldaConFormato(tabla, "TICKET PROMEDIO (Sum(VV)/Num.Doc.)", fuenteTotales, BaseColor.WHITE, 0, 2)
        AgregarCeldaConFormato(tabla, Format(tickProm, "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)

        ' TOTAL ACUMULADO SEMANA
        Dim numSemana As Integer = BuscarDato(ObtenerQueryNumeroSemanaOriginal(fechaCaja, idCaja), 0)
        Dim acumSemana As Double = BuscarDato(ObtenerQueryAcumuladoSemanaOriginal(fechaCaja, idCaja), 0)
        AgregarCeldaConFormato(tabla, $"TOTAL ACUMULADO SEMANA {numSemana}", fuenteTotales, BaseColor.WHITE, 0, 2)
        AgregarCeldaConFormato(tabla, Format(acumSemana, "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)

        ' TOTAL ACUMULADO MES
        Dim acumMes As Double = BuscarDato(ObtenerQueryAcumuladoMesOriginal(fechaCaja, idCaja), 0)
        AgregarCeldaConFormato(tabla, "TOTAL ACUMULADO DEL MES", fuenteTotales, BaseColor.WHITE, 0, 2)
        AgregarCeldaConFormato(tabla, Format(acumMes, "###,##0.00"), fuenteTotales, BaseColor.WHITE, 2, 1)
    End Sub
    ''' <summary>
    ''' Query para TICKET PROMEDIO
    ''' </summary>
    Private Function ObtenerQueryTicketPromedioOriginal(idCaja As Integer) As String
        ' The numerator sums SubTotal only for lines with venta > 0, excluding the two listed
        ' articles, across all terminals. The denominator counts every tbl_ventah
        ' row of the cash box on any terminal. NULLIF turns zero documents into NULL, and the
        ' outer IFNULL then yields 0. Example: 1500.00 over 12 documents gives 125.00.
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
            ) t
        ), 0
    ) AS TickProm
"
    End Function
    ''' <summary>
    ''' Query para número de semana
    ''' </summary>
    Private Function ObtenerQueryNumeroSemanaOriginal(fecha As DateTime, idCaja As Integer) As String
        ' Returns the week number only if some closed box up to this id falls in that week,
        ' otherwise 0. No year is checked here.
        Return $"Select ifnull((SELECT WEEKOFYEAR(Fecha) NumSem from tbl_cajah where WEEKOFYEAR(Fecha)=WEEKOFYEAR('{fecha:yyyy-MM-dd}') and id<={idCaja} and estado=1 limit 1),0) a"
    End Function

    ''' <summary>
    ''' Query para acumulado semanal
    ''' </summary>
    Private Function ObtenerQueryAcumuladoSemanaOriginal(fecha As DateTime, idCaja As Integer) As String
        ' Only closed boxes (estado=1) with an id up to this one are summed. Reprinting an old box
        ' therefore shows the week as it stood then. A week spanning New Year counts its days
        ' in both calendar years.
        Return $"select ifnull((SELECT sum(total) TotSemana from tbl_cajah where YEARWEEK(Fecha,3)=YEARWEEK('{fecha:yyyy-MM-dd}',3) and id<={idCaja} and estado=1),0) b"
    End Function

    ''' <summary>
    ''' Query para acumulado mensual
    ''' </summary>
    Private Function ObtenerQueryAcumuladoMesOriginal(fecha As DateTime, idCaja As Integer) As String
        ' This uses the same rule as the weekly total, limited to the calendar month of fechaCaja.
        Return $"select ifnull((SELECT sum(total) TotSemana from tbl_cajah where year(Fecha)=year('{fecha:yyyy-MM-dd}') and month(Fecha)=month('{fecha:yyyy-MM-dd}') and id<={idCaja} and estado=1),0) a"
    End Function
    Private Sub AgregarResumenMensual(ByRef documentoPDF As Document, idCaja As Integer, fechaCaja As DateTime)
        ' Tabla "RESUMEN DE MOVIMIENTO DE CAJA DEL MES"
        Dim tablaMensual As New PdfPTable(2) ' 2 columnas: nombre, monto
        tablaMensual.WidthPercentage = 50
        tablaMensual.SetWidths({80.0F, 20.0F}) ' Anchos de columnas

        ' Título de la tabla - en naranja
        AgregarCeldaTitulo(tablaMensual, "RESUMEN DE MOVIMIENTO DE CAJA DEL MES", 2, BaseColor.ORANGE)

        Dim fuenteHeader As Font = FontFactory.GetFont("Helvetica-Bold", 7)
        AgregarCeldaConFormato(tablaMensual, "DESCRIPCIÓN", fuenteHeader, BaseColor.LightGray, 0, 1)
        AgregarCeldaConFormato(tablaMensual, "MONTO", fuenteHeader, BaseColor.LightGray, 2, 1)

        ' Datos del resumen mensual
        Dim strSQL As String = ObtenerQueryResumenMensualOriginal(idCaja, fechaCaja)
        Using dsResumen As DataSet = CargaDS(strSQL)
            If dsResumen.Tables(0).Rows.Count > 0 Then
                Dim fuenteFila As Font = FontFactory.GetFont("Courier", 6)
                For Each dr As DataRow In dsResumen.Tables(0).Rows
                    AgregarCeldaConFormato(tablaMensual, dr("DESCRIPCION").ToString(), fuenteFila, Nothing, 0, 1)
                    AgregarCeldaConFormato(tablaMensual, Format(CDbl(dr("Monto")), "###,##0.00"), fuenteFila, BaseColor.WHITE, 2, 1)
                Next
            Else
                ' Sin resumen
                Dim fuenteFila As Font = FontFactory.GetFont("Courier", 6)
                ' Centered; this is the only row when the month has no movements.
                AgregarCeldaConFormato(tablaMensual, "**** SIN RESUMEN DE MES ****", fuenteFila, BaseColor.WHITE, 1, 2)
            End If
        End Using

        documentoPDF.Add(tablaMensual)
        documentoPDF.Add(New Paragraph(" ")) ' Espacio
    End Sub
    ''' <summary>
    ''' Query del resumen mensual de movimientos de caja
    ''' </summary>
    Private Function ObtenerQueryResumenMensualOriginal(idCaja As Integer, fechaCaja As DateTime) As String
        ' Usa funciones centralizadas con alias "c" para método de pago
        Dim totalGastQuery As String = ObtenerQueryTotalGastosOriginal(idCaja, fechaCaja)
        ' The expense total is fetched first and written into the SQL as a literal, because both
        ' TOTAL GASTOS and SALDO need it.
        Dim total As Double = BuscarDato(totalGastQuery, 0)

        Dim sqlMonto As String = CajaSigno.MontoConSigno("Monto", "c")
        Dim sqlIngreso As String = CajaSigno.EsIngreso("c")
        Dim sqlEgreso As String = CajaSigno.EsEgreso("c")

        ' Every branch covers all cash boxes whose date falls in the month of fechaCaja, so idCaja
        ' only reaches this result through the day's expense total. TOTAL GASTOS adds that total
        ' to the month's egresses, and SALDO subtracts it from the signed monthly sum.
        Return $"SELECT c.descripcion Descripcion, SUM({sqlMonto}) Monto " &
               "FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}') and {sqlIngreso} " &
               "GROUP BY c.id, c.descripcion UNION " &
               $"SELECT c.descripcion Descripcion, SUM({sqlMonto}) Monto " &
               "FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}') and {sqlEgreso} " &
               "GROUP BY c.id, c.descripcion UNION " &
               $"SELECT 'TOTAL INGRESOS' Descripcion, SUM({sqlMonto}) Monto " &
               "FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}') and {sqlIngreso} " &
               "UNION " &
               $"SELECT 'TOTAL GASTOS' Descripcion, ifnull(SUM({sqlMonto}),0) + {total} Monto " &
               "FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}') and {sqlEgreso} " & CajaChicaOrigen.ExcluirEntregas("c") &
               " UNION " &
               $"SELECT 'SALDO' Descripcion, SUM({sqlMonto}) - {total} Monto " &
               "FROM ((tbl_cajad a INNER JOIN tbl_cajah b ON a.id=b.id) INNER JOIN tbl_metodos c ON id_medio=c.id) " &
               $"WHERE YEAR(fecha)=YEAR('{fechaCaja:yyyy-MM-dd}') " &
               $"AND MONTH(fecha)=MONTH('{fechaCaja:yyyy-MM-dd}')" & CajaChicaOrigen.ExcluirEntregas("c")
    End Function
    Private Sub AgregarDetalleGastos(ByRef documentoPDF As Document, idCaja As Integer, fechaCaja As DateTime)
        ' Tabla "DETALLE DE GASTOS"
        Dim tablaGastos As New PdfPTable(4) ' 4 columnas: Fecha, Grupo, Referencia, Monto
        tablaGastos.WidthPercentage = 50
        tablaGastos.SetWidths({50.0F, 80.0F, 110.0F, 40.0F}) ' Anchos de columnas

        ' Título de la tabla - en rojo
        AgregarCeldaTitulo(tablaGastos, "DETALLE DE GASTOS", 4, BaseColor.RED)

        Dim fuenteHeader As Font = FontFactory.GetFont("Helvetica-Bold", 7)
        AgregarCeldaConFormato(tablaGastos, "Fecha", fuenteHeader, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tablaGastos, "Tipo de Gasto", fuenteHeader, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tablaGastos, "Descripción", fuenteHeader, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tablaGastos, "Monto", fuenteHeader, BaseColor.LightGray, 2, 1)

        ' Datos de gastos del día
        Dim strSQL As String = ObtenerQueryGastosOriginal(idCaja, fechaCaja)
        Using dsGastos As DataSet = CargaDS(strSQL)
            If dsGastos.Tables(0).Rows.Count > 0 Then
                Dim fuenteFila As Font = FontFactory.GetFont("Courier", 6)
                For Each dr As DataRow In dsGastos.Tables(0).Rows
                    ' The date is the operation date when present, otherwise the petty cash header
                    ' date.
                    AgregarCeldaConFormato(tablaGastos, Format(CDate(dr("Fecha")), "dd/MM/yyyy"), fuenteFila, Nothing, 0, 1)
                    AgregarCeldaConFormato(tablaGastos, dr("Grupo").ToString(), fuenteFila, Nothing, 0, 1)
                    AgregarCeldaConFormato(tablaGastos, dr("Referencia").ToString(), fuenteFila, Nothing, 0, 1)
                    AgregarCeldaConFormato(tablaGastos, Format(CDbl(dr("Total")), "###,##0.00"), fuenteFila, BaseColor.WHITE, 2, 1)
                Next
            End If

            ' Agregar total de gastos
            Dim totalGastos As Double = BuscarDato(ObtenerQueryTotalGastosOriginal(idCaja, fechaCaja), 0)
            Dim fuenteTotal As Font = FontFactory.GetFont("Helvetica-Bold", 7)
            AgregarCeldaConFormato(tablaGastos, "TOTAL DE EGRESOS ACUMULADOS", fuenteTotal, BaseColor.WHITE, 2, 3)
            AgregarCeldaConFormato(tablaGastos, Format(totalGastos, "###,##0.00"), fuenteTotal, BaseColor.WHITE, 2, 1)
        End Using

        documentoPDF.Add(tablaGastos)
        documentoPDF.Add(New Paragraph(" ")) ' Espacio
    End Sub
    ''' <summary>
    ''' Query del detalle de gastos del día de la caja
    ''' </summary>
    Private Function ObtenerQueryGastosOriginal(idCaja As Integer, fechaCaja As DateTime) As String
        ' The join to tbl_cajah only picks up the cash box row, so its date and user can filter
        ' the expenses. A detail row without fecha_operacion falls back to the header date.
        Return "SELECT IFNULL(cd.fecha_operacion, ch.Fecha) AS Fecha, " &
               "CAST(cd.Proveedor AS CHAR) AS Grupo, " &
               "CAST(cd.Descripcion AS CHAR) AS referencia, " &
               "cd.monto AS Total FROM ((tbl_cajachicah ch INNER JOIN tbl_cajachicad cd ON ch.id = cd.id) " &
               $"INNER JOIN tbl_cajah ca ON ca.id = {idCaja}) " &
               "WHERE DATE(IFNULL(cd.fecha_operacion, ch.Fecha)) = DATE(ca.Fecha) AND ch.id_Usuario = ca.Usuario " &
               "ORDER BY Fecha, referencia"
    End Function

    ''' <summary>
    ''' Query para calcular total de gastos
    ''' </summary>
    Private Function ObtenerQueryTotalGastosOriginal(idCaja As Integer, fechaCaja As DateTime) As String
        ' This must keep the same WHERE clause as ObtenerQueryGastosOriginal, or the printed total
        ' stops matching the listed rows. Petty cash rows count only when they belong to the cash
        ' box's user and fall on the cash box's date.
        Return "SELECT IFNULL(SUM(cd.monto), 0) " &
               "FROM ((tbl_cajachicah ch INNER JOIN tbl_cajachicad cd ON ch.id = cd.id) " &
               $"INNER JOIN tbl_cajah ca ON ca.id = {idCaja}) " &
               "WHERE DATE(IFNULL(cd.fecha_operacion, ch.Fecha)) = DATE(ca.Fecha) AND ch.id_Usuario = ca.Usuario"
    End Function
End Class
