' Requests a SUNAT OAuth2 token with the password grant. The constructor stores client and user
' credentials, an optional Scope is set beforehand, and GetTokenAsync posts them as a form to the
' client-specific URL and returns the raw response body. Errors go to the console and yield
' Nothing instead of an exception.
Imports System.Net.Http
Imports Newtonsoft.Json

''' <summary>
''' Clase para enviar una consulta a la API de SUNAT y obtener un token
''' </summary>
Public Class GetTokenApiSunat
    Private ReadOnly clientId As String
    Private ReadOnly clientSecret As String
    Private ReadOnly username As String
    Private ReadOnly password As String
    ''' <summary>
    ''' {0} is filled with clientId, so each client id has its own token endpoint path.
    ''' </summary>
    Private ReadOnly baseUrl As String = "https://api-seguridad.sunat.gob.pe/v1/clientessol/{0}/oauth2/token/"
    Public Property tokenSunat As String = Nothing
    Public Sub New(clientId As String, clientSecret As String, username As String, password As String)
        Me.clientId = clientId
        Me.clientSecret = clientSecret
        Me.username = username
        Me.password = password
    End Sub
    'This Create a TOKEN SUNAT 
    Public Property Scope As String = Nothing
    Public Async Function GetTokenAsync() As Task(Of String)
        Try
            Using client As New HttpClient()
                Dim tokenUrl As String = JalraLia.JalraLiaConfig.Redirigir(String.Format(baseUrl, clientId))
                Dim data = New Dictionary(Of String, String) From {
                    {"grant_type", "password"},
                    {"client_id", clientId},
                    {"client_secret", clientSecret},
                    {"username", username},
                    {"password", password}
                }
                ' scope is sent only when Scope is non-empty, so it must be set before calling.
                If Not String.IsNullOrEmpty(Scope) Then
                    data("scope") = Scope
                End If
                Dim content As FormUrlEncodedContent = New FormUrlEncodedContent(data)
                content.Headers.ContentType = New Headers.MediaTypeHeaderValue("application/x-www-form-urlencoded")
                Dim response As HttpResponseMessage = Await client.PostAsync(tokenUrl, content)
                response.EnsureSuccessStatusCode()
                ' The JSON body is returned unparsed, and callers extract the token themselves.
                Return Await response.Content.ReadAsStringAsync()
            End Using
        Catch ex As Exception
            Console.WriteLine($"Error obteniendo el token: {ex.Message}")
            ' Any failure, including a non-success status raised by EnsureSuccessStatusCode,
            ' returns Nothing, so callers must check for it.
            Return Nothing
        End Try
    End Function

End Class
