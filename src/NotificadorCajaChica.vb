' Emails a petty-cash state change, as HTML built from the cash record's header row, to every
' address flagged in tbl_email. NotificarCambioEstado checks the new state against Plantilla and
' hands the work to a background task. EnviarSeguro then gathers recipients, loads the record with
' CargarDatos, builds subject and body from the same template, generates a PDF for approved
' records and calls Enviar. Each stage logs its own failure through EventLogHelper and returns
' instead of throwing. SMTP host and credentials are read from Declaraciones at send time.
Imports System.Net
Imports System.Net.Mail
Imports System.Text
Imports System.Threading.Tasks
Imports MySql.Data.MySqlClient

''' <summary>
''' Notificador por email de cambios de estado en la caja chica.
'''
''' Se dispara en segundo plano (Task.Run) tras cada transición de estado para no
''' bloquear la UI. Los destinatarios se toman de la tabla tbl_email donde la
''' columna CajaChica = 1. La configuración SMTP usa Declaraciones.HostEmail,
''' Declaraciones.UserEmail y Declaraciones.PassEmail.
''' </summary>
Module NotificadorCajaChica

    ''' <summary>
    ''' Used together with SMTP_SSL; with SmtpClient, EnableSsl on this port upgrades the connection
    ''' through STARTTLS rather than opening an implicit TLS connection.
    ''' </summary>
    Public Const SMTP_PORT As Integer = 587
    Public Const SMTP_SSL As Boolean = True

    ''' <summary>
    ''' Per-state settings returned by Plantilla: whether to notify, the banner label and colour,
    ''' and a function that builds the subject from the loaded record so it can include the padded
    ''' document number.
    ''' </summary>
    Private Structure InfoPlantilla
        Public Notificar As Boolean
        Public Etiqueta As String
        Public Color As String
        Public AsuntoFn As Func(Of DatosCaja, String)
    End Structure

    ''' <summary>
    ''' Snapshot of one tbl_cajachicah row plus its currency; CargarDatos gives every property a
    ''' default when its column is NULL, so ComponerCuerpoHtml never receives Nothing in these
    ''' strings.
    ''' </summary>
    Private Class DatosCaja
        Public Property IdCaja As Integer
        Public Property NumeroDoc As String
        Public Property Fecha As Date
        Public Property Gestor As String
        Public Property Motivo As String
        Public Property MontoEntregado As Decimal
        Public Property MontoGastado As Decimal
        Public Property SaldoaDevolver As Decimal
        Public Property Moneda As String
        Public Property SimboloMoneda As String
    End Class

    ''' <summary>
    ''' Entry point called after a state transition; it returns at once, before any database or
    ''' network work, when the new state has no template.
    ''' </summary>
    Public Sub NotificarCambioEstado(ByVal idCaja As Integer, ByVal estadoAnterior As Integer,
                                     ByVal estadoNuevo As Integer, ByVal usuarioAccion As String)
        If Not Plantilla(estadoNuevo).Notificar Then Return

        ' The task is started and never awaited, so the caller continues immediately and failures
        ' are only visible in the event log entries EnviarSeguro writes.
        Task.Run(Sub() EnviarSeguro(idCaja, estadoAnterior, estadoNuevo,
                                    usuarioAccion))
    End Sub

    Private Sub EnviarSeguro(ByVal idCaja As Integer, ByVal estadoAnterior As Integer,
                             ByVal estadoNuevo As Integer, ByVal usuarioAccion As String)
        Try
            ' Recipients are read before the cash record, so an empty list ends the work before
            ' any record query or PDF generation. A query error in ObtenerDestinatarios usually
            ' also ends here, with this same message.
            Dim destinatarios = ObtenerDestinatarios()
            If destinatarios.Count = 0 Then
                EventLogHelper.LogError(
                    "CajaChica/Notif: sin destinatarios (tbl_email.CajaChica=1)",
                    New Exception($"caja={idCaja} estado={estadoNuevo}"),
                    Nothing)
                Return
            End If

            ' Nothing means the row was missing or the query failed; in the failure case
            ' CargarDatos has already logged once, and this adds a second entry naming the id.
            Dim datos = CargarDatos(idCaja)
            If datos Is Nothing Then
                EventLogHelper.LogError(
                    "CajaChica/Notif: no se encontró la caja",
                    New Exception($"caja={idCaja}"),
                    Nothing)
                Return
            End If

            ' Plantilla with the same state returns the template that passed the check in
            ' NotificarCambioEstado, so AsuntoFn is set. Example: record 7 becoming approved gives
            ' "[Caja Chica #0007] Aprobada".
            Dim infoPlantilla = Plantilla(estadoNuevo)
            Dim asunto = infoPlantilla.AsuntoFn(datos)
            Dim cuerpoHtml = ComponerCuerpoHtml(datos, estadoAnterior,
                                                estadoNuevo, usuarioAccion)

            Dim rutaPdf As String = Nothing
            ' Only approved records get a PDF; a generation failure is logged and the mail is
            ' still sent, without the attachment.
            If estadoNuevo = CajaChicaEstados.EST_APROBADA Then
                Try
                    rutaPdf = PdfCajaChicaA4.PdfCajaChicaA4Gen(idCaja)
                Catch exP As Exception
                    EventLogHelper.LogError(
                        "CajaChica/Notif: no se pudo generar PDF adjunto",
                        exP, Nothing)
                End Try
            End If

            Enviar(asunto, cuerpoHtml, destinatarios, rutaPdf)
        Catch ex As Exception
            ' Catches anything the steps above do not handle, including SMTP errors thrown by
            ' Enviar, and logs them with the record id and target state.
            EventLogHelper.LogError(
                "CajaChica/Notif: error en envío",
                ex, $"caja={idCaja} estado={estadoNuevo}")
        End Try
    End Sub

    ''' <summary>
    ''' Sends one message to all recipients at once; a blank host or user stops the send with a log
    ''' entry and no exception, while the password is not checked.
    ''' </summary>
    Private Sub Enviar(ByVal asunto As String, ByVal cuerpoHtml As String,
                       ByVal destinatarios As IEnumerable(Of String),
                       Optional ByVal rutaPdfAdjunto As String = Nothing)

        If String.IsNullOrWhiteSpace(Declaraciones.HostEmail) OrElse
           String.IsNullOrWhiteSpace(Declaraciones.UserEmail) Then
            EventLogHelper.LogError(
                "CajaChica/Notif: SMTP no configurado (HostEmail/UserEmail vacíos)",
                New Exception("Revise configuración de correo"),
                Nothing)
            Return
        End If

        Using mail As New System.Net.Mail.MailMessage
            ' The display name comes from NombreEmpresa, which queries the database on every send
            ' and falls back to "Caja Chica".
            mail.From = New System.Net.Mail.MailAddress(
                Declaraciones.UserEmail, NombreEmpresa(), Encoding.UTF8)
            mail.Subject = asunto
            mail.SubjectEncoding = Encoding.UTF8
            mail.Body = cuerpoHtml
            mail.BodyEncoding = Encoding.UTF8
            mail.IsBodyHtml = True

            ' Recipients go to Bcc, so none of them sees the others; each address is checked again
            ' with EsEmailValido even though ObtenerDestinatarios already filtered the list.
            For Each dest In destinatarios
                If EsEmailValido(dest) Then mail.Bcc.Add(dest)
            Next

            ' Nothing is added to To before this point, so the sender's own address always becomes
            ' the only visible To recipient while the real list stays in Bcc.
            If mail.To.Count = 0 Then
                mail.To.Add(Declaraciones.UserEmail)
            End If

            ' Declared outside the Try so that the Finally can release the PDF file whether Send
            ' succeeds or throws.
            Dim adjunto As Attachment = Nothing
            Try
                ' An empty path, or a file that no longer exists, is skipped without logging, and
                ' the mail is sent without an attachment.
                If Not String.IsNullOrEmpty(rutaPdfAdjunto) AndAlso
                   System.IO.File.Exists(rutaPdfAdjunto) Then
                    adjunto = New Attachment(rutaPdfAdjunto)
                    mail.Attachments.Add(adjunto)
                End If

                Using smtp As New SmtpClient(Declaraciones.HostEmail, SMTP_PORT)
                    smtp.EnableSsl = SMTP_SSL
                    smtp.Credentials = New NetworkCredential(
                        Declaraciones.UserEmail, Declaraciones.PassEmail)
                    ' Milliseconds: a send that has not finished within 30 seconds throws, and
                    ' EnviarSeguro logs it.
                    smtp.Timeout = 30000
                    smtp.Send(mail)
                End Using
            Finally
                If adjunto IsNot Nothing Then adjunto.Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Loads the header row and currency for one record; it returns Nothing when the id matches no
    ''' row or the query throws.
    ''' </summary>
    Private Function CargarDatos(ByVal idCaja As Integer) As DatosCaja
        Try
            ' The LEFT JOIN keeps records whose id_moneda has no matching currency; moneda and sim
            ' are then NULL and are replaced below by SOLES and S/.
            Dim q =
                "SELECT h.Fecha, h.Gestor, h.Motivo, h.MontoEntregado, " &
                "h.MontoGastado, h.SaldoaDevolver, " &
                "       m.Descripcion AS moneda, m.simbolo AS sim " &
                "FROM tbl_cajachicah h " &
                "LEFT JOIN tbl_monedas m ON m.id = h.id_moneda " &
                "WHERE h.id = @id"
            Dim dt = DatabaseHelper.ExecuteQuery(q, {
                MySqlParameterHelper.CreateParameter("@id", idCaja, Nothing)})
            ' A Nothing result from the helper and a result with zero rows are both treated as not
            ' found.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing

            Dim r = dt.Rows(0)
            ' NumeroDoc is the id left-padded with zeros to four characters, so 7 gives 0007,
            ' while 12345 keeps all five digits. A NULL date becomes today, NULL text becomes
            ' empty and NULL amounts become zero.
            Return New DatosCaja With {
                .IdCaja = idCaja,
                .NumeroDoc = idCaja.ToString.PadLeft(4, "0"c),
                .Fecha = If(IsDBNull(r("Fecha")), Date.Today, Convert.ToDateTime(r("Fecha"))),
                .Gestor = If(IsDBNull(r("Gestor")), "", r("Gestor").ToString),
                .Motivo = If(IsDBNull(r("Motivo")), "", r("Motivo").ToString),
                .MontoEntregado = If(IsDBNull(r("MontoEntregado")), 0D, Convert.ToDecimal(r("MontoEntregado"))),
                .MontoGastado = If(IsDBNull(r("MontoGastado")), 0D, Convert.ToDecimal(r("MontoGastado"))),
                .SaldoaDevolver = If(IsDBNull(r("SaldoaDevolver")), 0D, Convert.ToDecimal(r("SaldoaDevolver"))),
                .Moneda = If(IsDBNull(r("moneda")), "SOLES", r("moneda").ToString),
                .SimboloMoneda = If(IsDBNull(r("sim")), "S/", r("sim").ToString)
            }
        Catch ex As Exception
            EventLogHelper.LogError(
                "CajaChica/Notif: error al cargar datos de caja",
                ex, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct, parseable addresses from tbl_email rows with CajaChica = 1. On a query
    ''' error it logs the error and returns whatever was collected before the failure.
    ''' </summary>
    Private Function ObtenerDestinatarios() As List(Of String)
        Dim dest As New List(Of String)
        Try
            Dim dt = DatabaseHelper.ExecuteQuery(
                "SELECT Email FROM tbl_email " &
                "WHERE CajaChica = 1 AND Email IS NOT NULL AND TRIM(Email) <> ''")
            If dt IsNot Nothing Then
                For Each row As System.Data.DataRow In dt.Rows
                    Dim email = row("Email").ToString.Trim
                    ' Addresses are trimmed and then compared ignoring case, so two rows that
                    ' differ only in letter case or surrounding spaces produce a single entry, the
                    ' first one read.
                    If EsEmailValido(email) AndAlso
                       Not dest.Contains(email, StringComparer.OrdinalIgnoreCase) Then
                        dest.Add(email)
                    End If
                Next
            End If
        Catch ex As Exception
            EventLogHelper.LogError(
                "CajaChica/Notif: error al obtener destinatarios",
                ex, Nothing)
        End Try
        Return dest
    End Function

    ''' <summary>
    ''' A NULL or Nothing result, or any error, falls back to "Caja Chica", and errors are not
    ''' logged. With no ORDER BY, LIMIT 1 takes whichever row the server returns first.
    ''' </summary>
    Private Function NombreEmpresa() As String
        Try
            Dim nombre = DatabaseHelper.ExecuteScalar(
                "SELECT NomComercial FROM tbl_empresa LIMIT 1")
            If nombre IsNot Nothing AndAlso Not Convert.IsDBNull(nombre) Then
                Return nombre.ToString
            End If
        Catch
        End Try
        Return "Caja Chica"
    End Function

    ''' <summary>
    ''' Accepts a string only if MailAddress parses it and the parsed address equals the trimmed
    ''' input, ignoring case. A form with a display name, such as Name &lt;user@host&gt;, is
    ''' therefore rejected, because the parsed address leaves out the name.
    ''' </summary>
    Private Function EsEmailValido(ByVal e As String) As Boolean
        If String.IsNullOrWhiteSpace(e) Then Return False
        Try
            Dim addr As New System.Net.Mail.MailAddress(e.Trim)
            Return addr.Address.Equals(e.Trim, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a state code to its template. Each of the six listed states notifies; any other code
    ''' returns Notificar = False with no label, colour or subject function.
    ''' </summary>
    Private Function Plantilla(ByVal estado As Integer) As InfoPlantilla
        Select Case estado
            Case CajaChicaEstados.EST_ENVIADA 'Pendiente
                Return New InfoPlantilla With {
                    .Notificar = True, .Etiqueta = "PENDIENTE DE APROBACIÓN",
                    .Color = "#1F618D",
                    .AsuntoFn = Function(d) $"[Caja Chica #{d.NumeroDoc}] Pendiente de aprobación"}
            Case CajaChicaEstados.EST_OBSERVADA 'Observada
                Return New InfoPlantilla With {
                    .Notificar = True, .Etiqueta = "OBSERVADA",
                    .Color = "#B9770E",
                    .AsuntoFn = Function(d) $"[Caja Chica #{d.NumeroDoc}] Observada"}
            Case CajaChicaEstados.EST_APROBADA 'Aprobada
                Return New InfoPlantilla With {
                    .Notificar = True, .Etiqueta = "APROBADA",
                    .Color = "#1E8449",
                    .AsuntoFn = Function(d) $"[Caja Chica #{d.NumeroDoc}] Aprobada"}
            Case CajaChicaEstados.EST_LIQUIDADA 'Liquidada
                Return New InfoPlantilla With {
                    .Notificar = True, .Etiqueta = "LIQUIDADA",
                    .Color = "#2C3E50",
                    .AsuntoFn = Function(d) $"[Caja Chica #{d.NumeroDoc}] Liquidada"}
            Case CajaChicaEstados.EST_CERRADA 'Cerrada
                Return New InfoPlantilla With {
                    .Notificar = True, .Etiqueta = "CERRADA",
                    .Color = "#566573",
                    .AsuntoFn = Function(d) $"[Caja Chica #{d.NumeroDoc}] Cerrada"}
            Case CajaChicaEstados.EST_ANULADA 'Anulada
                Return New InfoPlantilla With {
                    .Notificar = True, .Etiqueta = "ANULADA",
                    .Color = "#B03A2E",
                    .AsuntoFn = Function(d) $"[Caja Chica #{d.NumeroDoc}] Anulada"}
            Case Else
                Return New InfoPlantilla With {.Notificar = False}
        End Select
    End Function

    ''' <summary>
    ''' Builds a nested-table HTML document with inline styles. Text from the database and the user
    ''' is HTML-encoded, while the template label, colour and zero-padded number are inserted as
    ''' they are.
    ''' </summary>
    Private Function ComponerCuerpoHtml(ByVal d As DatosCaja,
                                        ByVal estadoAnterior As Integer,
                                        ByVal estadoNuevo As Integer,
                                        ByVal usuarioAccion As String) As String

        Dim infoPlantilla = Plantilla(estadoNuevo)
        ' A separate company-name query, independent of the one Enviar runs for the From name.
        Dim nomEmpresa = WebUtility.HtmlEncode(NombreEmpresa())
        Dim sim = WebUtility.HtmlEncode(d.SimboloMoneda)
        Dim gestor = WebUtility.HtmlEncode(d.Gestor)
        Dim motivo = WebUtility.HtmlEncode(If(String.IsNullOrWhiteSpace(d.Motivo), "—", d.Motivo))
        Dim usuario = WebUtility.HtmlEncode(usuarioAccion)
        ' Local time at the moment the background task composes the body, not the time the
        ' transition was recorded.
        Dim fechaAccion = Date.Now.ToString("dd/MM/yyyy HH:mm")
        ' Both state names from CajaChicaEstados.NombreEstado and the arrow are encoded as one
        ' string before they are placed in the table.
        Dim transicion = WebUtility.HtmlEncode(
            $"{CajaChicaEstados.NombreEstado(estadoAnterior)} → {CajaChicaEstados.NombreEstado(estadoNuevo)}")

        Dim sb As New StringBuilder

        ' Cabecera
        sb.Append("<!DOCTYPE html><html lang='es'><head><meta charset='UTF-8'></head>")
        sb.Append("<body style='margin:0;padding:0;background:#f4f6f8;font-family:Arial,Helvetica,sans-serif;'>")
        sb.Append("<table width='100%' cellpadding='0' cellspacing='0' style='background:#f4f6f8;'><tr><td align='center'>")
        sb.Append("<table width='620' cellpadding='0' cellspacing='0' style='background:#fff;border:1px solid #ddd;'>")

        ' Banner con color dinámico según estado
        sb.AppendFormat("<tr><td style='padding:18px;background:{0};color:#fff;text-align:center;'>",
                        infoPlantilla.Color)
        sb.AppendFormat("<div style='font-size:13px;opacity:.85;'>{0}</div>", nomEmpresa)
        sb.AppendFormat("<div style='font-size:20px;font-weight:bold;margin-top:4px;'>Caja Chica #{0} — {1}</div>",
                        d.NumeroDoc, infoPlantilla.Etiqueta)
        sb.Append("</td></tr>")

        ' Cuerpo
        sb.Append("<tr><td style='padding:24px;color:#333;font-size:14px;'>")
        sb.AppendFormat("<p style='margin:0 0 12px;'>La caja chica <strong>#{0}</strong> cambió de estado.</p>",
                        d.NumeroDoc)

        ' Tabla de información
        sb.Append("<table width='100%' cellpadding='6' cellspacing='0' style='background:#f9fafb;border:1px solid #ddd;margin:8px 0 16px;font-size:13px;'>")

        sb.AppendFormat("<tr><td width='35%'><strong>Transición</strong></td><td>{0}</td></tr>", transicion)
        sb.AppendFormat("<tr><td><strong>Acción por</strong></td><td>{0} · {1}</td></tr>", usuario, fechaAccion)

        sb.AppendFormat("<tr><td><strong>Fecha caja</strong></td><td>{0}</td></tr>", d.Fecha.ToString("dd/MM/yyyy"))
        sb.AppendFormat("<tr><td><strong>Gestor</strong></td><td>{0}</td></tr>", gestor)
        sb.AppendFormat("<tr><td><strong>Motivo</strong></td><td>{0}</td></tr>", motivo)
        sb.AppendFormat("<tr><td><strong>Moneda</strong></td><td>{0}</td></tr>", WebUtility.HtmlEncode(d.Moneda))

        sb.Append("</table>")

        ' Resumen de montos
        sb.Append("<table width='100%' cellpadding='8' cellspacing='0' style='border-collapse:collapse;margin:8px 0 16px;font-size:13px;'>")
        sb.Append("<tr style='background:#eef2f5;'>")
        sb.Append("<th style='text-align:right;'>Entregado</th>")
        sb.Append("<th style='text-align:right;'>Gastado</th>")
        sb.Append("<th style='text-align:right;'>Saldo a devolver</th>")
        sb.Append("</tr><tr>")
        ' Format follows the current culture: with comma grouping and a dot for decimals, 1234.5
        ' prints as 1,234.50, after the encoded currency symbol.
        sb.AppendFormat("<td style='text-align:right;'>{0} {1}</td>", sim, Format(d.MontoEntregado, "#,##0.00"))
        sb.AppendFormat("<td style='text-align:right;'>{0} {1}</td>", sim, Format(d.MontoGastado, "#,##0.00"))

        ' Saldo a devolver resaltado si es negativo (sobregasto)
        Dim saldoColor = If(d.SaldoaDevolver < 0D, "#B03A2E", "#1E8449")
        ' Zero counts as not negative and gets the second colour; for example, -15.00 is shown in
        ' the first colour.
        sb.AppendFormat("<td style='text-align:right;color:{0};font-weight:bold;'>{1} {2}</td>",
                        saldoColor, sim, Format(d.SaldoaDevolver, "#,##0.00"))

        sb.Append("</tr></table>")

        ' Nota adicional para fases específicas
        If estadoNuevo = CajaChicaEstados.EST_APROBADA Then
            ' Added whenever the new state is approved, whether or not EnviarSeguro managed to
            ' attach the PDF.
            sb.Append("<p style='margin:8px 0 0;color:#555;font-size:12px;'>" &
                      "Se adjunta la liquidación en formato PDF.</p>")
        ElseIf estadoNuevo = CajaChicaEstados.EST_ENVIADA Then
            ' Only the pending state asks readers to act; the other states get no closing note.
            sb.Append("<p style='margin:8px 0 0;color:#555;font-size:12px;'>" &
                      "Por favor, revisar y aprobar/observar en el sistema.</p>")
        End If

        sb.Append("</td></tr>")

        ' Pie
        sb.Append("<tr><td style='padding:12px;text-align:center;font-size:11px;color:#888;" &
                  "border-top:1px solid #ddd;'>")
        sb.Append("Mensaje automático generado por RalraLio — Caja Chica. No responda a este correo.")
        sb.Append("</td></tr>")

        ' Closes, in order, the inner 620-pixel table, the centring cell and the outer full-width
        ' table opened in the header.
        sb.Append("</table></td></tr></table></body></html>")
        Return sb.ToString
    End Function

End Module
