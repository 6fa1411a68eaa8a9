Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' Cliente HTTP de la API externa de WhatsApp usada para los AVISOS y para el resumen de
''' atención (CRM) del indicador. RalraLio sólo se comunica con estos servicios por la red.
'''
''' <b>Contrato de envío (hay que configurarlo en la API de WhatsApp):</b><br/>
''' - Petición: "POST" a la URL configurada con un cuerpo JSON construido con la
'''   plantilla de la clave "wa_aviso_plantilla". Por defecto:
'''   {"telefono":"{telefono9}","nombre":"{nombre}","ticket":"{ticket}"}
'''   Marcadores que se sustituyen: {telefono} (tal como se guardó), {telefono9} (sin
'''   código de país), {nombre} y {ticket}.
'''   La clave API viaja en la cabecera cuyo nombre esté en la clave "wa_aviso_cabecera"
'''   (por defecto "X-Api-Key").
''' - Respuesta: JSON con la forma {"ok": true|false, "mensaje": "..."}.
'''   · 200 + ok=true curso; 200 + ok=false rechazo (p. ej. teléfono no válido);
'''   · 200 + duplicado=true ya se envió hoy a ese teléfono; no se repite y se informa;
'''   · 429 demasiadas peticiones; · 401/403 clave rechazada; · 502 WhatsApp no confirmó.
''' </summary>
Public Module WhatsAppApiCliente

    ''' <summary>Plantilla por defecto del cuerpo JSON del aviso (clave wa_aviso_plantilla).</summary>
    Public Const PLANTILLA_DEFECTO As String =
        "{""telefono"":""{telefono9}"",""nombre"":""{nombre}"",""ticket"":""{ticket}""}"

    ' Cliente HTTP reutilizable (una única instancia durante la vida de la aplicación).
    Private ReadOnly _http As New HttpClient With {
        .Timeout = TimeSpan.FromMinutes(5)}

    ''' <summary>Deja sólo los dígitos de un teléfono escrito de cualquier manera.</summary>
    Public Function SoloDigitos(telefono As String) As String
        ' Null yields an empty string, so callers can chain this without checking.
        If telefono Is Nothing Then Return ""
        Dim sb As New StringBuilder
        For Each c As Char In telefono
            ' Only ASCII 0-9 are kept; other Unicode digits and every sign, space or '+' are
            ' dropped.
            If c >= "0"c AndAlso c <= "9"c Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Valida un teléfono de Perú ya en dígitos. Acepta 9 dígitos (celular que empieza
    ''' por 9) o 11 con el código de país 51 delante. Devuelve los 9 dígitos o "" si no
    ''' es válido.
    ''' </summary>
    Public Function CelularValido(digitos As String) As String
        If digitos Is Nothing Then Return ""
        ' Only an 11-digit value starting with 51 followed by 9 is reduced: "51987654321"
        ' gives "987654321". Other 11-digit values fall through and are rejected.
        If digitos.Length = 11 AndAlso digitos.StartsWith("519") Then digitos = digitos.Substring(2)
        ' The input must already be digits only; "+51 987 654 321" is rejected here and must
        ' pass through SoloDigitos first.
        If digitos.Length = 9 AndAlso digitos.StartsWith("9") Then Return digitos
        Return ""
    End Function

    ''' <summary>
    ''' Intenta reconocer el celular PERUANO que va suelto en un texto con otros datos
    ''' (p. ej. un campo direccion del XML que mezcla dirección y teléfono). Busca un
    ''' celular de 9 dígitos que empieza por 9, con separadores opcionales (espacio o
    ''' guion) y opcionalmente precedido del código de país (+51 / 51). No toma dígitos
    ''' que formen parte de una secuencia más larga. Devuelve los 9 dígitos del celular o "".
    ''' </summary>
    Public Function ExtraerCelular(texto As String) As String
        If String.IsNullOrWhiteSpace(texto) Then Return ""
        ' The look-behind and look-ahead stop a match inside a longer digit run, and group 1
        ' leaves out the country prefix. For "Av. Lima 123 - 987 654-321", group 1 is "987
        ' 654-321", which becomes "987654321".
        Dim m = System.Text.RegularExpressions.Regex.Match(
            texto,
            "(?<!\d)(?:\+?51[\s-]?)?(9\d{2}[\s-]?\d{3}[\s-]?\d{3})(?!\d)")
        If m.Success Then Return CelularValido(SoloDigitos(m.Groups(1).Value))
        Return ""
    End Function

    ''' <summary>
    ''' Normaliza un teléfono (tal como se guardó, con espacios, signos o el código de
    ''' país) a sus 9 dígitos locales (sin el 51 del código de país de Perú). Si no parece
    ''' un celular peruano válido, devuelve los dígitos tal cual para no perder información.
    ''' </summary>
    Public Function Telefono9(telefono As String) As String
        Dim d = SoloDigitos(telefono)
        ' "+51 987 654 321" gives "987654321". Any other length comes back as its bare digits,
        ' e.g. a 7-digit landline stays as is.
        If d.Length = 11 AndAlso d.StartsWith("51") Then Return d.Substring(2)
        If d.Length = 9 Then Return d
        Return d
    End Function

    ''' <summary>Escapa un texto para incluirlo entre comillas dentro de un cuerpo JSON.</summary>
    Public Function EscaparJson(s As String) As String
        If s Is Nothing Then Return ""
        Dim sb As New StringBuilder(s.Length + 8)
        For Each c As Char In s
            Select Case c
                ' The output is only valid between quotes, so the template must quote each
                ' placeholder.
                Case "\"c : sb.Append("\\")
                Case """"c : sb.Append("\""")
                Case ControlChars.Cr : sb.Append("\r")
                Case ControlChars.Lf : sb.Append("\n")
                Case ControlChars.Tab : sb.Append("\t")
                Case Else
                    If c < " "c Then
                        sb.Append("\u").Append(AscW(c).ToString("x4"))
                    Else
                        sb.Append(c)
                    End If
            End Select
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Construye el cuerpo JSON del aviso a partir de la plantilla (o la plantilla por
    ''' defecto si viene vacía), sustituyendo los marcadores y escapando los textos.
    ''' </summary>
    Public Function ConstruirCuerpo(plantilla As String, telefono As String,
                                    nombre As String, ticket As String) As String
        ' A blank template falls back to the default, so a cleared setting still produces a
        ' usable body.
        Dim moldeTxt = If(String.IsNullOrWhiteSpace(plantilla), PLANTILLA_DEFECTO, plantilla)
        Return moldeTxt _
            .Replace("{telefono9}", EscaparJson(Telefono9(telefono))) _
            .Replace("{telefono}", EscaparJson(telefono)) _
            .Replace("{nombre}", EscaparJson(nombre)) _
            .Replace("{ticket}", EscaparJson(ticket))
    End Function

    ''' <summary>Valida la URL configurada (https obligatorio; http sólo en bucle de prueba).</summary>
    Public Function ValidarUrl(url As String, Optional nombreClave As String = "wa_aviso_url") As String
        If String.IsNullOrWhiteSpace(url) Then
            Return "Falta configurar la URL de la API de WhatsApp (clave " & nombreClave & " en Configuración de APIs externas)."
        End If
        Dim uri As Uri = Nothing
        If Not Uri.TryCreate(url.Trim, UriKind.Absolute, uri) Then
            Return "La URL de la API de WhatsApp no es válida (clave " & nombreClave & ")."
        End If
        ' An empty string means valid; callers test Length > 0, so every failure must return a
        ' non-empty message.
        If uri.Scheme = Uri.UriSchemeHttps Then Return ""
        ' Plain http is accepted only for a loopback host such as localhost, so the key never
        ' leaves the machine unencrypted.
        If uri.Scheme = Uri.UriSchemeHttp AndAlso uri.IsLoopback Then Return ""
        Return "La URL de la API de WhatsApp debe empezar con https:// (la clave no debe viajar sin cifrar)."
    End Function

    ' Lee un entero tolerante (puede venir como número o como cadena). Nunca negativo.
    Private Function ComoEntero(t As JToken) As Integer
        If t Is Nothing Then Return 0
        Dim v As Integer = 0
        ' Booleans, nulls, objects and arrays read as 0. A float like 3.0 parses as 3, but 3.5
        ' fails and gives 0, as does any unparsable string.
        If t.Type = JTokenType.Integer OrElse t.Type = JTokenType.Float OrElse t.Type = JTokenType.String Then
            Integer.TryParse(Convert.ToString(t, Globalization.CultureInfo.InvariantCulture),
                             Globalization.NumberStyles.Any,
                             Globalization.CultureInfo.InvariantCulture, v)
        End If
        ' Negative counts are clamped to 0 so the indicator never shows a negative number.
        Return Math.Max(0, v)
    End Function

    ' Interpreta la respuesta HTTP del servicio de avisos (contrato descrito arriba).
    Private Sub InterpretarRespuesta(r As ResultadoAvisoApi, httpOk As Boolean, texto As String)
        ' A body cannot rescue a non-2xx status; it can only turn a 2xx into a rejection.
        Dim aceptado As Boolean = httpOk
        Dim detalleApi As String = ""
        Try
            If Not String.IsNullOrWhiteSpace(texto) Then
                Dim j = JObject.Parse(texto)
                ' "ok" wins over "success" when both exist, and only a real JSON false
                ' rejects; a string "false" is ignored.
                Dim okToken = If(j("ok"), j("success"))
                If okToken IsNot Nothing AndAlso okToken.Type = JTokenType.Boolean AndAlso
                   Not okToken.Value(Of Boolean)() Then
                    aceptado = False
                End If
                Dim dupToken = j("duplicado")
                If dupToken IsNot Nothing AndAlso dupToken.Type = JTokenType.Boolean Then
                    r.Duplicado = dupToken.Value(Of Boolean)()
                End If
                Dim incToken = j("incierto")
                If incToken IsNot Nothing AndAlso incToken.Type = JTokenType.Boolean Then
                    r.Incierto = incToken.Value(Of Boolean)()
                End If
                ' The keys are tried in this order, and the first non-blank string becomes the
                ' user-facing detail.
                For Each clave In New String() {"error", "mensaje", "message", "detalle"}
                    Dim t = j(clave)
                    If t IsNot Nothing AndAlso t.Type = JTokenType.String AndAlso t.ToString.Trim.Length > 0 Then
                        detalleApi = t.ToString.Trim
                        Exit For
                    End If
                Next
            End If
        Catch
            ' La respuesta no viene en JSON (p. ej. un error HTML del proxy): se usa el texto plano.
        End Try
        ' The detail is capped at 200 characters and the raw body at 300, with line breaks
        ' flattened so Detalle stays on one line.
        If detalleApi.Length > 200 Then detalleApi = detalleApi.Substring(0, 200)

        r.Ok = aceptado
        Dim bruto = If(texto, "")
        If bruto.Length > 300 Then bruto = bruto.Substring(0, 300)
        r.Detalle = "HTTP " & CStr(r.CodigoHttp) & " " & bruto.Replace(vbCr, " ").Replace(vbLf, " ")

        ' Un 502 (la pasarela cayó durante el envío) significa que no hay confirmación: el
        ' aviso pudo o no llegar al móvil. Se considera INCIERTO para no reenviar a ciegas.
        If r.CodigoHttp = 502 Then r.Incierto = True
        ' Incierto overrides ok=true, so an unconfirmed send is never reported as delivered.
        If r.Incierto Then
            aceptado = False
            r.Ok = False
        End If

        ' Duplicado only changes the message when the send was accepted; on a rejection the
        ' error wins.
        If aceptado AndAlso r.Duplicado Then
            r.Mensaje = "Este aviso ya se había enviado hoy a ese teléfono; no se repite."
        ElseIf aceptado Then
            r.Mensaje = If(detalleApi.Length > 0, detalleApi, "Aviso enviado.")
        ElseIf r.Incierto Then
            r.Mensaje = "WhatsApp no confirmó el envío: el aviso pudo salir o no. Revise la conversación del cliente en el CRM antes de volver a enviarlo."
        ElseIf r.CodigoHttp = 429 Then
            r.Mensaje = "Hay demasiadas solicitudes de aviso seguidas. Espere un momento e intente de nuevo."
        ElseIf r.CodigoHttp = 401 OrElse r.CodigoHttp = 403 Then
            r.Mensaje = "La API de WhatsApp rechazó la clave (HTTP " & CStr(r.CodigoHttp) & "). Revise la clave wa_aviso_clave."
        ElseIf r.CodigoHttp = 404 Then
            r.Mensaje = "No se encontró la API de WhatsApp (HTTP 404). Revise la URL wa_aviso_url."
        Else
            r.Mensaje = "La API de WhatsApp no pudo enviar el aviso" &
                        If(r.CodigoHttp > 0, " (HTTP " & CStr(r.CodigoHttp) & ")", "") &
                        If(detalleApi.Length > 0, ": " & detalleApi, ".")
        End If
    End Sub

#Region "Resumen de chats (CRM) — indicador de pendientes del Escritorio"

    ''' <summary>Resumen de atención de chats que devuelve el CRM para el indicador.</summary>
    Public Class ResumenChats
        Public Property Ok As Boolean
        Public Property Abiertas As Integer
        Public Property SinResponder As Integer
        Public Property SinAsignar As Integer
        Public Property Mensaje As String = ""
    End Class

    ''' <summary>
    ''' Consulta al CRM el resumen de atención del indicador: cuántos chats abiertos hay,
    ''' cuántos llevan la última palabra del cliente (sin responder) y cuántos están sin
    ''' asignar. Ruta: la clave "wa_chats_url" y la clave en cabecera "wa_chats_clave".
    ''' NUNCA lanza excepción: ante cualquier fallo devuelve Ok=False con el motivo en
    ''' Mensaje. Coste mínimo: un GET breve, sin reintentos.
    ''' </summary>
    Public Async Function ConsultarResumenChatsAsync(urlBase As String, clave As String,
                                                     timeoutSegundos As Integer) As Task(Of ResumenChats)
        Dim res As New ResumenChats()

        Try
            Dim motivoRuta As String = ValidarUrl(urlBase, "wa_chats_url")
            If motivoRuta.Length > 0 Then
                res.Mensaje = motivoRuta
                Return res
            End If

            ' 0 or less gives 15 s; other values are clamped to 5..60, e.g. 90 gives 60. The
            ' shared client's 5-minute Timeout is above this, so this token governs.
            Dim segundos As Integer = If(timeoutSegundos <= 0, 15,
                                         Math.Max(5, Math.Min(60, timeoutSegundos)))

            Try
                ' The Or adds TLS 1.2 without removing protocols already enabled. It is
                ' process-wide, and a failure is ignored so the request still goes out.
                ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or
                                                       SecurityProtocolType.Tls12
            Catch
            End Try

            ' The action is appended with "&" when a query already exists: "…/chats?x=1"
            ' becomes "…/chats?x=1&accion=resumen".
            Dim urlFinal As String =
                String.Concat(urlBase.Trim(),
                              If(urlBase.Contains("?"), "&", "?"), "accion=resumen")
            Using req As New HttpRequestMessage(HttpMethod.Get, urlFinal)
                If Not String.IsNullOrWhiteSpace(clave) Then
                    req.Headers.TryAddWithoutValidation("X-Api-Key", clave.Trim())
                End If

                Using cancel As New Threading.CancellationTokenSource(TimeSpan.FromSeconds(segundos))
                    Using resp = Await _http.SendAsync(req, cancel.Token).ConfigureAwait(False)
                        Dim texto = Await resp.Content.ReadAsStringAsync().ConfigureAwait(False)
                        Dim http = CInt(resp.StatusCode)
                        If http = 401 OrElse http = 403 Then
                            res.Mensaje = "El CRM rechazó la clave (HTTP " & CStr(http) & "). Revise wa_chats_clave."
                        ElseIf http = 429 Then
                            res.Mensaje = "El CRM recibió demasiadas consultas; se reintenta en un minuto."
                        ElseIf Not resp.IsSuccessStatusCode Then
                            res.Mensaje = "El CRM respondió HTTP " & CStr(http) & "."
                        Else
                            ' A non-object body throws here and ends up in the generic catch
                            ' as an unreadable response.
                            Dim j = JObject.Parse(texto)
                            Dim s As JObject = j
                            ' Counts are read from the top level, or from a nested "resumen"
                            ' object when the top level lacks sin_responder.
                            If j("sin_responder") Is Nothing AndAlso TypeOf j("resumen") Is JObject Then
                                s = CType(j("resumen"), JObject)
                            End If
                            res.Abiertas = ComoEntero(s("abiertas"))
                            res.SinResponder = ComoEntero(s("sin_responder"))
                            res.SinAsignar = ComoEntero(s("sin_asignar"))
                            res.Ok = True
                        End If
                    End Using
                End Using
            End Using
        Catch ex As OperationCanceledException
            res.Mensaje = "El CRM no respondió a tiempo."
        Catch ex As HttpRequestException
            res.Mensaje = "No se pudo conectar con el CRM."
        Catch ex As Exception
            res.Mensaje = "No se pudo leer la respuesta del CRM."
        End Try

        Return res
    End Function

#End Region

#Region "Envío de avisos"

    ''' <summary>
    ''' Envía un aviso por la API externa de WhatsApp. NUNCA lanza excepción: ante
    ''' cualquier fallo devuelve un <see cref="ResultadoAvisoApi"/> con Ok=False, el
    ''' código HTTP y un mensaje legible (evita repetir try/catch en los puntos de envío).
    ''' </summary>
    Public Async Function EnviarAsync(op As OpcionesAvisoApi,
                                      telefono As String, nombre As String, ticket As String) As Task(Of ResultadoAvisoApi)
        Dim res As New ResultadoAvisoApi()

        Try
            If op Is Nothing Then
                res.Mensaje = "No hay configuración de la API de WhatsApp."
                Return res
            End If

            Dim motivoUrl As String = ValidarUrl(op.Url, "wa_aviso_url")
            If motivoUrl.Length > 0 Then
                res.Mensaje = motivoUrl
                Return res
            End If

            ' A blank header name falls back to X-Api-Key, matching the default documented for
            ' wa_aviso_cabecera.
            Dim cabecera As String = If(String.IsNullOrWhiteSpace(op.Cabecera), "X-Api-Key", op.Cabecera.Trim())
            ' 0 or less gives 30 s; other values are clamped to 5..120, e.g. 3 gives 5 and 200
            ' gives 120.
            Dim segundos As Integer = If(op.TimeoutSegundos <= 0, 30, Math.Max(5, Math.Min(120, op.TimeoutSegundos)))
            Dim cuerpo As String = ConstruirCuerpo(op.Plantilla, telefono, nombre, ticket)

            Try
                ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or
                                                       SecurityProtocolType.Tls12
            Catch
            End Try

            Using req As New HttpRequestMessage(HttpMethod.Post, op.Url.Trim())
                ' With no key configured, the request is sent without any key header.
                If Not String.IsNullOrWhiteSpace(op.Clave) Then
                    ' TryAddWithoutValidation returns False for a header name it rejects, e.g.
                    ' one containing spaces; this stops before anything is sent.
                    If Not req.Headers.TryAddWithoutValidation(cabecera, op.Clave.Trim()) Then
                        res.Mensaje = "El nombre de la cabecera de la clave no es válido (clave wa_aviso_cabecera)."
                        Return res
                    End If
                End If
                req.Content = New StringContent(cuerpo, Encoding.UTF8, "application/json")

                Using cancel As New Threading.CancellationTokenSource(TimeSpan.FromSeconds(segundos))
                    Try
                        Using resp = Await _http.SendAsync(req, cancel.Token).ConfigureAwait(False)
                            Dim texto = Await resp.Content.ReadAsStringAsync().ConfigureAwait(False)
                            ' CodigoHttp must be set before InterpretarRespuesta, which reads
                            ' it for the 502, 429, 401/403 and 404 branches.
                            res.CodigoHttp = CInt(resp.StatusCode)
                            InterpretarRespuesta(res, resp.IsSuccessStatusCode, texto)
                        End Using
                    Catch ex As OperationCanceledException
                        res.Mensaje = "La API de WhatsApp no respondió en " & CStr(segundos) & " segundos. Intente de nuevo."
                        res.Detalle = "tiempo agotado (" & CStr(segundos) & " s)"
                    End Try
                End Using
            End Using
        Catch ex As HttpRequestException
            res.Mensaje = "No se pudo conectar con la API de WhatsApp. Revise la conexión a internet."
            res.Detalle = "HttpRequestException: " & ex.Message
        Catch ex As Exception
            res.Mensaje = "No se pudo enviar el aviso por WhatsApp: " & ex.Message
            res.Detalle = ex.GetType().Name & ": " & ex.Message
        End Try

        Return res
    End Function

#End Region

End Module
