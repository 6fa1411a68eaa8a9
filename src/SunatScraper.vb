Imports System.Net.Http
Imports HtmlAgilityPack
Imports MySql.Data.MySqlClient

''' <summary>
''' Lee de la consulta RUC de SUNAT los establecimientos anexos de un contribuyente.
''' La dirección del servicio sale de tbl_config_apis_externas (clave sunat_consultaruc_url);
''' sin ella se usa la página pública de SUNAT.
''' </summary>
Public Class SunatScraper

    Private Const UrlPorDefecto As String = "https://e-consultaruc.sunat.gob.pe/cl-ti-itmrconsruc/jcrS00Alias"

    ' Departamentos del Perú: la dirección de SUNAT termina en "... DEPARTAMENTO - PROVINCIA - DISTRITO".
    Private Shared ReadOnly Regiones As String() = {
        "MADRE DE DIOS", "LA LIBERTAD", "SAN MARTIN", "HUANCAVELICA", "LAMBAYEQUE", "APURIMAC", "AYACUCHO",
        "CAJAMARCA", "AMAZONAS", "AREQUIPA", "HUANUCO", "LORETO", "MOQUEGUA", "CALLAO", "ANCASH", "JUNIN",
        "PASCO", "PIURA", "TACNA", "TUMBES", "UCAYALI", "CUSCO", "PUNO", "LIMA", "ICA"}

    ''' <summary>
    ''' Devuelve un diccionario por establecimiento con las claves Codigo, Tipo, Direccion,
    ''' Distrito, Provincia y Region. Lista vacía si no hay anexos o la consulta falla.
    ''' </summary>
    Public Function ObtenerEstablecimientosAnexos(ruc As String, razonSocial As String) As List(Of Dictionary(Of String, String))
        Dim lista As New List(Of Dictionary(Of String, String))
        Try
            Dim html As String
            Using http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(20)}
                Dim datos As New FormUrlEncodedContent(New Dictionary(Of String, String) From {
                    {"accion", "getLocAnex"}, {"nroRuc", If(ruc, "").Trim()}, {"desRuc", If(razonSocial, "")}})
                Using resp = http.PostAsync(UrlServicio(), datos).GetAwaiter().GetResult()
                    If Not resp.IsSuccessStatusCode Then Return lista
                    html = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult()
                End Using
            End Using

            Dim doc As New HtmlDocument()
            doc.LoadHtml(html)
            Dim filas = doc.DocumentNode.SelectNodes("//table//tr[td]")
            If filas Is Nothing Then Return lista
            For Each fila In filas
                Dim celdas = fila.SelectNodes("td")
                If celdas Is Nothing OrElse celdas.Count < 3 Then Continue For
                Dim codigo As String = Limpiar(celdas(0).InnerText)
                If codigo.Length = 0 Then Continue For
                Dim est As New Dictionary(Of String, String) From {
                    {"Codigo", codigo}, {"Tipo", Limpiar(celdas(1).InnerText)}}
                PartirDireccion(Limpiar(celdas(2).InnerText), est)
                lista.Add(est)
            Next
        Catch ex As Exception
            EventLogHelper.LogError("SunatScraper.ObtenerEstablecimientosAnexos", ex, ruc)
        End Try
        Return lista
    End Function

    ''' <summary>"AV. SOL 123 LIMA - LIMA - MIRAFLORES" da Direccion "AV. SOL 123", Region LIMA,
    ''' Provincia LIMA y Distrito MIRAFLORES. Sin guiones todo queda en Direccion.</summary>
    Public Shared Sub PartirDireccion(texto As String, est As Dictionary(Of String, String))
        Dim partes = texto.Split(New String() {" - "}, StringSplitOptions.None)
        est("Direccion") = texto : est("Region") = "" : est("Provincia") = "" : est("Distrito") = ""
        If partes.Length < 3 Then Exit Sub
        est("Distrito") = partes(partes.Length - 1).Trim()
        est("Provincia") = partes(partes.Length - 2).Trim()
        Dim calle As String = String.Join(" - ", partes, 0, partes.Length - 2).Trim()
        For Each reg In Regiones
            If calle.ToUpperInvariant().EndsWith(" " & reg) OrElse calle.ToUpperInvariant() = reg Then
                est("Region") = reg
                calle = calle.Substring(0, calle.Length - reg.Length).Trim()
                Exit For
            End If
        Next
        est("Direccion") = calle
    End Sub

    Private Shared Function Limpiar(s As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(HtmlEntity.DeEntitize(If(s, "")), "\s+", " ").Trim()
    End Function

    Private Shared Function UrlServicio() As String
        Try
            Dim r = DatabaseHelper.ExecuteScalar("SELECT valor FROM tbl_config_apis_externas WHERE clave = 'sunat_consultaruc_url' LIMIT 1", New MySqlParameter() {})
            If r IsNot Nothing AndAlso Not IsDBNull(r) AndAlso r.ToString().Trim().Length > 0 Then Return r.ToString().Trim()
        Catch
        End Try
        Return UrlPorDefecto
    End Function

End Class
