' Builds the audit part of the cash-register closing report. ObtenerMetricasCaja queries several
' sources into one MetricasCaja: the shift header, sales, cash movements, the stored count, the
' SUNAT monitor, voids, orders and the previous day. AgregarAlertasAuditoria then reads that
' object, plus the ArqueoDeclarado lookup, and writes a one-cell alert panel into the iTextSharp
' document. ArqueoDeclarado tells a real declared count apart from the default that copies the
' calculated cash. AgregarFilaResultado adds one label/amount row to a two-column result table.
' Metrics must be gathered before the panel is drawn.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MySql.Data.MySqlClient

Partial Public Class CierredeCaja

    ' Panel de alertas basado en los datos del turno.
    Private Sub AgregarAlertasAuditoria(doc As Document, idCaja As Integer, m As MetricasCaja)
        Dim rojas As New List(Of String)
        Dim verdes As New List(Of String)

        ' SUNAT: comprobantes emitidos frente a los aceptados en el monitor.
        If m.TicketsEmitidos > 0 AndAlso m.DiffSunat = 0 Then
            verdes.Add($"Todos los comprobantes del turno ya están aceptados por SUNAT ({m.TicketsEmitidos})")
        End If

        ' Cobros reales vs. venta reconocida.
        If m.CobrosTotales > 0 Then
            ' Differences up to 0.50 count as matching. Example: VentaNeta 1000 and CobrosTotales
            ' 1200 give DiffCobros -200, so the first message reports S/ 200.00 collected above
            ' sales.
            If Math.Abs(m.DiffCobros) > 0.5D Then
                If m.DiffCobros < 0 Then
                    rojas.Add($"Se cobró S/ {Math.Abs(m.DiffCobros):N2} más que la venta del día (anticipos a pedidos por aplicar)")
                Else
                    rojas.Add($"Se cobró S/ {m.DiffCobros:N2} menos que la venta del día (crédito o cobro pendiente)")
                End If
            Else
                verdes.Add($"Lo cobrado en caja (S/ {m.CobrosTotales:N2}) cuadra con la venta neta (S/ {m.VentaNeta:N2})")
            End If
        End If

        ' Arqueo.
        If Math.Abs(m.DiferenciaArqueo) > 0.5D Then
            ' A positive difference means declared cash is above expected. Declared 510 against
            ' expected 500 gives +10, which is reported as sobrante.
            Dim estado = If(m.DiferenciaArqueo > 0, "sobrante", "faltante")
            rojas.Add($"Diferencia de arqueo: S/ {m.DiferenciaArqueo:N2} ({estado} en caja)")
        ElseIf m.EfectivoNetoCalc > 0 AndAlso ArqueoDeclarado(idCaja) Then
            verdes.Add($"Arqueo declarado coincide con calculado (S/ {m.EfectivoNetoCalc:N2})")
        End If

        ' Anulaciones con efectivo.
        If m.AnulCantEfectivo > 0 Then
            rojas.Add($"{m.AnulCantEfectivo} anulaciones con efectivo por S/ {m.AnulMontoEfectivo:N2}")
        End If

        ' Descuentos mayores al 10% de la venta bruta.
        If m.VentaBruta > 0 AndAlso (m.Descuentos / m.VentaBruta) > 0.1D Then
            rojas.Add($"Descuentos del día {(m.Descuentos / m.VentaBruta * 100):N0}% del bruto (S/ {m.Descuentos:N2})")
        End If

        ' A full-width single-column table with one cell gives the whole panel one background and
        ' one padding.
        Dim tbl As New PdfPTable(1) With {.WidthPercentage = 100}
        Dim celda As New PdfPCell With {
            .BackgroundColor = If(rojas.Count > 0,
                New BaseColor(252, 235, 235),
                New BaseColor(234, 243, 222)),
            .Border = 0, .Padding = 6, .PaddingLeft = 10, .PaddingRight = 10}
        tbl.SpacingBefore = 6

        Dim titulo = If(rojas.Count > 0, "ATENCIÓN", "AUDITORÍA — TODO EN ORDEN")
        Dim colorT = If(rojas.Count > 0, New BaseColor(121, 31, 31), New BaseColor(39, 80, 10))

        celda.AddElement(New Paragraph(titulo, FontFactory.GetFont("Helvetica-Bold", 9, colorT)) With {.SpacingAfter = 2})

        ' Red lines are added before green ones, so problems always appear first under the title.
        For Each r In rojas
            celda.AddElement(New Phrase("• " & r, FontFactory.GetFont("Helvetica", 9, New BaseColor(80, 19, 19))))
        Next
        For Each v In verdes
            celda.AddElement(New Phrase("✓ " & v, FontFactory.GetFont("Helvetica", 9, New BaseColor(39, 80, 10))))
        Next

        tbl.AddCell(celda)
        doc.Add(tbl)
    End Sub

    ' Indica si la caja tiene un efectivo declarado registrado.
    Private Function ArqueoDeclarado(idCaja As Integer) As Boolean
        ' Without arqueo support the method reports no declaration, and the panel then never shows
        ' the matching-count line.
        If Not ArqueoCaja.SoportaArqueo() Then Return False
        Try
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery("SELECT EfectivoDeclarado FROM tbl_cajah WHERE id = @id",
                                                              New MySqlParameter() {MySqlParameterHelper.CreateParameter("@id", idCaja, Nothing)})
            ' True needs the row to exist and its EfectivoDeclarado to be non-null. A declared
            ' zero still counts as declared.
            Return dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("EfectivoDeclarado"))
        Catch ex As Exception
            ' Query errors are logged and treated as no declaration rather than stopping the
            ' report.
            RegistrarError("ArqueoDeclarado", ex)
            Return False
        End Try
    End Function

    ' Fila usada en el bloque de resultado de caja: total = renglón destacado,
    ' esNegativo = monto en paréntesis (en rojo si no es bold).
    Private Sub AgregarFilaResultado(tbl As PdfPTable, etiqueta As String, monto As Decimal,
                                      bold As Boolean, esNegativo As Boolean, Optional esTotal As Boolean = False)
        Dim fL As iTextSharp.text.Font
        Dim fM As iTextSharp.text.Font
        Dim c As BaseColor = BaseColor.WHITE

        ' esTotal takes precedence over bold and esNegativo for styling. When bold is set,
        ' esNegativo changes only the text, not the color.
        If esTotal Then
            fL = FontFactory.GetFont("Helvetica-Bold", 11, New BaseColor(12, 68, 124))
            fM = FontFactory.GetFont("Helvetica-Bold", 11, New BaseColor(12, 68, 124))
            c = New BaseColor(230, 241, 251)
        ElseIf bold Then
            fL = FontFactory.GetFont("Helvetica-Bold", 10)
            fM = FontFactory.GetFont("Helvetica-Bold", 10)
        Else
            fL = FontFactory.GetFont("Helvetica", 10, BaseColor.GRAY)
            fM = FontFactory.GetFont("Helvetica", 10,
                                     If(esNegativo, New BaseColor(163, 45, 45), BaseColor.BLACK))
        End If

        ' Border values are iTextSharp rectangle flags: 1 draws only the top edge for the total
        ' row, and 2 draws only the bottom edge for other rows.
        Dim cL As New PdfPCell(New Phrase(etiqueta, fL)) With {
            .Border = If(esTotal, 1, 2), .BorderColor = New BaseColor(220, 220, 220),
            .BackgroundColor = c, .Padding = 6}
        tbl.AddCell(cL)
        ' Negative rows show the absolute value in parentheses without the S/ prefix, so a caller
        ' may pass either sign. For example, -35.5 is shown as (35.50).
        Dim txt As String = If(esNegativo, $"({Math.Abs(monto):N2})", $"S/ {monto:N2}")
        ' HorizontalAlignment 2 is iTextSharp's right alignment, which keeps amounts lined up in
        ' their column.
        Dim cM As New PdfPCell(New Phrase(txt, fM)) With {
            .HorizontalAlignment = 2, .Border = If(esTotal, 1, 2), .BorderColor = New BaseColor(220, 220, 220),
            .BackgroundColor = c, .Padding = 6}
        tbl.AddCell(cM)
    End Sub

    ' Reúne las métricas del turno de caja para el reporte de cierre.
    Private Function ObtenerMetricasCaja(idCaja As Integer, fechaCaja As Date) As MetricasCaja
        ' The outer Try logs any unexpected failure and still returns the partly filled object.
        ' Fields not reached keep whatever a new MetricasCaja holds.
        Dim metricas As New MetricasCaja
        Try
            ' Datos de la empresa.
            Dim dsEmpresa As DataSet = BDTools.CargaDS("SELECT * FROM tbl_empresa")
            If dsEmpresa IsNot Nothing AndAlso dsEmpresa.Tables(0).Rows.Count > 0 Then
                ' Columns are read by position: the first column of the first company row is taken
                ' as the RUC, and the second as the name.
                metricas.RucEmpresa = dsEmpresa.Tables(0).Rows(0)(0).ToString()
                metricas.NombreEmpresa = dsEmpresa.Tables(0).Rows(0)(1).ToString()
            End If

            ' Cabecera de la caja.
            Dim dsCaja As DataSet = BDTools.CargaDS($"SELECT serie, fecha, horaa, IFNULL(fechahorac,NOW()) AS cierre, usuario FROM tbl_cajah WHERE id={idCaja}")
            If dsCaja IsNot Nothing AndAlso dsCaja.Tables(0).Rows.Count > 0 Then
                Dim fila As DataRow = dsCaja.Tables(0).Rows(0)
                Dim serie As String = fila("serie").ToString()
                ' The two-argument If substitutes an empty string when the lookup returns Nothing.
                metricas.Sucursal = If(Conexion.BuscarDato($"SELECT descripcion FROM tbl_terminales WHERE id={serie} AND tipdoc='03'", 0), "")
                metricas.Cajero = fila("usuario").ToString()
                ' The start joins the shift date with horaa parsed as a TimeSpan. The end uses the
                ' closing timestamp, or NOW() from the query while the shift is still open.
                Dim inicio As String = String.Format("{0:dd/MM/yy} {1:hh\:mm}", Convert.ToDateTime(fila("fecha")), TimeSpan.Parse(fila("horaa").ToString()))
                Dim fin As String = Convert.ToDateTime(fila("cierre")).ToString("HH:mm")
                metricas.Horario = $"{inicio} → {fin}"
            End If

            ' Ventas del turno.
            Dim dsVentas As DataSet = BDTools.CargaDS("SELECT IFNULL(SUM(venta),0) AS neto, IFNULL(SUM(descuentos),0) AS dscto, COUNT(*) AS cant " &
                                                      $"  FROM tbl_ventah WHERE id_caja={idCaja} AND estado<>99")
            ' Sales with estado 99 are left out, as in the other sales queries here. Gross is
            ' rebuilt as net plus discounts, so 900 net with 120 discounts gives 1020 gross. The
            ' average ticket is computed only when there is at least one ticket.
            If dsVentas IsNot Nothing AndAlso dsVentas.Tables(0).Rows.Count > 0 Then
                metricas.VentaNeta = Convert.ToDecimal(dsVentas.Tables(0).Rows(0)("neto"))
                metricas.Descuentos = Convert.ToDecimal(dsVentas.Tables(0).Rows(0)("dscto"))
                metricas.CantTickets = Convert.ToInt32(dsVentas.Tables(0).Rows(0)("cant"))
                metricas.VentaBruta = metricas.VentaNeta + metricas.Descuentos
                If metricas.CantTickets > 0 Then metricas.TicketProm = metricas.VentaNeta / metricas.CantTickets
            End If

            ' Movimientos de caja.
            metricas.GastosCaja = CDec(Val(Conexion.BuscarDato(ObtenerQueryTotalGastosOriginal(idCaja, fechaCaja), 0)))
            ' The fund comes from rows with Tipo 'AP'. Cash collections sum id_tipmov 0 rows with
            ' id_medio 1 and exclude those AP rows, so the opening fund is not counted twice.
            metricas.FondoInicial = CDec(Val(Conexion.BuscarDato($"SELECT IFNULL(SUM(Monto),0) FROM tbl_cajad WHERE id={idCaja} AND Tipo='AP'", 0)))
            metricas.CobrosEfectivo = CDec(Val(Conexion.BuscarDato($"SELECT IFNULL(SUM(CASE WHEN id_tipmov=0 THEN Monto ELSE 0 END),0) FROM tbl_cajad WHERE id={idCaja} AND id_medio=1 AND Tipo<>'AP'", 0)))
            ' Egresos negate id_tipmov 1 amounts across every medium, unlike the collections
            ' query, which is limited to one medium.
            metricas.EgresosEfectivo = CDec(Val(Conexion.BuscarDato($"SELECT IFNULL(SUM(CASE WHEN id_tipmov=1 THEN -Monto ELSE 0 END),0) FROM tbl_cajad WHERE id={idCaja}", 0)))
            metricas.TransferidoCajaChica = CDec(Val(Conexion.BuscarDato($"SELECT IFNULL(SUM(monto),0) FROM tbl_cajachica_asignaciones WHERE id_cajah={idCaja}", 0)))
            metricas.GastosEfectivoReal = CDec(Val(Conexion.BuscarDato($"SELECT IFNULL(SUM(-Monto),0) FROM tbl_cajad WHERE id={idCaja} AND id_tipmov=1 AND id_medio<>56", 0)))
            ' Expected cash is fund plus collections minus egresos; for example, 200 + 1500 - 300
            ' = 1400. Declared cash and the difference then default to that figure and zero, so a
            ' shift without a stored count raises no arqueo alert.
            metricas.EfectivoNetoCalc = metricas.FondoInicial + metricas.CobrosEfectivo - metricas.EgresosEfectivo
            metricas.SaldoDepositar = metricas.EfectivoNetoCalc
            metricas.EfectivoDeclarado = metricas.EfectivoNetoCalc
            metricas.DiferenciaArqueo = 0D

            ' Arqueo registrado.
            If ArqueoCaja.SoportaArqueo() Then
                Try
                    Dim dtArqueo As DataTable = DatabaseHelper.ExecuteQuery("SELECT EfectivoEsperado, EfectivoDeclarado, DiferenciaArqueo FROM tbl_cajah WHERE id = @id",
                                                                            New MySqlParameter() {MySqlParameterHelper.CreateParameter("@id", idCaja, Nothing)})
                    If dtArqueo IsNot Nothing AndAlso dtArqueo.Rows.Count > 0 Then
                        Dim arqueo As DataRow = dtArqueo.Rows(0)
                        If Not IsDBNull(arqueo("EfectivoEsperado")) Then
                            metricas.EfectivoNetoCalc = Convert.ToDecimal(arqueo("EfectivoEsperado"))
                            metricas.SaldoDepositar = metricas.EfectivoNetoCalc
                        End If
                        If Not IsDBNull(arqueo("EfectivoDeclarado")) Then
                            metricas.EfectivoDeclarado = Convert.ToDecimal(arqueo("EfectivoDeclarado"))
                            metricas.DiferenciaArqueo = If(IsDBNull(arqueo("DiferenciaArqueo")),
                                                           metricas.EfectivoDeclarado - metricas.EfectivoNetoCalc,
                                                           Convert.ToDecimal(arqueo("DiferenciaArqueo")))
                        Else
                            metricas.EfectivoDeclarado = metricas.EfectivoNetoCalc
                        End If
                    End If
                Catch ex As Exception
                    RegistrarError("ObtenerMetricasCaja: arqueo", ex)
                End Try
            End If

            ' Comprobantes emitidos vs. aceptados por SUNAT.
            Try
                ' The emitted count includes only non-99 sales whose tipdoc is 01, 03, 07 or 08.
                metricas.TicketsEmitidos = CInt(Val(Conexion.BuscarDato($"SELECT COUNT(*) FROM tbl_ventah WHERE id_caja={idCaja} AND estado<>99 AND tipdoc IN ('01','03','07','08')", 0)))
                Dim desde As String = ""
                Dim hasta As String = ""
                ' The shift window is built as text, from the opening date and time to the closing
                ' time, or to now if the shift is not closed.
                Dim dsRango As DataSet = BDTools.CargaDS("SELECT CONCAT(DATE_FORMAT(Fecha,'%Y-%m-%d'),' ',TIME_FORMAT(Horaa,'%H:%i:%s')) AS ap, IFNULL(DATE_FORMAT(FechaHorac,'%Y-%m-%d %H:%i:%s'), DATE_FORMAT(NOW(),'%Y-%m-%d %H:%i:%s')) AS ci " &
                                                         $"FROM tbl_cajah WHERE id={idCaja}")
                If dsRango IsNot Nothing AndAlso dsRango.Tables(0).Rows.Count > 0 Then
                    desde = dsRango.Tables(0).Rows(0)("ap").ToString()
                    hasta = dsRango.Tables(0).Rows(0)("ci").ToString()
                End If
                ' The accepted count covers every ACEPTADO monitor row registered inside that
                ' window, with no filter by register. Without a window it keeps its initial value.
                ' Errors in this block are discarded silently.
                If desde.Length > 0 Then
                    metricas.TicketsAceptadosSunat = CInt(Val(Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_monitor_sunat_pe " &
                                                                                  $"WHERE estado_comprobante='ACEPTADO' AND fecha_registro BETWEEN '{desde}' AND '{hasta}'", 0)))
                End If
                metricas.DiffSunat = metricas.TicketsEmitidos - metricas.TicketsAceptadosSunat
            Catch
            End Try

            ' Cobros reales.
            metricas.CobrosTotales = CDec(Val(Conexion.BuscarDato("SELECT IFNULL(SUM(CASE WHEN d.id_tipmov=0 THEN d.Monto ELSE -d.Monto END),0)   FROM tbl_cajad d LEFT JOIN tbl_metodos mt ON mt.id = d.id_medio " &
                                                                 $" WHERE d.id={idCaja} AND IFNULL(mt.grupo,0) = 0", 0)))
            metricas.DiffCobros = metricas.VentaNeta - metricas.CobrosTotales

            ' Desglose por método de pago.
            Dim dsMetodos As DataSet = BDTools.CargaDS("SELECT IFNULL(mt.descripcion,'Otro') AS metodo,        SUM(CASE WHEN d.id_tipmov=0 THEN d.Monto ELSE -d.Monto END) AS monto   FROM tbl_cajad d   LEFT JOIN tbl_metodos mt ON mt.id=d.id_medio " &
                                                       $" WHERE d.id={idCaja} AND IFNULL(mt.grupo,0) = 0 " &
                                                       " GROUP BY mt.descripcion HAVING monto<>0 ORDER BY 2 DESC")
            If dsMetodos IsNot Nothing Then
                For Each row As DataRow In dsMetodos.Tables(0).Rows
                    metricas.MetodosPago.Add((row("metodo").ToString(), Convert.ToDecimal(row("monto"))))
                Next
            End If

            ' Anulaciones del turno.
            Try
                Dim desde As String = ""
                Dim hasta As String = ""
                ' The window is queried again with the same SQL as the SUNAT block, so each block
                ' still works if the other one failed.
                Dim dsRango As DataSet = BDTools.CargaDS("SELECT CONCAT(DATE_FORMAT(Fecha,'%Y-%m-%d'),' ',TIME_FORMAT(Horaa,'%H:%i:%s')) AS ap, IFNULL(DATE_FORMAT(FechaHorac,'%Y-%m-%d %H:%i:%s'), DATE_FORMAT(NOW(),'%Y-%m-%d %H:%i:%s')) AS ci " &
                                                         $"FROM tbl_cajah WHERE id={idCaja}")
                If dsRango IsNot Nothing AndAlso dsRango.Tables(0).Rows.Count > 0 Then
                    desde = dsRango.Tables(0).Rows(0)("ap").ToString()
                    hasta = dsRango.Tables(0).Rows(0)("ci").ToString()
                End If
                If desde.Length > 0 Then
                    ' This counts voids linked to this register, plus unlinked voids dated inside
                    ' the shift window. The efectivo columns count only rows with pago_efectivo 1.
                    Dim dsAnul As DataSet = BDTools.CargaDS("SELECT COUNT(*) AS cant, IFNULL(SUM(monto_total),0) AS mt, SUM(CASE WHEN pago_efectivo=1 THEN 1 ELSE 0 END) AS cantE, IFNULL(SUM(CASE WHEN pago_efectivo=1 THEN monto_total ELSE 0 END),0) AS mtE " &
                                                            $"FROM tbl_auditoria_anulaciones WHERE (id_caja = {idCaja} " &
                                                            $"  OR (id_caja IS NULL AND fecha_anulacion BETWEEN '{desde}' AND '{hasta}'))")
                    If dsAnul IsNot Nothing AndAlso dsAnul.Tables(0).Rows.Count > 0 Then
                        Dim anul As DataRow = dsAnul.Tables(0).Rows(0)
                        metricas.AnulCantTotal = Convert.ToInt32(anul("cant"))
                        metricas.AnulMontoTotal = Convert.ToDecimal(anul("mt"))
                        metricas.AnulCantEfectivo = Convert.ToInt32(anul("cantE"))
                        metricas.AnulMontoEfectivo = Convert.ToDecimal(anul("mtE"))
                    End If
                End If
            Catch
            End Try

            ' Pedidos del cajero y del día.
            Try
                ' Orders are filtered by the calendar date in fechaCaja, not by the shift window.
                ' The cashier query is parameterized by the shift's user. Anticipos sum
                ' tbl_pagoacuenta amounts matched on terminal and order id.
                Dim usuario As String = Conexion.BuscarDato($"SELECT Usuario FROM tbl_cajah WHERE id={idCaja}", 0)
                Dim filtro As String = $"DATE(p.fechahora)='{fechaCaja:yyyy-MM-dd}' AND p.estado<>99"
                Dim dtCajero As DataTable = DatabaseHelper.ExecuteQuery("SELECT COUNT(*) cant, IFNULL(SUM(p.total),0) mt,        IFNULL(SUM((SELECT IFNULL(SUM(a.Monto),0) FROM tbl_pagoacuenta a                     WHERE a.id_terminal=p.id_terminal AND a.Pedido=p.id_venta)),0) anticipos   FROM tbl_pedidoh p " &
                                                                        $" WHERE {filtro} AND p.id_usuario=@usuario",
                                                                        New MySqlParameter() {MySqlParameterHelper.CreateParameter("@usuario", usuario, Nothing)})
                If dtCajero IsNot Nothing AndAlso dtCajero.Rows.Count > 0 Then
                    metricas.PedidosCajeroCant = Convert.ToInt32(dtCajero.Rows(0)("cant"))
                    metricas.PedidosCajeroMonto = Convert.ToDecimal(dtCajero.Rows(0)("mt"))
                    metricas.PedidosCajeroAnticipos = Convert.ToDecimal(dtCajero.Rows(0)("anticipos"))
                End If
                ' The same query without the user filter gives the whole day across all cashiers.
                Dim dsDia As DataSet = BDTools.CargaDS("SELECT COUNT(*) cant, IFNULL(SUM(p.total),0) mt,        IFNULL(SUM((SELECT IFNULL(SUM(a.Monto),0) FROM tbl_pagoacuenta a                     WHERE a.id_terminal=p.id_terminal AND a.Pedido=p.id_venta)),0) anticipos   FROM tbl_pedidoh p " &
                                                       $" WHERE {filtro}")
                If dsDia IsNot Nothing AndAlso dsDia.Tables(0).Rows.Count > 0 Then
                    metricas.PedidosDiaCant = Convert.ToInt32(dsDia.Tables(0).Rows(0)("cant"))
                    metricas.PedidosDiaMonto = Convert.ToDecimal(dsDia.Tables(0).Rows(0)("mt"))
                    metricas.PedidosDiaAnticipos = Convert.ToDecimal(dsDia.Tables(0).Rows(0)("anticipos"))
                End If
            Catch
            End Try

            ' Comparación con el día anterior.
            Try
                ' This sums the shifts of the same terminal opened the previous day, matching
                ' VentaNeta, which covers only this register.
                Dim ventaAyer As Decimal = CDec(Val(Conexion.BuscarDato("SELECT IFNULL(SUM(venta),0) FROM tbl_ventah v INNER JOIN tbl_cajah c ON c.id=v.id_caja " &
                                                                        $"WHERE DATE(c.fecha)='{fechaCaja.AddDays(-1):yyyy-MM-dd}' AND v.estado<>99 AND c.serie=(SELECT serie FROM tbl_cajah WHERE id={idCaja})", 0)))
                Dim ticketsAyer As Integer
                ' The guard avoids dividing by zero and leaves the text and color unset when there
                ' were no prior sales. Example: 1100 today against 1000 gives 10, shown as "↑ 10%
                ' vs ayer".
                If ventaAyer > 0 Then
                    Dim variacion As Decimal = (metricas.VentaNeta - ventaAyer) / ventaAyer * 100
                    metricas.VarVentaTxt = String.Format("{0} {1:N0}% vs ayer", If(variacion >= 0, "↑", "↓"), Math.Abs(variacion))
                    metricas.VarVentaColor = If(variacion >= 0, New BaseColor(59, 109, 17), New BaseColor(163, 45, 45))
                End If
                ticketsAyer = CInt(Val(Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_ventah v INNER JOIN tbl_cajah c ON c.id=v.id_caja " &
                                                           $"WHERE DATE(c.fecha)='{fechaCaja.AddDays(-1):yyyy-MM-dd}' AND v.estado<>99 AND c.serie=(SELECT serie FROM tbl_cajah WHERE id={idCaja})", 0)))
                ' A negative number already carries its minus sign, so "+" is prefixed only for
                ' zero or positive results. For example, 45 against 50 shows "-5 vs ayer", and 50
                ' against 50 shows "+0 vs ayer".
                If ticketsAyer > 0 Then
                    Dim diferencia As Integer = metricas.CantTickets - ticketsAyer
                    metricas.VarTicketsTxt = String.Format("{0}{1} vs ayer", If(diferencia >= 0, "+", ""), diferencia)
                    metricas.VarTicketsColor = If(diferencia >= 0, New BaseColor(59, 109, 17), New BaseColor(163, 45, 45))
                End If
            Catch
            End Try
        Catch ex As Exception
            RegistrarError("ObtenerMetricasCaja", ex)
        End Try
        Return metricas
    End Function

End Class
