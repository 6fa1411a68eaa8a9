' Stands in for SUNAT's REST APIs, which can't be reached from here: the OAuth2 token services
' (clientessol / clientesextranet), the SIRE purchase (RCE) and sales (RVIE) proposal services
' (5.33 periods, 5.34 request -> ticket, 5.31 ticket status, 5.32 file), consultacpe (document
' query, XML download), contribuyentes (RUC lookup) and validarcomprobante.
' A small HttpListener on 127.0.0.1 that answers every call from what it is asked: tokens are
' made from the credentials sent and required on every other call; a proposal is built for the
' period and the company RUC of the token; a document is looked up among the documents of the
' period its series names; a RUC is answered only when its check digit is right. Documents, names
' and codes are this stand-in's own.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Linq
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization

Namespace SunatApi

    Public Class SunatApiServer
        Implements IDisposable

        Private Const LIBRO_COMPRAS As String = "080000"
        Private Const LIBRO_VENTAS As String = "140000"

        ''' <summary>One document this stand-in knows: who issued it, to whom, what and how much.</summary>
        Public Class Documento
            Public RucEmisor As String
            Public RazonEmisor As String
            Public RucReceptor As String
            Public RazonReceptor As String
            Public TipoDocReceptor As String
            Public Tipo As String
            Public Serie As String
            Public Numero As Integer
            Public Fecha As Date
            Public Vence As Date
            Public Moneda As String = "PEN"
            Public Base As Decimal
            Public Igv As Decimal
            Public Total As Decimal
            Public Items As New List(Of Item)
        End Class

        Public Class Item
            Public Codigo As String
            Public Descripcion As String
            Public Cantidad As Decimal
            Public ValorUnitario As Decimal
            Public Valor As Decimal
            Public Igv As Decimal
        End Class

        Private Class Ticket
            Public Libro As String
            Public Periodo As String
            Public Ruc As String
            Public Archivo As String
        End Class

        Private ReadOnly _listener As New HttpListener()
        ''' <summary>
        ''' Tokens are only ever added here and never removed, so a token stays valid for the whole
        ''' life of the process. That holds even past the expires_in of 3600 seconds the token
        ''' response reports, whereas SUNAT's tokens lapse after that time.
        ''' </summary>
        Private ReadOnly _tokens As New Dictionary(Of String, String)()     ' token -> usuario (RUC + usuario SOL, o client_id)
        Private ReadOnly _tickets As New Dictionary(Of String, Ticket)()
        Private ReadOnly _sync As New Object()
        Private ReadOnly _json As New JavaScriptSerializer()
        Private _secuencia As Long

        ''' <summary>Every request received (method and path), for whoever runs it.</summary>
        Public ReadOnly Property Registro As New List(Of String)

        Public Sub New(prefijo As String)
            If Not prefijo.EndsWith("/") Then prefijo &= "/"
            _listener.Prefixes.Add(prefijo)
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

        Private Class Respuesta
            Public Status As Integer = 200
            Public Tipo As String = "application/json"
            Public Cuerpo As Byte()
        End Class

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
            Dim r As Respuesta
            Try
                Dim cuerpo As String
                Using lector As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                    cuerpo = lector.ReadToEnd()
                End Using
                SyncLock _sync
                    Registro.Add(ctx.Request.HttpMethod & " " & ctx.Request.Url.PathAndQuery)
                End SyncLock
                r = Procesar(ctx.Request, cuerpo)
            Catch ex As Exception
                r = Json(500, New Dictionary(Of String, Object) From {{"cod", "500"}, {"msg", "Error interno: " & ex.Message}})
            End Try
            Try
                ctx.Response.StatusCode = r.Status
                ctx.Response.ContentType = r.Tipo
                ctx.Response.ContentLength64 = r.Cuerpo.Length
                ctx.Response.OutputStream.Write(r.Cuerpo, 0, r.Cuerpo.Length)
                ctx.Response.OutputStream.Close()
            Catch
            End Try
        End Sub

        Private Function Json(status As Integer, valor As Object) As Respuesta
            Return New Respuesta With {.Status = status, .Cuerpo = Encoding.UTF8.GetBytes(_json.Serialize(valor))}
        End Function

        Private Function Error404(msg As String) As Respuesta
            Return Json(404, New Dictionary(Of String, Object) From {{"cod", "404"}, {"msg", msg}})
        End Function

        Private Function Procesar(req As HttpListenerRequest, cuerpo As String) As Respuesta
            Dim ruta As String = req.Url.AbsolutePath.Trim("/"c)
            Dim seg As String() = ruta.Split("/"c)
            Dim q = req.QueryString

            ' ── Tokens: POST /v1/clientessol/{id}/oauth2/token/ y /v1/clientesextranet/{id}/oauth2/token/
            If req.HttpMethod = "POST" AndAlso seg.Length >= 5 AndAlso seg(4) = "token" AndAlso
               (seg(1) = "clientessol" OrElse seg(1) = "clientesextranet") Then
                Return EmitirToken(seg(1) = "clientessol", Uri.UnescapeDataString(seg(2)), cuerpo)
            End If

            ' ── Todo lo demás exige un token emitido aquí
            Dim auth As String = If(req.Headers("Authorization"), "")
            Dim usuario As String = Nothing
            If auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) Then
                SyncLock _sync
                    _tokens.TryGetValue(auth.Substring(7).Trim(), usuario)
                End SyncLock
            End If
            If usuario Is Nothing Then
                Return Json(401, New Dictionary(Of String, Object) From {{"cod", "401"}, {"msg", "Token no válido o vencido"}})
            End If
            Dim rucEmpresa As String = RucDeUsuario(usuario)

            ' Each service is found by a segment name anywhere in the path, so any prefix or
            ' company segment before "libros", "consultacpe" or "contribuyentes" is ignored. SUNAT
            ' serves each service only at its own full path.
            Dim i As Integer = Array.IndexOf(seg, "libros")
            If i > 0 AndAlso seg.Length > i + 1 Then Return Sire(seg.Skip(i + 1).ToArray(), q, rucEmpresa)

            i = Array.IndexOf(seg, "consultacpe")
            If i > 0 AndAlso seg.Length > i + 2 Then
                Return ConsultaCpe(seg(i + 1), seg(seg.Length - 1), rucEmpresa)
            End If

            i = Array.IndexOf(seg, "contribuyentes")
            If i > 0 AndAlso seg.Length = i + 2 AndAlso req.HttpMethod = "GET" Then Return Contribuyente(seg(i + 1))
            If i > 0 AndAlso seg.Length = i + 3 AndAlso seg(i + 2) = "validarcomprobante" AndAlso req.HttpMethod = "POST" Then
                Return ValidarComprobante(seg(i + 1), cuerpo)
            End If

            Return Error404("Recurso no encontrado: " & req.Url.AbsolutePath)
        End Function

        ' ────────────────────────────────────────────────────────────── tokens

        Private Function EmitirToken(esSol As Boolean, clientIdRuta As String, cuerpo As String) As Respuesta
            Dim form As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each par In cuerpo.Split("&"c)
                If par.Length = 0 Then Continue For
                Dim k = par.Split(New Char() {"="c}, 2)
                form(Uri.UnescapeDataString(k(0).Replace("+", " "))) = If(k.Length > 1, Uri.UnescapeDataString(k(1).Replace("+", " ")), "")
            Next
            Dim v = Function(k As String) If(form.ContainsKey(k), form(k), "")
            Dim grant As String = If(esSol, "password", "client_credentials")
            If v("grant_type") <> grant Then
                Return Json(400, New Dictionary(Of String, Object) From {{"error", "unsupported_grant_type"}, {"error_description", "grant_type debe ser " & grant}})
            End If
            ' Any non-empty client_secret is accepted, and below any non-empty SOL user and
            ' password. SUNAT checks them against the registered credentials and rejects ones that
            ' don't match.
            If v("client_id") <> clientIdRuta OrElse v("client_secret").Length = 0 Then
                Return Json(401, New Dictionary(Of String, Object) From {{"error", "invalid_client"}, {"error_description", "Cliente o secreto no válidos"}})
            End If
            If esSol AndAlso (v("username").Length = 0 OrElse v("password").Length = 0) Then
                Return Json(400, New Dictionary(Of String, Object) From {{"error", "invalid_grant"}, {"error_description", "Usuario o clave SOL vacíos"}})
            End If
            Dim usuario As String = If(esSol, v("username"), clientIdRuta)
            Dim token As String
            SyncLock _sync
                _secuencia += 1
                ' The token is plain Base64 text of kind, user, scope and a running number, with
                ' its "=" padding cut, not the signed JWT SUNAT issues, although token_type says
                ' JWT. A client that decodes or verifies it as a JWT gets nothing valid from it.
                token = Convert.ToBase64String(Encoding.UTF8.GetBytes($"{If(esSol, "SOL", "EXT")}|{usuario}|{v("scope")}|{_secuencia}")).TrimEnd("="c)
                _tokens(token) = usuario
            End SyncLock
            Return Json(200, New Dictionary(Of String, Object) From {
                {"access_token", token}, {"token_type", "JWT"}, {"expires_in", 3600}, {"scope", v("scope")}})
        End Function

        ''' <summary>The company RUC is the first 11 digits of the SOL user name (RUC + user).</summary>
        Private Shared Function RucDeUsuario(usuario As String) As String
            If usuario IsNot Nothing AndAlso usuario.Length >= 11 AndAlso usuario.Substring(0, 11).All(AddressOf Char.IsDigit) Then Return usuario.Substring(0, 11)
            Return ""
        End Function

        ' ────────────────────────────────────────────────────────────── SIRE

        Private Function Sire(seg As String(), q As Specialized.NameValueCollection, rucEmpresa As String) As Respuesta
            Dim ruta As String = String.Join("/", seg)
            ' 5.33 periodos: rvierce/padron/web/omisos/{libro}/periodos
            If ruta.StartsWith("rvierce/padron/web/omisos/") AndAlso ruta.EndsWith("/periodos") Then
                Dim anios As New Dictionary(Of Integer, List(Of Object))
                ' The periods are always the twelve months counted back from today, each in state
                ' 01 Pendiente and each year Activo, whatever the book or the company. SUNAT
                ' answers with the company's own periods and their real states.
                For m As Integer = 0 To 11
                    Dim f As Date = Date.Today.AddMonths(-m)
                    If Not anios.ContainsKey(f.Year) Then anios(f.Year) = New List(Of Object)
                    anios(f.Year).Add(New Dictionary(Of String, Object) From {
                        {"perTributario", f.ToString("yyyyMM")}, {"codEstado", "01"}, {"desEstado", "Pendiente"}})
                Next
                Return Json(200, anios.Select(Function(a) New Dictionary(Of String, Object) From {
                    {"numEjercicio", a.Key.ToString()}, {"desEstado", "Activo"}, {"lisPeriodos", a.Value}}).ToList())
            End If
            ' 5.34: rce/propuesta/web/propuesta/{per}/exportacioncomprobantepropuesta, rvie/.../exportapropuesta
            If seg.Length = 6 AndAlso seg(1) = "propuesta" AndAlso
               ((seg(0) = "rce" AndAlso seg(5) = "exportacioncomprobantepropuesta") OrElse (seg(0) = "rvie" AndAlso seg(5) = "exportapropuesta")) Then
                Dim per As String = seg(4)
                If Not PeriodoValido(per) Then Return Json(422, New Dictionary(Of String, Object) From {{"cod", "1070"}, {"msg", "Periodo no válido: " & per}})
                If rucEmpresa.Length = 0 Then Return Json(422, New Dictionary(Of String, Object) From {{"cod", "1071"}, {"msg", "El token no identifica al contribuyente"}})
                Dim libro As String = If(seg(0) = "rce", LIBRO_COMPRAS, LIBRO_VENTAS)
                Dim num As String
                SyncLock _sync
                    _secuencia += 1
                    num = per & _secuencia.ToString("D8")
                    _tickets(num) = New Ticket With {.Libro = libro, .Periodo = per, .Ruc = rucEmpresa,
                        .Archivo = $"LE{rucEmpresa}{per}00{libro}{num.Substring(num.Length - 4)}.zip"}
                End SyncLock
                ' The ticket is finished as soon as it is issued: the status query below reports
                ' it Terminado (06) with its file at once. SIRE handles a proposal request in the
                ' background and can report it still in progress.
                Return Json(200, New Dictionary(Of String, Object) From {{"numTicket", num}})
            End If
            ' 5.31: rvierce/gestionprocesosmasivos/web/masivo/consultaestadotickets?numTicket=
            If ruta = "rvierce/gestionprocesosmasivos/web/masivo/consultaestadotickets" Then
                Dim t As Ticket = BuscarTicket(q("numTicket"))
                Dim regs As New List(Of Object)
                If t IsNot Nothing AndAlso (String.IsNullOrEmpty(q("perIni")) OrElse q("perIni") <= t.Periodo) Then
                    regs.Add(New Dictionary(Of String, Object) From {
                        {"numTicket", q("numTicket")}, {"perTributario", t.Periodo}, {"codProceso", "10"},
                        {"desProceso", "Descarga de propuesta"}, {"codEstadoProceso", "06"}, {"desEstadoProceso", "Terminado"},
                        {"detalleTicket", New Dictionary(Of String, Object) From {
                            {"numTicket", q("numTicket")}, {"codEstadoEnvio", "06"}, {"desEstadoEnvio", "Terminado"},
                            {"nomArchivoReporte", t.Archivo}}},
                        {"archivoReporte", New List(Of Object) From {New Dictionary(Of String, Object) From {
                            {"codTipoAchivoReporte", "00"}, {"nomArchivoReporte", t.Archivo},
                            {"nomArchivoContenido", Path.ChangeExtension(t.Archivo, ".txt")}}}}})
                End If
                Return Json(200, New Dictionary(Of String, Object) From {
                    {"paginacion", New Dictionary(Of String, Object) From {{"page", 1}, {"perPage", 20}, {"totalRegistros", regs.Count}}},
                    {"registros", regs}})
            End If
            ' 5.32: rvierce/gestionprocesosmasivos/web/masivo/archivoreporte?nomArchivoReporte=&numTicket=
            If ruta = "rvierce/gestionprocesosmasivos/web/masivo/archivoreporte" Then
                Dim t As Ticket = BuscarTicket(q("numTicket"))
                If t Is Nothing OrElse Not String.Equals(q("nomArchivoReporte"), t.Archivo, StringComparison.OrdinalIgnoreCase) Then
                    Return Error404("No existe el archivo " & q("nomArchivoReporte") & " para el ticket " & q("numTicket"))
                End If
                Return New Respuesta With {.Tipo = "application/octet-stream", .Cuerpo = ZipPropuesta(t)}
            End If
            Return Error404("Servicio SIRE no disponible en este servidor: " & ruta)
        End Function

        Private Function BuscarTicket(num As String) As Ticket
            If String.IsNullOrEmpty(num) Then Return Nothing
            Dim t As Ticket = Nothing
            SyncLock _sync
                _tickets.TryGetValue(num, t)
            End SyncLock
            Return t
        End Function

        Private Shared Function PeriodoValido(per As String) As Boolean
            Dim f As Date
            Return per IsNot Nothing AndAlso per.Length = 6 AndAlso
                   Date.TryParseExact(per & "01", "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, f) AndAlso
                   f <= Date.Today
        End Function

        Private Function ZipPropuesta(t As Ticket) As Byte()
            Dim sb As New StringBuilder()
            ' The proposal holds generated documents, not the ones SUNAT has on record. The
            ' purchase book always has three invoices from the two suppliers below, and the sales
            ' book always has an invoice and a receipt. The company is always named CONTRIBUYENTE
            ' plus its RUC, and the exchange rate is always 1.000.
            Dim razonEmpresa As String = "CONTRIBUYENTE " & t.Ruc
            Dim dec = Function(d As Decimal) d.ToString("0.00", CultureInfo.InvariantCulture)
            If t.Libro = LIBRO_COMPRAS Then
                sb.AppendLine("RUC|Razon Social|Periodo|CAR SUNAT|Fecha de emision|Fecha Vcto/Pago|Tipo CP/Doc.|Serie del CDP|Año|Nro CP o Doc. Nro Inicial (Rango)|Nro Final (Rango)|Tipo Doc Identidad|Nro Doc Identidad|Apellidos Nombres/ Razon Social|BI Gravado DG|IGV / IPM DG|BI Gravado DGNG|IGV / IPM DGNG|BI Gravado DNG|IGV / IPM DNG|Valor Adq. NG|ISC|ICBPER|Otros Trib/ Cargos|Total CP|Moneda|Tipo de Cambio|Fecha Emision Doc Modificado|Tipo CP Modificado|Serie CP Modificado|COD. DAM O DSI|Nro CP Modificado|Clasif de Bss y Sss|ID Proyecto Operadores|PorcPart|IMB|CAR Orig/ Ind E o I|Detraccion|Tipo de Nota|Est. Comp.|Incal")
                For Each d In DocumentosCompra(t.Periodo, t.Ruc)
                    Dim campos As String() = {
                        t.Ruc, razonEmpresa, t.Periodo, Car(d), d.Fecha.ToString("dd/MM/yyyy"), d.Vence.ToString("dd/MM/yyyy"),
                        d.Tipo, d.Serie, "", d.Numero.ToString(), "", "6", d.RucEmisor, d.RazonEmisor,
                        dec(d.Base), dec(d.Igv), "", "", "", "", "", "", "", "", dec(d.Total), d.Moneda, "1.000",
                        "", "", "", "", "", "", "", "", "", "", "", "", "1", ""}
                    sb.AppendLine(String.Join("|", campos))
                Next
            Else
                sb.AppendLine("Ruc|Razon Social|Periodo|CAR SUNAT|Fecha de emisión|Fecha Vcto/Pago|Tipo CP/Doc.|Serie del CDP|Nro CP o Doc. Nro Inicial (Rango)|Nro Final (Rango)|Tipo Doc Identidad|Nro Doc Identidad|Apellidos Nombres/ Razón Social|Valor Facturado Exportación|BI Gravada|Dscto BI|IGV / IPM|Dscto IGV / IPM|Mto Exonerado|Mto Inafecto|ISC|BI Grav IVAP|IVAP|ICBPER|Otros Tributos|Total CP|Moneda|Tipo Cambio|Fecha Emisión Doc Modificado|Tipo CP Modificado|Serie CP Modificado|Nro CP Modificado|ID Proyecto Operadores Atribución|Tipo de Nota|Est. Comp")
                For Each d In DocumentosVenta(t.Periodo, t.Ruc)
                    Dim campos As String() = {
                        t.Ruc, razonEmpresa, t.Periodo, Car(d), d.Fecha.ToString("dd/MM/yyyy"), "",
                        d.Tipo, d.Serie, d.Numero.ToString(), "", d.TipoDocReceptor, d.RucReceptor, d.RazonReceptor,
                        "0.00", dec(d.Base), "0.00", dec(d.Igv), "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00",
                        dec(d.Total), d.Moneda, "1.000", "", "", "", "", "", "", "1"}
                    sb.AppendLine(String.Join("|", campos))
                Next
            End If
            Using ms As New MemoryStream()
                Using zip As New ZipArchive(ms, ZipArchiveMode.Create, True)
                    Dim e = zip.CreateEntry(Path.ChangeExtension(t.Archivo, ".txt"))
                    Using w As New StreamWriter(e.Open(), New UTF8Encoding(False))
                        w.Write(sb.ToString())
                    End Using
                End Using
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>CAR SUNAT: issuer RUC, type, series (4) and number (10).</summary>
        Private Shared Function Car(d As Documento) As String
            Return d.RucEmisor & d.Tipo & d.Serie.PadLeft(4, "0"c) & d.Numero.ToString("D10")
        End Function

        ' ────────────────────────────────────────────────────────────── the documents of a period

        ''' <summary>A RUC with its check digit (weights 5,4,3,2,7,6,5,4,3,2, modulo 11).</summary>
        Public Shared Function ConDigito(base10 As String) As String
            Dim pesos As Integer() = {5, 4, 3, 2, 7, 6, 5, 4, 3, 2}
            Dim s As Integer = 0
            For k As Integer = 0 To 9
                s += (AscW(base10(k)) - 48) * pesos(k)
            Next
            Dim d As Integer = 11 - (s Mod 11)
            If d = 10 Then d = 0
            If d = 11 Then d = 1
            Return base10 & d.ToString()
        End Function

        Public Shared Function RucValido(ruc As String) As Boolean
            Return ruc IsNot Nothing AndAlso ruc.Length = 11 AndAlso ruc.All(AddressOf Char.IsDigit) AndAlso
                   ConDigito(ruc.Substring(0, 10)) = ruc
        End Function

        Private Shared ReadOnly Proveedores As String(,) = {
            {ConDigito("2060110000"), "DISTRIBUIDORA ANDINA DEL SUR S.A.C.", "AV. LOS INCAS 1250"},
            {ConDigito("2050220000"), "IMPORTACIONES PACIFICO NORTE E.I.R.L.", "JR. LAS GARDENIAS 340"}}

        Private Shared ReadOnly Clientes As String(,) = {
            {"6", ConDigito("2070330000"), "COMERCIAL LOS ANDES S.A."},
            {"1", "45871236", "MARIA QUISPE HUAMAN"}}

        ''' <summary>
        ''' Purchase documents of a period for a company: three invoices from the suppliers above,
        ''' series "F" + last digit of the year + month (202405 -> F405), numbers 1 to 3.
        ''' </summary>
        Public Shared Function DocumentosCompra(periodo As String, rucEmpresa As String) As List(Of Documento)
            Dim lista As New List(Of Documento)
            Dim anio As Integer = CInt(periodo.Substring(0, 4)), mes As Integer = CInt(periodo.Substring(4, 2))
            For k As Integer = 1 To 3
                Dim p As Integer = (k - 1) Mod 2
                Dim d As New Documento With {
                    .RucEmisor = Proveedores(p, 0), .RazonEmisor = Proveedores(p, 1),
                    .RucReceptor = rucEmpresa, .RazonReceptor = "CONTRIBUYENTE " & rucEmpresa, .TipoDocReceptor = "6",
                    .Tipo = "01", .Serie = "F" & periodo.Substring(3, 3), .Numero = k,
                    .Fecha = New Date(anio, mes, 5 * k)}
                d.Vence = d.Fecha.AddDays(30)
                Llenar(d, k, mes)
                lista.Add(d)
            Next
            Return lista
        End Function

        ''' <summary>Sales documents of a period issued by the company: an invoice and a receipt.</summary>
        Public Shared Function DocumentosVenta(periodo As String, rucEmpresa As String) As List(Of Documento)
            Dim lista As New List(Of Documento)
            Dim anio As Integer = CInt(periodo.Substring(0, 4)), mes As Integer = CInt(periodo.Substring(4, 2))
            For k As Integer = 1 To 2
                Dim d As New Documento With {
                    .RucEmisor = rucEmpresa, .RazonEmisor = "CONTRIBUYENTE " & rucEmpresa,
                    .TipoDocReceptor = Clientes(k - 1, 0), .RucReceptor = Clientes(k - 1, 1), .RazonReceptor = Clientes(k - 1, 2),
                    .Tipo = If(k = 1, "01", "03"), .Serie = If(k = 1, "F001", "B001"), .Numero = mes * 100 + k,
                    .Fecha = New Date(anio, mes, 10 + k)}
                d.Vence = d.Fecha
                Llenar(d, k, mes)
                lista.Add(d)
            Next
            Return lista
        End Function

        Private Shared Sub Llenar(d As Documento, k As Integer, mes As Integer)
            Dim lineas As Decimal(,) = {{k + 1D, 20D + mes}, {1D, 35D + 5D * k}}
            For j As Integer = 0 To 1
                Dim it As New Item With {
                    .Codigo = $"P{k}{j + 1:00}", .Descripcion = If(j = 0, "PRODUCTO DE LIMPIEZA x 1L", "CAJA DE ÚTILES DE OFICINA"),
                    .Cantidad = lineas(j, 0), .ValorUnitario = lineas(j, 1)}
                it.Valor = Math.Round(it.Cantidad * it.ValorUnitario, 2)
                it.Igv = Math.Round(it.Valor * 0.18D, 2)
                d.Items.Add(it)
            Next
            d.Base = d.Items.Sum(Function(x) x.Valor)
            d.Igv = d.Items.Sum(Function(x) x.Igv)
            d.Total = d.Base + d.Igv
        End Sub

        ''' <summary>
        ''' The document of an issuer, type, series and number: the series names the period
        ''' (letter + last digit of the year + month, within the last ten years).
        ''' </summary>
        Public Shared Function BuscarDocumento(ruc As String, tipo As String, serie As String, numero As Integer, rucEmpresa As String) As Documento
            ' A document is found only if its series names a month of the last ten years that is
            ' not in the future, and only among the generated purchase documents of that period.
            ' Any other document, sales documents included, gets null here, which the callers turn
            ' into a 404 or estadoCp "0". SUNAT knows every document it has received.
            If serie Is Nothing OrElse serie.Length <> 4 OrElse Not serie.Substring(1).All(AddressOf Char.IsDigit) Then Return Nothing
            Dim y As Integer = AscW(serie(1)) - 48, mes As Integer = CInt(serie.Substring(2))
            If mes < 1 OrElse mes > 12 Then Return Nothing
            Dim anio As Integer = Date.Today.Year - ((Date.Today.Year Mod 10 - y + 10) Mod 10)
            Dim per As String = $"{anio}{mes:00}"
            If Not PeriodoValido(per) Then Return Nothing
            Return DocumentosCompra(per, rucEmpresa).FirstOrDefault(
                Function(d) d.RucEmisor = ruc AndAlso d.Tipo = tipo AndAlso d.Serie = serie AndAlso d.Numero = numero)
        End Function

        ' ────────────────────────────────────────────────────────────── consultacpe

        ''' <summary>
        ''' comprobantes/[rucEmpresa/]{ruc}-{tipo}-{serie}-{numero}[-{dv}][-00000000] and
        ''' descargaxml/{ruc}-{tipo}-{serie}-{numero}: the trailing "-00000000" (or descargaxml)
        ''' asks for the XML; otherwise the document's state, amounts and lines.
        ''' </summary>
        Private Function ConsultaCpe(servicio As String, clave As String, rucEmpresa As String) As Respuesta
            Dim p As String() = clave.Split("-"c)
            Dim numero As Integer
            If p.Length < 4 OrElse Not Integer.TryParse(p(3), numero) Then Return Error404("Comprobante no válido: " & clave)
            Dim d As Documento = BuscarDocumento(p(0), p(1), p(2), numero, rucEmpresa)
            If d Is Nothing Then Return Error404($"El comprobante {p(0)}-{p(1)}-{p(2)}-{p(3)} no existe en los registros")
            Dim dec = Function(v As Decimal) Math.Round(v, 2)
            If servicio = "descargaxml" OrElse p(p.Length - 1) = "00000000" Then
                ' The XML is built on the spot from the generated document and carries no digital
                ' signature, unlike the issuer-signed XML SUNAT keeps and returns.
                Return Json(200, New Dictionary(Of String, Object) From {
                    {"arcCpe", Convert.ToBase64String(Encoding.UTF8.GetBytes(XmlUbl(d)))},
                    {"fecEmision", d.Fecha.ToString("yyyy-MM-dd")}, {"estadoCpe", "1"}})
            End If
            ' Every document found reports estadoCpe "1", condicion HABIDO, a CDR generated and
            ' exchange rate 1. These values are fixed here, rather than read from the document's
            ' record as SUNAT does.
            Return Json(200, New Dictionary(Of String, Object) From {
                {"numRuc", d.RucEmisor}, {"codComp", d.Tipo}, {"numSerie", d.Serie}, {"numCpe", d.Numero.ToString()},
                {"estadoCpe", "1"}, {"condicion", "HABIDO"}, {"fecEmision", d.Fecha.ToString("yyyy-MM-dd")},
                {"mtoTotalCpe", dec(d.Total)}, {"numRucAdquiriente", d.RucReceptor}, {"indCdrGenerado", True},
                {"desRazonSocial", d.RazonEmisor}, {"fecVencimiento", d.Vence.ToString("yyyy-MM-dd")},
                {"codMoneda", d.Moneda}, {"valTipCamb", 1D}, {"mtoOperGravadas", dec(d.Base)}, {"mtoIGV", dec(d.Igv)},
                {"mtoImpVenta", dec(d.Total)}, {"indEstadoCpe", "1"},
                {"informacionItems", d.Items.Select(Function(it) New Dictionary(Of String, Object) From {
                    {"cntItems", it.Cantidad}, {"desItem", it.Descripcion}, {"mtoValorUnitario", it.ValorUnitario},
                    {"sumTotValorVenta", it.Valor}, {"mtoIgvItem", it.Igv},
                    {"mtoPrecioVentaUnitario", Math.Round(it.ValorUnitario * 1.18D, 2)}, {"sumImpItem", it.Valor + it.Igv}}).ToList()}})
        End Function

        Private Shared Function XmlUbl(d As Documento) As String
            Dim inv = CultureInfo.InvariantCulture
            Dim m = Function(v As Decimal) v.ToString("0.00", inv)
            Dim sb As New StringBuilder()
            sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            sb.Append("<Invoice xmlns=""urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"" ")
            sb.Append("xmlns:cac=""urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"" ")
            sb.Append("xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"">")
            sb.Append("<cbc:UBLVersionID>2.1</cbc:UBLVersionID><cbc:CustomizationID>2.0</cbc:CustomizationID>")
            sb.Append($"<cbc:ID>{d.Serie}-{d.Numero:D8}</cbc:ID><cbc:IssueDate>{d.Fecha:yyyy-MM-dd}</cbc:IssueDate>")
            sb.Append($"<cbc:DueDate>{d.Vence:yyyy-MM-dd}</cbc:DueDate><cbc:InvoiceTypeCode>{d.Tipo}</cbc:InvoiceTypeCode>")
            sb.Append($"<cbc:DocumentCurrencyCode>{d.Moneda}</cbc:DocumentCurrencyCode>")
            sb.Append(Parte("AccountingSupplierParty", "6", d.RucEmisor, d.RazonEmisor))
            sb.Append(Parte("AccountingCustomerParty", d.TipoDocReceptor, d.RucReceptor, d.RazonReceptor))
            sb.Append(Impuesto(d.Moneda, d.Base, d.Igv, m))
            sb.Append($"<cac:LegalMonetaryTotal><cbc:LineExtensionAmount currencyID=""{d.Moneda}"">{m(d.Base)}</cbc:LineExtensionAmount>")
            sb.Append($"<cbc:TaxInclusiveAmount currencyID=""{d.Moneda}"">{m(d.Total)}</cbc:TaxInclusiveAmount>")
            sb.Append($"<cbc:PayableAmount currencyID=""{d.Moneda}"">{m(d.Total)}</cbc:PayableAmount></cac:LegalMonetaryTotal>")
            Dim n As Integer = 0
            For Each it In d.Items
                n += 1
                sb.Append($"<cac:InvoiceLine><cbc:ID>{n}</cbc:ID><cbc:InvoicedQuantity unitCode=""NIU"">{it.Cantidad.ToString("0.00", inv)}</cbc:InvoicedQuantity>")
                sb.Append($"<cbc:LineExtensionAmount currencyID=""{d.Moneda}"">{m(it.Valor)}</cbc:LineExtensionAmount>")
                sb.Append(Impuesto(d.Moneda, it.Valor, it.Igv, m))
                sb.Append($"<cac:Item><cbc:Description>{Security.SecurityElement.Escape(it.Descripcion)}</cbc:Description>")
                sb.Append($"<cac:SellersItemIdentification><cbc:ID>{it.Codigo}</cbc:ID></cac:SellersItemIdentification></cac:Item>")
                sb.Append($"<cac:Price><cbc:PriceAmount currencyID=""{d.Moneda}"">{it.ValorUnitario.ToString("0.00", inv)}</cbc:PriceAmount></cac:Price></cac:InvoiceLine>")
            Next
            sb.Append("</Invoice>")
            Return sb.ToString()
        End Function

        Private Shared Function Parte(nodo As String, tipoDoc As String, numDoc As String, nombre As String) As String
            Return $"<cac:{nodo}><cac:Party><cac:PartyIdentification><cbc:ID schemeID=""{tipoDoc}"">{numDoc}</cbc:ID></cac:PartyIdentification>" &
                   $"<cac:PartyLegalEntity><cbc:RegistrationName>{Security.SecurityElement.Escape(nombre)}</cbc:RegistrationName></cac:PartyLegalEntity></cac:Party></cac:{nodo}>"
        End Function

        Private Shared Function Impuesto(moneda As String, base As Decimal, igv As Decimal, m As Func(Of Decimal, String)) As String
            Return $"<cac:TaxTotal><cbc:TaxAmount currencyID=""{moneda}"">{m(igv)}</cbc:TaxAmount><cac:TaxSubtotal>" &
                   $"<cbc:TaxableAmount currencyID=""{moneda}"">{m(base)}</cbc:TaxableAmount><cbc:TaxAmount currencyID=""{moneda}"">{m(igv)}</cbc:TaxAmount>" &
                   "<cac:TaxCategory><cac:TaxScheme><cbc:ID>1000</cbc:ID><cbc:Name>IGV</cbc:Name><cbc:TaxTypeCode>VAT</cbc:TaxTypeCode></cac:TaxScheme></cac:TaxCategory></cac:TaxSubtotal></cac:TaxTotal>"
        End Function

        ' ────────────────────────────────────────────────────────────── contribuyentes

        Private Function Contribuyente(ruc As String) As Respuesta
            If Not RucValido(ruc) Then Return Error404("El RUC " & ruc & " no existe")
            ' Any RUC with a correct check digit exists here and is always ACTIVO, HABIDO and
            ' located in LIMA with ubigeo 150101. Name and address are made up from the RUC itself
            ' unless it is one of the two suppliers. SUNAT answers from its registry, and a RUC it
            ' doesn't hold is not found even when its check digit is right.
            Dim nombre As String = "CONTRIBUYENTE " & ruc, direccion As String = "CAL. LOS PINOS " & ruc.Substring(8)
            For k As Integer = 0 To Proveedores.GetLength(0) - 1
                If Proveedores(k, 0) = ruc Then nombre = Proveedores(k, 1) : direccion = Proveedores(k, 2)
            Next
            Return Json(200, New Dictionary(Of String, Object) From {
                {"ddp_nombre", nombre}, {"desc_estado", "ACTIVO"}, {"desc_condicion", "HABIDO"},
                {"ddp_ubigeo", "150101"}, {"desc_dep", "LIMA"}, {"desc_prov", "LIMA"}, {"desc_dist", "LIMA"},
                {"ddp_dir_legal", direccion}})
        End Function

        ''' <summary>
        ''' validarcomprobante: estadoCp "1" when the document exists with that issue date
        ''' (dd/MM/yyyy) and total, "0" otherwise.
        ''' </summary>
        Private Function ValidarComprobante(ruc As String, cuerpo As String) As Respuesta
            Dim b As Dictionary(Of String, Object)
            Try
                b = _json.Deserialize(Of Dictionary(Of String, Object))(cuerpo)
            Catch
                b = Nothing
            End Try
            Dim v = Function(k As String) If(b IsNot Nothing AndAlso b.ContainsKey(k) AndAlso b(k) IsNot Nothing, b(k).ToString(), "")
            Dim numero As Integer, monto As Decimal, fecha As Date
            If b Is Nothing OrElse Not Integer.TryParse(v("numero"), numero) OrElse v("codComp").Length = 0 OrElse v("numeroSerie").Length = 0 Then
                Return Json(400, New Dictionary(Of String, Object) From {{"success", False}, {"message", "Faltan numRuc, codComp, numeroSerie o numero"}})
            End If
            ' The company RUC passed is empty, so the document found has an empty receiver. Only
            ' number, type, series, date and total are compared.
            Dim d As Documento = BuscarDocumento(If(v("numRuc").Length > 0, v("numRuc"), ruc), v("codComp"), v("numeroSerie"), numero, "")
            Dim existe As Boolean = d IsNot Nothing AndAlso
                Decimal.TryParse(v("monto"), NumberStyles.Any, CultureInfo.InvariantCulture, monto) AndAlso Math.Abs(monto - d.Total) < 0.01D AndAlso
                Date.TryParseExact(v("fechaEmision"), "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, fecha) AndAlso fecha = d.Fecha
            ' success is always true, and estadoRuc and condDomiRuc are always "00" whether or not
            ' the document was found. SUNAT reports the issuer's actual taxpayer state and
            ' domicile condition.
            Return Json(200, New Dictionary(Of String, Object) From {
                {"success", True}, {"message", "Operation Success! "},
                {"data", New Dictionary(Of String, Object) From {{"estadoCp", If(existe, "1", "0")}, {"estadoRuc", "00"}, {"condDomiRuc", "00"}}}})
        End Function

    End Class

End Namespace
