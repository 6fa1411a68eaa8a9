' Builds the first PDF page of a cash-register closing report: a header band, four KPI cards,
' payment-method bars, audit alerts, a result table, order balances, a cash count and a list of
' voided documents. AgregarPaginaResumenEjecutivo reads one metrics object from
' ObtenerMetricasCaja and passes its fields to small helpers that each append cells to an
' iTextSharp table or add elements straight to the Document. Sections are written in a fixed
' top-to-bottom order, so changing the order of calls changes the page layout. Only the
' voided-documents section queries the database directly, through BDTools.CargaDS, and it has its
' own error handler so a failure there keeps the sections already added.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports MySql.Data.MySqlClient
Imports System.Data


Partial Public Class CierredeCaja

#Region "========== PÁG 1 — RESUMEN EJECUTIVO (dashboard del operador) =========="

    ''' <summary>
    ''' Everything except the voided-documents block depends on the metrics loaded first. Any
    ''' exception is passed to RegistrarError and not rethrown, so the document can be left holding
    ''' only the sections added before the failure.
    ''' </summary>
    Private Sub AgregarPaginaResumenEjecutivo(ByRef doc As Document,
                                              ByVal idCaja As Integer,
                                              ByVal fechaCaja As Date)
        Try
            ' One call supplies every figure on the page. Later sections read fields of m and
            ' never query them again.
            Dim m = ObtenerMetricasCaja(idCaja, fechaCaja)

            ' ── Cabecera: datos del cierre y de la empresa ────────────────────
            Dim tHero As New PdfPTable(2)
            ' A 70/30 split puts the closing identity on the left and the company data on the
            ' right, both on the same dark blue background.
            tHero.WidthPercentage = 100 : tHero.SetWidths(New Single() {70, 30})
            Dim azulHero As New BaseColor(33, 73, 117)
            Dim celesteHero As New BaseColor(200, 215, 235)
            Dim cIzq As New PdfPCell()
            cIzq.BackgroundColor = azulHero : cIzq.Border = 0
            cIzq.PaddingLeft = 16 : cIzq.PaddingTop = 14 : cIzq.PaddingBottom = 14
            cIzq.AddElement(New Phrase("CIERRE DE CAJA", FontFactory.GetFont("Helvetica-Bold", 9, BaseColor.WHITE)))
            ' The date is formatted as weekday, day, abbreviated month and year, so the day and
            ' month names follow the current culture.
            cIzq.AddElement(New Phrase(String.Format("N° {0}  ·  {1:dddd dd MMM yyyy}", idCaja, fechaCaja),
                                       FontFactory.GetFont("Helvetica-Bold", 16, BaseColor.WHITE)))
            cIzq.AddElement(New Phrase(String.Format("{0}  ·  Cajero: {1}  ·  {2}", m.Sucursal, m.Cajero, m.Horario),
                                       FontFactory.GetFont("Helvetica", 9, celesteHero)))
            tHero.AddCell(cIzq)
            Dim cDer As New PdfPCell()
            cDer.BackgroundColor = azulHero : cDer.Border = 0
            cDer.HorizontalAlignment = Element.ALIGN_RIGHT
            cDer.PaddingRight = 16 : cDer.PaddingTop = 18
            ' AlinearDerecha wraps each phrase in a right-aligned Paragraph. The cell's own
            ' HorizontalAlignment does not apply to elements added with AddElement.
            cDer.AddElement(AlinearDerecha(New Phrase(String.Format("RUC {0}", m.RucEmpresa), FontFactory.GetFont("Helvetica", 9, celesteHero))))
            cDer.AddElement(AlinearDerecha(New Phrase(m.NombreEmpresa, FontFactory.GetFont("Helvetica-Bold", 9, BaseColor.WHITE))))
            tHero.AddCell(cDer)
            doc.Add(tHero)

            ' ── KPIs del día ──────────────────────────────────────────────────
            Dim tKpi As New PdfPTable(4)
            ' Four equal columns give one card per KPI. AgregarKPI adds exactly one cell per call,
            ' so four calls fill the row.
            tKpi.WidthPercentage = 100 : tKpi.SetWidths(New Single() {1, 1, 1, 1})
            ' The variation text and color for sales and tickets come precomputed from the
            ' metrics. The average-ticket card passes an empty subtitle, which makes AgregarKPI
            ' skip that line.
            AgregarKPI(tKpi, "Venta total", String.Format("S/ {0:N2}", m.VentaNeta), m.VarVentaTxt, m.VarVentaColor)
            AgregarKPI(tKpi, "Tickets emitidos", m.CantTickets.ToString(), m.VarTicketsTxt, m.VarTicketsColor)
            AgregarKPI(tKpi, "Ticket promedio", String.Format("S/ {0:N2}", m.TicketProm), "", BaseColor.GRAY)
            ' This is the only card that passes the optional value color, so its figure is drawn
            ' in blue instead of black.
            AgregarKPI(tKpi, "Cobrado en caja", String.Format("S/ {0:N2}", m.CobrosTotales), "entradas registradas", BaseColor.GRAY, BaseColor.BLUE)
            doc.Add(tKpi)

            ' ── Composición de ingresos por método de pago (mini-barras) ─────
            Dim hMed As New Paragraph("Medios de pago utilizados", FontFactory.GetFont("Helvetica-Bold", 10))
            hMed.SpacingBefore = 8 : hMed.SpacingAfter = 3
            doc.Add(hMed)
            ' The percentages are computed against the sum of the listed method amounts, not
            ' against the net sale. The bars therefore always add up to 100% of what was collected
            ' through the methods shown.
            Dim totalMetodos = m.MetodosPago.Sum(Function(x) x.Item2)
            For i = 0 To m.MetodosPago.Count - 1
                Dim x = m.MetodosPago(i)
                ' The zero guard keeps an empty or all-zero list from dividing by zero. Example:
                ' amounts 150 and 50 give a total of 200, so the bars show 75% and 25%.
                Dim pct As Decimal = If(totalMetodos > 0, (x.Item2 / totalMetodos) * 100D, 0D)
                AgregarBarraMetodo(doc, x.Item1, x.Item2, pct)
            Next

            ' ── Alertas de auditoría ──────────────────────────────────────────
            AgregarAlertasAuditoria(doc, idCaja, m)

            ' ── Resultado del día: bruto − descuentos − gastos ────────────────
            Dim ttlRes As Font = FontFactory.GetFont("Helvetica-Bold", 10)
            ' The result table reads top to bottom: gross minus discounts gives net, and net minus
            ' expenses gives the day result.
            Dim hRes As New Paragraph("Resultado del día", ttlRes)
            hRes.SpacingBefore = 8 : hRes.SpacingAfter = 3
            doc.Add(hRes)

            ' Both cash-flow views share this one two-column table. Each AgregarFilaResultado call
            ' is expected to add two cells, so rows stay aligned.
            Dim tp As New PdfPTable(2)
            tp.WidthPercentage = 100 : tp.SetWidths(New Single() {70, 30})
            AgregarFilaResultado(tp, "Ingresos brutos (todos los métodos)", m.VentaBruta, False, False, False)
            ' Amounts that are subtracted are passed negated, so the printed sign matches the
            ' minus in the label.
            AgregarFilaResultado(tp, "− Descuentos otorgados", -m.Descuentos, False, True, False)
            AgregarFilaResultado(tp, "= Venta neta", m.VentaNeta, True, False, False)
            ' Abs makes the row independent of whether expenses are stored as positive or
            ' negative. Example: GastosCaja of −150 or 150 with VentaNeta 1000 gives a result of
            ' 850.
            AgregarFilaResultado(tp, "− Gastos del día", -System.Math.Abs(m.GastosCaja), False, True, False)
            AgregarFilaResultado(tp, "= Resultado del día", m.VentaNeta - System.Math.Abs(m.GastosCaja), True, False, False)

            ' ── Cobrado en caja (todos los medios, incluye anticipos) ────────
            ' Entra todo lo cobrado en caja y salen los gastos del día.
            AgregarFilaResultado(tp, "Cobrado en caja (todos los medios, con anticipos)", m.CobrosTotales, False, False, False)
            ' The second block starts from everything collected, including advances on orders,
            ' instead of the net sale. Its balance is meant to match the "Total" column of the
            ' cash-register list.
            AgregarFilaResultado(tp, "− Gastos del día", -System.Math.Abs(m.GastosCaja), False, True, False)
            AgregarFilaResultado(tp, "= Saldo de caja (el «Total» de la lista de cajas)", m.CobrosTotales - System.Math.Abs(m.GastosCaja), True, False, False)
            doc.Add(tp)

            ' ── Pedidos: anticipos recibidos (aparte) y saldo pendiente ─────
            Dim tpd As New PdfPTable(5)
            tpd.WidthPercentage = 100
            ' The widths give the label column most of the space, and the four figure columns
            ' share the rest.
            tpd.SetWidths(New Single() {45, 8, 16, 16, 15})
            tpd.SpacingBefore = 6
            Dim fTh As Font = FontFactory.GetFont("Helvetica-Bold", 9, BaseColor.WHITE)
            Dim bgTh As New BaseColor(12, 68, 124)
            ' The label column is left-aligned and the numeric headers are right-aligned, matching
            ' the data cells that AgregarFilaPedidos writes.
            For Each h In {"Pedidos", "Cant", "Total", "Anticipos", "Saldo"}
                Dim th As New PdfPCell(New Phrase(h, fTh))
                th.BackgroundColor = bgTh
                th.Padding = 5
                th.HorizontalAlignment = If(h = "Pedidos", Element.ALIGN_LEFT, Element.ALIGN_RIGHT)
                th.Border = 0
                tpd.AddCell(th)
            Next
            ' The shift row and the whole-day row use the same layout. AgregarFilaPedidos derives
            ' each balance as total minus advances.
            AgregarFilaPedidos(tpd, "Del turno",
                               m.PedidosCajeroCant, m.PedidosCajeroMonto, m.PedidosCajeroAnticipos)
            AgregarFilaPedidos(tpd, "Del día (todas las cajas)",
                               m.PedidosDiaCant, m.PedidosDiaMonto, m.PedidosDiaAnticipos)
            doc.Add(tpd)

            ' ── Arqueo real: comprobar la plata física (SOLO EFECTIVO) ────────
            Dim ttlArq As Font = FontFactory.GetFont("Helvetica-Bold", 10, New BaseColor(12, 68, 124))
            ' This section counts only physical cash, so electronic collections never appear in
            ' these figures.
            Dim hArq As New Paragraph("Arqueo de efectivo (lo que se deposita)", ttlArq)
            hArq.SpacingBefore = 6 : hArq.SpacingAfter = 3
            doc.Add(hArq)
            Dim ta As New PdfPTable(2)
            ta.WidthPercentage = 100 : ta.SetWidths(New Single() {70, 30})
            ' Gastos pagados en efectivo (los que salieron del cajón).
            Dim gastosEfectivoArq = m.GastosEfectivoReal
            ' Efectivo en caja: apertura + cobros en efectivo − gastos en efectivo.
            Dim efectivoEnCaja = (m.FondoInicial + m.CobrosEfectivo - gastosEfectivoArq)
            ' The cash count is computed as opening fund plus cash collections minus cash
            ' expenses. Example: 200 + 500 − 50 = 650 at closing.
            AgregarFilaResultado(ta, "Apertura de caja (efectivo inicial)", m.FondoInicial, False, False, False)
            AgregarFilaResultado(ta, "+ Cobros en efectivo del día", m.CobrosEfectivo, False, False, False)
            AgregarFilaResultado(ta, "− Gastos en efectivo (vueltos, retiros)", -gastosEfectivoArq, False, True, False)
            ' The last flag is set only on this row, marking the closing cash figure apart from
            ' the other totals in the table.
            AgregarFilaResultado(ta, "= Efectivo en caja al cierre", efectivoEnCaja, True, False, True)
            ' Fondo de mañana: efectivo en caja menos lo transferido a caja chica.
            AgregarFilaResultado(ta, "Transferido a caja chica", -m.TransferidoCajaChica, False, True, False)
            ' Continuing the example, if 100 goes to petty cash, the fund left for the next day is
            ' 650 − 100 = 550.
            AgregarFilaResultado(ta, "Queda en caja (fondo para mañana)", efectivoEnCaja - m.TransferidoCajaChica, False, False, False)

            ' Aclaración simple (sin tecnicismos) de por qué este arqueo solo
            ' cuenta el efectivo.
            Dim ventaElectronica = (m.CobrosTotales - m.CobrosEfectivo)
            ' The notes explain, in plain words under the table, why amounts the reader may expect
            ' are missing from this count. Each note is added only when its amount is not zero.
            Dim notas As New List(Of String)
            ' Electronic money is derived as all collections minus cash collections. Example: 900
            ' collected with 650 in cash gives 250 electronic.
            If ventaElectronica > 0D Then
                notas.Add(String.Format("S/ {0:N2} entraron por medios electrónicos y no pasan por el cajón", ventaElectronica))
            End If
            ' Abs shows the expense amount without its sign, whichever way GastosCaja is stored.
            If m.GastosCaja <> 0D Then
                notas.Add(String.Format("los gastos del día (S/ {0:N2}) se registran ", System.Math.Abs(m.GastosCaja)) +
                          "contra su categoría y no contra un medio de pago, así que no se descuentan de este arqueo")
            End If
            ' Diferencia del arqueo: declarado vs lo calculado por el sistema.
            If m.DiferenciaArqueo <> 0D Then
                ' The difference row is added only when the declared and calculated amounts
                ' disagree. Its two cells fill exactly one row of the two-column table.
                Dim ctD As New PdfPCell(New Phrase("⚠ Diferencia: declarado vs calculado",
                    FontFactory.GetFont("Helvetica-Bold", 10, New BaseColor(163, 45, 45))))
                ctD.BackgroundColor = New BaseColor(252, 235, 235)
                ctD.Padding = 6 : ctD.Border = 0
                ta.AddCell(ctD)
                Dim cvD As New PdfPCell(New Phrase(String.Format("{0:N2}", m.DiferenciaArqueo),
                    FontFactory.GetFont("Helvetica-Bold", 10, New BaseColor(163, 45, 45))))
                cvD.HorizontalAlignment = Element.ALIGN_RIGHT
                cvD.BackgroundColor = New BaseColor(252, 235, 235)
                cvD.Padding = 6 : cvD.Border = 0
                ta.AddCell(cvD)
            End If
            ' The table is added only after the optional difference row, so that row appears at
            ' the end of the cash count.
            doc.Add(ta)
            ' The notes are joined with semicolons into one sentence. For example, two notes
            ' produce "…: note one; note two."
            If notas.Count > 0 Then
                Dim psa As New Paragraph("Este arqueo cuenta solo efectivo: " + String.Join("; ", notas) + ".",
                    FontFactory.GetFont("Helvetica-Oblique", 7, New BaseColor(110, 116, 124)))
                psa.SpacingBefore = 3
                doc.Add(psa)
            End If

            ' ── Pedidos / documentos anulados (auditoría) ─────────────────────
            ' Anulaciones de esta caja (o sin caja, dentro del horario del turno),
            ' con hora, usuario, doc, cliente, monto, condición de pago y si fue
            ' en efectivo.
            Try
                ' Rango del turno (apertura→cierre) para las anulaciones sin caja.
                Dim turnoDesdeStr As String = ""
                ' These hold the shift's opening and closing timestamps as text, in the same
                ' year-month-day hour:minute:second format used by the query below.
                Dim turnoHastaStr As String = ""
                ' Opening is built from the register's date plus its opening time. When the
                ' closing timestamp is NULL, the current server time is used, so a register still
                ' open covers everything up to now.
                Dim drCjT = BDTools.CargaDS("SELECT CONCAT(DATE_FORMAT(Fecha,'%Y-%m-%d'),' ',TIME_FORMAT(Horaa,'%H:%i:%s')) AS ap, " & _
                                            "IFNULL(DATE_FORMAT(FechaHorac,'%Y-%m-%d %H:%i:%s'), DATE_FORMAT(NOW(),'%Y-%m-%d %H:%i:%s')) AS ci " & _
                                            String.Format("FROM tbl_cajah WHERE id={0}", idCaja))
                ' If the register row is not found, both strings stay empty and are inserted into
                ' the next query as they are.
                If Not drCjT Is Nothing AndAlso drCjT.Tables(0).Rows.Count > 0 Then
                    turnoDesdeStr = drCjT.Tables(0).Rows(0)("ap").ToString()
                    turnoHastaStr = drCjT.Tables(0).Rows(0)("ci").ToString()
                End If
                ' A void belongs to this shift when it carries this register's id, or when it has
                ' no register and its timestamp falls inside the shift's range. Rows are sorted by
                ' void time.
                Dim sqlAnu As String = "SELECT DATE_FORMAT(fecha_anulacion,'%H:%i') hr, usuario_logueado usu, tipo_doc td," & _
                    "        id_terminal_pos serie, id_venta nro," & _
                    "        LEFT(IFNULL(nombre_cliente,''),32) cli, monto_total mt," & _
                    "        IFNULL(cond_pago_desc,'') cp, pago_efectivo ef, IFNULL(motivo,'') mot " & _
                    "  FROM tbl_auditoria_anulaciones " & _
                    String.Format(" WHERE (id_caja={0} OR (id_caja IS NULL AND fecha_anulacion BETWEEN '{1}' AND '{2}')) ", _
                                  idCaja, turnoDesdeStr, turnoHastaStr) & _
                    " ORDER BY fecha_anulacion"
                Dim dsAnu = BDTools.CargaDS(sqlAnu)
                ' The whole section, heading included, is skipped when there are no voids, so no
                ' empty table is printed.
                If Not dsAnu Is Nothing AndAlso dsAnu.Tables(0).Rows.Count > 0 Then
                    Dim ha As New Paragraph("Pedidos / documentos anulados (auditoría)",
                        FontFactory.GetFont("Helvetica-Bold", 10, New BaseColor(12, 68, 124)))
                    ha.SpacingBefore = 6 : ha.SpacingAfter = 3
                    doc.Add(ha)

                    ' Seven columns: time, user, document, customer, amount, payment condition and
                    ' cash flag. The totals row below must also span seven columns.
                    Dim ta_ As New PdfPTable(7)
                    ta_.WidthPercentage = 100
                    ta_.SetWidths(New Single() {8, 14, 18, 22, 12, 14, 12})
                    Dim fTh2 As Font = FontFactory.GetFont("Helvetica-Bold", 8, BaseColor.WHITE)
                    Dim bgTh2 As New BaseColor(12, 68, 124)
                    For Each h In {"Hora", "Usuario", "Doc.", "Cliente", "Monto", "Cond. pago", "Efectivo"}
                        Dim thh As New PdfPCell(New Phrase(h, fTh2))
                        thh.BackgroundColor = bgTh2 : thh.Padding = 5
                        thh.HorizontalAlignment = Element.ALIGN_CENTER : thh.Border = 0
                        ta_.AddCell(thh)
                    Next
                    Dim fB As Font = FontFactory.GetFont("Helvetica", 8, BaseColor.DarkGray)
                    Dim fM As Font = FontFactory.GetFont("Helvetica-Bold", 8, BaseColor.DarkGray)
                    ' Running totals are kept while rows are drawn: the amount of all voids, and
                    ' the count and amount of those paid in cash.
                    Dim esSum As Decimal = 0, esEfSum As Decimal = 0, nEf = 0
                    For Each rA As DataRow In dsAnu.Tables(0).Rows
                        Dim tdA As String = rA("td").ToString()
                        ' Known document type codes become short labels. Any other code is printed
                        ' as it is.
                        Dim tdNom As String = If(tdA = "01", "FAC", If(tdA = "03", "BOL",
                                        If(tdA = "07", "NC", If(tdA = "08", "ND",
                                        If(tdA = "50", "PED", tdA)))))
                        ' Series and number are zero-padded to three and six digits. Example: type
                        ' "01", series 1, number 42 print as "FAC 001-000042".
                        Dim docA As String = String.Format("{0} {1:000}-{2:000000}", tdNom,
                                                    Val(rA("serie")), Val(rA("nro")))
                        Dim montoA As Decimal = Convert.ToDecimal(rA("mt"))
                        ' The cash flag counts as true only when it converts to the integer 1.
                        Dim efA As Boolean = Convert.ToInt32(rA("ef")) = 1
                        esSum += montoA
                        If efA Then
                            nEf += 1 : esEfSum += montoA
                        End If
                        ' The seven cells per record are added in the same order as the headers,
                        ' so a missing or extra cell would shift every following row.
                        ta_.AddCell(NuevaCeldaTexto(rA("hr").ToString(), fB, Element.ALIGN_CENTER))
                        ta_.AddCell(NuevaCeldaTexto(rA("usu").ToString(), fB, Element.ALIGN_LEFT))
                        ta_.AddCell(NuevaCeldaTexto(docA, fB, Element.ALIGN_LEFT))
                        ta_.AddCell(NuevaCeldaTexto(rA("cli").ToString(), fB, Element.ALIGN_LEFT))
                        ta_.AddCell(NuevaCeldaTexto(String.Format("S/ {0:N2}", montoA), fM, Element.ALIGN_RIGHT))
                        ta_.AddCell(NuevaCeldaTexto(rA("cp").ToString(), fB, Element.ALIGN_LEFT))
                        ta_.AddCell(NuevaCeldaTexto(If(efA, "Sí", "—"), fB, Element.ALIGN_CENTER))
                    Next
                    ' Total de los documentos anulados
                    Dim tldA As New PdfPCell(New Phrase(String.Format("TOTAL {0} anulación(es)", dsAnu.Tables(0).Rows.Count),
                                                        FontFactory.GetFont("Helvetica-Bold", 8, BaseColor.BLACK)))
                    ' The label spans four columns, the total takes one and a blank cell spans
                    ' two, which fills the 7-column row. A Border value of 1 draws only the top
                    ' edge, separating the totals from the records.
                    tldA.Colspan = 4
                    tldA.Padding = 6
                    tldA.HorizontalAlignment = Element.ALIGN_RIGHT
                    tldA.BackgroundColor = New BaseColor(245, 247, 250)
                    tldA.Border = 1
                    ta_.AddCell(tldA)
                    Dim tmA As New PdfPCell(New Phrase(String.Format("S/ {0:N2}", esSum),
                                                       FontFactory.GetFont("Helvetica-Bold", 9, BaseColor.BLACK)))
                    tmA.Padding = 6 : tmA.HorizontalAlignment = Element.ALIGN_RIGHT
                    tmA.BackgroundColor = New BaseColor(245, 247, 250) : tmA.Border = 1
                    ta_.AddCell(tmA)
                    Dim tvA As New PdfPCell(New Phrase("")) : tvA.Colspan = 2
                    tvA.BackgroundColor = New BaseColor(245, 247, 250) : tvA.Border = 1
                    ta_.AddCell(tvA)
                    doc.Add(ta_)
                    ' Síntesis de las anulaciones en efectivo.
                    If nEf > 0 Then
                        ' The cash summary is printed only when at least one void was paid in
                        ' cash.
                        Dim pEf As New Paragraph(
                            String.Format("De las cuales {0} fueron en EFECTIVO por S/ {1:N2}.", nEf, esEfSum),
                            FontFactory.GetFont("Helvetica-Bold", 9, New BaseColor(163, 45, 45)))
                        pEf.SpacingBefore = 4
                        doc.Add(pEf)
                    End If
                End If
            Catch exA As Exception
                ' Errors in this block are logged under their own tag and swallowed. The outer
                ' handler does not run, and the sections already on the page stay.
                RegistrarError("AgregarPaginaResumenEjecutivo - anulaciones", exA)
            End Try

        Catch ex As Exception
            ' This catches failures in every part of the page outside the voided-documents block,
            ' including the metrics load.
            RegistrarError("AgregarPaginaResumenEjecutivo", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one five-cell row to the orders table: label, count, total, advances and balance.
    ''' Every cell uses Border 2, which draws a bottom line only.
    ''' </summary>
    Private Sub AgregarFilaPedidos(ByVal t As PdfPTable,
                                   ByVal label As String,
                                   ByVal cant As Integer,
                                   ByVal total As Decimal,
                                   ByVal anticipos As Decimal)
        ' Example: a total of 300 with 100 in advances gives a balance of 200.
        Dim saldo As Decimal = total - anticipos
        Dim fDat As Font = FontFactory.GetFont("Helvetica", 9, BaseColor.DarkGray)
        Dim fRig As Font = FontFactory.GetFont("Helvetica", 9, BaseColor.DarkGray)
        Dim fBld As Font = FontFactory.GetFont("Helvetica-Bold", 9, New BaseColor(12, 68, 124))
        Dim fLue As Font = FontFactory.GetFont("Helvetica", 9, New BaseColor(163, 45, 45))
        Dim bgRow As BaseColor = BaseColor.WHITE

        Dim ec As New PdfPCell(New Phrase(label, fDat))
        ec.Padding = 5 : ec.Border = 2 : ec.BorderColorBottom = New BaseColor(230, 230, 230)
        ec.BackgroundColor = bgRow
        t.AddCell(ec)

        Dim cc As New PdfPCell(New Phrase(cant.ToString(), fRig))
        cc.HorizontalAlignment = Element.ALIGN_RIGHT : cc.Padding = 5 : cc.Border = 2
        cc.BorderColorBottom = New BaseColor(230, 230, 230)
        cc.BackgroundColor = bgRow
        t.AddCell(cc)

        Dim ct As New PdfPCell(New Phrase(String.Format("S/ {0:N2}", total), fRig))
        ct.HorizontalAlignment = Element.ALIGN_RIGHT : ct.Padding = 5 : ct.Border = 2
        ct.BorderColorBottom = New BaseColor(230, 230, 230)
        ct.BackgroundColor = bgRow
        t.AddCell(ct)

        ' Advances greater than zero appear in parentheses and in red. Zero or negative advances
        ' show a dash in the regular font.
        Dim txAnt As String = If(anticipos > 0, String.Format("({0:N2})", anticipos), "—")
        Dim ca As New PdfPCell(New Phrase(txAnt, If(anticipos > 0, fLue, fRig)))
        ca.HorizontalAlignment = Element.ALIGN_RIGHT : ca.Padding = 5 : ca.Border = 2
        ca.BorderColorBottom = New BaseColor(230, 230, 230)
        ca.BackgroundColor = bgRow
        t.AddCell(ca)

        Dim cs As New PdfPCell(New Phrase(String.Format("S/ {0:N2}", saldo), fBld))
        cs.HorizontalAlignment = Element.ALIGN_RIGHT : cs.Padding = 5 : cs.Border = 2
        cs.BorderColorBottom = New BaseColor(230, 230, 230)
        cs.BackgroundColor = bgRow
        t.AddCell(cs)
    End Sub

    ''' <summary>
    ''' Builds a data cell for the voided-documents table with a light bottom rule. Alignment is
    ''' chosen by the caller, one per column.
    ''' </summary>
    Private Function NuevaCeldaTexto(ByVal texto As String, ByVal fuente As Font, ByVal align As Integer) As PdfPCell
        Dim c As New PdfPCell(New Phrase(texto, fuente))
        c.Padding = 4 : c.HorizontalAlignment = align : c.Border = 2
        c.BorderColorBottom = New BaseColor(230, 230, 230)
        Return c
    End Function

    ''' <summary>
    ''' Used for cells filled through AddElement, where the paragraph's alignment decides the
    ''' placement instead of the cell's.
    ''' </summary>
    Private Function AlinearDerecha(ByVal p As Phrase) As Paragraph
        Dim par As New Paragraph(p)
        par.Alignment = Element.ALIGN_RIGHT
        Return par
    End Function

    ' Version tablita-de-1-celda del KPI card (para la tabla de 4 columnas).
    Private Sub AgregarKPI(ByVal tbl As PdfPTable,
                           ByVal label As String, ByVal valor As String,
                           ByVal sub_ As String, ByVal subColor As BaseColor,
                           Optional ByVal valorColor As BaseColor = Nothing)
        ' The card's light background and padding define the visible box. The label is on top,
        ' then the large value, then an optional subtitle.
        Dim card As New PdfPCell()
        card.BackgroundColor = New BaseColor(245, 247, 250)
        card.Border = 0 : card.Padding = 8 : card.PaddingLeft = 10 : card.PaddingRight = 10

        card.AddElement(New Phrase(label, FontFactory.GetFont("Helvetica", 8, BaseColor.GRAY)))
        Dim cValor = If(valorColor Is Nothing, BaseColor.BLACK, valorColor)
        Dim pValor As New Paragraph(valor, FontFactory.GetFont("Helvetica-Bold", 17, cValor))
        pValor.SpacingBefore = 2
        card.AddElement(pValor)
        If sub_.Length > 0 Then
            Dim pSub As New Paragraph(sub_, FontFactory.GetFont("Helvetica", 8, subColor))
            pSub.SpacingBefore = 2
            card.AddElement(pSub)
        End If
        ' The card is wrapped in a one-cell table inside an outer cell with padding 4. This leaves
        ' a gap between neighbouring cards while each card keeps its own background. sub_ must not
        ' be Nothing, because its Length is read.
        Dim outer As New PdfPCell()
        outer.Border = 0 : outer.Padding = 4
        outer.AddElement(EnvuelveEnTabla(card))
        tbl.AddCell(outer)
    End Sub

    ''' <summary>
    ''' Returns a full-width, single-column table holding only the given cell, so a styled cell can
    ''' be nested inside another cell.
    ''' </summary>
    Private Function EnvuelveEnTabla(ByVal celda As PdfPCell) As PdfPTable
        Dim t As New PdfPTable(1)
        t.WidthPercentage = 100
        t.AddCell(celda)
        Return t
    End Function

    Private Sub AgregarBarraMetodo(ByVal doc As Document, _
                                    ByVal nombre As String, _
                                    ByVal monto As Decimal, _
                                    ByVal pct As Decimal)
        ' One call adds one three-column row to the document: method name, bar and amount with
        ' percent.
        Dim t As New PdfPTable(3)
        t.WidthPercentage = 100
        t.SetWidths(New Single() {25, 50, 25})
        t.SpacingAfter = 1

        Dim cn As New PdfPCell(New Phrase(nombre, FontFactory.GetFont("Helvetica", 9, BaseColor.GRAY)))
        cn.Border = 0 : cn.PaddingTop = 4 : t.AddCell(cn)

        ' Barra horizontal (PdfPCell con background)
        Dim barCell As New PdfPCell()
        barCell.Border = 0 : barCell.Padding = 0 : barCell.PaddingTop = 6
        Dim barFill As New PdfPTable(2)
        barFill.WidthPercentage = 100
        ' Columnas: pct y (100-pct). Min 0.5 para que no colapse.
        Dim pctFill = System.Math.Max(0.5F, CSng(pct))
        ' Each width is clamped to at least 0.5 so neither column reaches zero. Example: pct 0
        ' gives {0.5, 100} and pct 100 gives {100, 0.5}.
        Dim pctResto = System.Math.Max(0.5F, 100.0F - CSng(pct))
        barFill.SetWidths(New Single() {pctFill, pctResto})

        ' The single-space phrases give the cells content, and FixedHeight of 10 sets the bar's
        ' thickness. The blue share and the grey rest together make up the full bar.
        Dim colL As New PdfPCell(New Phrase(" "))
        colL.BackgroundColor = New BaseColor(24, 95, 165)   ' azul
        colL.FixedHeight = 10 : colL.Border = 0
        barFill.AddCell(colL)
        Dim colR As New PdfPCell(New Phrase(" "))
        colR.BackgroundColor = New BaseColor(240, 240, 240)  ' gris claro
        colR.FixedHeight = 10 : colR.Border = 0
        barFill.AddCell(colR)
        barCell.AddElement(barFill)
        t.AddCell(barCell)

        ' The percent is rounded to a whole number for display, while the bar widths use the
        ' unrounded value.
        Dim cm As New PdfPCell(New Phrase(String.Format("S/ {0:N2}  ({1:N0}%)", monto, pct), _
                                           FontFactory.GetFont("Helvetica", 9, BaseColor.BLACK)))
        cm.Border = 0 : cm.HorizontalAlignment = Element.ALIGN_RIGHT : cm.PaddingTop = 4
        t.AddCell(cm)

        doc.Add(t)
    End Sub

#End Region

End Class
