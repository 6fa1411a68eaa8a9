Imports System.Net
Imports System.Text

Partial Public Class CierredeCaja

    ''' <summary>
    ''' Cuerpo HTML del correo de cierre (caja.CmdAceptar_Click lo envía con el PDF adjunto). Usa
    ''' las mismas métricas que la página de resumen del PDF. Empieza con «&lt;!DOCTYPE», así
    ''' BDTools.EmailSend lo manda como HTML.
    ''' </summary>
    Public Function GenerarCuerpoEmailHtml(idCaja As Integer) As String
        ' If the header row is missing or FECHA cannot be converted to a date, the empty Catch
        ' keeps today's date. That same date feeds ObtenerMetricasCaja and the heading, so the
        ' mail is still built.
        Dim fechaCaja As Date = Date.Today
        Try
            fechaCaja = CDate(BuscarDato($"SELECT FECHA FROM tbl_cajah WHERE ID={idCaja}", 0))
        Catch
        End Try
        Dim m As MetricasCaja = ObtenerMetricasCaja(idCaja, fechaCaja)
        ' H turns Nothing into "" before HTML-encoding. Every text from the metrics, such as
        ' company name, branch or cashier, can then be placed in the markup without breaking it.
        Dim H = Function(t As String) WebUtility.HtmlEncode(If(t, ""))
        ' Fila builds one label/amount row. {1:N2} prints two decimals in the current culture.
        ' negrita adds bold and a top border to mark subtotal rows, e.g. Fila("Venta neta", 500D,
        ' True) shows a ruled "S/ 500.00".
        Dim Fila = Function(etiqueta As String, monto As Decimal, negrita As Boolean) _
            String.Format("<tr><td style=""padding:4px 8px;{2}"">{0}</td><td style=""padding:4px 8px;text-align:right;{2}"">S/ {1:N2}</td></tr>",
                          H(etiqueta), monto, If(negrita, "font-weight:bold;border-top:1px solid #ccc;", ""))

        Dim sb As New StringBuilder()
        sb.Append("<!DOCTYPE html><html><head><meta charset=""utf-8""></head>")
        sb.Append("<body style=""font-family:Arial,Helvetica,sans-serif;font-size:13px;color:#222"">")
        sb.AppendFormat("<h2 style=""background:#214975;color:#fff;padding:10px"">Cierre de caja N° {0} · {1:dd/MM/yyyy}</h2>", idCaja, fechaCaja)
        sb.AppendFormat("<p>{0} (RUC {1})<br>{2} · Cajero: {3} · {4}</p>",
                        H(m.NombreEmpresa), H(m.RucEmpresa), H(m.Sucursal), H(m.Cajero), H(m.Horario))

        sb.Append("<table style=""border-collapse:collapse;min-width:360px"">")
        sb.Append(Fila("Venta bruta", m.VentaBruta, False))
        sb.Append(Fila("Descuentos", -m.Descuentos, False))
        sb.Append(Fila("Venta neta", m.VentaNeta, True))
        ' Math.Abs shows expenses as negative however GastosCaja is stored. With VentaNeta 500 and
        ' GastosCaja either 80 or -80, the result row gives 420.
        sb.Append(Fila("Gastos del día", -Math.Abs(m.GastosCaja), False))
        sb.Append(Fila("Resultado del día", m.VentaNeta - Math.Abs(m.GastosCaja), True))
        sb.Append(Fila("Cobrado en caja (todos los medios)", m.CobrosTotales, False))
        ' The balance starts from money actually collected in every payment method, not from net
        ' sales. With cobros 450 and gastos 80, it gives 370.
        sb.Append(Fila("Saldo de caja", m.CobrosTotales - Math.Abs(m.GastosCaja), True))
        sb.Append("</table>")
        sb.AppendFormat("<p>Comprobantes: {0} · Ticket promedio: S/ {1:N2}</p>", m.CantTickets, m.TicketProm)

        ' The whole payment-method section is left out when there are no methods. Each entry is a
        ' pair of label (Item1) and amount (Item2).
        If m.MetodosPago.Count > 0 Then
            sb.Append("<h3>Medios de pago</h3><table style=""border-collapse:collapse;min-width:360px"">")
            For Each x In m.MetodosPago
                sb.Append(Fila(x.Item1, x.Item2, False))
            Next
            sb.Append("</table>")
        End If

        sb.Append("<h3>Arqueo de efectivo</h3><table style=""border-collapse:collapse;min-width:360px"">")
        ' The cash count uses GastosEfectivoReal as stored, without Math.Abs. With fondo 100,
        ' efectivo 300 and gastos 50, it shows 350.
        Dim efectivoEnCaja As Decimal = m.FondoInicial + m.CobrosEfectivo - m.GastosEfectivoReal
        sb.Append(Fila("Apertura de caja", m.FondoInicial, False))
        sb.Append(Fila("Cobros en efectivo", m.CobrosEfectivo, False))
        sb.Append(Fila("Gastos en efectivo", -m.GastosEfectivoReal, False))
        sb.Append(Fila("Efectivo en caja al cierre", efectivoEnCaja, True))
        ' The difference row appears only when the declared and calculated cash disagree.
        If m.DiferenciaArqueo <> 0D Then sb.Append(Fila("Diferencia declarado vs calculado", m.DiferenciaArqueo, True))
        sb.Append("</table>")

        If m.AnulCantTotal > 0 Then
            sb.AppendFormat("<p style=""color:#a32d2d"">Anulaciones del turno: {0} por S/ {1:N2}</p>", m.AnulCantTotal, m.AnulMontoTotal)
        End If
        sb.Append("<p style=""color:#666;font-size:11px"">El reporte completo del cierre va adjunto en PDF.</p>")
        sb.Append("</body></html>")
        Return sb.ToString()
    End Function

End Class
