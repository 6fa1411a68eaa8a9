' Sends each document folder under a root path as one email with its PDF, XML and TXT files
' attached, then files the folder away according to the outcome. EnviarCorreosPorRuta picks the
' folders. ProcesarDirectorio parses each folder name into type, series and number, looks up
' recipients in MySQL by type, attaches the files, builds an HTML body and sends through SMTP.
' Afterwards the folder goes under the sent path by date and type, into an errors subtree on any
' failure, or into a backlog folder unsent when it was last written before the current month.
' Attachments are disposed before any move, since they keep their files open.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Net.Mail


Public Class EnvioCorreosService

    ''' <summary>
    ''' Every field is set once in the constructor and never changes. The connection string opens a
    ''' fresh connection for each query, and the SMTP values are read again on every send.
    ''' </summary>
    ReadOnly _connectionString As String
    ReadOnly _smtpHost As String
    ReadOnly _smtpPort As Integer
    ReadOnly _smtpEnableSsl As Boolean
    ReadOnly _smtpUser As String
    ReadOnly _smtpPassword As String
    ReadOnly _nombreEmpresa As String
    ''' <summary>
    ''' Root of three subtrees: date and type folders for sent documents, Errores for failures, and
    ''' _backlog_no_enviado for stale folders.
    ''' </summary>
    ReadOnly _rutaEnviados As String
    ''' <summary>
    ''' Keyed by the upper-case type code taken from a folder name. Titulo goes into the subject and
    ''' sender name. LongitudNumero is how many leading characters of the folder name the subject
    ''' shows. TablaDestinatarios names the tbl_email column whose value 1 marks the BCC recipients
    ''' for that type.
    ''' </summary>
    ReadOnly _configDocumentos As Dictionary(Of String, (Titulo As String, LongitudNumero As Integer, TablaDestinatarios As String))

    Public Sub New(connectionString As String,
                   smtpHost As String,
                   smtpPort As Integer,
                   smtpEnableSsl As Boolean,
                   smtpUser As String,
                   smtpPassword As String,
                   Optional rutaEnviados As String = Nothing)

        ' The connection string must be stored before ObtenerNombreEmpresa runs below, because
        ' that query opens a connection with it.
        Me._connectionString = connectionString
        Me._smtpHost = smtpHost
        Me._smtpPort = smtpPort
        Me._smtpEnableSsl = smtpEnableSsl
        Me._smtpUser = smtpUser
        Me._smtpPassword = smtpPassword

        ' Null and empty both fall back to an "Enviados" folder under the process's current
        ' working directory. That directory depends on how the program is started.
        If String.IsNullOrEmpty(rutaEnviados) Then
            Me._rutaEnviados = Path.Combine(Directory.GetCurrentDirectory(), "Enviados")
        Else
            Me._rutaEnviados = rutaEnviados
        End If

        ' Creation failures are only logged here. Each later move calls Directory.CreateDirectory
        ' for its own target, which also creates any missing parent folders.
        CrearDirectorioEnviados()

        ' Read once per service instance. If the query fails or returns nothing, "Empresa" appears
        ' in every sender name and body.
        Me._nombreEmpresa = ObtenerNombreEmpresa()


        ' Only these nine codes are processed. A folder whose parsed type is not a key is moved to
        ' the errors subtree before any recipient lookup.
        Me._configDocumentos = New Dictionary(Of String, (Titulo As String, LongitudNumero As Integer, TablaDestinatarios As String)) From {
            {"01", ("Factura Electrónica", 27, "Documentos")},
            {"03", ("Boleta de Venta Electrónica", 27, "Documentos")},
            {"07", ("Nota de Crédito Electrónica", 27, "Documentos")},
            {"08", ("Nota de Débito Electrónica", 27, "Documentos")},
            {"09", ("Guía de Remisión Electrónica", 27, "Documentos")},
            {"PD", ("Orden de Venta", 27, "Notificaciones")},
            {"DI", ("Cierre de Caja", 30, "InformeCaja")},
            {"RC", ("Resumen Diario de Boletas", 29, "Documentos")},
            {"RA", ("Baja de Documentos", 29, "Documentos")}
        }
    End Sub

    ''' <summary>
    ''' Exceptions are swallowed, so a missing or unwritable sent path does not stop construction.
    ''' </summary>
    Private Sub CrearDirectorioEnviados()
        Try
            If Not Directory.Exists(_rutaEnviados) Then
                Directory.CreateDirectory(_rutaEnviados)
                Console.WriteLine($"Directorio de enviados creado: {_rutaEnviados}")
            End If
        Catch ex As Exception
            Console.WriteLine($"Error creando directorio de enviados: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Returns one aggregated result. Exitoso is True as soon as any folder was sent, even if
    ''' others failed, and the errors of every folder are collected. An exception while listing
    ''' folders is caught and returned as an error rather than thrown.
    ''' </summary>
    Public Function EnviarCorreosPorRuta(rutaDocumentos As String, Optional buscarRecursivo As Boolean = True) As ResultadoEnvio
        Dim resultado As New ResultadoEnvio()

        Try
            Console.WriteLine($"Iniciando procesamiento de ruta: {rutaDocumentos}")

            ' An invalid root returns at once with a single error, and no folder is touched.
            If Not ValidarRuta(rutaDocumentos) Then
                resultado.AgregarError($"Ruta inválida o no existe: {rutaDocumentos}")
                Return resultado
            End If

            Dim directoriosAProcesar As New List(Of String)

            Dim opcionBusqueda As SearchOption = If(buscarRecursivo, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)

            ' With recursion every nested level is listed. The root is not part of this list and
            ' is added separately below, so it is not listed twice.
            Dim subdirectorios() = Directory.GetDirectories(rutaDocumentos, "*", opcionBusqueda)

            ' Only folders with at least one top-level file of the three extensions are queued. A
            ' folder holding only subfolders is skipped, but its children still appear in a
            ' recursive listing.
            For Each subdir In subdirectorios
                If TieneArchivosValidos(subdir) Then
                    directoriosAProcesar.Add(subdir)
                End If
            Next

            ' If the root itself holds files, it is processed like any subfolder, after all of
            ' its subfolders. Its own name must parse, or the root is moved to the error store.
            If TieneArchivosValidos(rutaDocumentos) Then
                directoriosAProcesar.Add(rutaDocumentos)
                Console.WriteLine("El directorio principal contiene archivos válidos y será procesado")
            End If

            Console.WriteLine($"Total directorios a procesar: {directoriosAProcesar.Count}")

            ' Each folder is handled on its own. ProcesarDirectorio catches its own exceptions, so
            ' a failure in one folder ends with that folder moved to errors and the loop goes on.
            For i As Integer = 0 To directoriosAProcesar.Count - 1
                Dim directorio As String = directoriosAProcesar(i)
                Console.WriteLine($"Procesando directorio [{i + 1}/{directoriosAProcesar.Count}]: {Path.GetFileName(directorio)}")

                ' Recomputed for each folder. Worked: if today is the 15th, the bound is the 1st.
                ' A folder last written on the last day of the previous month is archived unsent;
                ' one written on the 1st is processed.
                Dim primerDiaMesActual = New Date(Date.Today.Year, Date.Today.Month, 1)
                ' Uses the folder's own last write time, not its files'. An archiving failure is
                ' only logged, and the folder stays where it is.
                If Directory.GetLastWriteTime(directorio).Date < primerDiaMesActual Then
                    ArchivarBacklogSinEnviar(directorio)
                    Continue For
                End If

                Dim resultadoDirectorio As ResultadoEnvio = ProcesarDirectorio(directorio)

                ' Only the counts are summed. TipoDocumento of the aggregate stays empty, so its
                ' summary prints N/A for the type.
                resultado.CorreosEnviados += resultadoDirectorio.CorreosEnviados
                resultado.ArchivosAdjuntos += resultadoDirectorio.ArchivosAdjuntos

                If resultadoDirectorio.Exitoso Then
                    resultado.Exitoso = True
                End If

                For Each [error] In resultadoDirectorio.Errores
                    resultado.AgregarError([error])
                Next
            Next


            ' When no email went out, this message is added even if folders were attempted and
            ' each already reported its own error.
            If resultado.CorreosEnviados > 0 Then
                Console.WriteLine($"Procesamiento completado: {resultado.CorreosEnviados} correos enviados, {resultado.ArchivosAdjuntos} archivos adjuntos")
            Else
                resultado.AgregarError("No se encontraron directorios con archivos válidos para procesar")
            End If

            Return resultado

        Catch ex As Exception
            resultado.AgregarError($"Error general en EnviarCorreosPorRuta: {ex.Message}")
            Console.WriteLine($"Error general: {ex.Message}")
            Return resultado
        End Try
    End Function

    ''' <summary>
    ''' Handles one folder end to end and sends at most one email. Every failure after the name
    ''' check moves the folder to the errors subtree with a short reason, so after a call the folder
    ''' is normally no longer at rutaDoc. adjuntos lives outside the Try so the Catch can release
    ''' it.
    ''' </summary>
    Private Function ProcesarDirectorio(rutaDoc As String) As ResultadoEnvio
        Dim resultadoDirectorio As New ResultadoEnvio()
        Dim adjuntos As New List(Of Attachment)()

        Try
            Dim nombreDirectorio As String = Path.GetFileName(rutaDoc)

            ' Path.GetFileName returns an empty string for a path ending in a separator, such as
            ' "C:\Docs\". In that case the folder is left in place, unlike the later failures.
            If String.IsNullOrEmpty(nombreDirectorio) Then
                resultadoDirectorio.AgregarError($"No se pudo obtener nombre del directorio: {rutaDoc}")
                Return resultadoDirectorio
            End If

            Console.WriteLine($"Parseando nombre del directorio: {nombreDirectorio}")

            Dim infoDocumento As InfoDocumento = ParsearNombreDocumento(nombreDirectorio)

            If Not infoDocumento.EsValido Then
                resultadoDirectorio.AgregarError($"Formato de nombre incorrecto: {nombreDirectorio}")
                MoverDirectorioErrores(rutaDoc, "Formato incorrecto")
                Return resultadoDirectorio
            End If

            ' Tipo was upper-cased during parsing, so "pd" in a folder name matches the key "PD".
            If Not _configDocumentos.ContainsKey(infoDocumento.Tipo) Then
                resultadoDirectorio.AgregarError($"Tipo de documento no soportado: {infoDocumento.Tipo}")
                MoverDirectorioErrores(rutaDoc, $"Tipo no soportado: {infoDocumento.Tipo}")
                Return resultadoDirectorio
            End If

            Console.WriteLine($"Documento válido: Tipo={infoDocumento.Tipo}, Serie={infoDocumento.Serie}, Numero={infoDocumento.Numero}")

            ' Using disposes the message after the send. Its attachments are also tracked in
            ' adjuntos so they can be released explicitly before the folder move, while the
            ' message still exists.
            Using correo As New MailMessage()
                correo.SubjectEncoding = System.Text.Encoding.UTF8
                correo.IsBodyHtml = True
                correo.BodyEncoding = System.Text.Encoding.UTF8

                ' Filled by the sales and order lookups. It stays empty for DI, so the greeting
                ' falls back to "Cliente".
                Dim nombreCliente As String = ""
                If Not ObtenerDestinatarios(correo, infoDocumento, nombreCliente) Then
                    resultadoDirectorio.AgregarError("No se pudieron obtener destinatarios")
                    MoverDirectorioErrores(rutaDoc, "Sin destinatarios")
                    Return resultadoDirectorio
                End If

                ' A folder that passed TieneArchivosValidos can still yield zero here, for example
                ' when every matching file is empty. It then goes to errors.
                Dim adjuntosCount As Integer = AdjuntarArchivos(correo, rutaDoc, adjuntos)
                If adjuntosCount = 0 Then
                    resultadoDirectorio.AgregarError("No se encontraron archivos PDF/XML para adjuntar")
                    MoverDirectorioErrores(rutaDoc, "Sin archivos adjuntables")
                    Return resultadoDirectorio
                End If

                ' Subject, sender and body are set only after recipients and attachments succeed.
                ' This means the body's order lookups run only for folders that will be sent.
                ConfigurarCorreo(correo, infoDocumento, nombreCliente)

                Dim envioExitoso As Boolean = False
                ' The Finally releases the file handles whether or not the send succeeds, so the
                ' move in either branch below can relocate the files.
                Try
                    envioExitoso = EnviarCorreoSMTP(correo)
                Finally
                    LiberarAdjuntos(adjuntos)
                End Try

                ' On success the result counts exactly one email plus this folder's attachment
                ' count.
                If envioExitoso Then
                    resultadoDirectorio.CorreosEnviados = 1
                    resultadoDirectorio.ArchivosAdjuntos = adjuntosCount
                    resultadoDirectorio.TipoDocumento = infoDocumento.Tipo
                    resultadoDirectorio.Exitoso = True


                    ' A failed move after a successful send is reported as an error, but Exitoso
                    ' stays True and the email is still counted.
                    Dim movioDirectorio As Boolean = MoverDirectorioEnviado(rutaDoc, infoDocumento)

                    If movioDirectorio Then
                        Console.WriteLine($"Directorio movido exitosamente a enviados: {nombreDirectorio}")
                    Else
                        resultadoDirectorio.AgregarError("No se pudo mover el directorio a enviados")
                    End If

                    Console.WriteLine($"Correo enviado exitosamente: {infoDocumento.Tipo} {infoDocumento.Serie}-{infoDocumento.Numero}")
                Else
                    ' No detail from the SMTP failure is available, because EnviarCorreoSMTP
                    ' returns only a Boolean.
                    resultadoDirectorio.AgregarError("Error al enviar el correo")
                    MoverDirectorioErrores(rutaDoc, "Error en envío SMTP")
                End If

            End Using

        Catch ex As Exception
            ' Attachments are released before the move to errors, so the files are not held open
            ' during the move.
            resultadoDirectorio.AgregarError($"Error procesando directorio: {ex.Message}")
            Console.WriteLine($"Error procesando directorio {rutaDoc}: {ex.Message}")
            LiberarAdjuntos(adjuntos)
            MoverDirectorioErrores(rutaDoc, $"Excepción: {ex.Message}")
        End Try

        Return resultadoDirectorio
    End Function

    ''' <summary>
    ''' Adds each non-empty top-level file whose extension, lower-cased, is .pdf, .xml or .txt, so
    ''' "A.PDF" is attached. Each attachment goes both onto the message and into adjuntos, so the
    ''' caller can release them. A file that fails to attach is logged and skipped, and the returned
    ''' count covers only the ones added.
    ''' </summary>
    Private Function AdjuntarArchivos(correo As MailMessage,
                                  rutaDoc As String,
                                  ByRef adjuntos As List(Of Attachment)) As Integer
        Dim adjuntosCount As Integer = 0

        Try
            Dim archivos As String() = Directory.GetFiles(rutaDoc, "*.*", SearchOption.TopDirectoryOnly)

            For Each archivo As String In archivos
                Dim extension As String = Path.GetExtension(archivo).ToLower()
                Dim nombreArchivo As String = Path.GetFileName(archivo)

                ' This repeats the three extensions checked by TieneArchivosValidos. If the two
                ' lists differ, folders can be queued that never yield an attachment.
                If extension = ".pdf" OrElse extension = ".xml" OrElse extension = ".txt" Then
                    Try
                        Dim fileInfo As New FileInfo(archivo)
                        ' Zero-length files are skipped without an error.
                        If fileInfo.Exists AndAlso fileInfo.Length > 0 Then
                            Dim adjunto As New Attachment(archivo)
                            correo.Attachments.Add(adjunto)
                            adjuntos.Add(adjunto)
                            adjuntosCount += 1

                            Console.WriteLine($"Adjuntado: {nombreArchivo} ({fileInfo.Length} bytes)")
                        End If
                    Catch exFile As Exception
                        Console.WriteLine($"Error adjuntando archivo {nombreArchivo}: {exFile.Message}")
                    End Try
                End If
            Next

            Console.WriteLine($"Total archivos adjuntados: {adjuntosCount}")

        Catch ex As Exception
            Console.WriteLine($"Error general adjuntando archivos: {ex.Message}")
        End Try

        Return adjuntosCount
    End Function

    ''' <summary>
    ''' Disposes each attachment to close its file, then clears the list, so a second call on the
    ''' same list does nothing. A failure on one attachment is logged, and the rest are still
    ''' disposed.
    ''' </summary>
    Private Sub LiberarAdjuntos(adjuntos As List(Of Attachment))
        If adjuntos Is Nothing OrElse adjuntos.Count = 0 Then Return

        Console.WriteLine($"Liberando {adjuntos.Count} archivos adjuntos...")

        For Each adjunto As Attachment In adjuntos
            Try
                adjunto.Dispose()
                Console.WriteLine($"Archivo adjunto liberado: {adjunto.Name}")
            Catch ex As Exception
                Console.WriteLine($"Error liberando archivo adjunto {adjunto.Name}: {ex.Message}")
            End Try
        Next

        adjuntos.Clear()
    End Sub

    ''' <summary>
    ''' Moves a stale folder into _backlog_no_enviado under the sent path, without parsing or
    ''' sending it. On a name clash the time of day down to milliseconds is appended, e.g.
    ''' "X-01-F001-5_143015123". On any error it returns False and leaves the folder in place; the
    ''' caller ignores the result.
    ''' </summary>
    Private Function ArchivarBacklogSinEnviar(rutaOrigen As String) As Boolean
        Try
            Dim nombreDirectorio As String = Path.GetFileName(rutaOrigen)
            Dim carpetaBacklog As String = Path.Combine(_rutaEnviados, "_backlog_no_enviado")
            Directory.CreateDirectory(carpetaBacklog)
            Dim rutaBacklog As String = Path.Combine(carpetaBacklog, nombreDirectorio)
            If Directory.Exists(rutaBacklog) Then
                rutaBacklog = Path.Combine(carpetaBacklog, $"{nombreDirectorio}_{DateTime.Now:HHmmssfff}")
            End If
            Directory.Move(rutaOrigen, rutaBacklog)
            Console.WriteLine($"Backlog archivado SIN enviar: {nombreDirectorio}")
            Return True
        Catch ex As Exception
            Console.WriteLine($"No se pudo archivar backlog {rutaOrigen}: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Files a sent folder as sent path, then yyyyMMdd of the current day, then Tipo, then the
    ''' folder name. It first tries one Directory.Move; if that throws IOException, it creates the
    ''' target and moves the files one by one. It returns True once that file pass finishes, even if
    ''' some files were only copied or stayed behind.
    ''' </summary>
    Private Function MoverDirectorioEnviado(rutaOrigen As String, infoDocumento As InfoDocumento) As Boolean
        Dim intentos As Integer = 0
        Const MAX_INTENTOS As Integer = 3

        ' Only UnauthorizedAccessException and IOException that escape the body count as attempts,
        ' with waits of 500 ms and then 1000 ms between them. Any other exception returns False at
        ' once.
        While intentos < MAX_INTENTOS
            Try
                ' A 100 ms pause comes before every attempt, including the first.
                System.Threading.Thread.Sleep(100)

                Dim nombreDirectorio As String = Path.GetFileName(rutaOrigen)

                Dim fechaHoy As String = DateTime.Now.ToString("yyyyMMdd")
                Dim carpetaFecha As String = Path.Combine(_rutaEnviados, fechaHoy)
                Dim carpetaTipo As String = Path.Combine(carpetaFecha, infoDocumento.Tipo)

                Directory.CreateDirectory(carpetaTipo)

                Dim rutaDestino As String = Path.Combine(carpetaTipo, nombreDirectorio)

                ' On a name clash the time of day is appended, e.g. "X-01-F001-5" becomes
                ' "X-01-F001-5_143015". The suffix has only one-second precision.
                If Directory.Exists(rutaDestino) Then
                    Dim timestamp As String = DateTime.Now.ToString("HHmmss")
                    Dim nuevoNombre As String = $"{nombreDirectorio}_{timestamp}"
                    rutaDestino = Path.Combine(carpetaTipo, nuevoNombre)
                End If

                ' This check runs after the date and type folders are created. A missing origin
                ' therefore returns False and leaves those folders behind, possibly empty.
                If Not Directory.Exists(rutaOrigen) Then
                    Console.WriteLine($"Directorio origen no existe: {rutaOrigen}")
                    Return False
                End If

                ' Only IOException falls through to the per-file path. An
                ' UnauthorizedAccessException from this move goes to the outer retry instead.
                Try
                    Directory.Move(rutaOrigen, rutaDestino)
                    Console.WriteLine($"Directorio movido exitosamente a: {rutaDestino}")
                    Return True
                Catch ioEx As IOException
                    Console.WriteLine($"No se pudo mover directorio completo, intentando mover archivos individualmente: {ioEx.Message}")
                End Try

                ' Only top-level files are handled from here on; any subfolders of the origin stay
                ' where they are.
                Directory.CreateDirectory(rutaDestino)

                Dim archivos() As String = Directory.GetFiles(rutaOrigen, "*.*", SearchOption.TopDirectoryOnly)
                Dim archivosMovidos As Integer = 0

                For Each archivo As String In archivos
                    Dim nombreArchivo As String = Path.GetFileName(archivo)
                    Dim rutaDestinoArchivo As String = Path.Combine(rutaDestino, nombreArchivo)

                    Dim movidoExitoso As Boolean = False
                    ' Each file gets up to five tries, with waits of 200, 400, 600 and 800 ms
                    ' after the first four failures. Only IOException is retried here; other
                    ' exceptions leave the body and reach the outer handlers.
                    For i As Integer = 1 To 5
                        Try
                            File.Move(archivo, rutaDestinoArchivo)
                            movidoExitoso = True
                            archivosMovidos += 1
                            Console.WriteLine($"Archivo movido ({i} intento): {nombreArchivo}")
                            Exit For
                        Catch ioEx As IOException
                            Console.WriteLine($"Intento {i} fallado para {nombreArchivo}: {ioEx.Message}")
                            If i < 5 Then System.Threading.Thread.Sleep(200 * i)
                        End Try
                    Next

                    ' When moving fails, the file is copied with overwrite, and deleting the
                    ' original is tried up to three times with waits of 100 and 200 ms. The third
                    ' IOException from Delete is not filtered, so the exCopy handler catches it
                    ' and only logs it. A copied file never counts toward archivosMovidos.
                    If Not movidoExitoso Then
                        Try
                            File.Copy(archivo, rutaDestinoArchivo, True)
                            Console.WriteLine($"Archivo copiado (no movido): {nombreArchivo}")


                            For i As Integer = 1 To 3
                                Try
                                    File.Delete(archivo)
                                    Console.WriteLine($"Archivo original eliminado: {nombreArchivo}")
                                    Exit For
                                Catch ioEx As IOException When i < 3
                                    System.Threading.Thread.Sleep(100 * i)
                                End Try
                            Next

                        Catch exCopy As Exception
                            Console.WriteLine($"Error copiando archivo {nombreArchivo}: {exCopy.Message}")
                        End Try
                    End If
                Next

                ' The origin is deleted only if every file was moved rather than copied and it now
                ' holds no files or subfolders. A third IOException here escapes to the outer
                ' IOException handler and starts another whole attempt.
                If archivosMovidos = archivos.Length Then
                    For i As Integer = 1 To 3
                        Try
                            If Directory.Exists(rutaOrigen) AndAlso Directory.GetFiles(rutaOrigen).Length = 0 AndAlso Directory.GetDirectories(rutaOrigen).Length = 0 Then
                                Directory.Delete(rutaOrigen, False)
                                Console.WriteLine($"Directorio origen eliminado: {rutaOrigen}")
                            End If
                            Exit For
                        Catch ioEx As IOException When i < 3
                            System.Threading.Thread.Sleep(100 * i)
                        End Try
                    Next
                End If

                Console.WriteLine($"Directorio procesado: {archivosMovidos}/{archivos.Length} archivos movidos a: {rutaDestino}")
                ' Reached after the file pass no matter how many files moved; the log line shows
                ' the moved count against the total.
                Return True

            Catch ex As UnauthorizedAccessException
                Console.WriteLine($"Error de acceso no autorizado: {ex.Message}")
                intentos += 1
                If intentos < MAX_INTENTOS Then
                    System.Threading.Thread.Sleep(500 * intentos)
                End If
            Catch ioEx As IOException
                Console.WriteLine($"Error de E/S al mover directorio: {ioEx.Message}")
                intentos += 1
                If intentos < MAX_INTENTOS Then
                    System.Threading.Thread.Sleep(500 * intentos)
                End If
            Catch ex As Exception
                Console.WriteLine($"Error inesperado al mover directorio: {ex.Message}")
                Return False
            End Try
        End While

        Console.WriteLine($"No se pudo mover el directorio después de {MAX_INTENTOS} intentos: {rutaOrigen}")
        Return False
    End Function

    ''' <summary>
    ''' Moves a failed folder into Errores, then yyyyMMdd, under the sent path. If that move throws,
    ''' the folder is renamed in place with an _ERROR_yyyyMMdd_HHmmss suffix. If the rename also
    ''' fails, the folder stays as it is and the error is only logged.
    ''' </summary>
    Private Sub MoverDirectorioErrores(rutaOrigen As String, motivo As String)
        Try
            System.Threading.Thread.Sleep(100)

            Dim nombreDirectorio As String = Path.GetFileName(rutaOrigen)
            Dim carpetaErrores As String = Path.Combine(_rutaEnviados, "Errores", DateTime.Now.ToString("yyyyMMdd"))

            Directory.CreateDirectory(carpetaErrores)

            Dim timestamp As String = DateTime.Now.ToString("HHmmss")
            ' Math.Min keeps Substring within range for short reasons. Worked: "Formato
            ' incorrecto" (18 characters) stays whole and becomes "Formato_incorrecto". "Sin
            ' archivos adjuntables" (24) is cut to "Sin archivos adjunta" and becomes
            ' "Sin_archivos_adjunta".
            Dim nuevoNombre As String = $"{nombreDirectorio}_ERROR_{timestamp}_{motivo.Substring(0, Math.Min(20, motivo.Length)).Replace(" ", "_")}"
            Dim rutaDestino As String = Path.Combine(carpetaErrores, nuevoNombre)

            Directory.Move(rutaOrigen, rutaDestino)
            Console.WriteLine($"Directorio movido a errores: {rutaDestino}")

        Catch ex As Exception
            Console.WriteLine($"Error moviendo directorio a errores: {ex.Message}")

            Try
                Dim nombreError As String = $"{Path.GetFileName(rutaOrigen)}_ERROR_{DateTime.Now:yyyyMMdd_HHmmss}"
                ' The fallback name stays under the same parent folder as the original.
                Dim rutaError As String = Path.Combine(Directory.GetParent(rutaOrigen).FullName, nombreError)

                Directory.Move(rutaOrigen, rutaError)
                Console.WriteLine($"Directorio renombrado como error: {rutaError}")
            Catch ex2 As Exception
                Console.WriteLine($"No se pudo renombrar el directorio: {ex2.Message}")
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Counts top-level files matching the three patterns. A listing error, such as denied access,
    ''' is logged and treated as no files, so the folder is skipped rather than moved to errors.
    ''' </summary>
    Private Function TieneArchivosValidos(rutaDirectorio As String) As Boolean
        Try
            Dim archivosPDF() As String = Directory.GetFiles(rutaDirectorio, "*.pdf", SearchOption.TopDirectoryOnly)
            Dim archivosXML() As String = Directory.GetFiles(rutaDirectorio, "*.xml", SearchOption.TopDirectoryOnly)
            Dim archivosTXT() As String = Directory.GetFiles(rutaDirectorio, "*.txt", SearchOption.TopDirectoryOnly)

            Return (archivosPDF.Length + archivosXML.Length + archivosTXT.Length) > 0
        Catch ex As Exception
            Console.WriteLine($"Error verificando archivos en {rutaDirectorio}: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Chooses the recipient source by type code: sales-type documents use the sale, PD uses the
    ''' order, and DI uses only the BCC list. If the message then has no To and no Bcc address, the
    ''' first EMISOR address is added as To, and that alone decides the result. Worked: a sale row
    ''' with no valid addresses returns True, the fallback then runs, and if it finds nothing the
    ''' result becomes False and the folder goes to errors.
    ''' </summary>
    Private Function ObtenerDestinatarios(correo As MailMessage,
                                      infoDocumento As InfoDocumento,
                                      ByRef cliente As String) As Boolean
        Try
            Dim destinatariosAgregados As Boolean = False

            Select Case infoDocumento.Tipo
                Case "01", "03", "07", "08", "09", "RC", "RA"
                    destinatariosAgregados = ObtenerDestinatariosVenta(correo, infoDocumento, cliente)
                Case "PD"
                    destinatariosAgregados = ObtenerDestinatariosPedido(correo, infoDocumento, cliente)
                Case "DI"
                    destinatariosAgregados = ObtenerDestinatariosCierreCaja(correo)
                Case Else
                    destinatariosAgregados = AgregarDestinatarioPorDefecto(correo)
            End Select

            If correo.To.Count = 0 AndAlso correo.Bcc.Count = 0 Then
                destinatariosAgregados = AgregarDestinatarioPorDefecto(correo)
            End If

            Return destinatariosAgregados

        Catch ex As Exception
            Console.WriteLine($"Error obteniendo destinatarios: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the sale by type, by the last three characters of the series as terminal, and by the
    ''' number. For example, series "F001" with number "123" queries id_terminal "001" and id_venta
    ''' "123". Returns True whenever a row exists, even if no address was added. Returns False when
    ''' no row matches or a query throws. Only the first row is read.
    ''' </summary>
    Private Function ObtenerDestinatariosVenta(correo As MailMessage,
                                           infoDocumento As InfoDocumento,
                                           ByRef cliente As String) As Boolean
        Try
            Dim venId As String
            Dim cliId As String
            Dim sql As String = "SELECT id_vendedor, id_cliente FROM tbl_ventah WHERE tipdoc = @tipdoc AND id_terminal = @serie AND id_venta = @numero"

            Using cn As New MySqlConnection(_connectionString)
                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@tipdoc", infoDocumento.Tipo)
                    ' Right returns the whole series when it is shorter than three characters.
                    cmd.Parameters.AddWithValue("@serie", Right(infoDocumento.Serie, 3))
                    cmd.Parameters.AddWithValue("@numero", infoDocumento.Numero)

                    cn.Open()
                    Using dr As MySqlDataReader = cmd.ExecuteReader()
                        If dr.Read() Then
                            venId = dr("id_vendedor").ToString()
                            cliId = dr("id_cliente").ToString()

                            ' The vendor goes to Bcc and the client to To. Both helpers log and
                            ' swallow their own errors, so a failure in either still lets the BCC
                            ' list below be added.
                            ObtenerEmailVendedor(correo, venId)
                            ObtenerEmailCliente(correo, cliId, cliente)

                            If _configDocumentos.ContainsKey(infoDocumento.Tipo) Then
                                Dim tablaDestinatarios = _configDocumentos(infoDocumento.Tipo).TablaDestinatarios
                                AgregarDestinatariosBCC(correo, tablaDestinatarios)
                            End If

                            Return True
                        End If
                    End Using
                End Using
            End Using

            Return False

        Catch ex As Exception
            Console.WriteLine($"Error obteniendo destinatarios venta: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The LEFT JOIN keeps the order row when no client matches, and IFNULL turns a missing email
    ''' into an empty string, which ValidarEmail rejects. The PD BCC list is added whether or not an
    ''' order row was found. The result is True if a client address or at least one BCC address was
    ''' added.
    ''' </summary>
    Private Function ObtenerDestinatariosPedido(correo As MailMessage,
                                            infoDocumento As InfoDocumento,
                                            ByRef cliente As String) As Boolean
        Try

            Dim sql As String = "SELECT a.cliente, IFNULL(c.email,'') AS email  " &
                                  " FROM tbl_pedidoh a  " &
                                  " LEFT JOIN tbl_clientes c ON a.id_cliente = c.ruc " &
                                  " WHERE a.id_terminal = @serie AND a.id_venta = @numero"

            Using cn As New MySqlConnection(_connectionString)
                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@serie", Right(infoDocumento.Serie, 3))
                    cmd.Parameters.AddWithValue("@numero", infoDocumento.Numero.Replace(".pdf", ""))

                    cn.Open()
                    Using dr As MySqlDataReader = cmd.ExecuteReader()
                        If dr.Read() Then
                            cliente = dr("cliente").ToString()

                            Dim clienteEmail As String = dr("email").ToString()
                            If ValidarEmail(clienteEmail) Then
                                correo.To.Add(clienteEmail)
                                Console.WriteLine($"Email cliente pedido: {clienteEmail}")
                            Else
                                Console.WriteLine("Pedido sin email de cliente, solo se notificará a tbl_email.")
                            End If
                        End If
                    End Using
                End Using
            End Using

            Dim notificacionAgregada As Boolean = False

            If _configDocumentos.ContainsKey(infoDocumento.Tipo) Then
                Dim tablaDestinatarios = _configDocumentos(infoDocumento.Tipo).TablaDestinatarios
                notificacionAgregada = AgregarDestinatariosBCC(correo, tablaDestinatarios)
            End If


            Return correo.To.Count > 0 OrElse notificacionAgregada

        Catch ex As Exception
            Console.WriteLine($"Error obteniendo destinatarios pedido: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Cierre de Caja mail goes only to the BCC list from the column mapped for DI. If that list
    ''' adds nothing, this returns False and ObtenerDestinatarios falls back to the EMISOR address.
    ''' </summary>
    Private Function ObtenerDestinatariosCierreCaja(correo As MailMessage) As Boolean
        Try
            If _configDocumentos.ContainsKey("DI") Then
                Dim tablaDestinatarios = _configDocumentos("DI").TablaDestinatarios
                Return AgregarDestinatariosBCC(correo, tablaDestinatarios)
            End If

            Return False

        Catch ex As Exception
            Console.WriteLine($"Error obteniendo destinatarios cierre caja: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An empty vendor id skips the query. ExecuteScalar reads the first matching row's email;
    ''' null, DBNull or an invalid address adds nothing. Errors are only logged.
    ''' </summary>
    Private Sub ObtenerEmailVendedor(correo As MailMessage, venId As String)
        If String.IsNullOrEmpty(venId) Then Exit Sub

        Try
            Dim sql As String = "SELECT email FROM tbl_vendedores WHERE id = @id"

            Using cn As New MySqlConnection(_connectionString)
                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@id", venId)
                    cn.Open()

                    Dim resultado = cmd.ExecuteScalar()
                    If resultado IsNot Nothing AndAlso Not DBNull.Value.Equals(resultado) Then
                        Dim email As String = resultado.ToString()
                        If ValidarEmail(email) Then
                            correo.Bcc.Add(email)
                            Console.WriteLine($"Email vendedor agregado: {email}")
                        End If
                    End If
                End Using
            End Using

        Catch ex As Exception
            Console.WriteLine($"Error obteniendo email vendedor: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' The client name is taken from the first matching row even when its email is invalid, so the
    ''' greeting can still use the name. The address is added to To only when it is valid.
    ''' </summary>
    Private Sub ObtenerEmailCliente(correo As MailMessage, cliId As String, ByRef cliente As String)
        If String.IsNullOrEmpty(cliId) Then Exit Sub

        Try
            Dim sql As String = "SELECT email, Nombre FROM tbl_clientes WHERE ruc = @ruc"

            Using cn As New MySqlConnection(_connectionString)
                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@ruc", cliId)
                    cn.Open()

                    Using dr As MySqlDataReader = cmd.ExecuteReader()
                        If dr.Read() Then
                            Dim email As String = dr("email").ToString()
                            cliente = dr("Nombre").ToString()

                            If ValidarEmail(email) Then
                                correo.To.Add(email)
                                Console.WriteLine($"Email cliente agregado: {email}, Nombre: {cliente}")
                            End If
                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Console.WriteLine($"Error obteniendo email cliente: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' The column named by tipoDestinatarios is written into the SQL text. Every row with that
    ''' column equal to 1 and a valid email becomes a Bcc. Returns True if at least one was added.
    ''' On an error, addresses already added stay on the message, and the return value reflects
    ''' them.
    ''' </summary>
    Private Function AgregarDestinatariosBCC(correo As MailMessage,
                                         tipoDestinatarios As String) As Boolean
        Dim destinatariosAgregados As Boolean = False

        Try
            Dim sql As String = $"SELECT email FROM tbl_email WHERE {tipoDestinatarios} = 1"

            Using cn As New MySqlConnection(_connectionString)
                Using cmd As New MySqlCommand(sql, cn)
                    cn.Open()
                    Using dr As MySqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            Dim email As String = dr("email").ToString()
                            If ValidarEmail(email) Then
                                correo.Bcc.Add(email)
                                destinatariosAgregados = True
                                Console.WriteLine($"BCC agregado: {email}")
                            End If
                        End While
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Console.WriteLine($"Error agregando destinatarios BCC: {ex.Message}")
        End Try

        Return destinatariosAgregados
    End Function

    ''' <summary>
    ''' Only the first EMISOR row, as returned by ExecuteScalar, is used, and it is added as To.
    ''' Returns True only when that address is valid.
    ''' </summary>
    Private Function AgregarDestinatarioPorDefecto(correo As MailMessage) As Boolean
        Try
            Dim sql As String = "SELECT email FROM tbl_email WHERE tipo = 'EMISOR'"

            Using cn As New MySqlConnection(_connectionString)
                Using cmd As New MySqlCommand(sql, cn)
                    cn.Open()

                    Dim resultado = cmd.ExecuteScalar()
                    If resultado IsNot Nothing AndAlso Not DBNull.Value.Equals(resultado) Then
                        Dim email As String = resultado.ToString()
                        If ValidarEmail(email) Then
                            correo.To.Add(email)
                            Console.WriteLine($"Destinatario por defecto agregado: {email}")
                            Return True
                        End If
                    End If
                End Using
            End Using

        Catch ex As Exception
            Console.WriteLine($"Error agregando destinatario por defecto: {ex.Message}")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Subject and sender display name both use the type title followed by the first LongitudNumero
    ''' characters of the folder name. Worked: with 27, a 35-character folder name contributes its
    ''' first 27 characters, while a 20-character name is used whole. The sender address is always
    ''' the SMTP user, and the display name is prefixed with the company name.
    ''' </summary>
    Private Sub ConfigurarCorreo(correo As MailMessage,
                             infoDocumento As InfoDocumento,
                             cliente As String)
        If Not _configDocumentos.ContainsKey(infoDocumento.Tipo) Then Exit Sub


        Dim config = _configDocumentos(infoDocumento.Tipo)
        Dim numeroCorto As String

        If infoDocumento.NombreCompleto.Length >= config.LongitudNumero Then
            numeroCorto = infoDocumento.NombreCompleto.Substring(0, config.LongitudNumero)
        Else
            numeroCorto = infoDocumento.NombreCompleto
        End If


        correo.From = New MailAddress(_smtpUser, $"{_nombreEmpresa} - {config.Titulo} {numeroCorto}", System.Text.Encoding.UTF8)

        correo.Subject = $"{config.Titulo} {numeroCorto}"

        correo.Body = GenerarCuerpoCorreo(cliente, infoDocumento)
    End Sub

    ''' <summary>
    ''' Creates a new client for each message, using the constructor's credentials and a 30000 ms
    ''' (30 second) timeout. Any exception, including a timeout or an authentication failure,
    ''' returns False.
    ''' </summary>
    Private Function EnviarCorreoSMTP(correo As MailMessage) As Boolean
        Try
            Using smtp As New SmtpClient()
                smtp.Host = _smtpHost
                smtp.Port = _smtpPort
                smtp.EnableSsl = _smtpEnableSsl
                smtp.Credentials = New Net.NetworkCredential(_smtpUser, _smtpPassword)
                smtp.Timeout = 30000

                smtp.Send(correo)
                Return True
            End Using

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a report of a test connection: server, database, state, server version, the result of
    ''' VERSION() and the row count of tbl_empresa. It writes the report to the console in one
    ''' piece. Failures are written into the report instead of thrown, and a MySqlException also
    ''' adds its error number.
    ''' </summary>
    Public Sub ProbarConexionMySQL()
        Dim sb As New System.Text.StringBuilder()

        Try
            sb.AppendLine("=== PRUEBA DE CONEXIÓN MYSQL ===")
            sb.AppendLine($"Cadena de conexión: {_connectionString}")

            Using cn As New MySqlConnection(_connectionString)
                cn.Open()
                sb.AppendLine("✅ Conexión a MySQL exitosa")
                sb.AppendLine($"Servidor: {cn.DataSource}")
                sb.AppendLine($"Base de datos: {cn.Database}")
                sb.AppendLine($"Estado: {cn.State}")
                sb.AppendLine($"Versión del servidor: {cn.ServerVersion}")

                Using cmdVer As New MySqlCommand("SELECT VERSION()", cn)
                    Dim version As String = cmdVer.ExecuteScalar().ToString()
                    sb.AppendLine($"Versión MySQL: {version}")
                End Using

                Using cmdTest As New MySqlCommand("SELECT COUNT(*) FROM tbl_empresa", cn)
                    Dim count As Integer = Convert.ToInt32(cmdTest.ExecuteScalar())
                    sb.AppendLine($"Registros en tbl_empresa: {count}")
                End Using

                cn.Close()
                sb.AppendLine("✅ Conexión cerrada correctamente")
            End Using

        Catch ex As MySqlException
            sb.AppendLine($"❌ Error MySQL: {ex.Message}")
            sb.AppendLine($"Error Number: {ex.Number}")
            sb.AppendLine($"Source: {ex.Source}")
        Catch ex As Exception
            sb.AppendLine($"❌ Error: {ex.Message}")
            sb.AppendLine($"Tipo: {ex.GetType().Name}")
        End Try

        Console.WriteLine(sb.ToString())

    End Sub

    ''' <summary>
    ''' Reads NomComercial from the first row of tbl_empresa. Null, DBNull, no row or any error all
    ''' give "Empresa".
    ''' </summary>
    Private Function ObtenerNombreEmpresa() As String
        Try
            Dim sql As String = "SELECT NomComercial FROM tbl_empresa"

            Using cn As New MySqlConnection(_connectionString)
                Using cmd As New MySqlCommand(sql, cn)
                    cn.Open()
                    Dim resultado = cmd.ExecuteScalar()
                    If resultado IsNot Nothing AndAlso Not DBNull.Value.Equals(resultado) Then
                        Return resultado.ToString()
                    End If
                End Using
            End Using

        Catch ex As Exception
            Console.WriteLine($"Error obteniendo nombre de empresa: {ex.Message}")
        End Try

        Return "Empresa"
    End Function

    Private Function ValidarRuta(ruta As String) As Boolean
        Return Directory.Exists(ruta)
    End Function

    ''' <summary>
    ''' Splits the name on hyphens and needs at least four parts; the first part is ignored and any
    ''' past the fourth are dropped. Worked: "X-01-F001-00000123" gives Tipo "01", Serie "F001",
    ''' Numero "00000123", and "X-pd-P001-55.pdf" gives Tipo "PD" and Numero "55". Fewer than four
    ''' parts returns EsValido False with the other fields left Nothing.
    ''' </summary>
    Private Function ParsearNombreDocumento(nombre As String) As InfoDocumento
        Dim partes() As String = nombre.Split("-"c)

        If partes.Length < 4 Then
            Return New InfoDocumento With {.EsValido = False}
        End If

        Dim tipo As String = partes(1).ToUpper()
        Dim serie As String = partes(2)
        Dim numero As String = partes(3).Replace(".pdf", "").Replace(".xml", "")

        ' After ".pdf" and ".xml" are removed, everything from the first remaining dot is cut, so
        ' "55.txt" and "55.a.b" both become "55". A name like "X-01-F001-" gives an empty number
        ' but still counts as valid.
        If numero.Contains(".") Then
            numero = numero.Substring(0, numero.IndexOf("."))
        End If


        Return New InfoDocumento With {
        .NombreCompleto = nombre,
        .Tipo = tipo,
        .Serie = serie,
        .Numero = numero,
        .EsValido = True
    }
    End Function

    Private Function ValidarEmail(email As String) As Boolean
        If String.IsNullOrEmpty(email) Then Return False

        Try
            Dim addr As New MailAddress(email)
            Return addr.Address = email
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a fixed HTML layout with the company name, a greeting and a table of type, series and
    ''' number. For PD orders it can add a status badge and an amounts table. Values are inserted
    ''' into the HTML as given.
    ''' </summary>
    Private Function GenerarCuerpoCorreo(cliente As String, infoDocumento As InfoDocumento) As String
        Dim body As New System.Text.StringBuilder()

        body.AppendLine("<!DOCTYPE html>")
        body.AppendLine("<html lang='es'>")
        body.AppendLine("<head>")
        body.AppendLine("<meta charset='UTF-8'>")
        body.AppendLine("<title>Envío de Documento Electrónico</title>")
        body.AppendLine("</head>")

        body.AppendLine("<body style='margin:0;padding:0;background-color:#f4f6f8;font-family:Arial,Helvetica,sans-serif;'>")

        body.AppendLine("<table width='100%' cellpadding='0' cellspacing='0' style='background-color:#f4f6f8;'>")
        body.AppendLine("<tr><td align='center'>")

        body.AppendLine("<table width='600' cellpadding='0' cellspacing='0' style='background-color:#ffffff;border:1px solid #dddddd;'>")

        body.AppendLine("<tr>")
        body.AppendLine("<td style='padding:20px;background-color:#003366;color:#ffffff;text-align:center;'>")
        body.AppendLine($"<h2 style='margin:0;font-size:20px;'>{_nombreEmpresa}</h2>")
        body.AppendLine("<p style='margin:5px 0 0;font-size:13px;'>Envío de Documentos Electrónicos</p>")
        body.AppendLine("</td>")
        body.AppendLine("</tr>")

        body.AppendLine("<tr>")
        body.AppendLine("<td style='padding:30px;color:#333333;font-size:14px;'>")
        ' A blank or whitespace-only client name falls back to "Cliente".
        body.AppendLine($"<p>Estimado(a) <strong>{If(String.IsNullOrWhiteSpace(cliente), "Cliente", cliente)}</strong>,</p>")

        Dim estadoCliente As PerfilClienteHelper.EstadoCliente = Nothing
        Dim montos As PerfilClienteHelper.MontosPedido = Nothing
        ' Terminal and number come from Val, which reads leading digits: series "P001" gives "001"
        ' and then 1, and number "00000055" gives 55. If a helper call or CInt throws, values
        ' assigned before it are kept. For example, when RucClienteDePedido fails, montos is
        ' already set, so the amounts table still appears but no badge does.
        If infoDocumento.Tipo = "PD" Then
            Try
                Dim pedTer = CInt(Val(Right(infoDocumento.Serie, 3)))
                Dim pedVen = CInt(Val(infoDocumento.Numero.Replace(".pdf", "")))
                montos = PerfilClienteHelper.ObtenerMontosPedido(_connectionString, pedTer, pedVen)
                Dim ruc = PerfilClienteHelper.RucClienteDePedido(_connectionString, pedTer, pedVen)
                estadoCliente = PerfilClienteHelper.ObtenerEstadoCliente(_connectionString, ruc, pedTer, pedVen)
            Catch exP As Exception
                Console.WriteLine($"No se pudo componer el perfil del pedido: {exP.Message}")
            End Try
        End If
        ' The badge and its greeting line appear only when the status object exists and has a
        ' non-empty Tipo.
        If estadoCliente IsNot Nothing AndAlso estadoCliente.Tipo <> "" Then
            body.AppendLine("<p style='margin:14px 0;'>" &
                $"<span style='display:inline-block;padding:5px 12px;" &
                $"background-color:{estadoCliente.ColorHtml};color:#ffffff;font-size:12px;font-weight:bold;" &
                $"border-radius:3px;'>{estadoCliente.Etiqueta}</span></p>")
            body.AppendLine($"<p style='font-size:15px;color:#003366;margin:10px 0 18px;'>{estadoCliente.Saludo}</p>")
        End If

        body.AppendLine("<p>")
        body.AppendLine("Le informamos que su documento electrónico ha sido <strong>emitido correctamente</strong> y se adjunta a este correo.")
        body.AppendLine("</p>")

        body.AppendLine("<table width='100%' cellpadding='8' cellspacing='0' style='background-color:#f9fafb;border:1px solid #dddddd;margin:20px 0;'>")
        body.AppendLine("<tr>")
        body.AppendLine("<td width='40%'><strong>Tipo de Documento</strong></td>")
        body.AppendLine($"<td>{infoDocumento.Tipo}</td>")
        body.AppendLine("</tr>")
        body.AppendLine("<tr>")
        body.AppendLine("<td><strong>Serie</strong></td>")
        body.AppendLine($"<td>{infoDocumento.Serie}</td>")
        body.AppendLine("</tr>")
        body.AppendLine("<tr>")
        body.AppendLine("<td><strong>Número</strong></td>")
        body.AppendLine($"<td>{infoDocumento.Numero}</td>")
        body.AppendLine("</tr>")
        body.AppendLine("</table>")

        ' The amounts table needs montos.Hay to be set. The discount row appears only for a
        ' positive discount and is prefixed with a minus sign.
        If montos IsNot Nothing AndAlso montos.Hay Then
            body.AppendLine("<table width='100%' cellpadding='8' cellspacing='0' style='border:1px solid #dddddd;margin:20px 0;'>")
            body.AppendLine("<tr><td colspan='2' style='background-color:#003366;color:#ffffff;font-size:13px;'><strong>Detalle del importe</strong></td></tr>")
            body.AppendLine($"<tr><td width='60%'>Subtotal</td><td align='right'>{montos.Formatear(montos.Subtotal)}</td></tr>")
            If montos.Descuentos > 0 Then
                body.AppendLine("<tr><td style='color:#2e7d32;'>Descuento</td>" &
                            $"<td align='right' style='color:#2e7d32;'>- {montos.Formatear(montos.Descuentos)}</td></tr>")
            End If
            body.AppendLine($"<tr><td>Impuestos</td><td align='right'>{montos.Formatear(montos.Impuestos)}</td></tr>")
            body.AppendLine("<tr style='background-color:#f9fafb;'><td><strong>TOTAL</strong></td>" &
                        $"<td align='right'><strong style='font-size:16px;color:#003366;'>{montos.Formatear(montos.Total)}</strong></td></tr>")
            body.AppendLine("</table>")
        End If

        body.AppendLine("<p>")
        body.AppendLine("Ante cualquier consulta o inconveniente, puede comunicarse con nuestro equipo de atención.")
        body.AppendLine("</p>")

        body.AppendLine("<p style='margin-top:25px;'>")
        body.AppendLine("Atentamente,<br>")
        body.AppendLine($"<strong>{_nombreEmpresa}</strong>")
        body.AppendLine("</p>")

        body.AppendLine("</td>")
        body.AppendLine("</tr>")

        body.AppendLine("<tr>")
        body.AppendLine("<td style='padding:15px;text-align:center;font-size:11px;color:#777777;border-top:1px solid #dddddd;'>")
        body.AppendLine("<p style='margin:0;'>Este correo ha sido generado automáticamente. Por favor, no responda a este mensaje.</p>")
        body.AppendLine("</td>")
        body.AppendLine("</tr>")

        body.AppendLine("</table>")
        body.AppendLine("</td></tr>")
        body.AppendLine("</table>")

        body.AppendLine("</body>")
        body.AppendLine("</html>")

        Return body.ToString()
    End Function

    ''' <summary>
    ''' Holds the parts parsed from a folder name. When EsValido is False, only that flag is set.
    ''' </summary>
    Public Class InfoDocumento
        Public Property NombreCompleto As String
        Public Property Tipo As String
        Public Property Serie As String
        Public Property Numero As String
        Public Property EsValido As Boolean
    End Class

    ''' <summary>
    ''' Result for one folder, or from EnviarCorreosPorRuta the sum over all folders. Errores
    ''' returns the live list, so anything added to it directly also changes TieneErrores and the
    ''' summary.
    ''' </summary>
    Public Class ResultadoEnvio
        Public Property Exitoso As Boolean = False
        Public Property CorreosEnviados As Integer = 0
        Public Property ArchivosAdjuntos As Integer = 0
        Public Property TipoDocumento As String = ""
        Private ReadOnly _errores As List(Of String) = New List(Of String)()
        Public ReadOnly Property Errores As List(Of String)
            Get
                Return _errores
            End Get
        End Property

        Public Sub AgregarError(mensaje As String)
            _errores.Add(mensaje)
        End Sub

        Public ReadOnly Property TieneErrores As Boolean
            Get
                Return _errores.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Plain-text summary with errors numbered from 1. An empty TipoDocumento prints "N/A".
        ''' </summary>
        Public Function ObtenerResumen() As String
            Dim sb As New System.Text.StringBuilder()
            sb.AppendLine("=== RESUMEN DEL ENVÍO ===")
            sb.AppendLine($"Correos enviados exitosamente: {CorreosEnviados}")
            sb.AppendLine($"Archivos adjuntos totales: {ArchivosAdjuntos}")
            sb.AppendLine($"Tipo de documento: {If(String.IsNullOrEmpty(TipoDocumento), "N/A", TipoDocumento)}")
            sb.AppendLine($"Procesamiento exitoso: {If(Exitoso, "SÍ", "NO")}")
            sb.AppendLine($"Errores encontrados: {Errores.Count}")

            If Errores.Count > 0 Then
                sb.AppendLine("Detalle de errores:")
                For i As Integer = 0 To Errores.Count - 1
                    sb.AppendLine($"  {i + 1}. {Errores(i)}")
                Next
            End If

            Return sb.ToString()
        End Function
    End Class

End Class
