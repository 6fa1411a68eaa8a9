Imports System.Net
Imports System.IO
Imports System.Text

''' <summary>
''' Envía errores del EXE al visor central.
'''
''' Diseña para NUNCA impactar el flujo de la app:
'''  • Disparo en hilo background (Task.Run) — la UI no se congela.
'''  • Timeout 8 s — si el servidor cae, ni nos enteramos.
'''  • Dedup en memoria 10 min — evita tormenta de envíos idénticos.
'''  • Todo envuelto en Try/Catch — nunca propaga excepciones.
''' </summary>
Public Module TelemetriaHelper

    ' Endpoint centralizado.
    Private Const Endpoint As String = "https://telemetry.example/api/telemetria/index.php"
    ' Token compartido por todos los clientes.
    Private Const TokenIngesta As String = "YOUR_INGEST_TOKEN"
    Private Const VentanaDedupeMin As Integer = 10

    Private ReadOnly _ultimoEnvio As New Concurrent.ConcurrentDictionary(Of String, DateTime)()

    ''' <summary>API pública. Encola un evento; cualquier fallo en el envío
    ''' queda atrapado acá adentro. NO devuelve nada.</summary>
    Public Sub Reportar(ByVal tipo As String, ByVal contexto As String, ByVal mensaje As String, Optional ByVal detalle As String = "")
        Try
            ' Dedup en memoria: mismo (contexto|mensaje) no se manda más de
            ' una vez cada VentanaDedupeMin minutos.
            Dim key As String = (contexto & "|" & mensaje).ToLowerInvariant()
            Dim ahora As DateTime = DateTime.UtcNow
            Dim prev As DateTime
            ' The window is measured in UTC from the last stored time. With a 10-minute window, a
            ' report at 12:00 suppresses one at 12:09:59, but one at 12:10 is sent.
            If _ultimoEnvio.TryGetValue(key, prev) AndAlso (ahora - prev).TotalMinutes < VentanaDedupeMin Then
                Return
            End If
            ' The timestamp is stored before the send, so a report whose send fails still
            ' suppresses repeats for the whole window.
            _ultimoEnvio(key) = ahora

            ' The payload is built on the caller's thread, so user and connection data are read
            ' when the error happens. Only the HTTP call runs on the pool.
            Dim payload As String = ArmarJson(tipo, contexto, mensaje, detalle)

            Task.Run(Sub() EnviarSilencioso(payload))
        Catch
            ' No dejamos que un fallo de telemetría rompa nada del consumidor.
        End Try
    End Sub

    ''' <summary>Sobrecarga conveniente para atrapar excepciones.</summary>
    Public Sub ReportarError(ByVal contexto As String, ByVal ex As Exception, Optional ByVal extra As String = "")
        If ex Is Nothing Then Return
        Dim detalle As String = ex.ToString()
        If Not String.IsNullOrEmpty(extra) Then detalle = extra & vbLf & detalle
        Reportar("ERROR", contexto, ex.Message, detalle)
    End Sub

    ' ─────────────────────────── privados ───────────────────────────

    Private Function ArmarJson(ByVal tipo As String, ByVal contexto As String, ByVal mensaje As String, ByVal detalle As String) As String
        ' Datos contextuales que ya conocemos acá.
        Dim dbext As String = ""
        Dim usuario As String = ""
        Dim version As String = ""
        Dim equipo As String = ""

        ' Each field gets its own Try, so one failure leaves only that field empty.
        Try
            dbext = DbNombreDe(DatabaseHelper.ConnectionString)
        Catch
        End Try

        Try
            usuario = IdentidadSesion.UsuarioActual
        Catch
        End Try

        Try
            version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Catch
        End Try

        Try
            equipo = Environment.MachineName
        Catch
        End Try

        Dim sb As New StringBuilder()
        sb.Append("{")
        sb.Append(Par("origen", "EXE")).Append(",")
        sb.Append(Par("tipo", If(tipo, "ERROR"))).Append(",")
        sb.Append(Par("empresa", dbext)).Append(",")
        sb.Append(Par("usuario", usuario)).Append(",")
        sb.Append(Par("version", version)).Append(",")
        sb.Append(Par("equipo", equipo)).Append(",")
        sb.Append(Par("contexto", contexto)).Append(",")
        sb.Append(Par("mensaje", mensaje)).Append(",")
        sb.Append(Par("detalle", detalle)).Append(",")
        ' Local time with no offset.
        sb.Append(Par("ocurrido_en", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")))
        sb.Append("}")
        Return sb.ToString()
    End Function

    Private Function Par(ByVal k As String, ByVal v As String) As String
        Return """" & k & """:""" & EscJson(If(v, "")) & """"
    End Function

    Private Function EscJson(ByVal s As String) As String
        Dim sb As New StringBuilder()
        For Each c As Char In s
            Select Case c
                Case """"c : sb.Append("\""")
                Case "\"c : sb.Append("\\")
                Case ControlChars.Lf : sb.Append("\n")
                Case ControlChars.Cr : sb.Append("\r")
                Case ControlChars.Tab : sb.Append("\t")
                Case Else
                    If c < " "c Then
                        sb.Append("\u").Append(AscW(c).ToString("x4"))
                    Else
                        sb.Append(c)
                    End If
            End Select
        Next
        Return sb.ToString()
    End Function

    Private Function DbNombreDe(ByVal cs As String) As String
        If String.IsNullOrEmpty(cs) Then Return ""
        Dim partes() As String = cs.Split(";"c)
        For Each p As String In partes
            ' The split limit of 2 keeps any later '=' inside the value, so "Password=a=b" gives
            ' "a=b".
            Dim kv() As String = p.Split(New Char() {"="c}, 2)
            If kv.Length = 2 Then
                Dim k As String = kv(0).Trim().ToLowerInvariant()
                ' Both keyword synonyms are accepted, and the first match wins. If neither is
                ' present, the result is "".
                If k = "database" OrElse k = "initial catalog" Then
                    Return kv(1).Trim()
                End If
            End If
        Next
        Return ""
    End Function

    Private Sub EnviarSilencioso(ByVal payload As String)
        Try
            Try
                ' The Or adds TLS 1.2 without dropping protocols that are already enabled. This
                ' setting applies to the whole process.
                ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            Catch
            End Try
            Dim req As HttpWebRequest = CType(WebRequest.Create(Endpoint), HttpWebRequest)
            req.Method = "POST"
            req.ContentType = "application/json"
            req.Headers("Authorization") = "Bearer " & TokenIngesta
            req.Timeout = 8000
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(payload)
            req.ContentLength = bytes.Length
            Using reqStream As Stream = req.GetRequestStream()
                reqStream.Write(bytes, 0, bytes.Length)
            End Using
            ' Disposing the response frees the connection. A non-2xx status throws WebException,
            ' which the Catch below swallows.
            Using resp As WebResponse = req.GetResponse()
                ' descartamos respuesta
            End Using
        Catch
            ' tragamos. La telemetría nunca debe tirar la app.
        End Try
    End Sub

End Module
