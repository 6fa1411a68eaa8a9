Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Campaña "Únete a la comunidad NORDAVIK" para el ticket del CLIENTE.
''' Todo es condicional: sólo se imprime si la configuración ticket_qr_activo vale 1.
''' Si la API existe la consulta (caché 10 min); si no responde, cae al
''' texto fijo de respaldo. El fallo nunca rompe la impresión del ticket.
''' </summary>
Module CampanaNordavik

    Private Const MINUTOS_CACHE As Integer = 10
    Private _cacheTexto As String = Nothing
    Private _cacheHora As DateTime = DateTime.MinValue
    Private ReadOnly _lock As New Object()

    ''' <summary>
    ''' Texto del campo "resumen" de la API (caché 10 min). Si la API no está o
    ''' falla usa <paramref name="fallback"/>. El llamador decide dónde colocarlo.
    ''' </summary>
    Public Function ObtenerResumen(apiUrl As String, fallback As String) As String
        ' A blank or missing URL skips the network and the cache, and returns the fallback as
        ' given.
        If String.IsNullOrWhiteSpace(apiUrl) Then Return fallback
        SyncLock _lock
            ' An empty cached string counts as a hit, so an inactive campaign stays blank for 10
            ' minutes. The lock is released before the request, so concurrent callers may each
            ' fetch.
            If _cacheTexto IsNot Nothing AndAlso (DateTime.Now - _cacheHora).TotalMinutes < MINUTOS_CACHE Then Return _cacheTexto
        End SyncLock

        Try
            Try : ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12 : Catch : End Try
            Dim req As HttpWebRequest = CType(WebRequest.Create(apiUrl), HttpWebRequest)
            ' Each timeout is 2000 ms, which bounds how long a ticket waits on the service.
            req.Method = "GET" : req.Timeout = 2000 : req.ReadWriteTimeout = 2000 : req.UserAgent = "RalraLioPOS"
            Dim json As String
            Using resp As WebResponse = req.GetResponse(), sr As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
                json = sr.ReadToEnd()
            End Using
            Dim activa = ExtraerBool(json, "activa"), resumen = ExtraerString(json, "resumen")
            ' An inactive campaign gives "". An active one with an empty "resumen" gives the
            ' fallback.
            Dim texto As String = If(Not activa, "", If(Not String.IsNullOrWhiteSpace(resumen), resumen, fallback))
            SyncLock _lock : _cacheTexto = texto : _cacheHora = DateTime.Now : End SyncLock
            Return texto
        Catch
            ' A failure is not cached, so the next call tries the service again. A stale cached
            ' text is preferred over the fallback.
            SyncLock _lock
                If _cacheTexto IsNot Nothing Then Return _cacheTexto
            End SyncLock
            Return fallback
        End Try
    End Function

    ''' <summary>
    ''' Imprime, en ESCRITORIO, el bloque QR de captación con el resumen de la campaña.
    ''' Todo condicional.
    ''' </summary>
    Public Sub ImprimirBloqueEscritorio()
        Try
            ' Only the exact value "1" enables the block. Because LeerCfg returns "" on any error,
            ' a database fault disables it.
            If LeerCfg("ticket_qr_activo") <> "1" Then Exit Sub
            Dim url As String = LeerCfg("ticket_qr_url")
            If url.Length = 0 Then url = "https://lavanderiaqubo.example/comunidad"
            Dim apiUrl As String = LeerCfg("ticket_qr_api")
            Dim fallback As String = LeerCfg("ticket_qr_resumen") : If fallback.Length = 0 Then fallback = "40% OFF en ropa de cama"
            Dim texto As String = ObtenerResumen(apiUrl, fallback)

            ' ESC a 1 is the ESC/POS command to center-justify the line that follows.
            Eprint.Print(ChrW(27) & "a1UNETE A LA COMUNIDAD NORDAVIK")
            ' An empty text drops only this line; the heading and QR still print.
            If texto.Length > 0 Then Eprint.Print(ChrW(27) & "a1" & texto.ToUpper())
            Eprint.PrintQrEscPos(url, 6, 49)
            Eprint.Print(ChrW(27) & "a1Escanea este codigo con tu celular")
            Eprint.Print(ChrW(27) & "a1" & DominioDe(url))
        Catch
        End Try
    End Sub


    ''' <summary>Sólo el dominio de una URL, sin protocolo ni barra final.</summary>
    Public Function DominioDe(url As String) As String
        If String.IsNullOrEmpty(url) Then Return ""
        Dim s = url.Trim()
        s = Regex.Replace(s, "^https?://", "", RegexOptions.IgnoreCase)
        Return s.TrimEnd("/"c)
    End Function

    Public Function LeerCfg(clave As String) As String
        Try
            Dim v = DatabaseHelper.ExecuteScalar("SELECT valor FROM tbl_config_apis_externas WHERE clave=@c LIMIT 1",
                                                 MySqlParameterHelper.CreateParameter("@c", clave, Nothing))
            ' A missing row and a NULL value both become "".
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            Return v.ToString().Trim()
        Catch : Return "" : End Try
    End Function

    Private Function ExtraerString(json As String, clave As String) As String
        If String.IsNullOrEmpty(json) Then Return ""
        Dim Q As String = Chr(34)
        ' This takes the first occurrence of the key anywhere in the text, including inside nested
        ' objects.
        Dim m = Regex.Match(json, Q & clave & Q & "\s*:\s*" & Q & "((?:[^" & Q & "\\]|\\.)*)" & Q)
        If Not m.Success Then Return ""
        Dim s = m.Groups(1).Value
        s = s.Replace("\/", "/").Replace(Q, Q).Replace("\\", "\")
        s = s.Replace("\" & Q, Q)
        Return s.Trim()
    End Function
    Private Function ExtraerBool(json As String, clave As String) As Boolean
        If String.IsNullOrEmpty(json) Then Return False
        Dim Q As String = Chr(34)
        ' Only unquoted true or false is read. A missing key, a quoted "true" or a 1 gives False,
        ' which blanks the summary.
        Dim m = Regex.Match(json, Q & clave & Q & "\s*:\s*(true|false)", RegexOptions.IgnoreCase)
        Return m.Success AndAlso m.Groups(1).Value.ToLower() = "true"
    End Function

End Module
