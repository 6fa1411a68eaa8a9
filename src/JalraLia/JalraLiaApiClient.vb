Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Text.Json
Imports System.Text.Json.Serialization

Namespace JalraLia
Public Class JalraLiaApiClient

    Private Shared _instancia As JalraLiaApiClient
    Private ReadOnly _tokenService As JalraLiaTokenService

    ' ============================================================
    ' URLs — API GEM (api-cpe.sunat.gob.pe)
    ' ============================================================

    ' Producción
    Private Const URL_CONSULTACPE As String = "https://api-cpe.sunat.gob.pe/v1/contribuyente/consultacpe/comprobantes/"
    Private Const SCOPE_CONSULTACPE As String = "https://api-cpe.sunat.gob.pe/v1/contribuyente/consultacpe"
    Private Const URL_VALIDAR As String = "https://api.sunat.gob.pe/v1/contribuyente/contribuyentes/"
    Private Const SCOPE_VALIDAR As String = "https://api.sunat.gob.pe/v1/contribuyente/contribuyentes"


    ' Implementación Singleton Thread-Safe
    Private Shared ReadOnly _lock As New Object()

    Public Shared Function ObtenerInstancia() As JalraLiaApiClient
        ' The outer test avoids taking the lock on every call. The inner test stops two threads
        ' that both saw Nothing from creating two instances.
        If _instancia Is Nothing Then
            SyncLock _lock
                If _instancia Is Nothing Then
                    _instancia = New JalraLiaApiClient()
                End If
            End SyncLock
        End If
        Return _instancia
    End Function

    ''' <summary>
    ''' Limpia y resetea la instancia del singleton JalraLiaApiClient.
    ''' Se debe usar cuando el usuario se desloguea para forzar la recreación del objeto
    ''' y la recarga de configuración (especialmente ValidarSunat).
    ''' </summary>
    Public Shared Sub ResetearInstancia()
        ' This only clears the reference. Callers already holding the old instance keep using it
        ' and its token service.
        SyncLock _lock
            _instancia = Nothing
        End SyncLock
    End Sub

    ' Constructor privado para forzar el Singleton
    Private Sub New()
        ' The next instance after a reset starts with a new token service.
        _tokenService = New JalraLiaTokenService()

        ' Forzar TLS 1.2 para API SUNAT
        Try
            ' Or-ing keeps the protocols already enabled and adds TLS 1.2. This setting is
            ' process-wide, so it affects every HTTP call in the app, not only this client. The
            ' cast of 3072 is the numeric value of Tls12.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.ServicePointManager.SecurityProtocol Or
                System.Net.SecurityProtocolType.Tls12 Or
                CType(3072, System.Net.SecurityProtocolType) ' Tls12 explícito (.NET 4.6 safe)
        Catch
            ' If combining fails, only TLS 1.2 is set. A second failure is ignored and the
            ' existing protocols stay in effect.
            Try
                System.Net.ServicePointManager.SecurityProtocol = CType(3072, System.Net.SecurityProtocolType)
            Catch
                ' Si falla, continuar
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Calcula el dígito verificador (último dígito) para URLs de JALRALIA.
    '''   Pesos [2,3,4,5,6,7], suma alfanumérica, mod 11.
    '''   Si resultado=10 → 'A' (letra). Si resultado=11 → 0.
    ''' </summary>
    ''' <param name="ruc">RUC del emisor (11 dígitos)</param>
    ''' <param name="tipo">Tipo de comprobante (1 char)</param>
    ''' <param name="serie">Serie (4 chars)</param>
    ''' <param name="numero">Número (8 chars)</param>
    ''' <returns>Un carácter: dígito '0'-'9' o letra 'A'</returns>
    Private Shared Function CalcularDigitoVerificador(ruc As String, tipo As String,
                                                       serie As String, numero As String) As String
        Try
            Dim cadena As String = ruc & tipo & serie & numero
            Dim pesos() As Integer = {2, 3, 4, 5, 6, 7}
            Dim suma As Integer = 0
            Dim idx As Integer = 0

            ' Weights 2 to 7 are applied from the rightmost character leftward and repeat, so the
            ' seventh character from the right takes weight 2 again. Hyphens are not part of the
            ' string.
            For i As Integer = cadena.Length - 1 To 0 Step -1
                Dim c As Char = Char.ToUpper(cadena(i))
                Dim v As Integer
                If Char.IsDigit(c) Then
                    v = Integer.Parse(CStr(c))
                Else
                    ' After upper-casing, letters count as A=10, F=15 and so on up to Z=35. Any
                    ' other non-digit character gets its character code minus 55.
                    v = Asc(c) - 55 ' A=10…Z=35
                End If
                suma += v * pesos(idx Mod pesos.Length)
                idx += 1
            Next

            Dim mod11 As Integer = suma Mod 11
            ' Worked example: a sum of 100 gives 100 mod 11 = 1 and 11 - 1 = 10, so the digit is
            ' "A". A sum of 99 gives mod 0 and 11, which becomes "0". A sum of 101 gives mod 2 and
            ' digit "9".
            Dim vd As Integer = 11 - mod11
            If vd = 11 Then vd = 0
            If vd = 10 Then Return "A"
            Return vd.ToString()
        Catch
            ' Any exception yields "0" instead of failing the caller's query, so a check-digit
            ' variant is still built.
            Return "0" ' Fallback: retornar 0 si hay error
        End Try
    End Function

    ' ============================================================
    ' MODELOS — Deserialización JSON del API de SUNAT
    ' ============================================================

    ' --- Respuesta de /contribuyentes/{ruc} ---
    Friend Class ContribuyenteApiResponse
        ''' <summary>Razón social registrada en SUNAT.</summary>
        Public Property ddp_nombre As String
        ''' <summary>
        ''' Property names match the API's JSON field names exactly. System.Text.Json matches
        ''' case-sensitively by default, so a renamed property stays empty.
        ''' </summary>
        Public Property desc_estado As String
        Public Property desc_condicion As String
        Public Property ddp_ubigeo As String
        Public Property desc_dep As String
        Public Property desc_prov As String
        Public Property desc_dist As String
        Public Property ddp_dir_legal As String
    End Class

    ' --- Respuesta de /contribuyente/consultacpe/comprobantes/{RUC-TIPO-SERIE-NUMERO} ---
    Private Class ComprobanteApiResponse
        Public Property numRuc As String
        Public Property codComp As String
        Public Property numSerie As String
        Public Property numCpe As String
        Public Property estadoCpe As String
        Public Property condicion As String
        Public Property fecEmision As String
        ''' <summary>
        ''' System.Text.Json reads Decimal only from a JSON number by default. A quoted amount makes
        ''' deserialization throw, and an absent one gives 0.
        ''' </summary>
        Public Property mtoTotalCpe As Decimal
        Public Property numRucAdquiriente As String
        Public Property indCdrGenerado As Boolean
    End Class

    ' ============================================================
    ' DESCARGA XML — Modelo de respuesta del API SUNAT
    ' ============================================================

    ''' <summary>Respuesta del API para el endpoint descargaxml.</summary>
    Private Class DescargaXmlApiResponse
        ''' <summary>
        ''' arcCpe is Base64 text, and both the XML and CDR downloads decode it as UTF-8.
        ''' </summary>
        Public Property arcCpe As String        ' Base64 del XML
        Public Property fecEmision As String
        Public Property estadoCpe As String
    End Class

    ' --- Respuesta de la consulta CPE con montos y líneas ---
    Friend Class ConsultaCpeApiResponse
        Public Property numRucAdquiriente As String
        Public Property desRazonSocial As String
        Public Property fecEmision As String
        Public Property fecVencimiento As String
        Public Property codMoneda As String
        Public Property valTipCamb As Decimal
        Public Property mtoOperGravadas As Decimal
        Public Property mtoIGV As Decimal
        Public Property mtoImpVenta As Decimal
        Public Property indEstadoCpe As String
        ''' <summary>
        ''' This is Nothing when the response has no informacionItems.
        ''' </summary>
        Public Property informacionItems As List(Of ConsultaCpeItem)
    End Class

    ' --- Respuesta de la validación de comprobantes (success, message, data) ---
    Private Class ValidarComprobanteApiResponse
        Public Property success As Boolean
        Public Property message As String
        Public Property data As ValidarComprobanteData
    End Class

    Private Class ValidarComprobanteData
        Public Property estadoCp As String
        Public Property estadoRuc As String
        Public Property condDomiRuc As String
    End Class

    ' ============================================================
    ' DESCARGA XML — Descargar contenido XML del comprobante
    ' ============================================================

    ''' <summary>
    ''' Descarga el contenido XML de un comprobante y lo guarda en disco.
    ''' Consulta el API de JALRALIA para obtener el arcCpe (Base64),
    ''' lo decodifica y lo guarda como archivo XML en la carpeta destino.
    ''' Si carpetaDestino es Nothing, guarda en Application.StartupPath/XML_Sunat/.
    ''' </summary>
    Public Async Function DescargarXmlAArchivoAsync(rucEmisor As String, tipoDocumento As String,
                                                      serie As String, numero As String,
                                                      Optional carpetaDestino As String = Nothing) As Task(Of DescargaXmlResult)

        ' Llamar al método existente para obtener el XML
        Dim resultado = Await DescargarXmlAsync(rucEmisor, tipoDocumento, serie, numero)

        ' Download failures are returned unchanged, so nothing is written to disk.
        If Not resultado.Exitoso Then
            Return resultado
        End If

        ' Determinar carpeta destino
        Dim rutaBase As String
        Try
            ' Only Nothing selects the default folder. CreateDirectory does nothing if the folder
            ' already exists.
            rutaBase = If(carpetaDestino, IO.Path.Combine(Application.StartupPath, "XML_Sunat"))
            IO.Directory.CreateDirectory(rutaBase)

            Dim rutaArchivo = IO.Path.Combine(rutaBase, resultado.NombreArchivo)
            ' This overwrites any file with the same name. Encoding.UTF8 writes a byte order mark
            ' first.
            IO.File.WriteAllText(rutaArchivo, resultado.XmlContenido, System.Text.Encoding.UTF8)

            resultado.RutaArchivo = rutaArchivo
            Return resultado

        Catch exArchivo As Exception
            ' On a write failure the downloaded content is not returned, only this message.
            Return DescargaXmlResult.Fallido($"XML descargado pero no se pudo guardar: {exArchivo.Message}")
        End Try

    End Function

    ' ============================================================
    ' MÉTODO PÚBLICO — Consultar Comprobante (estados CPE)
    ' ============================================================

    ''' <summary>
    ''' Consulta el estado de un comprobante y la composición de montos y líneas.
    ''' Prueba las variantes de URL del API GEM hasta encontrar el comprobante.
    ''' </summary>
    Public Async Function ConsultarCpeAsync(rucEmisor As String, tipoDocumento As String, serie As String,
                                            numero As String) As Task(Of ConsultaCpeResult)
        Try
            Dim config = JalraLiaConfig.Cargar()
            Dim token = Await _tokenService.ObtenerTokenValidoAsync(config, SCOPE_CONSULTACPE)

            ' The number is normalised to exactly 8 characters: "225" becomes "00000225", and
            ' "123456789" keeps its last 8, "23456789". Extra leading characters are dropped
            ' silently.
            Dim numeroPadded As String = numero.Trim()
            If numeroPadded.Length > 8 Then
                numeroPadded = numeroPadded.Substring(numeroPadded.Length - 8)
            ElseIf numeroPadded.Length < 8 Then
                numeroPadded = numeroPadded.PadLeft(8, "0"c)
            End If

            ' Fetch JSON con variaciones automáticas de URL (con y sin dígito verificador)
            Dim resultadoConsulta = Await IntentarVariantesUrlAsync(config, token, rucEmisor, tipoDocumento, serie, numeroPadded)
            ' Item1 is Nothing only when every URL variant returned 404. Other HTTP errors throw
            ' out of the variant loop and land in the catches below.
            Dim json As String = resultadoConsulta.Item1
            Dim cpeConsultado As String = resultadoConsulta.Item2

            If json Is Nothing Then
                ' On a miss, cpeConsultado holds the check-digit form, so the message shows
                ' RUC-type-series-number-digit.
                Return ConsultaCpeResult.Fallido($"No se encontró el comprobante {cpeConsultado} en SUNAT.")
            End If

            ' This throws JsonException on malformed JSON or on a field whose JSON type does not
            ' fit. The general catch turns that into a failed result.
            Dim apiResponse As ConsultaCpeApiResponse = JsonSerializer.Deserialize(Of ConsultaCpeApiResponse)(json)

            If apiResponse Is Nothing Then
                Return ConsultaCpeResult.Fallido("No se pudo deserializar la respuesta de la API GEM.")
            End If

            Return ConsultaCpeResult.Exito(apiResponse)

        Catch ex As System.Net.Http.HttpRequestException
            Return ConsultaCpeResult.Fallido($"Error de conexión con SUNAT: {ex.Message}")
        Catch ex As Exception
            Return ConsultaCpeResult.Fallido(ex.Message)
        End Try
    End Function

    ' ============================================================
    ' MÉTODO PÚBLICO — Descargar XML de comprobante
    ' ============================================================

    ''' <summary>
    ''' Descarga el contenido XML de un comprobante desde el API de JALRALIA.
    ''' NOTA: Requiere autorización SOL con scope para el endpoint descargaxml.
    ''' El RUC debe tener activada la opción de SUNAT Operaciones en Línea.
    ''' </summary>
    Public Async Function DescargarXmlCpeAsync(rucEmisor As String, tipoDocumento As String, serie As String,
                                               numero As String) As Task(Of DescargaXmlResult)
        Try
            Dim config = JalraLiaConfig.Cargar()
            Dim token = Await _tokenService.ObtenerTokenValidoAsync(config, SCOPE_CONSULTACPE)

            Dim numeroPadded As String = numero.Trim()
            If numeroPadded.Length > 8 Then
                numeroPadded = numeroPadded.Substring(numeroPadded.Length - 8)
            ElseIf numeroPadded.Length < 8 Then
                numeroPadded = numeroPadded.PadLeft(8, "0"c)
            End If

            ' VARIACIONES QUE EXIGEN "-00000000"
            Dim resultadoDescarga = Await IntentarVariantesUrlAsync(config, token, rucEmisor, tipoDocumento, serie, numeroPadded, "-00000000")
            Dim json As String = resultadoDescarga.Item1
            ' The file name uses the padded number, so the same document always maps to the same
            ' name.
            Dim nombreArchivo As String = $"{rucEmisor}-{tipoDocumento}-{serie}-{numeroPadded}.xml"

            If json Is Nothing Then
                ' This is thrown rather than returned, and the general catch below converts it to
                ' a failed result with this message.
                Throw New Exception($"No se encontró ninguna variante de URL (con o sin dígito verificador) para descargar el XML del comprobante {serie}-{numeroPadded}.")
            End If

            Dim descargaResponse As DescargaXmlApiResponse = JsonSerializer.Deserialize(Of DescargaXmlApiResponse)(json)
            If descargaResponse Is Nothing Then
                Return DescargaXmlResult.Fallido("No se pudo deserializar la respuesta del API GEM.")
            End If

            ' A null arcCpe or invalid Base64 throws here and becomes a failed result through the
            ' general catch.
            Dim xmlBytes As Byte() = Convert.FromBase64String(descargaResponse.arcCpe)
            Dim xmlContenido As String = System.Text.Encoding.UTF8.GetString(xmlBytes)

            Return DescargaXmlResult.Exito(xmlContenido, nombreArchivo, descargaResponse.estadoCpe, descargaResponse.fecEmision)

        Catch ex As System.Net.Http.HttpRequestException
            Return DescargaXmlResult.Fallido($"Error de conexión con SUNAT: {ex.Message}")
        Catch ex As Exception
            Return DescargaXmlResult.Fallido(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Descarga el contenido del Constancia de Recepción (CDR) de un comprobante desde el API de JALRALIA.
    ''' </summary>
    Public Async Function DescargarCdrCpeAsync(rucEmisor As String, tipoDocumento As String, serie As String,
                                               numero As String) As Task(Of DescargaXmlResult)
        Try
            Dim config = JalraLiaConfig.Cargar()
            Dim token = Await _tokenService.ObtenerTokenValidoAsync(config, SCOPE_CONSULTACPE)

            Dim numeroPadded As String = numero.Trim()
            If numeroPadded.Length > 8 Then
                numeroPadded = numeroPadded.Substring(numeroPadded.Length - 8)
            ElseIf numeroPadded.Length < 8 Then
                numeroPadded = numeroPadded.PadLeft(8, "0"c)
            End If

            ' VARIACIONES QUE EXIGEN "-00000000"
            Dim resultadoDescarga = Await IntentarVariantesUrlAsync(config, token, rucEmisor, tipoDocumento, serie, numeroPadded, "-00000000")
            Dim json As String = resultadoDescarga.Item1
            ' El nombre del archivo lleva el prefijo "R" (Constancia de Recepción o CDR)
            Dim nombreArchivo As String = $"R-{rucEmisor}-{tipoDocumento}-{serie}-{numeroPadded}.xml"

            If json Is Nothing Then
                Throw New Exception($"No se encontró ninguna variante de URL (con o sin dígito verificador) para descargar el CDR del comprobante {serie}-{numeroPadded}.")
            End If

            ' This uses the same response shape as the XML download: the CDR content arrives as
            ' Base64 in arcCpe.
            Dim descargaResponse As DescargaXmlApiResponse = JsonSerializer.Deserialize(Of DescargaXmlApiResponse)(json)
            If descargaResponse Is Nothing Then
                Return DescargaXmlResult.Fallido("No se pudo deserializar la respuesta del API GEM para el CDR.")
            End If

            Dim xmlBytes As Byte() = Convert.FromBase64String(descargaResponse.arcCpe)
            Dim xmlContenido As String = System.Text.Encoding.UTF8.GetString(xmlBytes)

            Return DescargaXmlResult.Exito(xmlContenido, nombreArchivo, descargaResponse.estadoCpe, descargaResponse.fecEmision)

        Catch ex As System.Net.Http.HttpRequestException
            Return DescargaXmlResult.Fallido($"Error de conexión con SUNAT: {ex.Message}")
        Catch ex As Exception
            Return DescargaXmlResult.Fallido(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Validación OFICIAL de comprobantes SUNAT mediante API-REST GEM.
    ''' Endpoint: POST /v1/contribuyente/contribuyentes/{RUC}/validarcomprobante
    ''' Reemplaza al SOAP legacy de SUNAT (verificarComprobante).
    ''' </summary>
    Public Async Function ValidarComprobanteOficialAsync(rucEmisor As String, codComp As String, serie As String,
                                                          numero As String, fechaEmision As String,
                                                          monto As Decimal) As Task(Of ComprobanteResult)
        Try
            Dim config = JalraLiaConfig.Cargar()
            Dim token = Await _tokenService.ObtenerTokenValidoAsync(config, SCOPE_VALIDAR)

            Dim url As String = URL_VALIDAR & rucEmisor & "/validarcomprobante"
            ' Invariant culture with "0.00" turns 1234.5 into "1234.50" regardless of the PC's
            ' regional settings, which could otherwise use a comma separator.
            Dim montoTexto As String = monto.ToString("0.00", Globalization.CultureInfo.InvariantCulture)
            ' Anonymous type property names are serialized as written, so they must match the
            ' API's field names exactly.
            Dim cuerpo = New With {
                .numRuc = rucEmisor,
                .codComp = codComp,
                .numeroSerie = serie,
                .numero = numero,
                .fechaEmision = fechaEmision,
                .monto = montoTexto
            }

            ' This returns Nothing on 404. Deserialize then throws on the null input, and the
            ' exception is rethrown to the caller.
            Dim json As String = Await EjecutarPostJsonAsync(config, token, url, JsonSerializer.Serialize(cuerpo))

            ' Deserializar respuesta (campos: success, message, data.estadoCp)
            Dim apiResp As ValidarComprobanteApiResponse = JsonSerializer.Deserialize(Of ValidarComprobanteApiResponse)(json)
            Dim estadoCp As String = If(apiResp?.data?.estadoCp, "")
            ' Uses the same estadoCp element as ConsultarComprobanteAsync, so callers parsing
            ' XmlRespuesta read the state the same way from either path. success renders as "True"
            ' or "False".
            Dim xmlResp As String = $"<apiResponse><success>{If(apiResp?.success, False)}</success><message>{If(apiResp?.message, "")}</message><estadoCp>{estadoCp}</estadoCp><estadoRuc>{If(apiResp?.data?.estadoRuc, "")}</estadoRuc><condDomiRuc>{If(apiResp?.data?.condDomiRuc, "")}</condDomiRuc></apiResponse>"

            Dim result As New ComprobanteResult()
            ' Estado is always Valido once a response is parsed. The document's SUNAT state
            ' travels in EstadoSUNAT.
            result.Estado = ComprobanteEstado.Valido
            result.EstadoSUNAT = estadoCp
            ' API Validación no retorna datos completos del receptor ni detalles, se usan valores base genéricos
            result.EmisorRUC = rucEmisor
            result.EmisorRazonSocial = ""
            result.ReceptorRUC = ""
            result.ReceptorRazonSocial = ""
            result.FechaEmision = fechaEmision
            result.TipoComprobante = codComp
            result.Serie = serie
            result.Numero = numero
            result.Monto = monto
            result.Mensaje = If(apiResp?.message, "")
            result.XmlRespuesta = xmlResp

            Return result

        Catch ex As System.Net.Http.HttpRequestException
            ' Unlike the other public methods, this one throws instead of returning a failed
            ' result, so callers must catch.
            Throw New Exception($"Algo salió mal con la conexión a SUNAT, intente nuevamente en unos segundos. Consulta manualmente desde SUNAT SOL en {URL_VALIDAR}.", ex)
        Catch ex As Exception
            ' Rethrow keeps the original stack trace.
            Throw
        End Try
    End Function

    ' ============================================================
    ' HELPER — POST a JALRALIA con renovación automática de token
    '
    ' Si el usuario aún no autorizó el scope en SUNAT SOL → 401.
    ' Este helper detecta 401, renueva el token
    ' y reintenta automáticamente UNA vez.
    ' ============================================================

    ''' <summary>
    ''' Ejecuta un POST a la URL de JALRALIA.
    ''' Si recibe 401 renueva el token y reintenta.
    ''' </summary>
    Private Async Function EjecutarPostJsonAsync(config As JalraLiaConfig, token As String,
                                                  url As String, json As String) As Task(Of String)
        Dim httpCliente As HttpClient
        url = config.UrlServicio(url)

        httpCliente = New HttpClient()
        ' A new client is created per call and disposed in Finally. The 45 s timeout applies to
        ' each request, so with the 401 retry a call can take about 90 s.
        httpCliente.Timeout = TimeSpan.FromSeconds(45)

        Try

            ' Primer intento con el token actual
            httpCliente.DefaultRequestHeaders.Authorization = _
                New AuthenticationHeaderValue("Bearer", token)

            Dim requestContent = New StringContent(json, Encoding.UTF8, "application/json")
            Dim response = Await httpCliente.PostAsync(url, requestContent)

            ' ── Si 401 → renovar token y reintentar ──────────────
            If response.StatusCode = HttpStatusCode.Unauthorized Then
                ' A single renewal and retry happens here. A second 401 falls through to the
                ' non-success check and throws.
                _tokenService.InvalidarToken()
                token = Await _tokenService.RenovarTokenExtranetAsync(config, SCOPE_VALIDAR)

                httpCliente.DefaultRequestHeaders.Authorization = _
                    New AuthenticationHeaderValue("Bearer", token)

                ' A new content object is built because HttpClient on .NET Framework disposes
                ' request content after sending it.
                requestContent = New StringContent(json, Encoding.UTF8, "application/json")
                response = Await httpCliente.PostAsync(url, requestContent)
            End If

            ' The body is read before the status checks so an error message can include it.
            Dim respuesta = Await response.Content.ReadAsStringAsync()

            ' HTTP 404 → RUC o comprobante no registrado en SUNAT
            If response.StatusCode = HttpStatusCode.NotFound Then
                Return Nothing
            End If

            If Not response.IsSuccessStatusCode Then
                ' Example message: "HTTP 500: <body>", or the reason phrase when the body is
                ' blank.
                Throw New Exception($"HTTP {CInt(response.StatusCode)}: {If(String.IsNullOrWhiteSpace(respuesta), response.ReasonPhrase, respuesta)}")
            End If

            Return respuesta

        Finally
            If httpCliente IsNot Nothing Then httpCliente.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Intenta las variantes de URL (con y sin dígito verificador, con y sin RUC de la empresa)
    ''' para apuntar a JALRALIA.
    ''' Retorna una tupla (Json, Cpe) en caso de éxito o (Nothing, Cpe con dígito) si todas dan 404.
    ''' </summary>
    Private Async Function IntentarVariantesUrlAsync(config As JalraLiaConfig, token As String,
                                                      rucEmisor As String, tipoDocumento As String,
                                                      serie As String, numeroPadded As String,
                                                      Optional sufijo As String = "") As Task(Of (Json As String, Cpe As String))

        ' A blank or whitespace RUC becomes "", so the last two variants then contain
        ' "comprobantes//" in their path.
        Dim rucDeclaracionesEmpresa As String = If(String.IsNullOrWhiteSpace(Declaraciones.RucdeEmpresa), "", Declaraciones.RucdeEmpresa)
        Dim dv As String = CalcularDigitoVerificador(rucEmisor, tipoDocumento, serie, numeroPadded)

        ' Example: RUC 20123456789, type 01, series F001 and number 00000225 give
        ' "20123456789-01-F001-00000225". The second form appends "-" and the check digit.
        Dim numFull As String = String.Format("{0}-{1}-{2}-{3}", rucEmisor, tipoDocumento, serie, numeroPadded)
        Dim numWithDv As String = String.Format("{0}-{1}-{2}-{3}-{4}", rucEmisor, tipoDocumento, serie, numeroPadded, dv)

        ' Order matters: the first variant that does not return 404 wins. Plain forms are tried
        ' before check-digit forms, and direct paths before company-RUC paths. Any non-404 error
        ' throws and skips the remaining variants.
        Dim variantsUrl As (Url As String, Cpe As String)() = {
            (URL_CONSULTACPE & numFull & sufijo, numFull),
            (URL_CONSULTACPE & numWithDv & sufijo, numWithDv),
            (URL_CONSULTACPE & rucDeclaracionesEmpresa & "/" & numFull & sufijo, numFull),
            (URL_CONSULTACPE & rucDeclaracionesEmpresa & "/" & numWithDv & sufijo, numWithDv)
        }

        For Each variante In variantsUrl
            System.Diagnostics.Debug.WriteLine($"[ConsultaCPE] Intentando: {variante.Url}")
            ' Up to four GETs, each with its own transient retries. Every variant starts with the
            ' token passed in here.
            Dim json = Await EjecutarGetAsync(config, token, variante.Url)
            If json IsNot Nothing Then
                System.Diagnostics.Debug.WriteLine($"[ConsultaCPE] ✓ OK con: {variante.Url}")
                Return (json, variante.Cpe)
            End If
        Next

        ' Todas fallaron
        Return (Nothing, numWithDv)
    End Function


    ''' <summary>
    ''' Ejecuta un GET a la URL de JALRALIA.
    ''' Si recibe 401 renueva el token y reintenta.
    ''' </summary>
    Private Async Function EjecutarGetAsync(config As JalraLiaConfig, token As String,
                                             url As String) As Task(Of String)
        Dim httpCliente As HttpClient
        url = config.UrlServicio(url)

        httpCliente = New HttpClient()
        httpCliente.Timeout = TimeSpan.FromSeconds(45)

        Try
            httpCliente.DefaultRequestHeaders.Authorization = _
            New AuthenticationHeaderValue("Bearer", token)
            httpCliente.DefaultRequestHeaders.Accept.Add(
            New MediaTypeWithQualityHeaderValue("application/json"))

            ' Retry manual para transitorios
            Dim response As HttpResponseMessage = Nothing
            ' Only connection errors and timeouts (TaskCanceledException) are retried, waiting 500
            ' ms and then 1000 ms. HTTP error statuses are not retried here. response stays
            ' Nothing while GetAsync throws, and after the third failure the last exception is
            ' rethrown.
            For intento = 1 To 3
                Dim exIntento As Exception = Nothing
                Try
                    response = Await httpCliente.GetAsync(url)
                Catch exReq As HttpRequestException
                    exIntento = exReq
                Catch exTimeout As TaskCanceledException
                    exIntento = exTimeout
                End Try

                If response IsNot Nothing Then Exit For
                If intento = 3 Then Throw exIntento
                Await Task.Delay(500 * intento)
            Next

            ' There is one renewal and one plain GET. This retry has no transient handling, and a
            ' second 401 throws below.
            If response.StatusCode = HttpStatusCode.Unauthorized Then
                _tokenService.InvalidarToken()
                token = Await _tokenService.RenovarTokenAsync(config, Nothing)

                httpCliente.DefaultRequestHeaders.Authorization = _
                    New AuthenticationHeaderValue("Bearer", token)
                response = Await httpCliente.GetAsync(url)
            End If

            Dim respuesta = Await response.Content.ReadAsStringAsync()
            Dim httpStatus As Integer = CInt(response.StatusCode)
            Debug.WriteLine($"[JALRALIA] URL: {url}")
            ' Debug output is emitted only in builds with DEBUG defined, and it includes the full
            ' response body.
            Debug.WriteLine($"[JALRALIA] HTTP {httpStatus}: {respuesta}")

            ' 404 is the "not found" signal the variant loop and callers rely on, so it must
            ' return Nothing rather than throw.
            If response.StatusCode = HttpStatusCode.NotFound Then
                Return Nothing
            End If

            If Not response.IsSuccessStatusCode Then
                Dim textoError As String = If(String.IsNullOrWhiteSpace(respuesta), response.ReasonPhrase, respuesta)
                Throw New Exception($"HTTP {httpStatus}: {textoError}")
            End If

            Return respuesta
        Finally
            If httpCliente IsNot Nothing Then httpCliente.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Consulta los detalles de un contribuyente por su RUC en SUNAT.
    ''' Endpoint: https://api.sunat.gob.pe/v1/contribuyente/contribuyentes/{RUC}
    ''' </summary>
    Public Async Function ConsultarContribuyenteAsync(ruc As String) As Task(Of ContribuyenteResult)
        Try
            Dim config = JalraLiaConfig.Cargar()
            Dim token = Await _tokenService.ObtenerTokenValidoAsync(config, SCOPE_VALIDAR)

            ' Only the RUC is trimmed. A 404 returns Nothing, and deserialization then throws,
            ' giving a failed result with that exception's message.
            Dim url = $"{URL_VALIDAR}{ruc.Trim()}"
            Dim json = Await EjecutarGetAsync(config, token, url)

            Dim apiResponse As ContribuyenteApiResponse = JsonSerializer.Deserialize(Of ContribuyenteApiResponse)(json)
            Return ContribuyenteResult.Exito(apiResponse)
        Catch ex As HttpRequestException
            Return ContribuyenteResult.Fallido($"Error de conexión con SUNAT: {ex.Message}")
        Catch ex As Exception
            Return ContribuyenteResult.Fallido(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Verifica si un comprobante fue realmente emitido por SUNAT.
    ''' ENDPOINT OFICIAL API-REST GEM (reemplaza SOAP legacy de SUNAT).
    ''' </summary>
    Public Async Function ConsultarComprobanteAsync(rucEmisor As String, tipoDocumento As String, serie As String,
                                                     numero As String) As Task(Of ComprobanteResult)
        Try
            Dim config = JalraLiaConfig.Cargar()
            Dim token = Await _tokenService.ObtenerTokenValidoAsync(config, SCOPE_CONSULTACPE)

            ' ============================================================
            ' NUMERO DEL COMPROBANTE
            ' NO modificar: el usuario ingresa el número exacto que aparece
            ' en el comprobante (ej. 10 para B002-10, 225 para F008-225)
            ' ============================================================
            Dim numeroPadded As String = numero.Trim()

            ' Unlike the other lookups, the number is not padded and only this single URL is
            ' tried, with no check-digit or company-RUC variant.
            Dim url = $"{URL_CONSULTACPE}{rucEmisor}-{tipoDocumento}-{serie}-{numeroPadded}"
            Dim json As String = Await EjecutarGetAsync(config, token, url)

            ' HTTP 404 → RUC o comprobante no registrado en SUNAT
            If json Is Nothing Then
                Return ComprobanteResult.ComprobanteFallido(tipoDocumento, serie, numero,
                    "No existe el comprobante de pago en los registros.")
            End If

            Dim apiResponse As ComprobanteApiResponse =
                JsonSerializer.Deserialize(Of ComprobanteApiResponse)(json)

            ' This is empty when the response lacks estadoCpe.
            Dim estado As String = If(apiResponse?.estadoCpe, "")

            ' Construir XML sintético para preservar el parseo del formulario
            Dim xmlResp As String = $"<apiResponse>" &
                                    $"<estadoCp>{estado}</estadoCp>" &
                                    $"<numRuc>{If(apiResponse?.numRuc, "")}</numRuc>" &
                                    $"<fecEmision>{If(apiResponse?.fecEmision, "")}</fecEmision>" &
                                    $"<condicion>{If(apiResponse?.condicion, "")}</condicion>" &
                                    $"</apiResponse>"

            Dim resultado As New ComprobanteResult()
            ' Estado is always Valido when a response arrives. The actual state is in EstadoSUNAT,
            ' and Mensaje holds condicion.
            resultado.Estado = ComprobanteEstado.Valido
            resultado.EstadoSUNAT = estado
            resultado.EmisorRUC = If(apiResponse?.numRuc, rucEmisor)
            resultado.EmisorRazonSocial = ""
            resultado.ReceptorRUC = If(apiResponse?.numRucAdquiriente, "")
            resultado.ReceptorRazonSocial = ""
            resultado.FechaEmision = If(apiResponse?.fecEmision, "")
            resultado.TipoComprobante = tipoDocumento
            resultado.Serie = serie
            resultado.Numero = numero
            ' A missing amount deserializes as 0, and 0 is also used when the response itself is
            ' null.
            resultado.Monto = If(apiResponse?.mtoTotalCpe, 0D)
            resultado.Mensaje = If(apiResponse?.condicion, "")
            resultado.XmlRespuesta = xmlResp

            Return resultado

        Catch ex As HttpRequestException
            Return ComprobanteResult.ComprobanteFallido(tipoDocumento, serie, numero,
                $"Error de conexión con SUNAT: {ex.Message}")
        Catch ex As Exception
            Return ComprobanteResult.ComprobanteFallido(tipoDocumento, serie, numero, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Descarga el contenido XML de un comprobante desde el API de JALRALIA
    ''' y lo decodifica desde Base64.
    ''' </summary>
    Public Async Function DescargarXmlAsync(rucEmisor As String, tipoDocumento As String, serie As String,
                                            numero As String) As Task(Of DescargaXmlResult)
        Try
            Dim config = JalraLiaConfig.Cargar()
            Dim token = Await _tokenService.ObtenerTokenValidoAsync(config, SCOPE_CONSULTACPE)

            Dim numeroPadded As String = numero.Trim()
            If numeroPadded.Length > 8 Then
                numeroPadded = numeroPadded.Substring(numeroPadded.Length - 8)
            ElseIf numeroPadded.Length < 8 Then
                numeroPadded = numeroPadded.PadLeft(8, "0"c)
            End If

            ' This is a single direct URL on the descargaxml endpoint, with no check-digit, suffix
            ' or company-RUC variants.
            Dim url As String = $"https://api-cpe.sunat.gob.pe/v1/contribuyente/consultacpe/descargaxml/{rucEmisor}-{tipoDocumento}-{serie}-{numeroPadded}"
            Dim json As String = Await EjecutarGetAsync(config, token, url)

            If json Is Nothing Then
                Return DescargaXmlResult.Fallido($"No se encontró el XML del comprobante {serie}-{numeroPadded} en SUNAT.")
            End If

            Dim descargaResponse As DescargaXmlApiResponse = JsonSerializer.Deserialize(Of DescargaXmlApiResponse)(json)
            If descargaResponse Is Nothing Then
                Return DescargaXmlResult.Fallido("No se pudo deserializar la respuesta del API GEM.")
            End If

            Dim xmlBytes As Byte() = Convert.FromBase64String(descargaResponse.arcCpe)
            Dim xmlContenido As String = System.Text.Encoding.UTF8.GetString(xmlBytes)

            Return DescargaXmlResult.Exito(xmlContenido, $"{rucEmisor}-{tipoDocumento}-{serie}-{numeroPadded}.xml",
                                                                         descargaResponse.estadoCpe, descargaResponse.fecEmision)

        Catch ex As System.Net.Http.HttpRequestException
            Return DescargaXmlResult.Fallido($"Error de conexión con SUNAT: {ex.Message}")
        Catch ex As Exception
            Return DescargaXmlResult.Fallido(ex.Message)
        End Try
    End Function

End Class
End Namespace
