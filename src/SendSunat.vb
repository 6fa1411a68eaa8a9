' Sends zipped electronic documents and summaries to SUNAT's billing web service and records the
' outcome in MySQL, local files and error logs. The constructor picks the production or beta
' client once and attaches credentials to it. SendDocumentEnhanced, SendResumen and GetStatusSunat
' each open that shared client if needed and close it in Finally. ProcesarRespuestaSunat turns
' each returned zip into a code and message, which feed RegistrarEnvioBaseDatos or the ticket
' UPDATEs on tbl_logsunverificador. SendResumen stores a ticket against doc_envio so
' GetStatusSunat can later update the same row by ticket, and failures go through
' RegistrarErrorSunat, which logs them and moves the zip aside.
Imports System.Xml
Imports System.Net
Imports System.IO
Imports System.IO.Compression
Imports System.ServiceModel
Imports MySql.Data.MySqlClient


Public Class SendSunat
    ''' <summary>
    ''' Held as Object, so Endpoint, State, Open, sendBill, sendSummary and getStatus are late-bound
    ''' and resolved at run time against whichever generated client the constructor created.
    ''' </summary>
    Private ReadOnly service As Object
    Private ReadOnly Eventos As System.Diagnostics.EventLog
    Private ReadOnly rootFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Sub New()
        Try
            ' Production mode uses the SunatProduccion endpoint; with ModoSunat False the client
            ' goes to SUNAT's beta (test) service, the ServiceBeta endpoint.
            If ModoSunat Then 'Instancia dinámica según el modo
                service = New SunatProduccion.billServiceClient()
            Else
                service = New ServiceBeta.billServiceClient()
            End If
            ' These ServicePointManager settings are process-wide, so they apply to every HTTP
            ' connection in the application and not only to this client; TLS 1.2 is set before any
            ' call is made.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ServicePointManager.UseNagleAlgorithm = True
            ServicePointManager.Expect100Continue = False
            ServicePointManager.CheckCertificateRevocationList = True
            ' The user name given to the behavior is the company RUC joined directly to the SUNAT
            ' user, with no separator. It is added before any Open, because WCF endpoint behaviors
            ' must be in place when the channel is built.
            Dim ph As New PasswordDigestBehavior($"{RucdeEmpresa}{UserSunat}", PassSunat)
            service.Endpoint.EndpointBehaviors.Add(ph)
        Catch ex As Exception
            Eventos?.WriteEntry($"Error inicializando servicio SUNAT: {ex.Message}", EventLogEntryType.Error)
            Throw ' Re-lanzar la excepción para manejarla en el nivel superior
        End Try
    End Sub
    ''' <summary>
    ''' Sends one document zip and returns True when the parsed response code is "0" or "98", or
    ''' when a SOAP fault parses into error info; every other outcome returns False. The response
    ''' zip is written to SunatResponsePath and copied into a cdr folder beside the source zip.
    ''' </summary>
    Public Function SendDocumentEnhanced(ByVal NameOfFileZip As String, ByVal SunatResponsePath As String) As Boolean
        Dim fileName As String = Path.GetFileName(NameOfFileZip)
        Dim respuestaPath As String = SunatResponsePath
        Dim baseFolder As String = Path.GetDirectoryName(NameOfFileZip)
        Dim cdrFolder As String = Path.Combine(baseFolder, "cdr")

        Try
            ' A missing file throws here and lands in the general Catch, which logs it with code
            ' GEN; since the file does not exist, nothing is moved.
            If Not File.Exists(NameOfFileZip) Then
                Throw New FileNotFoundException("No se encontró el archivo ZIP.", NameOfFileZip)
            End If
            Dim arcBytes As Byte() = File.ReadAllBytes(NameOfFileZip)
            If service.State <> CommunicationState.Opened Then service.Open()
            ' The zip's own file name is passed both as the name SUNAT receives and as the last
            ' argument; the returned bytes are the response zip.
            Dim applicationResponse() As Byte = service.sendBill(fileName, arcBytes, fileName)
            File.WriteAllBytes(respuestaPath, applicationResponse)
            If Not Directory.Exists(cdrFolder) Then
                Directory.CreateDirectory(cdrFolder)
            End If
            ' Overwrite is True, so resending the same document replaces its earlier copy in cdr.
            File.Copy(respuestaPath, Path.Combine(cdrFolder, Path.GetFileName(respuestaPath)), True)
            Dim respuestaSunat = ProcesarRespuestaSunat(respuestaPath)
            Dim codigoRespuesta As String = respuestaSunat.Codigo
            Dim mensajeRespuesta As String = respuestaSunat.Mensaje
            ' The document fields come from the file name. For X-01-F001-123.zip, partes(0) is
            ' X-01-F001-123, tipDoc is 01, serie is Right("F001",3) = 001 and numDoc is 123.
            ' Missing parts fall back to "" or "0", and a name with extra dots keeps only the text
            ' before the first dot.
            Dim partes() As String = fileName.Split(CChar("."))
            Dim datosDocumento() As String = partes(0).Split(CChar("-"))
            Dim tipDoc As String = If(datosDocumento.Length > 1, datosDocumento(1), "")
            Dim serie As String = If(datosDocumento.Length > 2, Right(datosDocumento(2), 3), "0")
            Dim numDoc As String = If(datosDocumento.Length > 3, datosDocumento(3), "0")
            Dim docEnvio As String = partes(0)
            RegistrarEnvioBaseDatos(tipDoc, serie, numDoc, docEnvio, codigoRespuesta, mensajeRespuesta)
            ' A text file named after the document, beside the zip, holds code-message and is
            ' overwritten on each send.
            Dim logFilePath As String = Path.Combine(baseFolder, $"{docEnvio}.txt")
            File.WriteAllText(logFilePath, $"{codigoRespuesta}-{mensajeRespuesta}")

            ' Any other code, including the "999" that ProcesarRespuestaSunat returns when parsing
            ' fails, goes to the ticket check and returns False.
            If codigoRespuesta = "0" OrElse codigoRespuesta = "98" Then
                Return True
            Else
                ' The status is queried only when the message contains "ticket:". The client is
                ' still open at this point, so ConsultarEstadoTicket reuses the same channel.
                Dim ticket As String = ExtraerTicketMensaje(mensajeRespuesta)
                If Not String.IsNullOrEmpty(ticket) Then
                    ConsultarEstadoTicket(ticket, docEnvio)
                End If
                Return False
            End If
        Catch ex As FaultException
            ' cls_cdr_Error_cpe parses the fault message. When it yields error info, the fault
            ' counts as a recorded outcome and the method returns True without moving the zip.
            Dim manejarError = cls_cdr_Error_cpe.FromString(ex.Message)
            If manejarError.ErrorInfo IsNot Nothing Then
                Dim datosDoc As String = Path.GetFileNameWithoutExtension(fileName)
                ' The name must have at least four dash-separated parts here. An exception thrown
                ' inside this handler leaves the method, because sibling Catch blocks don't cover
                ' it.
                Dim datosDocSplit() As String = datosDoc.Split(CChar("-"))
                Dim serie As String = datosDocSplit(1)
                Dim numDoc As String = Right(datosDocSplit(2), 3)
                Dim numSecuencial As String = datosDocSplit(3)
                Dim docEnvio As String = datosDoc
                RegistrarEnvioBaseDatos(serie, numDoc, numSecuencial, docEnvio, manejarError.Codigo, manejarError.Mensaje)
                Return True
            End If
            ' A fault that doesn't parse is logged with code FAL, and its zip is moved to
            ' ErrorSunat.
            RegistrarErrorSunat(NameOfFileZip, ex.Message, "FAL")
            Return False
        Catch ex As Exception
            RegistrarErrorSunat(NameOfFileZip, ex.Message, "GEN")
            Return False
        Finally
            ' Runs on every exit path, including the Return statements above, so each call leaves
            ' the shared client closed if it was open.
            If service.State = CommunicationState.Opened Then service.Close()
        End Try
    End Function

    ''' <summary>
    ''' Pair of code and message extracted from a response zip; either may be Nothing when the XML
    ''' lacks the element.
    ''' </summary>
    Private Class SunatResponse
        Public Property Codigo As String
        Public Property Mensaje As String

        Public Sub New(valorCodigo As String, valorMensaje As String)
            Me.Codigo = valorCodigo
            Me.Mensaje = valorMensaje
        End Sub
    End Class
    ''' <summary>
    ''' Opens the response zip and extracts only the first entry whose name ends in .xml
    ''' (case-insensitive) into RutaSunatTempo, overwriting any file of that name. It then reads the
    ''' first cbc:ResponseCode and cbc:Description found anywhere in the document. A zip with no XML
    ''' entry yields code 999, and so does any exception (a corrupt zip or unreadable XML) with its
    ''' text, so callers never see a throw.
    ''' </summary>
    Private Function ProcesarRespuestaSunat(ByVal archivoRespuesta As String) As SunatResponse
        Try
            Using fs As New FileStream(archivoRespuesta, FileMode.Open, FileAccess.Read)
                Using zip As New ZipArchive(fs, ZipArchiveMode.Read)
                    For Each entry As ZipArchiveEntry In zip.Entries
                        If entry.Name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                            Dim xmlPath As String = Path.Combine(RutaSunatTempo, entry.Name)
                            Using entryStream As Stream = entry.Open()
                                Using outStream As New FileStream(xmlPath, FileMode.Create, FileAccess.Write)
                                    entryStream.CopyTo(outStream)
                                End Using
                            End Using
                            Dim xmlDoc As New XmlDocument()
                            xmlDoc.Load(xmlPath)
                            ' The UBL prefixes must be registered because the XPath below uses
                            ' cbc:, and namespaced elements do not match unprefixed names.
                            Dim nsManager As New XmlNamespaceManager(xmlDoc.NameTable)
                            nsManager.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
                            nsManager.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")
                            Dim responseCode As String = xmlDoc.SelectSingleNode("//cbc:ResponseCode", nsManager)?.InnerText
                            Dim descriptionNode As XmlNode = xmlDoc.SelectSingleNode("//cbc:Description", nsManager)
                            Dim description As String = descriptionNode?.InnerText
                            Return New SunatResponse(responseCode, description)
                        End If
                    Next
                End Using
            End Using
            Return New SunatResponse("999", "No se encontró XML dentro del ZIP de SUNAT")
        Catch ex As Exception
            Eventos?.WriteEntry($"Error procesando respuesta SUNAT: {ex.Message}", EventLogEntryType.Error)
            Return New SunatResponse("999", "Error procesando respuesta: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Looks up the cash box for the document, then upserts a row in tbl_logsunverificador and one
    ''' in tbl_logsunat on the same open connection. Any database error is caught and shown on the
    ''' main form's status label, so the caller carries on as though the write succeeded.
    ''' </summary>
    Private Sub RegistrarEnvioBaseDatos(tip As String, serie As String, doc As String, docEnvio As String, codigo As String, mensaje As String)
        Try
            Using conn As New MySqlConnection(cnString)
                conn.Open()
                Dim idCaja As Integer = 0
                ' IFNULL around the subquery turns "no matching row" into 0; a subquery matching
                ' several rows raises a MySQL error, which the Catch reports.
                Using getIdCajaCmd As New MySqlCommand("SELECT IFNULL((SELECT id_caja FROM tbl_ventah WHERE tipdoc=@tip AND id_terminal=@serie AND id_venta=@doc), 0)", conn)
                    getIdCajaCmd.Parameters.AddWithValue("@tip", tip)
                    getIdCajaCmd.Parameters.AddWithValue("@serie", serie)
                    getIdCajaCmd.Parameters.AddWithValue("@doc", doc)
                    idCaja = Convert.ToInt32(getIdCajaCmd.ExecuteScalar())
                End Using
                ' origen is always 'OK' here. On a duplicate key only doc_envio, codigo and envio
                ' are replaced, so tip, serie and documento keep their first values.
                Using cmd As New MySqlCommand("INSERT INTO tbl_logsunverificador (origen, tip, serie, documento, doc_envio, codigo, envio) VALUES ('OK', @tip, @serie, @documento, @doc_envio, @codigo, @envio) ON DUPLICATE KEY UPDATE doc_envio=@doc_envio, codigo=@codigo, envio=@envio", conn)
                    cmd.Parameters.AddWithValue("@tip", tip)
                    cmd.Parameters.AddWithValue("@serie", serie)
                    cmd.Parameters.AddWithValue("@documento", doc)
                    cmd.Parameters.AddWithValue("@doc_envio", docEnvio)
                    cmd.Parameters.AddWithValue("@codigo", codigo)
                    cmd.Parameters.AddWithValue("@envio", mensaje)
                    cmd.ExecuteNonQuery()
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Se actualizó la respuesta {mensaje}", MessageBoxEffects.MessageType.Success)
                    ' DoEvents processes pending window messages so the label update shows before
                    ' the next query runs.
                    My.Application.DoEvents()
                End Using

                Using cmdSunat2 As New MySqlCommand("INSERT INTO tbl_logsunat (id, Evento, caja, code, descripcion) VALUES (@id, @evento, @caja, @code, @descripcion) ON DUPLICATE KEY UPDATE code=@code, descripcion=@descripcion", conn)
                    cmdSunat2.Parameters.AddWithValue("@id", docEnvio)
                    ' docEnvio carries no directory, so Path.GetFileName returns it unchanged and
                    ' Evento gets the same text as id.
                    cmdSunat2.Parameters.AddWithValue("@evento", Path.GetFileName(docEnvio))
                    cmdSunat2.Parameters.AddWithValue("@caja", idCaja)
                    cmdSunat2.Parameters.AddWithValue("@code", codigo)
                    cmdSunat2.Parameters.AddWithValue("@descripcion", mensaje)
                    cmdSunat2.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error registrando en BD: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            My.Application.DoEvents()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the text after "ticket:" up to the next comma or the end of the string, trimmed;
    ''' "ticket:" is 7 characters, hence the offset. For "Recibido ticket: 1234, ok", pos is at the
    ''' t, endPos is at the comma, and the result is 1234. The match is case-sensitive, and empty
    ''' text or no match gives "".
    ''' </summary>
    Private Function ExtraerTicketMensaje(ByVal mensaje As String) As String
        If String.IsNullOrEmpty(mensaje) Then Return ""

        Dim pos As Integer = mensaje.IndexOf("ticket:")
        If pos >= 0 Then
            Dim endPos As Integer = mensaje.IndexOf(",", pos)
            If endPos < 0 Then endPos = mensaje.Length
            Return mensaje.Substring(pos + 7, endPos - pos - 7).Trim()
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Queries the ticket on the already open client and acts only on statusCode "0": it saves the
    ''' zip as ticket_&lt;ticket&gt;.zip in RutaSunatTempo and updates the log. Other status codes
    ''' are ignored silently, and errors are shown on the status label.
    ''' </summary>
    Private Sub ConsultarEstadoTicket(ticket As String, docEnvio As String)
        Try
            If service.State <> CommunicationState.Opened Then service.Open()
            Dim statusResponse As Object = service.getStatus(ticket)
            If statusResponse.statusCode = "0" Then
                Dim respuestaPath As String = Path.Combine(RutaSunatTempo, $"ticket_{ticket}.zip")
                File.WriteAllBytes(respuestaPath, statusResponse.content)
                Dim respuestaSunat = ProcesarRespuestaSunat(respuestaPath)
                ActualizarEstadoTicketBD(ticket, docEnvio, respuestaSunat.Codigo, respuestaSunat.Mensaje)
            End If
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error registrando en BD: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub ActualizarEstadoTicketBD(ticket As String, docEnvio As String, codigo As String, mensaje As String)
        Try
            Using conn As New MySqlConnection(cnString)
                conn.Open()
                ' Matches by ticket or by doc_envio, so a row with no ticket yet is still updated
                ' through its document name.
                Using cmd As New MySqlCommand("UPDATE tbl_logsunverificador SET codigo=@codigo, envio=@envio WHERE ticket=@ticket OR doc_envio=@doc_envio", conn)
                    cmd.Parameters.AddWithValue("@codigo", codigo)
                    cmd.Parameters.AddWithValue("@envio", mensaje)
                    cmd.Parameters.AddWithValue("@ticket", ticket)
                    cmd.Parameters.AddWithValue("@doc_envio", docEnvio)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al actualizar el ticket: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub
    ''' <summary>
    ''' Appends one line to a per-day log file and moves the source zip into ErrorSunat. Both
    ''' folders sit under the directory part of RutaSunatErrores, and CreateDirectory does nothing
    ''' if they already exist.
    ''' </summary>
    Private Sub RegistrarErrorSunat(ByVal nombreArchivo As String, ByVal mensaje As String, ByVal codigo As String)
        Try
            Dim nombreArchivoOriginal As String = Path.GetFileNameWithoutExtension(nombreArchivo)
            Dim baseDir As String = Path.GetDirectoryName(RutaSunatErrores)
            Dim logsDir As String = Path.Combine(baseDir, "LogsSunat")
            Dim errorDir As String = Path.Combine(baseDir, "ErrorSunat")
            Directory.CreateDirectory(logsDir)
            Directory.CreateDirectory(errorDir)
            ' The yyyyMMdd name gives each calendar day its own file, and AppendAllText creates it
            ' on first use.
            Dim rutaLogFile As String = Path.Combine(logsDir, $"logs_sunat_{Date.Now:yyyyMMdd}.txt")

            Dim contenidoLog As String = $"[{Date.Now:yyyy-MM-dd HH:mm:ss}] " &
                                     $"Archivo: {Path.GetFileName(nombreArchivo)} | " &
                                     $"Código: {codigo} | " &
                                     $"Mensaje: {mensaje}"

            File.AppendAllText(rutaLogFile, contenidoLog & Environment.NewLine)
            ' The zip is moved, not copied, so a later resend of the same path finds no file and
            ' ends in the GEN branch.
            If File.Exists(nombreArchivo) Then
                Dim nuevoNombreArchivo As String = Path.Combine(errorDir, $"{nombreArchivoOriginal}_{Date.Now:yyyyMMdd_HHmmss}.zip")
                ' Names have one-second resolution, so a second failure within the same second
                ' gets milliseconds appended. If that name also exists, Move throws and the Catch
                ' shows the error.
                If File.Exists(nuevoNombreArchivo) Then
                    nuevoNombreArchivo = Path.Combine(errorDir, $"{nombreArchivoOriginal}_{Date.Now:yyyyMMdd_HHmmss_fff}.zip")
                End If
                File.Move(nombreArchivo, nuevoNombreArchivo)
            End If
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al registrar log SUNAT: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub
    ''' <summary>
    ''' Sends a summary zip through sendSummary, which answers with a ticket instead of a response
    ''' zip. The ticket is saved to a .txt next to SunatResponsePath and stored on the
    ''' tbl_logsunverificador row whose doc_envio matches, for GetStatusSunat to use later. An empty
    ''' ticket returns False without logging.
    ''' </summary>
    Public Function SendResumen(ByVal NameOfFileZip As String, ByVal SunatResponsePath As String) As Boolean
        Try
            Dim arcByte() As Byte = File.ReadAllBytes(NameOfFileZip)
            Dim nombre As String = Path.GetFileName(NameOfFileZip)
            If service.State <> CommunicationState.Opened Then service.Open()
            Dim ticket As String = service.sendSummary(nombre, arcByte, nombre)
            If Not String.IsNullOrEmpty(ticket) Then
                ' Replace swaps every ".zip" in the path, not just the extension.
                File.WriteAllText(SunatResponsePath.Replace(".zip", ".txt"), ticket) 'Guardar el ticket en un archivo
                Using conn As New MySqlConnection(cnString)
                    conn.Open()
                    Using cmd As New MySqlCommand("UPDATE tbl_logsunverificador SET ticket=@ticket WHERE doc_envio=@doc_envio", conn)
                        cmd.Parameters.AddWithValue("@ticket", ticket)
                        ' doc_envio is matched against at most the first 29 characters of the file
                        ' name, extension included. A name of 29 characters or fewer is used
                        ' whole, dot and extension with it.
                        cmd.Parameters.AddWithValue("@doc_envio", nombre.Substring(0, Math.Min(29, nombre.Length)))
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            RegistrarErrorSunat(NameOfFileZip, ex.Message, "RES")
            Return False
        Finally
            If service.State = CommunicationState.Opened Then service.Close()
        End Try
    End Function
    ''' <summary>
    ''' Polls a ticket and maps its status to a text result. "0" saves and parses the response zip
    ''' and returns Aceptado only when its inner code is also "0". "98" marks the row En proceso,
    ''' and "99" saves and parses the zip and returns Error with its message. Any other status, or
    ''' an exception, is logged against FileDB, and that file is then moved to ErrorSunat.
    ''' </summary>
    Public Function GetStatusSunat(ByVal tik As String, ByVal SunatResponsePath As String, ByVal FileDB As String) As String
        Try
            If service.State <> CommunicationState.Opened Then service.Open()
            Dim response As Object = service.getStatus(tik)
            ' The Case labels are strings, so they must match the text form of the late-bound
            ' statusCode.
            Select Case response.statusCode
                Case "0"
                    File.WriteAllBytes(SunatResponsePath, response.content)
                    Dim respuesta = ProcesarRespuestaSunat(SunatResponsePath)
                    Using conn As New MySqlConnection(cnString)
                        conn.Open()
                        Using cmd As New MySqlCommand("UPDATE tbl_logsunverificador SET codigo=@codigo, envio=@envio WHERE ticket=@ticket", conn)
                            cmd.Parameters.AddWithValue("@codigo", respuesta.Codigo)
                            cmd.Parameters.AddWithValue("@envio", respuesta.Mensaje)
                            cmd.Parameters.AddWithValue("@ticket", tik)
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using

                    If respuesta.Codigo = "0" Then
                        Return "Aceptado"
                    Else
                        Return "Rechazado: " & respuesta.Mensaje
                    End If

                Case "98"
                    Using conn As New MySqlConnection(cnString)
                        conn.Open()
                        ' Only envio changes; codigo keeps whatever value it had.
                        Using cmd As New MySqlCommand("UPDATE tbl_logsunverificador SET envio='En proceso' WHERE ticket=@ticket", conn)
                            cmd.Parameters.AddWithValue("@ticket", tik)
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                    Return "En proceso"

                Case "99"
                    File.WriteAllBytes(SunatResponsePath, response.content)
                    Dim respuesta = ProcesarRespuestaSunat(SunatResponsePath)

                    Using conn As New MySqlConnection(cnString)
                        conn.Open()
                        Using cmd As New MySqlCommand("UPDATE tbl_logsunverificador SET codigo=@codigo, envio=@envio WHERE ticket=@ticket", conn)
                            cmd.Parameters.AddWithValue("@codigo", respuesta.Codigo)
                            cmd.Parameters.AddWithValue("@envio", respuesta.Mensaje)
                            cmd.Parameters.AddWithValue("@ticket", tik)
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                    Return "Error: " & respuesta.Mensaje

                Case Else
                    ' RegistrarErrorSunat moves FileDB if it exists, so an unknown status also
                    ' takes that file out of its folder.
                    RegistrarErrorSunat(FileDB, $"Código de estado desconocido: {response.statusCode}", "STATUS-UNKNOWN")
                    Return $"Error: Código de estado desconocido ({response.statusCode})"
            End Select
        Catch ex As Exception
            RegistrarErrorSunat(FileDB, ex.Message, "EST")
            Return "Error: " & ex.Message
        Finally
            If service.State = CommunicationState.Opened Then service.Close()
        End Try
    End Function
End Class
