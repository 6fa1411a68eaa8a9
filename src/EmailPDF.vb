' Runs the dialog that emails a generated PDF and, optionally, extra signed documents for one
' customer. The caller passes data through Tags before showing the form: the PDF path in the
' form's Tag, comma-separated recipients in the grid's Tag, a default subject in btnEnviar's Tag,
' and a query plus a customer id in ToolStrip's and Label1's Tags. Load fills the fields and
' previews the attachments with ActualizarAdjuntos. EjecutarEnvio validates the input, writes the
' extra documents into a per-send temp folder, then calls EnviarCorreo, which attaches the PDFs
' and sends over SMTP.
Imports System.Drawing
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports WeifenLuo.WinFormsUI.Docking

Public Class EmailPDF

    Private Sub EmailPDF_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Minimum and current size are the same, so the dialog opens at its smallest allowed
            ' size. Errors are swallowed so a sizing failure does not stop the load.
            Me.MinimumSize = New Size(680, 720)
            Me.Size = New Size(680, 720)
        Catch
        End Try

        Try
            ' After these three calls the header is frontmost, the footer is behind it, and the
            ' body is behind both.
            pnlBody.SendToBack()
            pnlFooter.BringToFront()
            pnlHeader.BringToFront()
        Catch
        End Try

        ' Destinatarios pre-cargados desde el Tag de la grilla (separados por coma)
        dtEmail.Rows.Clear()
        If dtEmail.Tag IsNot Nothing AndAlso dtEmail.Tag.ToString().Length > 0 Then
            For Each direccion In dtEmail.Tag.ToString().Split(","c)
                If Not String.IsNullOrWhiteSpace(direccion) Then
                    dtEmail.Rows.Add(direccion.Trim())
                End If
            Next
        End If

        ' Asunto default desde Tag del btnEnviar (ToolStrip)
        Dim asuntoDefault As String = If(btnEnviar.Tag, "Reporte RalraLio").ToString()
        ' When btnEnviar.Tag is Nothing, the fixed fallback text becomes the subject.
        txtAsunto.Text = asuntoDefault

        ' Mensaje default
        Dim nombreEmpresa As String = ""
        ' If the lookup fails, nombreEmpresa stays empty and the signature line is blank.
        Try
            nombreEmpresa = Conexion.BuscarDato("SELECT nombre FROM tbl_empresa", 0)
        Catch
        End Try
        ' Lines are joined with Environment.NewLine because EnviarCorreo turns exactly that
        ' sequence into <br> for the HTML body.
        txtMensaje.Text = "Estimado(a)," & Environment.NewLine & Environment.NewLine &
                          "Por la presente le hacemos llegar el documento solicitado en formato PDF." & Environment.NewLine & Environment.NewLine &
                          "Si requiere información adicional, no dude en comunicarse con nosotros." & Environment.NewLine & Environment.NewLine &
                          "Atentamente," & Environment.NewLine &
                          nombreEmpresa

        ' Resumen de adjuntos
        ActualizarAdjuntos()
    End Sub

    ''' <summary>
    ''' Only previews attachments and creates no files. Its query rewrite must match the one in
    ''' EjecutarEnvio, or the preview will disagree with what is actually sent.
    ''' </summary>
    Private Sub ActualizarAdjuntos()
        Dim adjuntos As New List(Of String)
        ' El nombre del PDF temporal queda en el Tag de este form
        If Me.Tag IsNot Nothing AndAlso File.Exists(Me.Tag.ToString()) Then
            ' The PDF is listed only if the file in the form's Tag still exists.
            adjuntos.Add("• " & Path.GetFileName(Me.Tag.ToString()))
        End If
        ' Documentos firmados (Tag del ToolStrip tipo SQL con ORDER BY)
        Try
            Dim sqlTag As String = If(ToolStrip.Tag, "").ToString()
            If sqlTag.Length > 0 AndAlso sqlTag.IndexOf("Order by", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso Label1.Tag IsNot Nothing Then
                ' Backslashes and single quotes are doubled before the id is placed inside a
                ' quoted SQL literal.
                Dim idCliente As String = Label1.Tag.ToString().Replace("\", "\\").Replace("'", "''")
                ' Every case-insensitive "Order by" gets the customer filter inserted before it.
                ' For example, "...WHERE t=1 Order by f" with id 7 becomes "...WHERE t=1 and
                ' id_Cliente='7' Order by  f". The stored query therefore needs a WHERE clause
                ' before it.
                Dim sqlExtras As String = System.Text.RegularExpressions.Regex.Replace(sqlTag, "Order by", Function(m) String.Format("and id_Cliente='{0}' Order by ", idCliente), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim ds = BDTools.CargaDS(sqlExtras)
                ' Only the first table's row count is shown. Any error in this block is swallowed,
                ' and the line is simply left out.
                If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                    adjuntos.Add(String.Format("• {0} documento(s) firmado(s) anexo(s) (XML/PDF)", ds.Tables(0).Rows.Count))
                End If
            End If
        Catch
        End Try

        ' Gray text marks the empty state, and dark text marks a real list.
        If adjuntos.Count = 0 Then
            lblAdjuntosDet.Text = "(Sin adjuntos)"
            lblAdjuntosDet.ForeColor = Color.FromArgb(176, 190, 197)
        Else
            lblAdjuntosDet.Text = String.Join(Environment.NewLine, adjuntos)
            lblAdjuntosDet.ForeColor = Color.FromArgb(38, 50, 56)
        End If
    End Sub

    Private Function ValidarMail(ByVal sMail As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(sMail, "^([\w!#$%&'*+/=?^`{|}~-]+\.)*?[\w!#$%&'*+/=?^`{|}~-]+@[\w-]+\.([\w-]+\.)*?[\w]+$")
    End Function

    Private Sub dtEmail_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dtEmail.CellEndEdit
        ' An empty or blank cell is not treated as an error, so a row can be cleared without a
        ' warning.
        If dtEmail.Rows(e.RowIndex).Cells(0).Value Is Nothing Then Exit Sub
        Dim correo As String = dtEmail.Rows(e.RowIndex).Cells(0).Value.ToString().Trim()
        If correo.Length = 0 Then Exit Sub
        If Not ValidarMail(correo) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El correo ingresado no es válido.", MessageBoxEffects.MessageType.Warning)
            ' The invalid address is blanked, so EjecutarEnvio will skip that row instead of
            ' rejecting it.
            dtEmail.Rows(e.RowIndex).Cells(0).Value = ""
        End If
    End Sub

    Private Sub dtEmail_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dtEmail.CurrentCellDirtyStateChanged
        ' Commits on every change so the typed value reaches the cell immediately.
        dtEmail.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Closing raises FormClosed, which disposes the form.
        Me.Close()
    End Sub

    Private Sub btnEnviarBtn_Click(sender As Object, e As EventArgs) Handles btnEnviarBtn.Click
        ' The footer button and the toolbar button share the same send path.
        EjecutarEnvio()
    End Sub

    Private Sub btnEnviar_Click(sender As Object, e As EventArgs) Handles btnEnviar.Click
        EjecutarEnvio()
    End Sub

    Private Sub EjecutarEnvio()
        ' Recolectar y validar destinatarios
        Dim destinatarios As New List(Of String)
        For Each row As DataGridViewRow In dtEmail.Rows
            If row.Cells(0).Value IsNot Nothing Then
                Dim mail As String = row.Cells(0).Value.ToString.Trim()
                If mail.Length > 0 Then
                    ' The first invalid address aborts the whole send, and nothing is mailed.
                    If Not ValidarMail(mail) Then
                        MessageBox.Show(Me, String.Format("El correo '{0}' no es válido. Corríjalo antes de enviar.", mail),
                                        "Enviar reporte", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    ' Duplicates are not removed; each row becomes its own To entry.
                    destinatarios.Add(mail)
                End If
            End If
        Next

        If destinatarios.Count = 0 Then
            MessageBox.Show(Me, "Agregue al menos un destinatario para enviar el correo.",
                            "Enviar reporte", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If String.IsNullOrWhiteSpace(txtAsunto.Text) Then
            MessageBox.Show(Me, "Indique un asunto para el correo.", "Enviar reporte", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtAsunto.Focus()
            Exit Sub
        End If

        ' Deshabilitar botones y mostrar estado "Enviando..."
        btnEnviarBtn.Enabled = False
        ' Controls are disabled because the send runs synchronously on the UI thread. The Finally
        ' block restores them even when an exception occurs.
        btnCancelar.Enabled = False
        btnEnviarBtn.Text = "  Enviando..."
        Me.Cursor = Cursors.WaitCursor

        Try
            ' Si el padre trajo documentos firmados adicionales (XML/PDF), generarlos en /temp/ y adjuntarlos.
            Dim pathExtras As String = My.Application.Info.DirectoryPath & "\temp\" & Guid.NewGuid().ToString("N") & "\"
            ' A GUID in "N" format (32 hex digits) gives each send its own folder, so concurrent
            ' or repeated sends do not mix files.
            Directory.CreateDirectory(pathExtras)
            Try
                Dim sqlTag As String = If(ToolStrip.Tag, "").ToString()
                ' Uses the same rewrite as ActualizarAdjuntos.
                If sqlTag.Length > 0 AndAlso sqlTag.IndexOf("Order by", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso Label1.Tag IsNot Nothing Then
                    Dim idCliente As String = Label1.Tag.ToString().Replace("\", "\\").Replace("'", "''")
                    Dim sqlExtras As String = System.Text.RegularExpressions.Regex.Replace(sqlTag, "Order by", Function(m) String.Format("and id_Cliente='{0}' Order by ", idCliente), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    Dim ds = BDTools.CargaDS(sqlExtras)
                    If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                        For Each row As DataRow In ds.Tables(0).Rows
                            ' Column 0 is passed as text, and columns 1 and 2 are converted with
                            ' CInt. A non-numeric value throws, the remaining rows are skipped,
                            ' and the error is logged below.
                            Invocador.MakeFileXMLSignPrint(row(0).ToString, CInt(row(1)), CInt(row(2)), pathExtras, False)
                        Next
                    End If
                End If
            Catch ex As Exception
                ' A failure here is only logged, and the mail still goes out with whatever files
                ' exist.
                EventLogHelper.LogError("EmailPDF: error al generar documentos extra", ex, Nothing)
            End Try

            ' On success the form closes. On failure it stays open so the user can retry.
            If EnviarCorreo(destinatarios, pathExtras) Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Correo enviado correctamente.", MessageBoxEffects.MessageType.Success)
                Me.Close()
            End If
            Try
                ' The temp folder is removed whether or not the send succeeded, and removal errors
                ' are ignored.
                Directory.Delete(pathExtras, True)
            Catch
            End Try
        Finally
            btnEnviarBtn.Enabled = True
            btnCancelar.Enabled = True
            btnEnviarBtn.Text = "📧  Enviar"
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Function EnviarCorreo(destinatarios As List(Of String), pathExtras As String) As Boolean
        Try
            ' Returns True only after Send completes. Any exception is reported on the main status
            ' label and returns False.
            Dim mail As New MailMessage()
            mail.SubjectEncoding = Encoding.UTF8
            mail.BodyEncoding = Encoding.UTF8
            mail.IsBodyHtml = True

            Dim _from As String = "facturas@correo.example"
            ' The company name is read again here for the HTML template.
            Dim _Company As String = Conexion.BuscarDato("select nombre from tbl_empresa", 0)

            For Each d As String In destinatarios
                mail.To.Add(d)
            Next

            ' The sender display name is a fixed prefix followed by the subject.
            mail.From = New MailAddress(_from, "NANO Invoice - " & txtAsunto.Text, Encoding.UTF8)
            mail.Subject = txtAsunto.Text

            Dim msgTexto As String = If(txtMensaje.Text, "")
            ' Line breaks become <br> so the plain-text paragraphs survive in the HTML body.
            Dim msgHtml As String = msgTexto.Replace(Environment.NewLine, "<br>")
            mail.Body = HtmlString.HtmlStr(msgHtml, _Company, Conexion.NombreSucursal)

            ' Adjuntar el PDF temporal (nombre físico en Tag de este form)
            If Me.Tag IsNot Nothing AndAlso File.Exists(Me.Tag.ToString()) Then
                ' The attachment is named with the file name only, not the full path.
                mail.Attachments.Add(New Attachment(BDTools.GetStreamFile(Me.Tag.ToString()), Path.GetFileName(Me.Tag.ToString()), "application/pdf"))
            End If

            If Directory.Exists(pathExtras) Then
                ' Searches subfolders too, but only files whose lowercased extension is ".pdf" are
                ' attached. For example, "Doc.PDF" is attached, while XML files are not.
                For Each f As String In My.Computer.FileSystem.GetFiles(pathExtras, FileIO.SearchOption.SearchAllSubDirectories, New String() {"*.*"})
                    Dim ext As String = Path.GetExtension(f).ToLower()
                    If ext = ".pdf" Then
                        mail.Attachments.Add(New Attachment(BDTools.GetStreamFile(f), Path.GetFileName(f), "application/pdf"))
                    End If
                Next
            End If

            ' Port 587 is fixed. Host, SSL and credentials come from Declaraciones.
            Using smtp = New SmtpClient(Declaraciones.HostEmail, 587)
                smtp.EnableSsl = Declaraciones.SslEmail
                smtp.Credentials = New System.Net.NetworkCredential(Declaraciones.UserEmail, Declaraciones.PassEmail)
                smtp.Send(mail)
            End Using

            ' Borrar el PDF temporal indicado en el Tag de este form.
            Try
                If Me.Tag IsNot Nothing AndAlso File.Exists(Me.Tag.ToString()) Then
                    ' The PDF is deleted only after a successful send, so a failed attempt can
                    ' attach it again.
                    My.Computer.FileSystem.DeleteFile(Me.Tag.ToString())
                End If
            Catch
            End Try

            Return True
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Error al enviar el correo: {0}", ex.Message), MessageBoxEffects.MessageType.ErrorType)
            Return False
        End Try
    End Function

    Private Sub EmailPDF_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Disposes the form as soon as it closes.
        Me.Dispose()
    End Sub

End Class
