Imports MySql.Data.MySqlClient

Namespace JalraLia
''' <summary>
''' Representa la configuración de credenciales JALRALIA cargada desde tbl_monitor_sunat_api_gre.
'''
''' URLs de token OAuth 2.0 construidas con el client_id:
''' - POST https://api-seguridad.sunat.gob.pe/v1/clientessol/{client_id}/oauth2/token/
''' - POST https://api-seguridad.sunat.gob.pe/v1/clientesextranet/{client_id}/oauth2/token/
''' </summary>
Public Class JalraLiaConfig

    Public Property Id As Integer
    Public Property Descripcion As String
    ''' <summary>URL base de la API (ej: https://api.sunat.gob.pe/v1/)</summary>
    Public Property UrlBase As String
    ''' <summary>Client ID proporcionado por SUNAT para el servicio SOL</summary>
    Public Property ClientId As String
    ''' <summary>Client Secret proporcionado por SUNAT</summary>
    Public Property ClientSecret As String
    ''' <summary>Usuario SOL: RUC de la empresa + nombre de usuario SOL</summary>
    Public Property UserSunat As String
    ''' <summary>Clave SOL del usuario</summary>
    Public Property PassSunat As String

    ''' <summary>
    ''' URL completa para solicitar el token de acceso.
    ''' Patrón: POST https://api-seguridad.sunat.gob.pe/v1/clientessol/{client_id}/oauth2/token/
    ''' </summary>
    Public ReadOnly Property UrlToken As String
        Get
            ' ClientId is inserted unchanged into the path, so check EsValida or EsValidaExtranet
            ' before requesting a token.
            Return UrlServicio($"https://api-seguridad.sunat.gob.pe/v1/clientessol/{ClientId}/oauth2/token/")
        End Get
    End Property

    ''' <summary>
    ''' URL alternativa para APIs externas (Consultar Comprobantes).
    ''' Patrón: POST https://api-seguridad.sunat.gob.pe/v1/clientesextranet/{client_id}/oauth2/token/
    ''' </summary>
    Public ReadOnly Property UrlTokenExtranet As String
        Get
            Return UrlServicio($"https://api-seguridad.sunat.gob.pe/v1/clientesextranet/{ClientId}/oauth2/token/")
        End Get
    End Property

    ''' <summary>Indica si la configuración tiene client_id y client_secret para el token extranet.</summary>
    Public ReadOnly Property EsValidaExtranet As Boolean
        Get
            ' Unlike EsValida, this check ignores UrlBase and the SOL user and password. Only the
            ' client credentials are needed to request the extranet token.
            Return Not String.IsNullOrWhiteSpace(ClientId) AndAlso
                   Not String.IsNullOrWhiteSpace(ClientSecret)
        End Get
    End Property
    ''' <summary>Indica si la configuración está completa y puede ser usada para consultas API.</summary>
    Public ReadOnly Property EsValida As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(UrlBase) AndAlso
                   Not String.IsNullOrWhiteSpace(ClientId) AndAlso
                   Not String.IsNullOrWhiteSpace(ClientSecret) AndAlso
                   Not String.IsNullOrWhiteSpace(UserSunat) AndAlso
                   Not String.IsNullOrWhiteSpace(PassSunat)
        End Get
    End Property

    ''' <summary>La configuración vigente (fila id=1 de tbl_monitor_sunat_api_gre), o Nothing.</summary>
    Public Shared Function Cargar() As JalraLiaConfig
        Return CargarDesdeDb(1)
    End Function

    ''' <summary>
    ''' Una URL de los servicios SUNAT tal como se llama: si UrlBase apunta a un servidor que no es de
    ''' SUNAT (p.ej. uno local de pruebas), ese servidor atiende todas las rutas; si no, sin cambio.
    ''' </summary>
    Public Function UrlServicio(url As String) As String
        Dim b As Uri = Nothing
        If Not Uri.TryCreate(UrlBase, UriKind.Absolute, b) OrElse b.Host.EndsWith("sunat.gob.pe", StringComparison.OrdinalIgnoreCase) Then Return url
        Return b.GetLeftPart(UriPartial.Authority) & New Uri(url).PathAndQuery
    End Function

    ''' <summary>UrlServicio de la configuración vigente.</summary>
    Public Shared Function Redirigir(url As String) As String
        Dim cfg = Cargar()
        Return If(cfg Is Nothing, url, cfg.UrlServicio(url))
    End Function

    ''' <summary>Carga la configuración desde la tabla tbl_monitor_sunat_api_gre.</summary>
    Public Shared Function CargarDesdeDb(Optional id As Integer = 1) As JalraLiaConfig
        Try
            ' The id goes in as a parameter, and LIMIT 1 ensures only the first matching row is
            ' read.
            Dim sql = "SELECT id, Descripcion, urlbase, clientId, clientSecret, usersunat, passunat FROM tbl_monitor_sunat_api_gre WHERE id = @id LIMIT 1"
            Dim dt = DatabaseHelper.ExecuteQuery(sql, New MySqlParameter("@id", id))
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing

            Dim r = dt.Rows(0)
            ' DBNull.ToString returns an empty string, so NULL credential columns become empty and
            ' make EsValida False.
            Dim config As New JalraLiaConfig With {
                .Id = Convert.ToInt32(r("id")),
                .Descripcion = r("Descripcion").ToString(),
                .UrlBase = If(String.IsNullOrWhiteSpace(r("urlbase").ToString()), "", r("urlbase").ToString().TrimEnd("/"c) & "/"),
                .ClientId = r("clientId").ToString(),
                .ClientSecret = r("clientSecret").ToString(),
                .UserSunat = r("usersunat").ToString(),
                .PassSunat = r("passunat").ToString()
            }
            Return config
        Catch
            ' Any error, such as a connection failure, a missing column or a NULL id, returns
            ' Nothing. This is the same result as a missing row, so callers cannot tell them
            ' apart.
            Return Nothing
        End Try
    End Function
End Class
End Namespace
