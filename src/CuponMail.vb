' Sends an issued coupon's PDF by email to one or more recipients, using the sender address, host
' and password held in Declaraciones. Enviar checks its inputs, builds a UTF-8 message whose
' subject and body come from the ResultadoEmision produced by CuponService, attaches the file and
' sends it over SMTP on port 587 with SSL. The result is a string: empty on success, otherwise a
' message for the user. Exceptions raised while building or sending are also logged with the
' coupon id.
Imports System.Net
Imports System.Net.Mail
Imports System.Text
Imports System.IO

Public Module CuponMail

    Public Function Enviar(ByVal destinatarios As String, ByVal rutaPdf As String,
                           ByVal res As CuponService.ResultadoEmision) As String
        If String.IsNullOrWhiteSpace(destinatarios) Then Return "Indique el correo del destinatario."
        If String.IsNullOrWhiteSpace(rutaPdf) OrElse Not File.Exists(rutaPdf) _
           Then Return "No se encontró el PDF del cupón para adjuntar."

        Try
            Using mail As New MailMessage()
                mail.From = New MailAddress(Declaraciones.UserEmail)
                mail.SubjectEncoding = Encoding.UTF8
                mail.BodyEncoding = Encoding.UTF8
                Dim separadores As Char() = New Char() {";"c, ","c}
                ' Recipients may be separated by semicolons or commas. For "one; ,two" the pieces
                ' are "one", " " and "two", and the blank piece trims to nothing and is skipped.
                ' An address that MailAddress cannot parse throws, and its message comes back
                ' through the Catch.
                For Each dest As String In destinatarios.Split(separadores,
                    StringSplitOptions.RemoveEmptyEntries)
                    Dim d As String = dest.Trim()
                    If d.Length > 0 Then mail.To.Add(d)
                Next
                If mail.To.Count = 0 Then Return "Ningún correo válido."
                mail.Subject = "Su cupón de consumo " & res.IdCupon
                mail.Body = "Adjuntamos su cupón de consumo." & vbCrLf & vbCrLf &
                            "Código: " & res.IdCupon & vbCrLf &
                            "Valor: S/ " & res.Valor.ToString("N2") & vbCrLf &
                            "Válido hasta el " & res.Vencimiento.ToString("dd/MM/yyyy") &
                            vbCrLf & vbCrLf & "Preséntelo al pagar. Válido por una sola compra."
                mail.Attachments.Add(New Attachment(rutaPdf))
                Using smtp As New SmtpClient()
                    smtp.Host = Declaraciones.HostEmail
                    smtp.Port = 587
                    smtp.EnableSsl = True
                    smtp.UseDefaultCredentials = False
                    smtp.Credentials = New NetworkCredential(Declaraciones.UserEmail,
                                                             Declaraciones.PassEmail)
                    smtp.Send(mail)
                End Using
            End Using
            Return ""
        Catch ex As Exception
            EventLogHelper.LogError("CuponMail.Enviar", ex, res.IdCupon)
            Return ex.Message
        End Try
    End Function

End Module
