' Emails an electronic document's official files, as they are stored in the monitor tables, to
' addresses typed by the user. On load, the form's Tag is parsed into document type, series and
' number, and the subject and body are filled in. Stored files that have not expired are then read
' and checked against their SHA256. Whether any file passed sets `_hayArchivosOficiales`, which,
' together with address validation in ValidarFormulario, decides whether CmdSave is enabled. On
' click, the files are fetched again and written under official names to a temporary folder, which
' EnviarCorreoAsync attaches and sends by SMTP. A successful send marks the monitor row as
' notified, and the folder is always removed in Finally; `_enviando` blocks re-entry and
' validation while a send is running.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports System.Text.RegularExpressions

Public Class sendmail

    ' =========================================================================
    ' ======= MODELO INTERNO ==================================================
    ' =========================================================================

    Private Class ArchivoMonitor
        ''' <summary>
        ''' Value of the tipo_archivo column, such as XML, PDF or CDR_XML; it selects the file name
        ''' built for the attachment.
        ''' </summary>
        Public Property Tipo As String
        Public Property Bytes As Byte()
        ''' <summary>
        ''' File name used when the file is written to the temporary folder; its extension later
        ''' decides whether it is attached at all.
        ''' </summary>
        Public Property NombreSugerido As String
    End Class

    ' =========================================================================
    ' ======= CAMPOS PRIVADOS =================================================
    ' =========================================================================

    Private _tipDocCode As String    ' Código de tipo doc
    ''' <summary>
    ''' Kept without leading zeros ("0" when nothing remains), so that CInt works on it and it can
    ''' be padded again when building names.
    ''' </summary>
    Private _serie As String
    Private _tipDoc As String    ' Tipo de documento ("01", "03", etc.)
    Private _documento As String
    ''' <summary>
    ''' True while a send is running; a second click does nothing, and ValidarFormulario returns
    ''' early so it cannot re-enable CmdSave mid-send.
    ''' </summary>
    Private _enviando As Boolean = False
    ''' <summary>
    ''' Set once in Load from the first file fetch; while it is False, ValidarFormulario never
    ''' enables CmdSave.
    ''' </summary>
    Private _hayArchivosOficiales As Boolean = False

    ' =========================================================================
    ' ======= LOAD ===========================================================
    ' =========================================================================

    Private Sub sendmail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If the Tag is missing or badly formed, the error is swallowed and the fields keep their
        ' previous values.
        Try

            ' Formato Tag: "Comprobante-{TipoDocCode}-{TipoDoc}-{Serie}-{Documento}"
            Dim tags() As String = Me.Tag.ToString.Split("-"c)
            ' Example: Tag "Comprobante-A-1-001-0000023" gives type "01", series "1" and number
            ' "23". Fewer than five parts, or any other first part, leaves every field unset.
            If tags.Length >= 5 Then
                If tags(0) = "Comprobante" Then
                    _tipDocCode = tags(1)
                    _tipDoc = tags(2)
                    _serie = tags(3)
                    _documento = tags(4)

                    ' Pads a one-digit type to two digits so it matches the codes in
                    ' DescripcionTipoDoc, PrefijoDocumento and the tipo_documento column.
                    If (_tipDoc.Length = 1) Then _tipDoc = "0" & _tipDoc
                    ' "000" trims to an empty string, so the following line turns it back into
                    ' "0".
                    _serie = _serie.TrimStart("0"c)
                    If _serie.Length = 0 Then _serie = "0"
                    _documento = _documento.TrimStart("0"c)
                    If _documento.Length = 0 Then _documento = "0"
                End If
            End If

        Catch
        End Try

        Dim descTipDoc As String = DescripcionTipoDoc(_tipDoc)
        ' Series "1" and number "23" display as "001-0000023"; unlike the attachment names, no
        ' letter prefix is added here.
        Dim numDoc As String = $"{_serie.PadLeft(3, "0"c)}-{_documento.PadLeft(7, "0"c)}"

        TxtAsunto.Text = $"{descTipDoc} {numDoc}"

        ' The company name closes the default message body.
        Dim razonSocial As String = Conexion.BuscarDato("SELECT IFNULL(nombre,'') FROM tbl_empresa", 0)

        ' The client name is read from LblDocInfo.Tag, which must be set before the form loads; an
        ' empty name falls back to "cliente" in the greeting and drops the suffix from the label.
        Dim nombreCliente As String = If(LblDocInfo.Tag Is Nothing, "", LblDocInfo.Tag.ToString)

        TxtMensaje.Text =
            $"Estimado(a) {If(nombreCliente.Length > 0, nombreCliente, "cliente")}:" & vbCrLf & vbCrLf &
            $"Adjunto encontrará el {descTipDoc.ToLower()} {numDoc} en formato PDF y XML." & vbCrLf & vbCrLf &
            "Cualquier consulta no dude en contactarnos." & vbCrLf & vbCrLf &
            "Atentamente," & vbCrLf &
            razonSocial

        ' DocInfo: ejemplo "Factura electrónica F001-00000002  ·  Nombre del Cliente"
        Dim lineaDoc As String = $"{descTipDoc} {numDoc}"
        If nombreCliente.Length > 0 Then lineaDoc &= $"  ·  {nombreCliente}"
        LblDocInfo.Text = lineaDoc

        ' --- Verificar presencia de archivos oficiales ---
        Dim archivosOficiales = ObtenerArchivosDesdeMonitor()
        ' This fetch only sets the label and the enable gate, and its bytes are discarded;
        ' CmdSave_Click fetches the files again.
        _hayArchivosOficiales = archivosOficiales.Count > 0

        If _hayArchivosOficiales Then
            ' The types are joined in row order, for example "PDF + XML + CDR_XML".
            Dim tiposTxt As String = String.Join(" + ", archivosOficiales.Select(Function(a) a.Tipo))
            LblAdjuntos.Text = $"📎 Adjuntos oficiales SUNAT: {tiposTxt} (verificados con SHA256)."
            LblAdjuntos.ForeColor = Color.FromArgb(29, 158, 117)
        Else
            LblAdjuntos.Text = "✗ Archivos no disponibles en el monitor SUNAT. No se podrá enviar este comprobante."
            LblAdjuntos.ForeColor = Color.FromArgb(200, 60, 60)
        End If

        ' Sets the initial state of CmdSave; afterwards, edits to the address fields re-run this
        ' check.
        ValidarFormulario()
    End Sub

    ''' <summary>
    ''' Any code not listed falls back to a generic text, for example "20" gives "Comprobante 20".
    ''' </summary>
    Private Function DescripcionTipoDoc(ByVal td As String) As String
        Select Case td
            Case "01" : Return "Factura electrónica"
            Case "03" : Return "Boleta electrónica"
            Case "07" : Return "Nota de crédito"
            Case "08" : Return "Nota de débito"
            Case "09" : Return "Guía de remisión"
            Case Else : Return $"Comprobante {td}"
        End Select
    End Function

    Private Function ValidarEmail(ByVal s As String) As Boolean
        Return Regex.IsMatch(s, "^([\w!#$%&'*+/=?^`{|}~-]+\.)*?[\w!#$%&'*+/=?^`{|}~-]+@[\w-]+\.([\w-]+\.)*?[\w]+$")
    End Function

    ''' <summary>
    ''' The checks run in a fixed order and the first failure decides the message and disables
    ''' CmdSave. An empty "Para" field gets a neutral colour as a prompt; every other failure is
    ''' shown in red.
    ''' </summary>
    Private Sub ValidarFormulario()
        If _enviando Then Return

        Dim destinos = ParsearEmails(TxtEmail.Text)
        Dim cc = ParsearEmails(TxtCC.Text)
        Dim destinosOk = destinos.Count > 0 AndAlso destinos.All(Function(m) ValidarEmail(m))
        ' An empty CC list counts as valid.
        Dim ccOk = cc.Count = 0 OrElse cc.All(Function(m) ValidarEmail(m))

        If String.IsNullOrEmpty(_documento) Then
            LblEstado.Text = "Documento inválido."
            LblEstado.ForeColor = Color.FromArgb(200, 60, 60)
            CmdSave.Enabled = False
            Return
        End If

        If Not _hayArchivosOficiales Then
            LblEstado.Text = "Sin archivos oficiales en monitor — no se puede enviar este comprobante."
            LblEstado.ForeColor = Color.FromArgb(200, 60, 60)
            CmdSave.Enabled = False
            Return
        End If

        If destinos.Count = 0 Then
            LblEstado.Text = "Ingresa al menos un email destinatario."
            LblEstado.ForeColor = Color.FromArgb(80, 100, 130)
            CmdSave.Enabled = False
            Return
        End If

        If Not destinosOk Then
            LblEstado.Text = "Algún email en 'Para' tiene formato inválido."
            LblEstado.ForeColor = Color.FromArgb(200, 60, 60)
            CmdSave.Enabled = False
            Return
        End If

        If Not ccOk Then
            LblEstado.Text = "Algún email en 'CC' tiene formato inválido."
            LblEstado.ForeColor = Color.FromArgb(200, 60, 60)
            CmdSave.Enabled = False
            Return
        End If

        ' For example, two recipients and one CC show "Listo: 2 destinatario(s), 1 en copia."
        LblEstado.Text = $"Listo: {destinos.Count} destinatario(s){If(cc.Count > 0, $", {cc.Count} en copia", "")}."
        LblEstado.ForeColor = Color.FromArgb(29, 158, 117)
        CmdSave.Enabled = True
    End Sub

    Private Function ParsearEmails(ByVal crudo As String) As List(Of String)
        If String.IsNullOrWhiteSpace(crudo) Then Return New List(Of String)
        Return crudo.Split(","c, ";"c).Select(Function(s) s.Trim()).Where(Function(s) s.Length > 0).ToList()
    End Function

    ''' <summary>
    ''' One handler serves both address boxes, so any edit to either one re-validates the form.
    ''' </summary>
    Private Sub TxtEmail_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtEmail.TextChanged, TxtCC.TextChanged
        ValidarFormulario()
    End Sub

    Private Sub CmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdCancelar.Click
        Me.Close()
    End Sub

    ' =========================================================================
    ' ======== Leer TODOS los archivos desde tbl_monitor_sunat_archivos =======
    ' =========================================================================

    Private Function ObtenerArchivosDesdeMonitor() As List(Of ArchivoMonitor)
        ' Never returns Nothing. Any failure yields an empty or partial list and is logged.
        Dim resultado As New List(Of ArchivoMonitor)

        Try
            ' Series and number are compared as integers, so leading zeros do not matter. Only
            ' rows whose fecha_expiracion is still in the future are returned. A non-numeric
            ' series or number makes CInt throw, which the outer Catch turns into an empty list.
            Dim sql As String =
                "SELECT a.tipo_archivo, a.contenido_b64, a.bytes_originales, a.hash_sha256 " &
                "  FROM tbl_monitor_sunat_archivos a " &
                "  JOIN tbl_monitor_sunat_pe m ON m.id = a.monitor_id " &
                $" WHERE m.ruc_emisor='{Declaraciones.RucdeEmpresa}' " &
                $"   AND m.tipo_documento='{_tipDoc.Replace("'", "''")}' " &
                $"   AND m.serie={CInt(_serie)} " &
                $"   AND m.numero={CInt(_documento)} " &
                "   AND a.fecha_expiracion > NOW()"

            Dim ds As DataSet = BDTools.CargaDS(sql)
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return resultado

            ' Construir el prefijo del nombre oficial (para renombrar archivos al adjuntar)
            Dim prefijoDoc As String = PrefijoDocumento()
            ' For type "01", series "1" and number "23", the name is "{RUC}-01-F001-0000023".
            Dim baseName As String =
                $"{Declaraciones.RucdeEmpresa}-{_tipDoc}-" &
                $"{prefijoDoc}{CInt(_serie).ToString.PadLeft(3, "0"c)}"
            baseName &= $"-{CInt(_documento).ToString.PadLeft(7, "0"c)}"

            For Each dr As DataRow In ds.Tables(0).Rows
                Dim tipoArchivo As String = dr(0).ToString()
                Dim contenidoB64 As String = dr(1).ToString()
                ' The stored hash is lower-cased so it compares equal to the lowercase "x2" hex
                ' string built below.
                Dim hashEsperado As String = dr(3).ToString().ToLowerInvariant()
                ' Rows with blank content are skipped, and so are rows whose Base64 does not
                ' decode.
                If String.IsNullOrWhiteSpace(contenidoB64) Then Continue For

                Dim bytes As Byte()
                Try
                    bytes = Convert.FromBase64String(contenidoB64)
                Catch
                    Continue For
                End Try

                ' Verificar SHA256 contra el valor persistido
                Try
                    Using sha256 As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
                        Dim hashBytes As Byte() = sha256.ComputeHash(bytes)
                        Dim sb As New Text.StringBuilder(hashBytes.Length * 2)
                        For Each b As Byte In hashBytes
                            sb.Append(b.ToString("x2"))
                        Next
                        ' A mismatching file is logged under the base name and left out of the
                        ' result.
                        If sb.ToString() <> hashEsperado Then
                            EventLogHelper.LogError("sendmail.ObtenerArchivosDesdeMonitor",
                                New Exception($"Hash SHA256 no matchea para tipo {tipoArchivo} — archivo descartado"),
                                baseName)
                            Continue For
                        End If
                    End Using
                Catch
                End Try

                Dim nombreSugerido As String
                ' The CDR gets an "R-" prefix. Any other type uses its lowercase name as the
                ' extension, so a type "ZIP" gives a ".zip" file, which EnviarCorreoAsync does not
                ' attach.
                Select Case tipoArchivo.ToUpperInvariant()
                    Case "XML" : nombreSugerido = baseName & ".xml"
                    Case "PDF" : nombreSugerido = baseName & ".pdf"
                    Case "CDR_XML" : nombreSugerido = "R-" & baseName & ".xml"
                    Case Else : nombreSugerido = $"{baseName}.{tipoArchivo.ToLower}"
                End Select

                resultado.Add(New ArchivoMonitor With {
                    .Tipo = tipoArchivo,
                    .Bytes = bytes,
                    .NombreSugerido = nombreSugerido
                })
            Next

        Catch ex As Exception
            EventLogHelper.LogError("sendmail.ObtenerArchivosDesdeMonitor", ex,
                $"td={_tipDoc} ser={_serie} doc={_documento}")
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' This letter precedes the series in file names; every type other than 01, 03 and 09, such as
    ''' 07 or 08, gets "N".
    ''' </summary>
    Private Function PrefijoDocumento() As String
        Select Case _tipDoc
            Case "01" : Return "F"
            Case "03" : Return "B"
            Case "09" : Return "T"
            Case Else : Return "N"
        End Select
    End Function

    ' =========================================================================
    ' ======= Registrar notificación en el monitor (best-effort) ==============
    ' =========================================================================

    Private Sub RegistrarNotificacionEnMonitor()
        ' The recipients from Para and CC are recorded together, joined by ", ".
        Dim destinosAll = ParsearEmails(TxtEmail.Text).Concat(ParsearEmails(TxtCC.Text))
        Dim destinos As String = String.Join(", ", destinosAll)
        If String.IsNullOrWhiteSpace(destinos) Then Return

        Dim sqlUpdate As String =
            "UPDATE tbl_monitor_sunat_pe SET " &
            "  notifica_cliente = 'NOTIFICADO', " &
            "  contactos_notificados = TRIM(BOTH ', ' FROM CONCAT_WS(', ', IFNULL(contactos_notificados,''), @dest)), " &
            "  resultado_notificacion = CONCAT('Reenvío manual RalraLio: ', @dest), " &
            "  fecha_notificacion = NOW() " &
            "WHERE ruc_emisor=@ruc AND tipo_documento=@td AND serie=@se AND numero=@nu"

        sqlUpdate = sqlUpdate _
            .Replace("@ruc", $"'{Declaraciones.RucdeEmpresa}'") _
            .Replace("@td", $"'{_tipDoc.Replace("'", "''")}'") _
            .Replace("@se", CInt(_serie).ToString()) _
            .Replace("@nu", CInt(_documento).ToString()) _
            .Replace("@dest", $"'{destinos.Replace("'", "''")}'")

        ' Runs only after a successful send, and the caller swallows any exception from it.
        BDTools.UpdateRegistrosS(sqlUpdate)
    End Sub

    ' =========================================================================
    ' ======= Guardar (enviar correo) ========================================
    ' =========================================================================

    Private Async Sub CmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        ' The flag is checked and set before the first Await, so a double click cannot start two
        ' sends.
        If _enviando Then Return
        _enviando = True
        ToggleControles(False)

        Dim rutaTemp As String = ""
        Dim archivosExportados As Boolean = False

        Try
            ' ---- Obtener TODOS los archivos oficiales desde el monitor (verificados por SHA256 dentro del helper) ------
            Dim archivos = ObtenerArchivosDesdeMonitor()
            ' Fetching again catches files that expired after load. Because nothing has been
            ' exported yet, Finally skips the cleanup.
            If archivos.Count = 0 Then
                LblEstado.Text = "✗ Los archivos de este comprobante no están disponibles en el monitor SUNAT." & vbCrLf &
                                "Posibles causas: la consola aún no lo procesó, fue purgado (>90 días), o no existe." & vbCrLf &
                                "Contacta a soporte para un backfill si el documento es antiguo."
                LblEstado.ForeColor = Color.FromArgb(200, 60, 60)
                ToggleControles(True)
                _enviando = False
                Return
            End If

            LblEstado.Text = $"Adjuntando archivos oficiales SUNAT ({archivos.Count})..."
            LblEstado.ForeColor = Color.FromArgb(80, 100, 130)

            ' Each send gets its own folder, named with the first 8 hex characters of a new GUID.
            rutaTemp = Path.Combine(Path.GetTempPath(),
                                     "nanoinv_mail_" & Guid.NewGuid().ToString("N").Substring(0, 8))
            Directory.CreateDirectory(rutaTemp)

            For Each a In archivos
                ' Two rows that produce the same name overwrite each other, so only the last one
                ' written is attached.
                File.WriteAllBytes(Path.Combine(rutaTemp, a.NombreSugerido), a.Bytes)
            Next
            ' Finally deletes the folder only once this flag is set.
            archivosExportados = True

            LblEstado.Text = "Enviando correo..."
            ' EnviarCorreoAsync shows its own error and returns False rather than throwing, so
            ' this branch only restores the controls.
            Dim exito As Boolean = Await EnviarCorreoAsync(rutaTemp)

            If exito Then
                Try
                    RegistrarNotificacionEnMonitor()
                Catch
                End Try

                LblEstado.Text = "✓ Correo enviado correctamente."
                LblEstado.ForeColor = Color.FromArgb(29, 158, 117)
                ' A short pause keeps the success message visible before the form closes.
                Await Task.Delay(900)
                Me.Close()
            Else
                ToggleControles(True)
                _enviando = False
            End If

        Catch ex As Exception
            LblEstado.Text = $"✗ {ex.Message}"
            LblEstado.ForeColor = Color.FromArgb(200, 60, 60)
            EventLogHelper.LogError("sendmail.CmdSave_Click", ex, Me.Tag.ToString)
            ToggleControles(True)
            _enviando = False
        Finally
            ' The cleanup runs after success, failure or an exception.
            If archivosExportados Then
                Try
                    If Not String.IsNullOrEmpty(rutaTemp) AndAlso Directory.Exists(rutaTemp) Then Directory.Delete(rutaTemp, True)
                Catch
                End Try
            End If
        End Try
    End Sub

    Private Async Function EnviarCorreoAsync(ByVal rutaDocumentos As String) As Task(Of Boolean)
        Try
            ' Adds TLS 1.2 to the process-wide protocol set and keeps any protocols already
            ' enabled.
            Net.ServicePointManager.SecurityProtocol =
                Net.ServicePointManager.SecurityProtocol Or Net.SecurityProtocolType.Tls12

            Using mMailMessage As New MailMessage()
                mMailMessage.IsBodyHtml = False
                mMailMessage.BodyEncoding = System.Text.Encoding.UTF8
                mMailMessage.SubjectEncoding = System.Text.Encoding.UTF8

                ' UserEmail serves both as the sender address and as the SMTP login below; the
                ' display name comes from tbl_empresa.
                mMailMessage.From = New MailAddress(
                    Declaraciones.UserEmail,
                    Conexion.BuscarDato("SELECT IFNULL(nombre,'NANO Invoice') FROM tbl_empresa", 0),
                    System.Text.Encoding.UTF8)

                For Each dest In ParsearEmails(TxtEmail.Text)
                    ' The address collection throws on an address it rejects; the Catch below
                    ' turns that into a False result.
                    mMailMessage.To.Add(dest)
                Next
                For Each ccAddr In ParsearEmails(TxtCC.Text)
                    mMailMessage.CC.Add(ccAddr)
                Next

                ' Adjuntar TODOS los archivos exportados al temp (PDF + XML del comprobante + CDR opcional)
                Dim adjuntos As Integer = 0
                ' Attachments come from the folder contents, limited to .pdf and .xml. Each file
                ' is read fully into memory, so no handle on the file stays open when Finally
                ' deletes the folder.
                For Each archivoPath In Directory.GetFiles(rutaDocumentos)
                    Dim ext As String = Path.GetExtension(archivoPath).ToLower()
                    If ext = ".pdf" OrElse ext = ".xml" Then
                        Dim mediaType As String = If(ext = ".pdf", "application/pdf", "application/xml")
                        Dim data As Byte() = File.ReadAllBytes(archivoPath)
                        Dim ms As New MemoryStream(data)
                        mMailMessage.Attachments.Add(New Attachment(ms, Path.GetFileName(archivoPath), mediaType))
                        adjuntos += 1
                    End If
                Next

                ' Throws when no PDF or XML file is present in the folder; the Catch below turns
                ' it into a False result.
                If adjuntos = 0 Then
                    Throw New Exception("No se pudieron generar los archivos PDF/XML.")
                End If

                mMailMessage.Subject = TxtAsunto.Text.Trim()
                If String.IsNullOrWhiteSpace(mMailMessage.Subject) Then mMailMessage.Subject = "Documento electrónico"
                mMailMessage.Body = TxtMensaje.Text

                ' Port 587 with EnableSsl means the connection is upgraded through STARTTLS.
                Using smtpClient As New SmtpClient()
                    smtpClient.Host = Declaraciones.HostEmail
                    smtpClient.Port = 587
                    smtpClient.EnableSsl = True
                    smtpClient.UseDefaultCredentials = False
                    smtpClient.Credentials = New Net.NetworkCredential(
                        Declaraciones.UserEmail, Declaraciones.PassEmail)
                    Await smtpClient.SendMailAsync(mMailMessage)
                End Using
            End Using
            Return True

        Catch ex As Exception
            LblEstado.Text = $"✗ Error al enviar: {ex.Message}"
            LblEstado.ForeColor = Color.FromArgb(200, 60, 60)
            EventLogHelper.LogError("sendmail.EnviarCorreoAsync", ex, Me.Tag.ToString)
            Return False
        End Try
    End Function

    ' =========================================================================
    ' ======= UTILIDADES ======================================================
    ' =========================================================================

    Private Sub ToggleControles(ByVal habilitar As Boolean)
        ' Re-enabling sets CmdSave on directly, without running ValidarFormulario. Callers only
        ' re-enable after a send attempt, which needed a valid form to start.
        TxtEmail.Enabled = habilitar
        TxtCC.Enabled = habilitar
        TxtAsunto.Enabled = habilitar
        TxtMensaje.Enabled = habilitar
        CmdSave.Enabled = habilitar
        CmdCancelar.Enabled = habilitar
    End Sub

    Private Sub sendmail_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Disposes the form as soon as it closes.
        Me.Dispose()
    End Sub

End Class
