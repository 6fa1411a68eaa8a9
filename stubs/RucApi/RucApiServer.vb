' Stands in for the RUC/DNI look-up service (apis.net.pe) and SUNAT's RUC consultation page
' (establishments annexed to a RUC). A small HttpListener on 127.0.0.1 that answers from the number
' it is asked: a RUC is answered only when it has 11 digits, a known prefix and the right check
' digit (SUNAT's modulo 11), a DNI only when it has 8 digits; the name, address and establishments
' are made from the digits of the number, so the same number always gets the same answer. Names
' and addresses are this stand-in's own.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Web.Script.Serialization

Namespace RucApi

    Public Class RucApiServer
        Implements IDisposable

        Private ReadOnly _listener As New HttpListener()
        Private ReadOnly _json As New JavaScriptSerializer()

        ''' <summary>Every request received (method and path), for whoever runs it.</summary>
        Public ReadOnly Property Registro As New List(Of String)

        Private Shared ReadOnly Paternos As String() = {"QUISPE", "FLORES", "SANCHEZ", "RODRIGUEZ", "GARCIA", "ROJAS", "MENDOZA", "HUAMAN", "VARGAS", "CASTILLO"}
        Private Shared ReadOnly Maternos As String() = {"TORRES", "RAMIREZ", "CHAVEZ", "DIAZ", "RUIZ", "SALAZAR", "CRUZ", "GUTIERREZ", "ESPINOZA", "MORALES"}
        Private Shared ReadOnly Nombres As String() = {"JUAN CARLOS", "MARIA ELENA", "JOSE LUIS", "ROSA", "LUIS ALBERTO", "CARMEN", "PEDRO", "ANA LUCIA", "JORGE", "SOFIA"}
        Private Shared ReadOnly Rubros As String() = {"COMERCIAL", "DISTRIBUIDORA", "INDUSTRIAS", "CORPORACION", "INVERSIONES", "SERVICIOS", "IMPORTADORA", "CONSTRUCTORA", "AGROINDUSTRIAL", "TEXTIL"}
        Private Shared ReadOnly Marcas As String() = {"ANDINA", "DEL PACIFICO", "SAN MARTIN", "LOS ANDES", "SANTA ROSA", "EL SOL", "INCA", "NORTE", "AMAZONICA", "DEL SUR"}
        Private Shared ReadOnly Vias As String() = {"AV. AREQUIPA", "JR. DE LA UNION", "AV. JAVIER PRADO ESTE", "CAL. LAS BEGONIAS", "AV. BRASIL", "JR. HUALLAGA", "AV. LA MARINA", "CAL. LOS OLIVOS", "AV. COLONIAL", "JR. CUSCO"}
        ' ubigeo, departamento, provincia, distrito
        Private Shared ReadOnly Ubigeos As String()() = {
            New String() {"150101", "LIMA", "LIMA", "LIMA"}, New String() {"150122", "LIMA", "LIMA", "MIRAFLORES"},
            New String() {"150131", "LIMA", "LIMA", "SAN ISIDRO"}, New String() {"150130", "LIMA", "LIMA", "SAN BORJA"},
            New String() {"150140", "LIMA", "LIMA", "SANTIAGO DE SURCO"}, New String() {"070101", "CALLAO", "CALLAO", "CALLAO"},
            New String() {"040101", "AREQUIPA", "AREQUIPA", "AREQUIPA"}, New String() {"130101", "LA LIBERTAD", "TRUJILLO", "TRUJILLO"}}

        Public Sub New(prefijoApis As String, prefijoSunat As String)
            For Each p In {prefijoApis, prefijoSunat}
                If String.IsNullOrEmpty(p) Then Continue For
                _listener.Prefixes.Add(If(p.EndsWith("/"), p, p & "/"))
            Next
        End Sub

        Public Sub Start()
            _listener.Start()
            _listener.BeginGetContext(AddressOf Atender, Nothing)
        End Sub

        Public Sub [Stop]()
            If _listener.IsListening Then _listener.Stop()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
            _listener.Close()
        End Sub

        Private Sub Atender(ar As IAsyncResult)
            Dim ctx As HttpListenerContext
            Try
                ctx = _listener.EndGetContext(ar)
            Catch
                Return
            End Try
            Try
                _listener.BeginGetContext(AddressOf Atender, Nothing)
            Catch
            End Try
            Dim status As Integer = 200, tipo As String = "application/json; charset=utf-8", texto As String
            Try
                Dim cuerpo As String
                Using lector As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                    cuerpo = lector.ReadToEnd()
                End Using
                SyncLock Registro
                    Registro.Add(ctx.Request.HttpMethod & " " & ctx.Request.Url.PathAndQuery)
                End SyncLock
                Dim r = Procesar(ctx.Request.HttpMethod, ctx.Request.Url.AbsolutePath, ctx.Request.QueryString("numero"),
                                 If(ctx.Request.Headers("Authorization"), ""), cuerpo)
                status = r.Item1 : tipo = r.Item2 : texto = r.Item3
            Catch ex As Exception
                status = 500
                texto = _json.Serialize(New Dictionary(Of String, Object) From {{"error", ex.Message}})
            End Try
            Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(texto)
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = tipo
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End Sub

        ''' <summary>Answers one request: status, content type and body.</summary>
        Public Function Procesar(metodo As String, ruta As String, numero As String, autorizacion As String, cuerpo As String) As Tuple(Of Integer, String, String)
            Const JSON As String = "application/json; charset=utf-8"
            ruta = ruta.TrimEnd("/"c).ToLowerInvariant()
            If ruta.EndsWith("/jcrs00alias") AndAlso metodo = "POST" Then
                Dim form = HttpUtility.ParseQueryString(cuerpo)
                Return Tuple.Create(200, "text/html; charset=utf-8", PaginaAnexos(form("accion"), form("nroRuc")))
            End If
            Dim v2 As Boolean = ruta.StartsWith("/v2/")
            ' Any Authorization value that starts with "Bearer " is let through here and the token
            ' itself is never checked, whereas the real v2 service rejects a token it does not
            ' recognise.
            If v2 AndAlso Not autorizacion.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) Then
                Return Tuple.Create(401, JSON, Mensaje("Token requerido"))
            End If
            numero = If(numero, "").Trim()
            If ruta = "/v1/ruc" OrElse ruta = "/v2/sunat/ruc" Then
                ' Any RUC that passes RucValido gets invented data here, while the real service
                ' answers only for RUCs present in SUNAT's registry.
                If Not RucValido(numero) Then Return Tuple.Create(422, JSON, Mensaje("RUC no válido"))
                Return Tuple.Create(200, JSON, _json.Serialize(DatosRuc(numero, v2)))
            End If
            If ruta = "/v1/dni" OrElse ruta = "/v2/reniec/dni" Then
                ' Any eight digits get a made-up person here, while the real DNI look-up answers
                ' only for numbers RENIEC holds.
                If numero.Length <> 8 OrElse Not numero.All(AddressOf Char.IsDigit) Then Return Tuple.Create(422, JSON, Mensaje("DNI no válido"))
                Return Tuple.Create(200, JSON, _json.Serialize(DatosDni(numero)))
            End If
            Return Tuple.Create(404, JSON, Mensaje("Recurso no encontrado: " & ruta))
        End Function

        Private Function Mensaje(m As String) As String
            Return _json.Serialize(New Dictionary(Of String, Object) From {{"message", m}})
        End Function

        ''' <summary>11 digits, prefix 10/15/16/17/20 and SUNAT's check digit (weights 5432765432, modulo 11).</summary>
        Public Shared Function RucValido(ruc As String) As Boolean
            If ruc Is Nothing OrElse ruc.Length <> 11 OrElse Not ruc.All(AddressOf Char.IsDigit) Then Return False
            If Not {"10", "15", "16", "17", "20"}.Contains(ruc.Substring(0, 2)) Then Return False
            Dim pesos As Integer() = {5, 4, 3, 2, 7, 6, 5, 4, 3, 2}
            Dim suma As Integer = 0
            For i As Integer = 0 To 9
                suma += (AscW(ruc(i)) - 48) * pesos(i)
            Next
            Dim dv As Integer = 11 - (suma Mod 11)
            If dv = 10 Then dv = 0
            If dv = 11 Then dv = 1
            Return dv = AscW(ruc(10)) - 48
        End Function

        ''' <summary>The 10 first digits of a RUC followed by its check digit.</summary>
        Public Shared Function ConDigito(diez As String) As String
            For d As Integer = 0 To 9
                If RucValido(diez & d) Then Return diez & d
            Next
            Return diez & "0"
        End Function

        Private Shared Function D(numero As String, i As Integer) As Integer
            Return AscW(numero(i Mod numero.Length)) - 48
        End Function

        Private Shared Function NombrePersona(dni As String) As String()
            Return {Paternos(D(dni, 7)), Maternos(D(dni, 6)), Nombres(D(dni, 5))}
        End Function

        Private Shared Function RazonSocial(ruc As String) As String
            If ruc.StartsWith("10") OrElse ruc.StartsWith("15") OrElse ruc.StartsWith("17") Then
                Dim p = NombrePersona(ruc.Substring(2, 8))
                Return $"{p(0)} {p(1)} {p(2)}"
            End If
            Return $"{Rubros(D(ruc, 9))} {Marcas(D(ruc, 8))} S.A.C."
        End Function

        Private Shared Function Ubigeo(numero As String, k As Integer) As String()
            Return Ubigeos((D(numero, 3) + D(numero, 6) + k) Mod Ubigeos.Length)
        End Function

        Private Shared Function Direccion(numero As String, k As Integer) As String
            Return $"{Vias((D(numero, 4) + k) Mod Vias.Length)} NRO. {100 + (D(numero, 5) * 97 + D(numero, 7) * 13 + k * 211) Mod 1900}"
        End Function

        Private Function DatosRuc(ruc As String, v2 As Boolean) As Dictionary(Of String, Object)
            Dim u = Ubigeo(ruc, 0)
            Dim dir = Direccion(ruc, 0)
            Dim r As New Dictionary(Of String, Object)
            If v2 Then
                r("razonSocial") = RazonSocial(ruc)
            Else
                r("nombre") = RazonSocial(ruc)
            End If
            r("tipoDocumento") = "6"
            r("numeroDocumento") = ruc
            ' Estado and condicion are fixed, so every RUC answered is ACTIVO and HABIDO, unlike
            ' the real service, which reports what SUNAT records for that RUC.
            r("estado") = "ACTIVO"
            r("condicion") = "HABIDO"
            r("direccion") = dir
            r("ubigeo") = u(0)
            r("departamento") = u(1)
            r("provincia") = u(2)
            r("distrito") = u(3)
            Return r
        End Function

        Private Function DatosDni(dni As String) As Dictionary(Of String, Object)
            Dim p = NombrePersona(dni)
            Return New Dictionary(Of String, Object) From {
                {"nombre", $"{p(0)} {p(1)} {p(2)}"}, {"nombreCompleto", $"{p(0)} {p(1)} {p(2)}"},
                {"apellidoPaterno", p(0)}, {"apellidoMaterno", p(1)}, {"nombres", p(2)},
                {"tipoDocumento", "1"}, {"numeroDocumento", dni}}
        End Function

        ''' <summary>SUNAT's page of annexed establishments: a table of code, type, address (ending in
        ''' DEPARTAMENTO - PROVINCIA - DISTRITO) and activity; a RUC may have none.</summary>
        Private Function PaginaAnexos(accion As String, ruc As String) As String
            Dim sb As New StringBuilder("<html><head><title>Consulta RUC</title></head><body>")
            If accion <> "getLocAnex" Then
                sb.Append("<p class=""error"">Acción no reconocida</p>")
            ElseIf Not RucValido(If(ruc, "").Trim()) Then
                sb.Append("<p class=""error"">El número de RUC ").Append(HttpUtility.HtmlEncode(ruc)).Append(" no es válido</p>")
            Else
                ruc = ruc.Trim()
                Dim n As Integer = D(ruc, 9) Mod 3
                sb.Append("<h4>Establecimientos anexos de ").Append(HttpUtility.HtmlEncode(RazonSocial(ruc))).Append("</h4>")
                sb.Append("<table class=""table""><thead><tr><th>Código</th><th>Tipo de Establecimiento</th><th>Dirección</th><th>Actividad Económica</th></tr></thead><tbody>")
                For k As Integer = 1 To n
                    Dim u = Ubigeo(ruc, k)
                    sb.Append("<tr><td>").Append((k).ToString("0000")).Append("</td><td>").Append(If(k = 1, "SU - SUCURSAL", "AL - ALMACEN"))
                    sb.Append("</td><td>").Append(HttpUtility.HtmlEncode($"{Direccion(ruc, k)} {u(1)} - {u(2)} - {u(3)}"))
                    sb.Append("</td><td>-</td></tr>")
                Next
                sb.Append("</tbody></table>")
                If n = 0 Then sb.Append("<p>No tiene establecimientos anexos.</p>")
            End If
            Return sb.Append("</body></html>").ToString()
        End Function
    End Class
End Namespace
