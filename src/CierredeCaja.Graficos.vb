' Builds two charts and adds them to the cash-closing PDF: a single chart drawn through three
' preparation helpers, and a six-month trend chart built from SQL aggregates. Each chart is saved
' as a temporary PNG, loaded into a one-column iTextSharp table under a gray title cell, and then
' the file is deleted. The trend method also passes its per-month dictionaries on to
' AgregarAnalisisGastos and AgregarAnalisisEfectivo, so those follow-on sections see the same
' figures as the chart. Errors are logged through RegistrarError and do not stop the rest of the
' document.
Imports System.IO
Imports System.Web
Imports System.Windows
Imports Google.Apis.Auth.OAuth2
Imports System.Web.UI.WebControls.WebControl
Imports MySql.Data.MySqlClient
Imports System.Windows.Forms
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.Drawing
Imports System.Security.Cryptography
Imports System.Math
Imports System.Data.Common
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Collections.Generic
Imports iTextSharp.text

Partial Public Class CierredeCaja

#Region "Declaraciones"
#End Region

#Region "MostrarGraficoEnModalControlado"
    ''' <summary>
    ''' Runs the three preparation helpers in a fixed order before saving: data first, then chart
    ''' setup, then loading points, because the image is rendered from whatever state they leave
    ''' behind.
    ''' </summary>
    Private Sub AgregarGraficoEstadistico(ByRef documentoPDF As Document, idCaja As Integer, fechaCaja As Date)
        Try
            ' Preparar los datos para el gráfico con la consulta corregida
            PrepararDatosParaGraficoCorregido(idCaja, fechaCaja)

            ' Configurar el gráfico con la consulta corregida
            ConfigurarGraficoCorregido()

            ' Cargar datos en el gráfico
            CargarDatosEnGraficoCorregido()

            ' Guardar gráfico como imagen temporal
            Dim rutaImagenGrafico As String = Path.Combine(Path.GetTempPath(), $"grafico_{Guid.NewGuid()}.png")
            ' The canvas size is set just before SaveImage, so it overrides any size the helpers
            ' chose. A 750x350 image fitted into 500x250 scales by min(500/750, 250/350) = 0.667,
            ' which gives about 500x233.
            Ch.Size = New System.Drawing.Size(750, 350)
            Ch.SaveImage(rutaImagenGrafico, DataVisualization.Charting.ChartImageFormat.Png)

            ' Crear tabla para el gráfico
            Dim tablaGrafico As New PdfPTable(1)
            ' A one-column table at full width keeps the title cell and the image stacked and the
            ' same width.
            tablaGrafico.WidthPercentage = 100

            ' Título del gráfico - CORREGIDO
            Dim celdaTituloGrafico As New PdfPCell(New Phrase($"COMPARATIVO DE LAS VENTAS EN LOS ÚLTIMOS 6 MESES", FontFactory.GetFont("Helvetica-Bold", 10)))

            celdaTituloGrafico.HorizontalAlignment = Element.ALIGN_CENTER
            celdaTituloGrafico.BackgroundColor = BaseColor.LightGray
            celdaTituloGrafico.BorderWidth = 0.5
            celdaTituloGrafico.Padding = 8 ' 0.3cm convertido a puntos
            tablaGrafico.AddCell(celdaTituloGrafico)

            ' Agregar imagen del gráfico - CORREGIDO
            If System.IO.File.Exists(rutaImagenGrafico) Then
                ' The file is only read when SaveImage actually produced it; otherwise the table
                ' holds just the title.
                Dim imagenGrafico As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(rutaImagenGrafico)
                imagenGrafico.ScaleToFit(500, 250)
                imagenGrafico.Alignment = Element.ALIGN_CENTER

                ' Wrapping the image in a cell lets the table's centering and padding apply to it;
                ' the temporary PNG is deleted right after the cell is added.
                Dim celdaGrafico As New PdfPCell(imagenGrafico)
                celdaGrafico.HorizontalAlignment = Element.ALIGN_CENTER
                celdaGrafico.BorderWidth = 0
                celdaGrafico.Padding = 10
                tablaGrafico.AddCell(celdaGrafico)

                ' Limpiar archivo temporal
                System.IO.File.Delete(rutaImagenGrafico)
            End If

            ' The blank paragraph adds spacing before whatever the caller writes next.
            documentoPDF.Add(tablaGrafico)
            documentoPDF.Add(New Paragraph(" "))

        Catch ex As Exception
            ' In the catch, a short notice goes into the PDF instead of the chart, so the document
            ' is still produced.
            RegistrarError("Error al generar gráfico estadístico", ex)
            ' Agregar mensaje de error en el PDF - CORREGIDO
            documentoPDF.Add(New Paragraph("No se pudo generar el gráfico estadístico.", FontFactory.GetFont("Helvetica", 8)))
            documentoPDF.Add(New Paragraph(" "))
        End Try
    End Sub

    '──────────────────────────────────────────────────────────────────────────────
    Private Sub AgregarGraficoTendenciaCaja(ByRef documentoPDF As iTextSharp.text.Document, ByVal idCaja As Integer, ByVal fechaCaja As Date)
        ' Gráfica con vista de 6 meses (mes actual y últimos 5): barras apiladas (Caja, Facturacion real y Gastos) + segmento "Proyectado" apilado sobre la caja del mes actual. La leyenda muestra cada serie y el texto de la proyección.
        ' Serie Caja: recaudo por periodo (lo entregado, no el arqueo). Serie Facturacion: comprobantes emitidos por periodo (ideal el mes en curso). Beneficio: la brecha Facturación > Caja inmoviliza capital de trabajo. La proyección estima el recaudo del mes actual y se muestra siempre, con faltante o sin él, para dar consistencia a la gráfica completa.
        Dim rutaTendencia As String = ""
        ' The window runs from the first day of the month five months before fechaCaja up to
        ' fechaCaja itself. For a caja in month 7, that covers the 1st of month 2 through the caja
        ' day, which is six calendar months.
        Try
            ' Evalua ventana de 6 meses
            Dim fechaDesde As Date = New Date(fechaCaja.Year, fechaCaja.Month, 1).AddMonths(-5)
            ' Caja per month: rows with id_tipmov 0 add and any other type subtracts. Only methods
            ' with group 0, or rows with no matching method (IFNULL), are counted. The series is
            ' chosen through the serie of the given caja id.
            Dim dsCajaTend As DataSet = BDTools.CargaDS("SELECT DATE_FORMAT(h.fecha,'%Y-%m') periodo, " &
                       "       SUM(CASE WHEN d.id_tipmov=0 THEN d.Monto ELSE -d.Monto END) total " &
                       "  FROM ((tbl_cajah h INNER JOIN tbl_cajad d ON d.id = h.id) " &
                       "        LEFT JOIN tbl_metodos mt ON mt.id = d.id_medio)" &
                       String.Format(" WHERE h.serie = (SELECT serie FROM tbl_cajah WHERE id = {0})", idCaja) &
                       "   AND IFNULL(mt.grupo,0) = 0" &
                       String.Format("   AND h.fecha >= '{0:yyyy-MM-dd}' AND h.fecha <= '{1:yyyy-MM-dd}'", fechaDesde, fechaCaja) &
                       "  GROUP BY periodo ORDER BY periodo")
            ' Gastos por periodo: egresos de metodos del grupo 1 y movimientos de caja chica
            Dim dsGasTend As DataSet = BDTools.CargaDS("SELECT periodo, SUM(total) total FROM ( " &
                       " SELECT DATE_FORMAT(h.fecha,'%Y-%m') periodo, ABS(SUM(d.Monto)) total " &
                       "   FROM ((tbl_cajah h INNER JOIN tbl_cajad d ON d.id = h.id) " &
                       "         INNER JOIN tbl_metodos mt ON mt.id = d.id_medio)" &
                       String.Format("  WHERE h.serie = (SELECT serie FROM tbl_cajah WHERE id = {0})", idCaja) &
                       "     AND mt.grupo = 1" & CajaChicaOrigen.ExcluirEntregas("mt") &
                       String.Format("    AND h.fecha >= '{0:yyyy-MM-dd}' AND h.fecha <= '{1:yyyy-MM-dd}'", fechaDesde, fechaCaja) &
                       "   GROUP BY periodo " &
                       " UNION ALL " &
                       " SELECT DATE_FORMAT(IFNULL(cd.fecha_operacion, ch.Fecha),'%Y-%m') periodo, " &
                       "        ABS(SUM(cd.monto)) total " &
                       "   FROM tbl_cajachicah ch INNER JOIN tbl_cajachicad cd ON ch.id = cd.id" &
                       String.Format("  WHERE IFNULL(cd.fecha_operacion, ch.Fecha) >= '{0:yyyy-MM-dd}'", fechaDesde) &
                       String.Format("    AND IFNULL(cd.fecha_operacion, ch.Fecha) <= '{0:yyyy-MM-dd}'", fechaCaja) &
                       "   GROUP BY periodo) g GROUP BY periodo ORDER BY periodo")
            ' Billing per month for the terminal that matches the caja's serie. Type '07' rows are
            ' subtracted and estado 99 is excluded. The upper bound casts fechahora to a date, so
            ' every hour of the caja day is included.
            Dim dsFacTend As DataSet = BDTools.CargaDS("SELECT DATE_FORMAT(v.fechahora,'%Y-%m') periodo, " &
                       "       SUM(CASE WHEN v.tipdoc='07' THEN -v.Total ELSE v.Total END) total " &
                       "  FROM tbl_ventah v" &
                       String.Format(" WHERE v.id_terminal = (SELECT serie FROM tbl_cajah WHERE id = {0})", idCaja) &
                       "    AND v.estado<>99 AND v.tipdoc IN ('01','03','07','08')" &
                       String.Format("   AND v.fechahora >= '{0:yyyy-MM-dd}' AND CAST(v.fechahora AS DATE) <= '{1:yyyy-MM-dd}'", fechaDesde, fechaCaja) &
                       "  GROUP BY periodo ORDER BY periodo")

            ' Indexer assignment means a repeated periodo would overwrite the earlier value; each
            ' query groups by periodo, so there is one row per month.
            Dim cajaPorMes As New Dictionary(Of String, Double)
            If Not dsCajaTend Is Nothing Then
                For Each fila As DataRow In dsCajaTend.Tables(0).Rows
                    cajaPorMes(fila("periodo").ToString()) = Convert.ToDouble(fila("total"))
                Next
            End If
            Dim facPorMes As New Dictionary(Of String, Double)
            If Not dsFacTend Is Nothing Then
                For Each fila As DataRow In dsFacTend.Tables(0).Rows
                    facPorMes(fila("periodo").ToString()) = Convert.ToDouble(fila("total"))
                Next
            End If
            Dim gasPorMes As New Dictionary(Of String, Double)
            If Not dsGasTend Is Nothing Then
                For Each fila As DataRow In dsGasTend.Tables(0).Rows
                    gasPorMes(fila("periodo").ToString()) = Convert.ToDouble(fila("total"))
                Next
            End If
            ' Suma las compras del SIRE por mes al bucket Gastos; tolera su ausencia
            Try
                ' SIRE purchases store fecha_emision as dd/mm/yyyy text, so the date is parsed
                ' with STR_TO_DATE for both the filter and the grouping. Only est_comp '1' rows
                ' are summed.
                Dim dsCompTend As DataSet = BDTools.CargaDS(
                    "SELECT DATE_FORMAT(STR_TO_DATE(fecha_emision,'%d/%m/%Y'),'%Y-%m') periodo, ROUND(SUM(total_cp),2) total FROM tbl_sire_propuesta_compras WHERE est_comp='1' " &
                    String.Format("AND STR_TO_DATE(fecha_emision,'%d/%m/%Y') BETWEEN '{0:yyyy-MM-dd}' AND '{1:yyyy-MM-dd}' ", fechaDesde, fechaCaja) &
                    "GROUP BY periodo")
                If Not dsCompTend Is Nothing Then
                    For Each fila As DataRow In dsCompTend.Tables(0).Rows
                        Dim periodoCompra As String = fila("periodo").ToString()
                        ' Purchases are added to any gasto amount already present for that month
                        ' rather than replacing it. For example, 1,200 in gastos plus 800 in
                        ' purchases gives 2,000.
                        gasPorMes(periodoCompra) = If(gasPorMes.ContainsKey(periodoCompra), gasPorMes(periodoCompra), 0) + Convert.ToDouble(fila("total"))
                    Next
                End If
            Catch
            End Try

            ' When neither caja nor billing has any rows, nothing is added to the PDF, even if
            ' gastos exist. The Finally block still runs, and the empty path skips the delete.
            If cajaPorMes.Count = 0 AndAlso facPorMes.Count = 0 Then Exit Sub

            ' Calcula la proyección lineal del mes actual y su faltante proyectado (se dibuja siempre para consistencia)
            Dim clvMesActual As String = fechaCaja.ToString("yyyy-MM")
            ' A current month with no caja rows counts as 0 collected, which makes both the
            ' projection and the shortfall 0.
            Dim recMesActual As Double = If(cajaPorMes.ContainsKey(clvMesActual), cajaPorMes(clvMesActual), 0)
            Dim diasMesActual As Integer = Date.DaysInMonth(fechaCaja.Year, fechaCaja.Month)
            ' Linear projection: the daily average so far times the days in the month. For 3,000
            ' collected by day 10 of a 30-day month, that is 300 × 30 = 9,000. Math.Max keeps the
            ' divisor at least 1.
            Dim proyMesActual As Double = (recMesActual / Math.Max(fechaCaja.Day, 1)) * diasMesActual
            ' The shortfall here is 9,000 − 3,000 = 6,000, and it is clamped to 0 when the
            ' projection is not above what was collected.
            Dim faltanteProy As Double = Math.Max(proyMesActual - recMesActual, 0)

            ' Using disposes the chart once the PNG is written; only rutaTendencia survives past
            ' this block.
            Using chTend As New DataVisualization.Charting.Chart()
                chTend.Size = New System.Drawing.Size(780, 320)
                chTend.BackColor = Color.White

                ' Crea el area con escala fija por etiqueta y lineas de grilla tenues para leer de un vistazo
                Dim caTend As New DataVisualization.Charting.ChartArea("AreaTendencia")
                caTend.AxisX.LabelStyle.Font = New Drawing.Font("Arial", 8)
                caTend.AxisX.MajorGrid.Enabled = False
                ' An interval of 1 forces all six month labels to show, instead of letting the
                ' axis skip some.
                caTend.AxisX.Interval = 1
                caTend.AxisY.LabelStyle.Format = "N0"
                caTend.AxisY.LabelStyle.Font = New Drawing.Font("Arial", 7)
                caTend.AxisY.MajorGrid.LineColor = Color.Gainsboro
                caTend.BackColor = Color.White
                chTend.ChartAreas.Add(caTend)

                Dim legTend As New DataVisualization.Charting.Legend("LeyTendencia")
                legTend.Docking = DataVisualization.Charting.Docking.Top
                legTend.Alignment = Drawing.StringAlignment.Center
                legTend.Font = New Drawing.Font("Arial", 8)
                chTend.Legends.Add(legTend)

                ' Define Series: Caja (cobros) y la Proyección apilan en el mismo grupo; Facturacion real y Gastos van cada una en un grupo aparte. Facturacion usa naranja claro en el mismo tono armonico que la barra de caja
                Dim seCajaTend As New DataVisualization.Charting.Series("Caja (cobros)")
                seCajaTend.ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn
                ' Series that share a StackedGroupName stack on each other, while different groups
                ' sit side by side. Each month therefore shows three columns: caja with its
                ' projection on top, billing, and gastos.
                seCajaTend("StackedGroupName") = "GrpCaja"
                seCajaTend.Color = Color.FromArgb(12, 68, 124)
                seCajaTend.ChartArea = "AreaTendencia"
                seCajaTend.Legend = "LeyTendencia"
                seCajaTend.IsValueShownAsLabel = True
                seCajaTend.LabelFormat = "N0"
                seCajaTend.Font = New Drawing.Font("Arial", 7)

                ' The projected total is put in the series name, so the legend shows it. Its
                ' points hold only the shortfall, so the current month's stacked bar reaches rec +
                ' faltante, which is the projection when rec is not negative.
                Dim sePredTend As New DataVisualization.Charting.Series(String.Format("Proyección mes actual: S/ {0:N0}", proyMesActual))
                sePredTend.ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn
                sePredTend("StackedGroupName") = "GrpCaja"
                sePredTend.Color = Color.FromArgb(200, 205, 212)
                sePredTend.ChartArea = "AreaTendencia"
                sePredTend.Legend = "LeyTendencia"

                Dim seFacTend As New DataVisualization.Charting.Series("Facturación real")
                seFacTend.ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn
                seFacTend("StackedGroupName") = "GrpFact"
                seFacTend.Color = Color.FromArgb(212, 130, 30)
                seFacTend.ChartArea = "AreaTendencia"
                seFacTend.Legend = "LeyTendencia"
                seFacTend.IsValueShownAsLabel = True
                seFacTend.LabelFormat = "N0"
                seFacTend.Font = New Drawing.Font("Arial", 7)

                ' Serie Gastos operativos del periodo, en su propio grupo
                Dim seGasTend As New DataVisualization.Charting.Series("Gastos (incl. caja chica y compras)")
                seGasTend.ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn
                seGasTend("StackedGroupName") = "GrpGasto"
                seGasTend.Color = Color.FromArgb(168, 48, 48)
                seGasTend.ChartArea = "AreaTendencia"
                seGasTend.Legend = "LeyTendencia"
                seGasTend.IsValueShownAsLabel = True
                seGasTend.LabelFormat = "N0"
                seGasTend.Font = New Drawing.Font("Arial", 7)

                ' Llena 6 labels meses (actual y 5 previos), respetando el orden y usando 0 donde no hay data para no distorsionar
                For i As Integer = 0 To 5
                    Dim fechaClave As Date = fechaDesde.AddMonths(i)
                    Dim periClave As String = fechaClave.ToString("yyyy-MM")
                    Dim etiqueta As String = fechaClave.ToString("MMM yy")
                    ' All four series get the same six labels in the same order, so the stacked
                    ' and grouped columns line up. Months with no data are plotted as 0. Labels
                    ' use the current culture's short month name.
                    seCajaTend.Points.AddXY(etiqueta, If(cajaPorMes.ContainsKey(periClave), cajaPorMes(periClave), 0))
                    ' Only the current month's point carries the shortfall; every other month gets
                    ' 0, so nothing is stacked above those caja bars.
                    sePredTend.Points.AddXY(etiqueta, If(periClave = clvMesActual, faltanteProy, 0))
                    seFacTend.Points.AddXY(etiqueta, If(facPorMes.ContainsKey(periClave), facPorMes(periClave), 0))
                    seGasTend.Points.AddXY(etiqueta, If(gasPorMes.ContainsKey(periClave), gasPorMes(periClave), 0))
                Next

                ' Caja is added before the projection so that the projection segment is drawn on
                ' top of it in the stack.
                chTend.Series.Add(seCajaTend)
                chTend.Series.Add(sePredTend)
                chTend.Series.Add(seFacTend)
                chTend.Series.Add(seGasTend)

                rutaTendencia = Path.Combine(Path.GetTempPath(), $"tendencia_{Guid.NewGuid()}.png")
                ' The GUID file name keeps concurrent reports from overwriting each other's images
                ' in the temp folder.
                chTend.SaveImage(rutaTendencia, DataVisualization.Charting.ChartImageFormat.Png)
            End Using

            Dim tablaTend As New iTextSharp.text.pdf.PdfPTable(1)
            tablaTend.WidthPercentage = 100
            ' Only the middle "PROYECTADO month" part is upper-cased. The amount here uses two
            ' decimals, while the legend rounds to whole units.
            Dim celdaTituloTend As New iTextSharp.text.pdf.PdfPCell(New Phrase("CAJA VS FACTURACIÓN — ÚLTIMOS 6 MESES" & String.Format("  ·  PROYECTADO {0:MMM yyyy}", fechaCaja).ToUpper() & String.Format(": S/ {0:N2}", proyMesActual), iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 10)))
            celdaTituloTend.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER
            celdaTituloTend.BackgroundColor = iTextSharp.text.BaseColor.LightGray
            celdaTituloTend.BorderWidth = 0.5
            celdaTituloTend.Padding = 8
            tablaTend.AddCell(celdaTituloTend)
            ' If the image was not written, only the title row is added, but the analysis sections
            ' below still run.
            If System.IO.File.Exists(rutaTendencia) Then
                Dim imgTend As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(rutaTendencia)
                ' ScaleToFit keeps the aspect ratio: 780x320 scales by min(520/780, 210/320) =
                ' 0.656, which gives about 512x210.
                imgTend.ScaleToFit(520, 210)
                imgTend.Alignment = iTextSharp.text.Element.ALIGN_CENTER
                Dim celdaGraficoTend As New iTextSharp.text.pdf.PdfPCell(imgTend)
                celdaGraficoTend.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER
                celdaGraficoTend.BorderWidth = 0
                celdaGraficoTend.Padding = 8
                tablaTend.AddCell(celdaGraficoTend)
            End If
            ' The table goes in before the two analysis sections, so the chart comes before them
            ' in the PDF.
            documentoPDF.Add(tablaTend)
            documentoPDF.Add(New Paragraph(" "))

            ' Para agregar el análisis de gastos de los últimos 6 meses
            AgregarAnalisisGastos(documentoPDF, idCaja, fechaCaja, cajaPorMes, gasPorMes, facPorMes)

            ' Para agregar el estado del efectivo en caja: Ingreso vs Gasto combinado de los últimos 6 meses
            AgregarAnalisisEfectivo(documentoPDF, idCaja, fechaCaja, facPorMes, gasPorMes)
        Catch ex As Exception
            ' Any failure, including a failed query or a conversion error in the totals, is logged
            ' here, and the analysis sections that had not run yet are skipped.
            RegistrarError("Error al generar gráfico de tendencia de caja", ex)
        Finally
            Try
                ' Cleanup runs on success and on error, inside its own Try, so a failed delete
                ' cannot replace the original exception or break report generation.
                If rutaTendencia.Length > 0 AndAlso System.IO.File.Exists(rutaTendencia) Then System.IO.File.Delete(rutaTendencia)
            Catch
            End Try
        End Try
    End Sub

#End Region

End Class
