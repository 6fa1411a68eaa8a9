' Appends two analysis sections to a PDF daily-summary report built with iTextSharp. The spending
' section shows the month's KPIs, the top spending concepts and a six-month table of collections
' against expenses. The cash section shows net cash per month against sales and expenses, with
' prose conclusions. Both methods take per-month dictionaries keyed "yyyy-MM" from the caller,
' query the database for everything else, and build table cells through CeldaAnalisis. The order
' of the doc.Add calls fixes the order of content in the PDF. Each method wraps its work in one
' Try that sends exceptions to RegistrarError, so a failure cuts that section short without
' stopping the report, and content already added stays in the document.
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class CierredeCaja

#Region "Detalle y análisis: gastos y efectivo (reportes a imprenta)"

    ''' <summary>
    ''' Sección "Análisis de gastos" del resumen por día, al final del
    ''' detalle del reporte a imprenta: los KPIs del mes en curso (cobrado
    ''' vs. compras, bancos y gastos) y el desglose de 'en qué se gastó'
    ''' tomado de la MISMA fuente que el rubro 'Gastos', para que el lector
    ''' vea de dónde sale y quepa conciliar.
    ''' </summary>
    ''' <param name="cobros">Cobros en caja por mes (AAAA-MM).</param>
    ''' <param name="gastos">Gastos por mes (AAAA-MM).</param>
    ''' <param name="fact">Facturado / comprobantes por mes (AAAA-MM).</param>
    Private Sub AgregarAnalisisGastos(ByRef doc As Document, ByVal idCaja As Integer, ByVal fechaCaja As Date,
                                      ByVal cobros As Dictionary(Of String, Double),
                                      ByVal gastos As Dictionary(Of String, Double),
                                      ByVal fact As Dictionary(Of String, Double))
        ' Any exception below goes to RegistrarError and skips the rest of the section, but
        ' paragraphs and tables already added to doc remain, so a partial section can appear.
        Try
            ' Light shaded fill used for header cells and total rows in every table of this
            ' section.
            Dim fondoSec As New iTextSharp.text.BaseColor(245, 246, 248)
            Dim colorRojo As New iTextSharp.text.BaseColor(168, 48, 48)
            Dim colorVerde As New iTextSharp.text.BaseColor(28, 112, 62)
            Dim colorAzulK As New iTextSharp.text.BaseColor(12, 68, 124)
            Dim fuenteTitulo As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 10.0F)
            Dim fuenteEncSec As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8.0F)
            Dim fuenteSec As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica", 8.0F)
            ' Red bold font that flags deficit months, negative amounts and the loss conclusion.
            Dim fuenteSecRojo As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8.0F, colorRojo)

            ' Mes del reporte (el que termina en fechaCaja) para cobros,
            ' facturado y compras que sí trae el dictionary.
            Dim mesClave As String = fechaCaja.ToString("yyyy-MM")
            ' A Nothing dictionary or a month missing from it gives 0 instead of a
            ' KeyNotFoundException, so a month with no collections still produces a full KPI
            ' block.
            Dim cobradoMes As Double = If((cobros Is Nothing OrElse Not cobros.ContainsKey(mesClave)), 0, cobros(mesClave))
            Dim facturadoMes As Double = If((fact Is Nothing OrElse Not fact.ContainsKey(mesClave)), 0, fact(mesClave))

            ' Criterio de banco: compra tributaria del SIRE con proveedor de
            ' banco — excluida del bucket 'compras_insumos'. Obligaciones
            ' laborales / renta van a GASTOS DE CAJA, NO a banco.
            Dim condicionBanco As String =
                "(UPPER(IFNULL(sp.razon_social_proveedor,'')) LIKE '%BANCO%' OR UPPER(IFNULL(sp.razon_social_proveedor,'')) LIKE '%BBVA%' OR UPPER(IFNULL(sp.razon_social_proveedor,'')) LIKE '%SCOTIABANK%' OR UPPER(IFNULL(sp.razon_social_proveedor,'')) LIKE '%INTERBANK%' OR UPPER(IFNULL(sp.razon_social_proveedor,'')) LIKE '%MIBANCO%' OR UPPER(IFNULL(sp.razon_social_proveedor,'')) LIKE '%FINANCIERA%')"

            ' Compras y banco del mes, separados con el mismo criterio que
            ' el desglose.
            Dim comprasInsumos As Double = 0
            ' Both values start at 0, and the empty Catch below keeps the KPIs rendering if the
            ' purchase table cannot be queried. If only the second query fails, comprasInsumos
            ' keeps the value it already got.
            Dim bancoCaja As Double = 0
            Try
                ' Sums accepted purchases (est_comp='1') whose fecha_emision, stored as dd/mm/yyyy
                ' text, falls in mesClave, excluding providers that match the bank condition. Val
                ' turns non-numeric text into 0.
                comprasInsumos = Val(Conexion.BuscarDato(String.Format(
                    "SELECT IFNULL(ROUND(SUM(total_cp),2),0) FROM tbl_sire_propuesta_compras sp WHERE est_comp='1' AND DATE_FORMAT(STR_TO_DATE(fecha_emision,'%d/%m/%Y'),'%Y-%m')='{0}' AND NOT {1}",
                    mesClave, condicionBanco), 0))
                ' Uses the same filter with the bank condition not negated. IFNULL keeps the
                ' condition from being NULL, so every matching row counts in exactly one of
                ' comprasInsumos or bancoCaja.
                bancoCaja = Val(Conexion.BuscarDato(String.Format(
                    "SELECT IFNULL(ROUND(SUM(total_cp),2),0) FROM tbl_sire_propuesta_compras sp WHERE est_comp='1' AND DATE_FORMAT(STR_TO_DATE(fecha_emision,'%d/%m/%Y'),'%Y-%m')='{0}' AND {1}",
                    mesClave, condicionBanco), 0))
            Catch
            End Try
            ' Petty-cash outflows of the month as absolute values. Each row is dated by the
            ' detail's fecha_operacion when set, otherwise by the header Fecha. This query is
            ' outside the inner Try, so a failure here ends the section through the outer Catch.
            Dim pagosMes As Double = Val(Conexion.BuscarDato(String.Format(
                "SELECT IFNULL(ROUND(SUM(ABS(cd.monto)),2),0) FROM tbl_cajachicah ch INNER JOIN tbl_cajachicad cd ON ch.id=cd.id WHERE DATE_FORMAT(IFNULL(cd.fecha_operacion,ch.Fecha),'%Y-%m')='{0}'", mesClave), 0))
            ' Cash-register outflows of the month across every register sharing idCaja's serie,
            ' limited to payment methods with grupo=1 and filtered further by whatever
            ' ExcluirEntregas appends. This is the same filter as the first branch of the
            ' breakdown query below, so the KPI and the breakdown can be reconciled.
            Dim gastosCajaMes As Double = Val(Conexion.BuscarDato("SELECT IFNULL(ROUND(SUM(ABS(d.Monto)),2),0) FROM ((tbl_cajah h INNER JOIN tbl_cajad d ON d.id=h.id) INNER JOIN tbl_metodos mt ON mt.id=d.id_medio) " &
                String.Format("WHERE h.serie=(SELECT serie FROM tbl_cajah WHERE id={0}) AND mt.grupo=1", idCaja) &
                CajaChicaOrigen.ExcluirEntregas("mt") &
                String.Format(" AND DATE_FORMAT(h.fecha,'%Y-%m')='{0}'", mesClave), 0))
            ' Unifies tax-register and petty-cash purchases, e.g. 3,000 + 500 = 3,500.
            Dim comprasUnificadas As Double = comprasInsumos + pagosMes
            Dim margenBruto As Double = cobradoMes - comprasUnificadas
            ' Guards against dividing by zero: with cobrado 10,000 and compras 3,500 the margin is
            ' 6,500 and 65%, and with no collections the percentage is 0.
            Dim margenPct As Double = If(cobradoMes > 0, (margenBruto / cobradoMes) * 100, 0)
            ' Ganancia/pérdida REAL EN CAJA del mes: lo cobrado menos las
            ' salidas del mismo mes. A diferencia del margen bruto (ventas
            ' menos compras), descuenta también bancos y gastos de caja.
            Dim gananciaReal As Double = cobradoMes - comprasUnificadas - bancoCaja - gastosCajaMes
            Dim gananciaRealPct As Double = If(cobradoMes > 0, (gananciaReal / cobradoMes) * 100, 0)
            ' Counts non-cancelled (estado<>99) documents of types 01/03/07/08 whose id_terminal
            ' equals the register's serie in the month. Credit notes (07) add to the count here.
            Dim cantVentasMes As Integer = CInt(Val(Conexion.BuscarDato(String.Format(
                "SELECT COUNT(*) FROM tbl_ventah WHERE id_terminal=(SELECT serie FROM tbl_cajah WHERE id={0}) AND estado<>99 AND tipdoc IN('01','03','07','08') AND DATE_FORMAT(fechahora,'%Y-%m')='{1}'", idCaja, mesClave), 0)))
            ' The average ticket divides the invoiced amount, not the collected amount, by the
            ' document count, and is 0 when there are no documents.
            Dim ticketProm As Double = If(cantVentasMes > 0, facturadoMes / cantVentasMes, 0)

            ' {0:MMMM yyyy} spells the month name in the current culture.
            Dim parH As New iTextSharp.text.Paragraph(String.Format("KPIs del mes — {0:MMMM yyyy}", fechaCaja), fuenteTitulo)
            parH.SpacingBefore = 6
            parH.SpacingAfter = 4
            doc.Add(parH)

            ' Two-column label/value table with a 62/38 width split.
            Dim tKpi As New iTextSharp.text.pdf.PdfPTable(2)
            tKpi.WidthPercentage = 100
            tKpi.SetWidths(New Single() {62.0F, 38.0F})
            ' Each row receives a label, a formatted value, a font and a background, where Nothing
            ' means no fill.
            AgregarFilaKpiMes(tKpi, String.Format("Cobrado en el mes (caja)   ·   {0} comprobantes, prom. S/ {1:N2}", cantVentasMes, ticketProm), String.Format("S/ {0:N2}", cobradoMes), fuenteSec, Nothing)
            AgregarFilaKpiMes(tKpi, "  Facturado (comprobantes emitidos)", String.Format("S/ {0:N2}", facturadoMes), fuenteSec, Nothing)
            ' Outflows are printed in parentheses without the currency prefix, in accounting style
            ' for a negative.
            AgregarFilaKpiMes(tKpi, "  Compras del mes (insumos: SIRE + caja chica)", String.Format("({0:N2})", comprasUnificadas), fuenteSec, Nothing)
            ' The margin row is shaded and coloured green when zero or positive, red when
            ' negative.
            AgregarFilaKpiMes(tKpi, "= Margen bruto aprox. (cobrado − compras)", String.Format("S/ {0:N2}   ({1:N1}%)", margenBruto, margenPct), iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 9.0F, If(margenBruto >= 0, colorVerde, colorRojo)), fondoSec)
            ' The bank row is omitted when bancoCaja is zero or less, but the result line below
            ' still subtracts it.
            If bancoCaja > 0 Then
                AgregarFilaKpiMes(tKpi, "  Cargos financieros del mes (bancos: comisiones, ITF)", String.Format("({0:N2})", bancoCaja), fuenteSec, Nothing)
            End If
            AgregarFilaKpiMes(tKpi, "  Gastos de caja del mes (sueldos, servicios, otros)", String.Format("({0:N2})", gastosCajaMes), fuenteSec, Nothing)
            ' A negative result is shown as its absolute value in parentheses. The font is blue
            ' when the result is zero or positive and red otherwise.
            AgregarFilaKpiMes(tKpi, "= Resultado del mes",
                String.Format("{0}   ({1:N1}%)", If(gananciaReal < 0, String.Format("({0:N2})", Math.Abs(gananciaReal)), String.Format("S/ {0:N2}", gananciaReal)), gananciaRealPct),
                iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 9.0F, If(gananciaReal >= 0, colorAzulK, colorRojo)), fondoSec)
            tKpi.SpacingAfter = 8
            doc.Add(tKpi)

            Dim parGt As New iTextSharp.text.Paragraph("Análisis de gastos", fuenteTitulo)
            parGt.SpacingBefore = 4
            parGt.SpacingAfter = 4
            doc.Add(parGt)
            ' ¿Existe el módulo de Compras/SIRE en esta sede? Se prueba con
            ' la tabla por nombre; si al consultarla revienta o devuelve 0,
            ' la sede no la usa y se lista sólo la caja.
            Dim hayComprasSire As Boolean = False
            Try
                hayComprasSire = (Val(Conexion.BuscarDato(
                    "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema=DATABASE() AND table_name='tbl_sire_propuesta_compras'", 0)) > 0)
            Catch
            End Try
            ' When the table exists, this adds a third UNION ALL branch with the month's non-bank
            ' purchases, labelled by provider name or 'Compra' when the name is blank. Otherwise
            ' it adds an empty string.
            Dim comprasInsumosGt As String = If(hayComprasSire,
                "  UNION ALL  " &
                "SELECT IFNULL(NULLIF(TRIM(sp.razon_social_proveedor),''),'Compra') AS concepto, ABS(sp.total_cp) " &
                "   FROM tbl_sire_propuesta_compras sp" &
                String.Format("  WHERE sp.est_comp='1' AND DATE_FORMAT(STR_TO_DATE(sp.fecha_emision,'%d/%m/%Y'),'%Y-%m') = '{0}' AND NOT {1}", mesClave, condicionBanco), "")
            ' Unions register expenses labelled by method description, petty cash labelled by
            ' provider or 'Caja chica', and the optional purchases branch. It groups by concept
            ' text, so identical labels from different sources merge into one row, and keeps the 8
            ' largest totals. 'veces' counts the source rows behind each concept.
            Dim ConsultaGt As String =
                "SELECT concepto, ROUND(SUM(monto),2) total, COUNT(*) veces " &
                "FROM ( " &
                " SELECT mt.descripcion AS concepto, ABS(d.Monto) AS monto " &
                "   FROM ((tbl_cajah h INNER JOIN tbl_cajad d ON d.id = h.id) " &
                "         INNER JOIN tbl_metodos mt ON mt.id = d.id_medio)" &
                String.Format("  WHERE h.serie = (SELECT serie FROM tbl_cajah WHERE id = {0})", idCaja) &
                "     AND mt.grupo = 1" &
                CajaChicaOrigen.ExcluirEntregas("mt") &
                String.Format("    AND DATE_FORMAT(h.fecha,'%Y-%m') = '{0}'", mesClave) &
                "  UNION ALL  " &
                "SELECT IFNULL(NULLIF(TRIM(cd.Proveedor),''),'Caja chica') AS concepto," &
                " ABS(cd.monto) " &
                "   FROM tbl_cajachicah ch INNER JOIN tbl_cajachicad cd ON ch.id = cd.id" &
                String.Format("  WHERE DATE_FORMAT(IFNULL(cd.fecha_operacion, ch.Fecha),'%Y-%m') = '{0}'", mesClave) &
                comprasInsumosGt & ") g " &
                "GROUP BY concepto ORDER BY total DESC LIMIT 8"
            ' With no DataSet or no rows, the breakdown table is omitted entirely and the method
            ' continues.
            Dim dsGt As DataSet = BDTools.CargaDS(ConsultaGt)
            If dsGt IsNot Nothing AndAlso dsGt.Tables(0).Rows.Count > 0 Then
                ' The total covers only the 8 rows returned, so the percentages are shares among
                ' the listed concepts. For example, rows of 600, 300 and 100 give 60%, 30% and 10%
                ' even if smaller concepts were cut off.
                Dim totalGt As Double = 0
                For Each rGt As DataRow In dsGt.Tables(0).Rows
                    totalGt += Convert.ToDouble(rGt("total"))
                Next
                Dim tGt As New iTextSharp.text.pdf.PdfPTable(4)
                tGt.WidthPercentage = 100
                tGt.SetWidths(New Single() {52.0F, 18.0F, 12.0F, 18.0F})
                ' Encabezado indicando el mes exacto del desglose.
                CeldaAnalisis(tGt, String.Format("En qué se gastó — {0:MMMM yyyy}", fechaCaja), fuenteEncSec, fondoSec, 0)
                CeldaAnalisis(tGt, "Monto", fuenteEncSec, fondoSec, 2)
                CeldaAnalisis(tGt, "Veces", fuenteEncSec, fondoSec, 2)
                CeldaAnalisis(tGt, "% del gasto", fuenteEncSec, fondoSec, 2)
                For Each rGt As DataRow In dsGt.Tables(0).Rows
                    Dim mtoGt As Double = Convert.ToDouble(rGt("total"))
                    Dim pctGt As Double = If(totalGt > 0, (mtoGt / totalGt) * 100, 0)
                    CeldaAnalisis(tGt, rGt("concepto").ToString(), fuenteSec, Nothing, 0)
                    CeldaAnalisis(tGt, String.Format("S/ {0:N2}", mtoGt), fuenteSec, Nothing, 2)
                    CeldaAnalisis(tGt, rGt("veces").ToString(), fuenteSec, Nothing, 2)
                    ' N0 rounds each share, so the column may not add up to exactly 100.
                    CeldaAnalisis(tGt, String.Format("{0:N0}%", pctGt), fuenteSec, Nothing, 2)
                Next
                tGt.SpacingAfter = 8
                doc.Add(tGt)
            End If
            ' Runs whether or not the breakdown table was rendered, with the same month key and
            ' report date.
            AgregarComprasFueraCajaChica(doc, idCaja, mesClave, fechaCaja)

            ' Green bold for a non-negative period total; the plain bold font styles the rest of
            ' the total row.
            Dim fuenteDeltaVerde As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8.0F, New iTextSharp.text.BaseColor(28, 112, 62))
            Dim fuenteDeltaNegBase As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8.0F)

            Dim tMes As New iTextSharp.text.pdf.PdfPTable(5)
            tMes.WidthPercentage = 100
            tMes.SetWidths(New Single() {20.0F, 20.0F, 20.0F, 17.0F, 23.0F})
            CeldaAnalisis(tMes, "Mes", fuenteEncSec, fondoSec, 0)
            CeldaAnalisis(tMes, "Cobros", fuenteEncSec, fondoSec, 2)
            CeldaAnalisis(tMes, "Gastos", fuenteEncSec, fondoSec, 2)
            CeldaAnalisis(tMes, "Gasto / cobro", fuenteEncSec, fondoSec, 2)
            CeldaAnalisis(tMes, "Ganancia / pérdida", fuenteEncSec, fondoSec, 2)
            ' These accumulate only over the months actually printed, which feed the Período row
            ' and the deficit warning.
            Dim contMesesDeficit As Integer = 0
            Dim totCobros As Double = 0
            Dim totGastos As Double = 0
            ' Últimos 6 meses incluyendo el del cierre, sólo los que tienen
            ' actividad.
            Dim inicio6GE As Date = New Date(fechaCaja.Year, fechaCaja.Month, 1).AddMonths(-5)
            For iGE As Integer = 0 To 5
                Dim fGE As Date = inicio6GE.AddMonths(iGE)
                Dim pGE As String = fGE.ToString("yyyy-MM")
                Dim cobrGE As Double = If(cobros.ContainsKey(pGE), cobros(pGE), 0)
                Dim gastGE As Double = If(gastos.ContainsKey(pGE), gastos(pGE), 0)
                ' A month with neither collections nor expenses is skipped. A month with only
                ' expenses is still printed and totalled.
                If cobrGE = 0 AndAlso gastGE = 0 Then Continue For
                totCobros += cobrGE
                totGastos += gastGE
                ' For example, cobros 5,000 and gastos 6,000 give 120% in red, add one deficit
                ' month and show (1,000). A month with no collections shows 0% and is never
                ' counted as a deficit, because enPerdida requires cobrGE > 0.
                Dim ratioGC As Double = If(cobrGE > 0, (gastGE / cobrGE) * 100, 0)
                Dim enPerdida As Boolean = (cobrGE > 0 AndAlso gastGE > cobrGE)
                If enPerdida Then contMesesDeficit += 1
                ' Ganancia/pérdida = cobros − gastos del mes (real, en caja).
                Dim deltaGC As Double = cobrGE - gastGE
                CeldaAnalisis(tMes, fGE.ToString("MMM yyyy"), fuenteSec, Nothing, 0)
                CeldaAnalisis(tMes, String.Format("S/ {0:N2}", cobrGE), fuenteSec, Nothing, 2)
                CeldaAnalisis(tMes, String.Format("S/ {0:N2}", gastGE), fuenteSec, Nothing, 2)
                CeldaAnalisis(tMes, String.Format("{0:N0}%", ratioGC), If(enPerdida, fuenteSecRojo, fuenteSec), Nothing, 2)
                CeldaAnalisis(tMes, If(deltaGC < 0, String.Format("({0:N2})", Math.Abs(deltaGC)), String.Format("S/ {0:N2}", deltaGC)), If(deltaGC < 0, fuenteSecRojo, fuenteSec), Nothing, 2)
            Next
            ' Period figures use the summed totals; the ratio is 0 when nothing was collected in
            ' the window.
            Dim deltaPer As Double = totCobros - totGastos
            Dim ratioPer As Double = If(totCobros > 0, (totGastos / totCobros) * 100, 0)
            CeldaAnalisis(tMes, "Período", fuenteDeltaNegBase, fondoSec, 0)
            CeldaAnalisis(tMes, String.Format("S/ {0:N2}", totCobros), fuenteDeltaNegBase, fondoSec, 2)
            CeldaAnalisis(tMes, String.Format("S/ {0:N2}", totGastos), fuenteDeltaNegBase, fondoSec, 2)
            CeldaAnalisis(tMes, String.Format("{0:N0}%", ratioPer), fuenteDeltaNegBase, fondoSec, 2)
            ' The period difference is red in parentheses when negative and green otherwise.
            CeldaAnalisis(tMes, If(deltaPer < 0, String.Format("({0:N2})", Math.Abs(deltaPer)), String.Format("S/ {0:N2}", deltaPer)), If(deltaPer < 0, fuenteSecRojo, fuenteDeltaVerde), fondoSec, 2)
            ' The table is added even when no month had activity. It then holds only the header
            ' and a Período row of zeros, and the conclusion reports a gain of 0.00.
            doc.Add(tMes)

            ' Conclusión en prosa: el número del período en un renglón.
            Dim parConcl As New iTextSharp.text.Paragraph(
                If(deltaPer < 0,
                    String.Format("El período cierra con una pérdida de S/ {0:N2} sobre la caja.", Math.Abs(deltaPer)),
                    String.Format("El período cierra con una ganancia de S/ {0:N2} sobre la caja.", deltaPer)),
                If(deltaPer < 0, fuenteSecRojo, fuenteDeltaVerde))
            parConcl.SpacingBefore = 4
            doc.Add(parConcl)
            ' Aviso sólo cuando pasa (no lista cada mes: la tabla ya lo
            ' muestra; aquí se resalta cuántas veces el gasto superó a la caja).
            If contMesesDeficit > 0 Then
                Dim parAv As New iTextSharp.text.Paragraph(String.Format("En {0} de los últimos 6 meses el gasto superó a lo cobrado en caja.", contMesesDeficit), fuenteSecRojo)
                parAv.SpacingBefore = 5
                doc.Add(parAv)
            End If
        Catch ex As Exception
            ' The method name tags the logged error so the failing section can be identified.
            RegistrarError("AgregarAnalisisGastos", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sección "Análisis del efectivo" en el resumen por día del reporte a
    ''' imprenta: cuánto de lo vendido en cada mes entró al cajón en efectivo
    ''' y la relación efectivo / ventas / gastos de los últimos 6 meses, para
    ''' ver la liquidez del día a día. Se arma sobre el mes y los 5 previos;
    ''' solo muestra los meses con movimientos.
    ''' </summary>
    ''' <param name="ventas">Ventas por mes (AAAA-MM).</param>
    ''' <param name="gastos">Gastos por mes (AAAA-MM).</param>
    Private Sub AgregarAnalisisEfectivo(ByRef doc As Document, ByVal idCaja As Integer, ByVal fechaCaja As Date,
                                        ByVal ventas As Dictionary(Of String, Double),
                                        ByVal gastos As Dictionary(Of String, Double))
        ' Same all-or-partial pattern as the spending section: an exception is logged and the rest
        ' of this section is skipped.
        Try
            Dim fondoSec As New iTextSharp.text.BaseColor(245, 246, 248)
            Dim colorRojo As New iTextSharp.text.BaseColor(168, 48, 48)
            Dim colorVerde As New iTextSharp.text.BaseColor(28, 112, 62)
            Dim fuenteTitulo As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 10.0F)
            Dim fuenteEncSec As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8.0F)
            Dim fuenteSec As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica", 8.0F)
            Dim fuenteSecNeg As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8.0F)
            Dim fuenteSecRojo As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8.0F, colorRojo)
            Dim fuenteSecVerde As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8.0F, colorVerde)

            ' Últimos 6 meses que TERMINAN en el del reporte.
            Dim inicio6 As Date = New Date(fechaCaja.Year, fechaCaja.Month, 1).AddMonths(-5)

            ' Efectivo neto (entradas menos salidas) que movió la caja de
            ' esta serie en cada uno de esos meses.
            Dim dsEfe As DataSet = BDTools.CargaDS(
                "SELECT DATE_FORMAT(h.fecha,'%Y-%m') periodo, " &
                "       SUM(CASE WHEN d.id_tipmov=0 THEN d.Monto ELSE -d.Monto END) total " &
                "  FROM tbl_cajah h INNER JOIN tbl_cajad d ON d.id = h.id" &
                String.Format(" WHERE h.serie = (SELECT serie FROM tbl_cajah WHERE id = {0})", idCaja) &
                "   AND d.id_medio = 1" &
                String.Format("   AND h.fecha >= '{0:yyyy-MM-dd}' AND h.fecha <= '{1:yyyy-MM-dd}'", inicio6, fechaCaja) &
                "  GROUP BY periodo ORDER BY periodo")
            ' Keyed "yyyy-MM", like the ventas and gastos dictionaries, so the loop can look all
            ' three up with one key.
            Dim efePorMes As New Dictionary(Of String, Double)
            If dsEfe IsNot Nothing Then
                For Each rr As DataRow In dsEfe.Tables(0).Rows
                    efePorMes(rr("periodo").ToString()) = Convert.ToDouble(rr("total"))
                Next
            End If
            ' Sin datos en toda la ventana: no sección vacía.
            If efePorMes.Count = 0 Then Return

            Dim parS As New iTextSharp.text.Paragraph("Análisis del efectivo", fuenteTitulo)
            parS.SpacingBefore = 10
            parS.SpacingAfter = 4
            doc.Add(parS)

            ' Contexto del cierre: cuánto entró a este cajón en efectivo
            ' frente a las ventas (01/03/07/08, notas de crédito restando)
            ' registradas en la misma caja.
            Dim efeHoy As DataSet = BDTools.CargaDS(
                "SELECT IFNULL(SUM(CASE WHEN d.id_tipmov=0 THEN d.Monto ELSE -d.Monto END),0) total" &
                String.Format(" FROM tbl_cajad d WHERE d.id = {0} AND d.id_medio = 1", idCaja))
            If efeHoy IsNot Nothing AndAlso efeHoy.Tables(0).Rows.Count > 0 Then
                Dim efeCajaHoy As Double = Convert.ToDouble(efeHoy.Tables(0).Rows(0)("total"))
                Dim ventaHoy As DataSet = BDTools.CargaDS(
                    "SELECT IFNULL(SUM(CASE WHEN v.tipdoc='07' THEN -v.Total ELSE v.Total END),0) total" &
                    String.Format(" FROM tbl_ventah v WHERE v.id_caja = {0} AND v.estado<>99 AND v.tipdoc IN ('01','03','07','08')", idCaja))
                ' Sales recorded for this register, with credit notes (07) subtracted and
                ' cancelled documents (estado 99) excluded.
                Dim ventasHoy As Double = If(ventaHoy Is Nothing, 0, Convert.ToDouble(ventaHoy.Tables(0).Rows(0)("total")))
                Dim pctHoy As Double = If(ventasHoy > 0, (efeCajaHoy / ventasHoy) * 100, 0)
                Dim comp As String
                ' Picks one of three endings. With no positive sales the sentence simply ends.
                ' Cash above sales adds a note that some cash is not from today's sales. Otherwise
                ' the share is shown, e.g. 800 of 1,000 gives "el 80.0% de la venta del día".
                If ventasHoy <= 0 Then
                    comp = "."
                ElseIf efeCajaHoy > ventasHoy Then
                    comp = String.Format(", más que la venta del día (S/ {0:N2}): hay cobros en efectivo ", ventasHoy) &
                           "que no corresponden a ventas de hoy."
                Else
                    comp = String.Format(", el {0:N1}% de la venta del día (S/ {1:N2}).", pctHoy, ventasHoy)
                End If
                Dim parHoy As New iTextSharp.text.Paragraph(
                    String.Format("En este cierre entraron S/ {0:N2} en efectivo", efeCajaHoy) & comp, fuenteSec)
                parHoy.SpacingAfter = 6
                doc.Add(parHoy)
            End If

            ' Six columns: month, cash, sales, cash share of sales, expenses and expense coverage.
            Dim tE As New iTextSharp.text.pdf.PdfPTable(6)
            tE.WidthPercentage = 100
            tE.SetWidths(New Single() {14.0F, 17.0F, 17.0F, 16.0F, 19.0F, 17.0F})
            CeldaAnalisis(tE, "Mes", fuenteEncSec, fondoSec, 0)
            CeldaAnalisis(tE, "Efectivo", fuenteEncSec, fondoSec, 2)
            CeldaAnalisis(tE, "Ventas", fuenteEncSec, fondoSec, 2)
            CeldaAnalisis(tE, "% de la venta", fuenteEncSec, fondoSec, 2)
            CeldaAnalisis(tE, "Gastos", fuenteEncSec, fondoSec, 2)
            CeldaAnalisis(tE, "% del gasto", fuenteEncSec, fondoSec, 2)

            Dim totEfectivo As Double = 0
            Dim totVentas As Double = 0
            Dim totGastos As Double = 0
            ' Veredictos para la conclusión en prosa: meses donde el
            ' efectivo no alcanzó para el gasto.
            Dim contMesesCubiertos As Integer = 0     ' de los meses con gasto, los que el efectivo sí cubrió
            Dim contMesesConGasto As Integer = 0      ' meses con gasto
            Dim minPctVenta As Double = Double.MaxValue
            Dim maxPctVenta As Double = Double.MinValue

            For i As Integer = 0 To 5
                Dim f As Date = inicio6.AddMonths(i)
                Dim periodo As String = f.ToString("yyyy-MM")
                Dim efe As Double = If(efePorMes.ContainsKey(periodo), efePorMes(periodo), 0)
                Dim vta As Double = If(ventas.ContainsKey(periodo), ventas(periodo), 0)
                Dim gst As Double = If(gastos.ContainsKey(periodo), gastos(periodo), 0)
                If efe = 0 AndAlso vta = 0 AndAlso gst = 0 Then Continue For ' sin movimientos
                totEfectivo += efe
                totVentas += vta
                totGastos += gst
                Dim pctVenta As Double = If(vta > 0, (efe / vta) * 100, 0)
                ' For example, efe 4,000, vta 10,000 and gst 5,000 give 40.0% of sales and 80.0%
                ' coverage. The coverage cell is red because the cash fell short of the expenses.
                Dim cobertura As Double = If(gst > 0, (efe / gst) * 100, 0)
                If vta > 0 Then
                    If pctVenta < minPctVenta Then minPctVenta = pctVenta
                    If pctVenta > maxPctVenta Then maxPctVenta = pctVenta
                End If
                If gst > 0 Then
                    contMesesConGasto += 1
                    ' A month counts as covered when its cash is at least equal to its expenses.
                    If efe >= gst Then contMesesCubiertos += 1
                End If
                CeldaAnalisis(tE, f.ToString("MMM yyyy"), fuenteSec, Nothing, 0)
                CeldaAnalisis(tE, String.Format("S/ {0:N2}", efe), fuenteSec, Nothing, 2)
                CeldaAnalisis(tE, String.Format("S/ {0:N2}", vta), fuenteSec, Nothing, 2)
                CeldaAnalisis(tE, If(vta > 0, String.Format("{0:N1}%", pctVenta), "—"), fuenteSec, Nothing, 2)
                CeldaAnalisis(tE, String.Format("S/ {0:N2}", gst), fuenteSec, Nothing, 2)
                ' Coverage is red only for months that had expenses and were not covered. Every
                ' other cell in this column, including the dash, is green.
                CeldaAnalisis(tE, If(gst > 0, String.Format("{0:N1}%", cobertura), "—"), If(gst > 0 AndAlso efe < gst, fuenteSecRojo, fuenteSecVerde), Nothing, 2)
            Next
            ' Fila resumen del período completo.
            Dim pctVentaPer As Double = If(totVentas > 0, (totEfectivo / totVentas) * 100, 0)
            ' Period ratios come from the summed totals of the printed months, not from an average
            ' of the monthly percentages.
            Dim coberturaPer As Double = If(totGastos > 0, (totEfectivo / totGastos) * 100, 0)
            CeldaAnalisis(tE, "Período", fuenteSecNeg, fondoSec, 0)
            CeldaAnalisis(tE, String.Format("S/ {0:N2}", totEfectivo), fuenteSecNeg, fondoSec, 2)
            CeldaAnalisis(tE, String.Format("S/ {0:N2}", totVentas), fuenteSecNeg, fondoSec, 2)
            CeldaAnalisis(tE, If(totVentas > 0, String.Format("{0:N1}%", pctVentaPer), "—"), fuenteSecNeg, fondoSec, 2)
            CeldaAnalisis(tE, String.Format("S/ {0:N2}", totGastos), fuenteSecNeg, fondoSec, 2)
            CeldaAnalisis(tE, If(totGastos > 0, String.Format("{0:N1}%", coberturaPer), "—"), fuenteSecNeg, fondoSec, 2)
            tE.SpacingAfter = 5
            doc.Add(tE)

            ' Conclusiones en prosa, explicadas para que el número tenga
            ' sentido.
            If totVentas > 0 Then
                ' Qué es exactamente "% de la venta"; si el efectivo de la
                ' venta varía mucho mes a mes, se dice el rango.
                Dim rangoPct As String = If(maxPctVenta > Double.MinValue AndAlso maxPctVenta - minPctVenta >= 3.0,
                    String.Format(" (entre {0:N1}% y {1:N1}% según el mes).", minPctVenta, maxPctVenta), ".")
                ' N0 rounds the period share, so 40.4% reads as S/ 40 out of every S/ 100.
                Dim txtPct As String = String.Format("De cada S/ 100 vendidos, S/ {0:N0} se cobran en efectivo", pctVentaPer) & rangoPct
                Dim parP As New iTextSharp.text.Paragraph(txtPct, fuenteSec)
                parP.SpacingAfter = 3
                doc.Add(parP)
            End If
            ' Three bands by period coverage: below 100 reports a shortfall, 100 up to under 300
            ' reports a surplus, and 300 or more reports a wide margin. For example, cash of
            ' 12,000 against expenses of 10,000 gives 120% and a surplus of 2,000, while cash of
            ' 30,000 gives 300% and falls in the last band.
            If totGastos > 0 Then
                If coberturaPer < 100 Then
                    ' Coverage below 100 with positive expenses means cash is less than expenses,
                    ' so this shortfall is positive.
                    Dim faltaPer As Double = totGastos - totEfectivo
                    doc.Add(New iTextSharp.text.Paragraph(
                        String.Format("Ese efectivo cubre el {0:N1}% del gasto del período: faltan ", coberturaPer) &
                        String.Format("S/ {0:N2} que salen de los cobros electrónicos o del banco. ", faltaPer) &
                        "El cajón no se financia solo.", fuenteSecRojo))
                ElseIf coberturaPer < 300 Then
                    ' Cubre el gasto: se indica el excedente que deja el cajón.
                    doc.Add(New iTextSharp.text.Paragraph(
                        String.Format("Ese efectivo cubre el {0:N1}% del gasto del período; ", coberturaPer) &
                        String.Format("quedan S/ {0:N2} de excedente para depositar.", totEfectivo - totGastos),
                        fuenteSecVerde))
                Else
                    ' Holgura muy grande (3 veces el gasto o más).
                    doc.Add(New iTextSharp.text.Paragraph(
                        String.Format("El efectivo cobrado (S/ {0:N2}) supera con holgura el gasto del ", totEfectivo) &
                        String.Format("período (S/ {0:N2}): quedan S/ {1:N2} para depositar.", totGastos, totEfectivo - totGastos),
                        fuenteSecVerde))
                End If
                ' Reached only when the period had expenses. If no month with expenses was
                ' covered, a single general sentence is printed. If only some were covered, the
                ' shortfall is counted, e.g. "En 2 de 5 meses". If every month was covered,
                ' nothing is added.
                If contMesesConGasto > 0 AndAlso contMesesCubiertos = 0 Then
                    Dim parFaltaMes As New iTextSharp.text.Paragraph("En ninguno de los meses del período el efectivo cobrado alcanzó para el gasto: no es un mes malo, es la forma habitual de operar.", fuenteSecRojo)
                    parFaltaMes.SpacingBefore = 3
                    doc.Add(parFaltaMes)
                ElseIf contMesesConGasto > 0 AndAlso contMesesCubiertos < contMesesConGasto Then
                    Dim parFaltaMes As New iTextSharp.text.Paragraph(
                        String.Format("En {0} de {1} meses el efectivo ", contMesesConGasto - contMesesCubiertos, contMesesConGasto) &
                        "cobrado no alcanzó para el gasto del mes.", fuenteSecRojo)
                    parFaltaMes.SpacingBefore = 3
                    doc.Add(parFaltaMes)
                End If
            End If
        Catch ex As Exception
            RegistrarError("AgregarAnalisisEfectivo", ex)
        End Try
    End Sub

    ''' <summary>Agrega una celda a una tabla de análisis.</summary>
    ''' <param name="alineacion">0 = izquierda, 2 = derecha.</param>
    Private Sub CeldaAnalisis(ByRef t As iTextSharp.text.pdf.PdfPTable, ByVal texto As String, ByVal fuente As iTextSharp.text.Font, ByVal fondo As iTextSharp.text.BaseColor, ByVal alineacion As Integer)
        ' Each cell gets only a light bottom border and fixed padding. When fondo is Nothing, the
        ' default background is left unchanged.
        Dim c As New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase(texto, fuente))
        ' The integer is used as iTextSharp's alignment value: 0 for left and 2 for right, as the
        ' callers pass.
        c.HorizontalAlignment = alineacion
        c.Border = iTextSharp.text.Rectangle.BOTTOM_BORDER
        c.BorderColor = New iTextSharp.text.BaseColor(222, 226, 230)
        c.PaddingTop = 3
        c.PaddingBottom = 3
        c.PaddingLeft = 5
        c.PaddingRight = 5
        If fondo IsNot Nothing Then
            c.BackgroundColor = fondo
        End If
        ' Cells fill the table row by row, so callers add exactly one cell per column for each row
        ' to keep the columns aligned.
        t.AddCell(c)
    End Sub

#End Region

End Class
