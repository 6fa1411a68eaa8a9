Imports System.Net.Http

''' <summary>
''' Consulta en la API GRE de SUNAT el estado del ticket de una guía enviada
''' (GET {urlbase}envios/{ticket}, con el mismo urlbase de tbl_api_gre que usa el envío).
''' </summary>
Public Class TicketGuiaApiSunat
    Private ReadOnly _token As String

    Public Sub New(token As String)
        _token = token
    End Sub

    ''' <summary>
    ''' Devuelve el JSON de SUNAT; "Error HTTP nnn: ..." si SUNAT responde con error;
    ''' "Error de red: ..." si no hay conexión; "" si se agotó el tiempo de espera.
    ''' </summary>
    Public Function ConsultarEnvio(ruc As String, ticket As String) As String
        Try
            Dim urlBase As String = Conexion.BuscarDato("SELECT IFNULL((SELECT urlbase FROM tbl_api_gre WHERE id=1 AND TRIM(IFNULL(urlbase,''))<>''),(SELECT urlbase FROM tbl_monitor_sunat_api_gre WHERE id=1))", 0)
            If Not urlBase.EndsWith("/") Then urlBase &= "/"
            Using client As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(30)}
                client.DefaultRequestHeaders.Add("Authorization", $"Bearer {_token}")
                Dim resp As HttpResponseMessage = client.GetAsync($"{urlBase}envios/{Uri.EscapeDataString(If(ticket, ""))}").GetAwaiter().GetResult()
                Dim cuerpo As String = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult()
                If Not resp.IsSuccessStatusCode Then Return $"Error HTTP {CInt(resp.StatusCode)}: {cuerpo}"
                Return cuerpo
            End Using
        Catch ex As TaskCanceledException
            Return ""
        Catch ex As HttpRequestException
            Return "Error de red: " & ex.Message
        Catch ex As Exception
            EventLogHelper.LogError("TicketGuiaApiSunat.ConsultarEnvio", ex, $"{ruc} {ticket}")
            Return "Error de red: " & ex.Message
        End Try
    End Function
End Class
