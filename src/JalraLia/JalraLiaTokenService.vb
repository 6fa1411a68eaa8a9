' Obtains and caches OAuth access tokens for the SUNAT API through two flows. The SOL flow builds
' a user from the company RUC plus the configured SOL user and hands the request to
' GetTokenApiSunat. The extranet flow posts a client-credentials form itself. Each Obtener method
' checks the shared cache and calls its Renovar counterpart when the token is missing or within
' five minutes of expiry; Renovar requests, parses, stores and returns the token. Both flows share
' the two dictionaries, with extranet keys prefixed "EXT|", and InvalidarToken empties both.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers

Namespace JalraLia
Public Class JalraLiaTokenService

    ''' <summary>
    ''' Token and expiry are kept in two parallel dictionaries under the same key; every write and
    ''' removal in the class touches both together.
    ''' </summary>
    Private ReadOnly _tokenCache As New Dictionary(Of String, String)   ' key: scope, value: token
    Private ReadOnly _tokenExpiraCache As New Dictionary(Of String, DateTime)
    ''' <summary>
    ''' Tokens count as expired this long before their real expiry, so a token is not handed out
    ''' just before the server would reject it.
    ''' </summary>
    Private ReadOnly _margenRenovacion As TimeSpan = TimeSpan.FromMinutes(5)


    ''' <summary>
    ''' Maps the JSON body returned by the token endpoint; only AccessToken and ExpiresIn are read
    ''' by this class.
    ''' </summary>
    Private Class TokenResponse
        <JsonProperty("access_token")> Public Property AccessToken As String
        <JsonProperty("token_type")> Public Property TokenType As String
        <JsonProperty("expires_in")> Public Property ExpiresIn As Integer
        <JsonProperty("scope")> Public Property Scope As String
    End Class

    Public Async Function ObtenerTokenAsync(config As JalraLiaConfig, Optional scope As String = Nothing) As Task(Of String)

        ' An empty or Nothing scope maps to the sentinel key, so the default-scope token has its
        ' own cache slot.
        Dim key As String = If(String.IsNullOrEmpty(scope), SCOPE_DEFAULT, scope)

        Dim cached As String = Nothing
        ' When the key is absent, expira stays at DateTime's default value but cached stays
        ' Nothing, so the check below falls through to renewal.
        Dim expira As DateTime = Nothing

        _tokenCache.TryGetValue(key, cached)
        _tokenExpiraCache.TryGetValue(key, expira)

        ' Example: a token stored at 10:00 with expires_in 3600 expires at 11:00 and is returned
        ' from cache until 10:55; after that a new one is requested.
        If Not String.IsNullOrEmpty(cached) AndAlso DateTime.Now < expira.Subtract(_margenRenovacion) Then
            Return cached
        End If

        ' The raw scope is passed on rather than the key; RenovarTokenAsync derives the same key
        ' itself.
        Return Await RenovarTokenAsync(config, scope)
    End Function

    ''' <summary>
    ''' A token for the scope that is still valid: with the full SOL credentials (EsValida) the SOL
    ''' flow, otherwise the client-credentials (extranet) flow, whose errors name what is missing.
    ''' </summary>
    Public Async Function ObtenerTokenValidoAsync(config As JalraLiaConfig, Optional scope As String = Nothing) As Task(Of String)
        ' A Nothing config falls through to the extranet path, which throws its own configuration
        ' error.
        If config IsNot Nothing AndAlso config.EsValida Then Return Await ObtenerTokenAsync(config, scope)
        Return Await ObtenerTokenExtranetAsync(config, scope)
    End Function

    Private Shared Async Function ObtenerTokenHttpAsync(tokenUrl As String, clientId As String, clientSecret As String, username As String, password As String) As Task(Of String)

        Using http As New HttpClient()
            Dim formData As New Dictionary(Of String, String) From {
                {"grant_type", "client_credentials"},
                {"client_id", clientId},
                {"client_secret", clientSecret},
                {"scope", "https://api.sunat.gob.pe/v1/contribuyente/contribuyentes"}
            }
            Dim form = New FormUrlEncodedContent(formData)
            form.Headers.ContentType = New MediaTypeHeaderValue("application/x-www-form-urlencoded")

            Dim response = Await http.PostAsync(tokenUrl, form)
            Return Await response.Content.ReadAsStringAsync()
        End Using

    End Function


    Public Async Function RenovarTokenAsync(config As JalraLiaConfig, Optional scope As String = Nothing) As Task(Of String)

        If config Is Nothing Then
            Throw New Exception("No hay configuración de API SUNAT (tbl_monitor_sunat_api_gre vacía o inaccesible).")
        End If

        If Not config.EsValida Then
            Throw New Exception("Configuración de API SUNAT incompleta: revise ClientId, ClientSecret, UserSunat y PassSunat en tbl_monitor_sunat_api_gre.")
        End If

        Dim key As String = If(String.IsNullOrEmpty(scope), SCOPE_DEFAULT, scope)

        Try

            ' A blank company RUC becomes an empty prefix, so usuario is then just UserSunat;
            ' otherwise a RUC X and user Y give XY.
            Dim rucempresa As String = If(String.IsNullOrWhiteSpace(Declaraciones.RucdeEmpresa), "", Declaraciones.RucdeEmpresa)
            Dim usuario As String = rucempresa & config.UserSunat
            Dim apiSunat As New GetTokenApiSunat(config.ClientId, config.ClientSecret, usuario, config.PassSunat)

            ' Si scope contiene una URL de API, usarla; si no, usar la API genérica
            If Not String.IsNullOrEmpty(scope) Then
                ' Scope is only overwritten when the caller supplied one.
                apiSunat.Scope = scope
            End If

            Dim responseBody As String = Await apiSunat.GetTokenAsync()

            ' These checks throw inside the Try, so their messages reach the caller wrapped by the
            ' Catch below.
            If String.IsNullOrEmpty(responseBody) Then
                Throw New Exception("SUNAT no devolvió respuesta al solicitar el token.")
            End If

            Dim tokenResp = JsonConvert.DeserializeObject(Of TokenResponse)(responseBody)

            If tokenResp Is Nothing OrElse String.IsNullOrEmpty(tokenResp.AccessToken) Then
                Throw New Exception($"SUNAT no devolvió access_token. Respuesta: {responseBody}")
            End If

            ' Guardar en caché por scope
            _tokenCache(key) = tokenResp.AccessToken

            ' A missing or non-positive expires_in (0 after deserialisation when the field is
            ' absent) falls back to one hour.
            Dim segundosValidez As Integer = If(tokenResp.ExpiresIn > 0, tokenResp.ExpiresIn, 3600)
            _tokenExpiraCache(key) = DateTime.Now.AddSeconds(segundosValidez)

            Return _tokenCache(key)

        Catch ex As Exception
            ' Any failure drops the cached entry for this key, so a failed renewal never leaves
            ' the earlier token to be served; the new exception carries only the inner message.
            _tokenCache.Remove(key)
            _tokenExpiraCache.Remove(key)
            Throw New Exception($"No se pudo obtener el token de SUNAT: {ex.Message}")
        End Try
    End Function
    ''' <summary>
    ''' Sentinel cache key for the default scope; instance field initialisers run when the object is
    ''' constructed, so it is set before any method uses it.
    ''' </summary>
    Private ReadOnly SCOPE_DEFAULT As String = "__default__"


    Public Async Function ObtenerTokenExtranetAsync(config As JalraLiaConfig, Optional scope As String = Nothing) As Task(Of String)
        ' The EXT| prefix keeps extranet tokens apart from SOL tokens in the shared dictionaries,
        ' even for the same scope.
        Dim key As String = "EXT|" & If(String.IsNullOrEmpty(scope), SCOPE_DEFAULT, scope)

        Dim cached As String = Nothing
        Dim expira As DateTime = Nothing
        _tokenCache.TryGetValue(key, cached)
        _tokenExpiraCache.TryGetValue(key, expira)

        If Not String.IsNullOrEmpty(cached) AndAlso DateTime.Now < expira.Subtract(_margenRenovacion) Then
            Return cached
        End If

        Return Await RenovarTokenExtranetAsync(config, scope)
    End Function

    Public Async Function RenovarTokenExtranetAsync(config As JalraLiaConfig, Optional scope As String = Nothing) As Task(Of String)
        If config Is Nothing Then
            Throw New Exception("No hay configuración de API SUNAT (Consulta Integrada).")
        End If

        If Not config.EsValidaExtranet Then
            Throw New Exception("Credenciales de API SUNAT incompletas: revise ClientId y ClientSecret (Consulta Integrada).")
        End If

        Dim key As String = "EXT|" & If(String.IsNullOrEmpty(scope), SCOPE_DEFAULT, scope)
        ' The extranet request always sends a scope: the contribuyentes API URL when none is
        ' given, while the cache key still uses the sentinel.
        Dim scopeExt As String = If(String.IsNullOrEmpty(scope), "https://api.sunat.gob.pe/v1/contribuyente/contribuyentes", scope)

        Try
            ' Only ClientId and ClientSecret are sent, matching the EsValidaExtranet check above;
            ' the endpoint comes from UrlTokenExtranet.
            Dim responseBody As String = Await ObtenerTokenClientCredentialsHttpAsync(config.UrlTokenExtranet, config.ClientId, config.ClientSecret, scopeExt)

            If String.IsNullOrEmpty(responseBody) Then
                Throw New Exception("SUNAT no devolvió respuesta al solicitar el token (clientesextranet).")
            End If

            Dim resp = JsonConvert.DeserializeObject(Of TokenResponse)(responseBody)
            If resp Is Nothing OrElse String.IsNullOrEmpty(resp.AccessToken) Then
                Throw New Exception($"SUNAT no devolvió access_token (clientesextranet). Respuesta: {responseBody}")
            End If

            _tokenCache(key) = resp.AccessToken
            Dim segundosValidez As Integer = If(resp.ExpiresIn > 0, resp.ExpiresIn, 3600)
            _tokenExpiraCache(key) = DateTime.Now.AddSeconds(segundosValidez)

            Return _tokenCache(key)
        Catch ex As Exception
            _tokenCache.Remove(key)
            _tokenExpiraCache.Remove(key)
            Throw New Exception($"No se pudo obtener el token de SUNAT (Consulta Integrada): {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Clears every scope of both flows at once, so the next Obtener call for any key renews.
    ''' </summary>
    Public Sub InvalidarToken()
        _tokenCache.Clear()
        _tokenExpiraCache.Clear()
    End Sub

    ''' <summary>
    ''' Returns the response body as text whatever the HTTP status, so an error body reaches the
    ''' caller's access_token check and appears in its message.
    ''' </summary>
    Private Shared Async Function ObtenerTokenClientCredentialsHttpAsync(tokenUrl As String, clientId As String, clientSecret As String, scope As String) As Task(Of String)
        Using http As New HttpClient()
            Dim formData As New Dictionary(Of String, String) From {
                {"grant_type", "client_credentials"},
                {"client_id", clientId},
                {"client_secret", clientSecret},
                {"scope", scope}
            }
            Dim form = New FormUrlEncodedContent(formData)
            form.Headers.ContentType = New MediaTypeHeaderValue("application/x-www-form-urlencoded")

            Dim response = Await http.PostAsync(tokenUrl, form)
            Return Await response.Content.ReadAsStringAsync()
        End Using
    End Function


End Class
End Namespace
