' Looks up a RUC number (11 characters) or a DNI number (8 characters) over HTTP and turns the
' JSON reply into a result object that carries either the data or an error message. Each public
' lookup first tries the v2 endpoint with a bearer token from the configuration table. If that
' yields no successful result, it falls back to the v1 endpoint without a token. Both the base
' address and the token are re-read from the database on every lookup, each with a fallback when
' the read fails. Both go through one lazily created shared HttpClient.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading.Tasks
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json.Linq

Public Class RucApiClient

    ''' <summary>
    ''' Backing field for Http: created on first access and reused by every request afterwards, so
    ''' the 20-second timeout applies to all calls.
    ''' </summary>
    Private Shared _http As HttpClient
    Private Shared ReadOnly Property Http As HttpClient
        Get
            If _http Is Nothing Then
                _http = New HttpClient() With {.Timeout = TimeSpan.FromSeconds(20)}
            End If
            Return _http
        End Get
    End Property

    ''' <summary>
    ''' Result of a RUC lookup; when Exitoso is False only MensajeError is filled and every other
    ''' property keeps its default.
    ''' </summary>
    Public Class RucInfo
        Public Property Exitoso As Boolean
        Public Property Ruc As String
        Public Property RazonSocial As String
        Public Property DireccionFiscal As String
        Public Property DireccionCompleta As String
        Public Property Estado As String
        Public Property Condicion As String
        Public Property Distrito As String
        Public Property Provincia As String
        Public Property Departamento As String
        Public Property Ubigeo As String
        Public Property EsActivo As Boolean
        Public Property MensajeError As String

        Public Shared Function Fallido(msg As String) As RucInfo
            Return New RucInfo With {.Exitoso = False, .MensajeError = msg}
        End Function
    End Class

    ''' <summary>
    ''' Only the length is checked, not that the characters are digits, so "2010012345X" passes. Any
    ''' exception or unsuccessful parse on the token path is swallowed and control falls to the v1
    ''' call, so callers only ever see errors from the second attempt.
    ''' </summary>
    Public Shared Async Function ConsultarAsync(ruc As String) As Task(Of RucInfo)
        If String.IsNullOrWhiteSpace(ruc) OrElse ruc.Length <> 11 Then
            Return RucInfo.Fallido("El RUC debe tener 11 dígitos.")
        End If

        Dim token As String = LeerTokenConfigurado()

        ' A missing, null or blank token row skips the v2 attempt entirely.
        If Not String.IsNullOrWhiteSpace(token) Then
            Dim cuerpo As String = Nothing
            Try
                cuerpo = Await LlamarAsync($"{BaseUrl()}/v2/sunat/ruc?numero={ruc}", token)
                If Not String.IsNullOrEmpty(cuerpo) Then
                    Dim r = Parsear(cuerpo, ruc)
                    If r.Exitoso Then Return r
                End If
            Catch v3Ex As Exception
                ' no relanzamos — dejamos caer al fallback
            End Try
        End If

        Try
            Dim cuerpo As String = Await LlamarAsync($"{BaseUrl()}/v1/ruc?numero={ruc}", Nothing)
            ' LlamarAsync returns Nothing for any non-success status code, which ends up here.
            If String.IsNullOrEmpty(cuerpo) Then Return RucInfo.Fallido("Sin respuesta del servidor.")
            Return Parsear(cuerpo, ruc)

        Catch ex As Exception
            ' Network failures and timeouts on the v1 call become a failed result instead of
            ' propagating to the caller.
            Return RucInfo.Fallido("Error al consultar RUC: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Result of a DNI lookup; on failure only MensajeError is set.
    ''' </summary>
    Public Class DniInfo
        Public Property Exitoso As Boolean
        Public Property Dni As String
        Public Property NombreCompleto As String
        Public Property MensajeError As String

        Public Shared Function Fallido(msg As String) As DniInfo
            Return New DniInfo With {.Exitoso = False, .MensajeError = msg}
        End Function
    End Class

    Public Shared Async Function ConsultarDniAsync(dni As String) As Task(Of DniInfo)
        ' Unlike ConsultarAsync, a Nothing input is tolerated and surrounding spaces are trimmed,
        ' so " 12345678 " is accepted as "12345678"; digits are not checked.
        Dim d As String = If(dni, "").Trim()
        If d.Length <> 8 Then Return DniInfo.Fallido("El DNI debe tener 8 dígitos.")

        Dim token As String = LeerTokenConfigurado()

        If Not String.IsNullOrWhiteSpace(token) Then
            Dim cuerpo As String = Nothing
            Try
                cuerpo = Await LlamarAsync($"{BaseUrl()}/v2/reniec/dni?numero={d}", token)
                If Not String.IsNullOrEmpty(cuerpo) Then
                    Dim r = ParsearDni(cuerpo, d)
                    If r.Exitoso Then Return r
                End If
            Catch v2Ex As Exception
            End Try
        End If

        Try
            Dim cuerpo As String = Await LlamarAsync($"{BaseUrl()}/v1/dni?numero={d}", Nothing)
            ' Reached on a non-success status from the unauthenticated call.
            If String.IsNullOrEmpty(cuerpo) Then Return DniInfo.Fallido("Sin respuesta del servidor (puede ser el límite de consultas sin token de apis.net.pe).")
            Return ParsearDni(cuerpo, d)
        Catch ex As Exception
            Return DniInfo.Fallido("Error al consultar DNI: " & ex.Message)
        End Try
    End Function

    Private Shared Function ParsearDni(json As String, dni As String) As DniInfo
        Try
            Dim o As JObject = JObject.Parse(json)
            ' A full-name field wins. Otherwise the name is assembled as paternal surname,
            ' maternal surname, given names, skipping blanks: apellidoPaterno "X", no maternal
            ' surname and nombres "Y" give "X Y".
            Dim nombre As String = ValorCualquiera(o, "nombreCompleto", "nombre")

            If String.IsNullOrWhiteSpace(nombre) Then
                Dim nombres As String = ValorCualquiera(o, "nombres")
                Dim ap As String = ValorCualquiera(o, "apellidoPaterno", "apellido_paterno")
                Dim am As String = ValorCualquiera(o, "apellidoMaterno", "apellido_materno")
                Dim partes As New List(Of String)
                If Not String.IsNullOrWhiteSpace(ap) Then partes.Add(ap)
                If Not String.IsNullOrWhiteSpace(am) Then partes.Add(am)
                If Not String.IsNullOrWhiteSpace(nombres) Then partes.Add(nombres)
                nombre = String.Join(" ", partes).Trim()
            End If

            If String.IsNullOrWhiteSpace(nombre) Then Return DniInfo.Fallido("La respuesta no trae el nombre.")

            Return New DniInfo With {.Exitoso = True, .Dni = dni, .NombreCompleto = nombre.Trim()}
        Catch ex As Exception
            ' Malformed JSON, or a top-level array that JObject.Parse rejects, lands here.
            Return DniInfo.Fallido("Respuesta no reconocida: " & ex.Message)
        End Try
    End Function

    Private Shared Function Parsear(json As String, ruc As String) As RucInfo
        Try
            Dim o As JObject = JObject.Parse(json)
            ' Keys are tried in order, so razon_social wins over nombre when both are present; the
            ' single address value is copied into both address properties below.
            Dim razon As String = ValorCualquiera(o, "razon_social", "nombre", "razonSocial")
            Dim dir As String = ValorCualquiera(o, "direccion", "direccionCompleta")
            Dim estado As String = ValorCualquiera(o, "estado")
            Dim condicion As String = ValorCualquiera(o, "condicion")
            Dim depto As String = ValorCualquiera(o, "departamento")
            Dim prov As String = ValorCualquiera(o, "provincia")
            Dim dist As String = ValorCualquiera(o, "distrito")
            Dim ubigeo As String = ValorCualquiera(o, "ubigeo", "ubigeo_sunat")

            ' The business name is the only required field; every other field may come back as "".
            If String.IsNullOrWhiteSpace(razon) Then Return RucInfo.Fallido("Respuesta sin razón social.")

            ' EsActivo compares estado upper-cased against "ACTIVO", so "activo" counts but
            ' "ACTIVO " with a trailing space does not.
            Return New RucInfo With {
                .Exitoso = True,
                .Ruc = ruc,
                .RazonSocial = razon,
                .DireccionFiscal = dir,
                .DireccionCompleta = dir,
                .Estado = estado,
                .Condicion = condicion,
                .Distrito = dist,
                .Provincia = prov,
                .Departamento = depto,
                .Ubigeo = ubigeo,
                .EsActivo = (estado IsNot Nothing AndAlso estado.ToUpper() = "ACTIVO")
            }
        Catch ex As Exception
            Return RucInfo.Fallido("Respuesta no reconocida: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first listed key that is present with a non-null value. An empty-string value
    ''' still counts as present and stops the search before later aliases. Non-string tokens come
    ''' back as their ToString text. If no key matches, the result is "", never Nothing.
    ''' </summary>
    Private Shared Function ValorCualquiera(o As JObject, ParamArray claves() As String) As String
        For Each c As String In claves
            Dim t = o(c)
            If t IsNot Nothing AndAlso t.Type <> JTokenType.Null Then Return t.ToString()
        Next
        Return ""
    End Function

    ''' <summary>Dirección del servicio: clave apisnetpe_url de tbl_config_apis_externas, o la pública.</summary>
    Friend Shared Function BaseUrl() As String
        ' Any database error or blank value falls back to the built-in public address. Trailing
        ' "/" characters are trimmed because callers append paths that start with "/".
        Try
            Dim r = DatabaseHelper.ExecuteScalar("SELECT valor FROM tbl_config_apis_externas WHERE clave = 'apisnetpe_url' LIMIT 1", New MySqlParameter() {})
            If r IsNot Nothing AndAlso Not IsDBNull(r) AndAlso r.ToString().Trim().Length > 0 Then Return r.ToString().Trim().TrimEnd("/"c)
        Catch
        End Try
        Return "https://api.apis.net.pe"
    End Function

    Private Shared Function LeerTokenConfigurado() As String
        Try
            Dim r = DatabaseHelper.ExecuteScalar("SELECT valor FROM tbl_config_apis_externas WHERE clave = 'apisnetpe_token' LIMIT 1", New MySqlParameter() {})
            ' The token is trimmed; a blank stored value yields "", which callers treat as having
            ' no token, and database errors also yield "".
            If r IsNot Nothing AndAlso Not IsDBNull(r) Then Return r.ToString().Trim()
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns Nothing for every non-2xx status, so a 404 and a 429 look the same to callers.
    ''' Transport errors and timeouts throw instead. The Authorization header is sent only for a
    ''' non-blank token.
    ''' </summary>
    Private Shared Async Function LlamarAsync(url As String, token As String) As Task(Of String)
        Using req As New HttpRequestMessage(HttpMethod.Get, url)
            req.Headers.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            If Not String.IsNullOrWhiteSpace(token) Then
                req.Headers.Authorization = New AuthenticationHeaderValue("Bearer", token)
            End If

            ' Both request and response are disposed once the body string has been read.
            Using resp As HttpResponseMessage = Await Http.SendAsync(req)
                If Not resp.IsSuccessStatusCode Then Return Nothing
                Return Await resp.Content.ReadAsStringAsync()
            End Using
        End Using
    End Function

End Class
