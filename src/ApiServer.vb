Option Strict On
Imports System.Net
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' All state lives at module level and is shared by every request thread: the listener, the accept
''' thread, the lock that serializes start, stop and status checks, the port actually bound, and
''' (further down) a per-connection-string cache of schema checks.
''' </summary>
Public Module ApiServer

    ' ══════════════════════════════════════════════════════════════════
    ' Servidor HTTP de la API para la app móvil (Android): emparejamiento,
    ' menú, mesas, pedidos, comandas e impresión. El puerto se lee de
    ' tbl_servidor_impresion y cada dispositivo se identifica por token.
    ' ══════════════════════════════════════════════════════════════════

    Private _listener As HttpListener
    ''' <summary>
    ''' Accept thread running Bucle; a new one is created on every successful Iniciar and it ends by
    ''' itself once the listener stops.
    ''' </summary>
    Private _hilo As Thread
    ''' <summary>
    ''' Guards only Iniciar, Detener and Escuchando so a start and a stop cannot interleave; Bucle
    ''' and the request handlers read _listener without taking it.
    ''' </summary>
    Private ReadOnly _lock As New Object
    ''' <summary>
    ''' Port that was actually bound, written only after Start succeeds and reported by /api/health;
    ''' Detener leaves the last value in place.
    ''' </summary>
    Private _puerto As Integer = 0

    ''' <summary>
    ''' Starts the API if it is not already running: it reads the port, tries to bind on all host
    ''' names, falls back to localhost, clears stale device orders, then starts the accept thread.
    ''' Every failure returns quietly after logging, so callers must ask Escuchando to learn the
    ''' outcome.
    ''' </summary>
    Public Sub Iniciar()
        SyncLock _lock
            ' Makes repeated calls harmless while the listener is up; a listener that exists but
            ' has stopped is replaced.
            If _listener IsNot Nothing AndAlso _listener.IsListening Then Return

            ' Si aún no hay puerto configurado en tbl_servidor_impresion, el
            ' servidor queda apagado.
            Dim puerto As Integer = PuertoConfigurado()
            ' PuertoConfigurado returns 0 for no row, an inactive row, a NULL port or a failed
            ' query, so any of these keeps the server off without logging.
            If puerto <= 0 Then Return

            Try
                _listener = New HttpListener()
                ' The '+' wildcard accepts requests addressed to any name or IP of this machine on
                ' that port, which is what lets phones on the local network reach it.
                _listener.Prefixes.Add($"http://+:{puerto}/")
                _listener.Start()
            Catch ex As HttpListenerException
                ' Sin "URL ACL" configurada, Windows no deja a una cuenta sin
                ' derechos de administrador enlazarse al host '+'. Como
                ' respaldo se escucha solo en localhost y se registra el
                ' comando netsh que falta.
                Try
                    ' A new listener is built with only the localhost prefix, so only requests
                    ' made on this same machine are served; phones cannot connect until the URL
                    ' reservation exists. The error is logged even though the server did start.
                    _listener = New HttpListener()
                    _listener.Prefixes.Add($"http://localhost:{puerto}/")
                    _listener.Start()
                    RalraLio.EventLogHelper.LogError(
                        "ApiServer: sin URL ACL, escuchando solo en localhost. " &
                        $"Corra: netsh http add urlacl url=http://+:{puerto}/ user=Todos",
                        ex, Nothing)
                Catch ex2 As Exception
                    ' Both prefixes failed: the listener is dropped so Escuchando reports False
                    ' and a later Iniciar tries again from scratch.
                    RalraLio.EventLogHelper.LogError("ApiServer: no se pudo iniciar", ex2, Nothing)
                    _listener = Nothing
                    Return
                End Try
            Catch ex As Exception
                ' Any other start failure (for example a malformed prefix) ends the same way:
                ' logged, listener cleared, no thread started.
                RalraLio.EventLogHelper.LogError("ApiServer: no se pudo iniciar", ex, Nothing)
                _listener = Nothing
                Return
            End Try
            ' Recorded only once Start has succeeded, so /api/health never reports a port that
            ' could not be bound.
            _puerto = puerto

            ' Limpiamos órdenes viejas que hayan quedado al reiniciar el programa.
            Try
                ' Heartbeat hands out an order only within three minutes of orden_fecha, so an
                ' order set just before a restart could still reach a device; clearing every order
                ' here prevents that. A failure is ignored and startup continues.
                HubEmpresas.EjecutarNoQuery(HubEmpresas.CsPara("sociedades"),
                    "UPDATE tbl_api_dispositivos SET orden=NULL, orden_fecha=NULL WHERE orden IS NOT NULL")
            Catch : End Try

            ' Marked as a background thread so it does not keep the process alive when the
            ' application exits.
            _hilo = New Thread(AddressOf Bucle) With {.IsBackground = True, .Name = "ApiServer"}
            _hilo.Start()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Stopping the listener makes the blocked GetContext in Bucle throw, which ends the accept
    ''' loop. Close errors are swallowed and the field is always cleared, so a following Iniciar
    ''' builds a fresh listener.
    ''' </summary>
    Public Sub Detener()
        SyncLock _lock
            Try
                If _listener IsNot Nothing Then
                    _listener.Stop()
                    _listener.Close()
                End If
            Catch : End Try
            _listener = Nothing
        End SyncLock
    End Sub

    ''' <summary>True while the API's listener is open (Iniciar logs and swallows a failed start).</summary>
    Public Function Escuchando() As Boolean
        ' Taken under the lock so the answer never reflects a half-finished Iniciar or Detener.
        SyncLock _lock
            Return _listener IsNot Nothing AndAlso _listener.IsListening
        End SyncLock
    End Function

    ''' <summary>Puerto de la API, leído de tbl_servidor_impresion para este
    ''' equipo. Sin puerto el servidor de la API queda apagado.</summary>
    Private Function PuertoConfigurado() As Integer
        ' Looks up the row for this machine's name; if several active rows match, the first one
        ' returned decides the port.
        Try
            Dim t As DataTable = HubEmpresas.Consultar(
                HubEmpresas.CsPara("sociedades"),
                "SELECT puerto FROM tbl_servidor_impresion WHERE equipo=@e AND activo=1",
                New MySqlParameter("@e", Environment.MachineName))
            If t IsNot Nothing AndAlso t.Rows.Count > 0 Then
                ' A NULL or non-numeric puerto makes Convert throw; the empty Catch turns that
                ' into 0, which keeps the server off.
                Return Convert.ToInt32(t.Rows(0)("puerto"))
            End If
        Catch : End Try
        Return 0
    End Function

    ''' <summary>
    ''' This thread only accepts: each request is handed to the thread pool, so a slow handler never
    ''' delays the next accept, and handlers run concurrently with each other.
    ''' </summary>
    Private Sub Bucle()
        ' Re-checked after every accepted request, so a Detener between requests ends the loop
        ' even if GetContext had already returned.
        While _listener IsNot Nothing AndAlso _listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ' Blocks until a request arrives; stopping or closing the listener makes it throw,
                ' which is the normal exit path.
                ctx = _listener.GetContext()
            Catch
                Exit While  ' se detuvo
            End Try
            ' Handlers run on pool threads in parallel, so every routine they call must tolerate
            ' simultaneous requests against the same database.
            ThreadPool.QueueUserWorkItem(Sub() Atender(ctx))
        End While
    End Sub

    ''' <summary>
    ''' Dispatch order matters: CORS headers first, then preflight, then the public routes, then
    ''' token resolution, and only then the routed handlers. Any exception escaping a handler is
    ''' logged and answered with 500 and its message.
    ''' </summary>
    Private Sub Atender(ctx As HttpListenerContext)
        Try
            Dim req = ctx.Request
            Dim res = ctx.Response
            ' CORS: la app móvil llama a la API de esta computadora vía fetch
            ' desde su WebView. La autenticación viaja en el header
            ' Authorization (Bearer), no en cookies.
            res.AddHeader("Access-Control-Allow-Origin", "*")
            ' Idempotency-Key is allowed so the WebView may send it, but handlers read idempotency
            ' keys from the JSON body field clave_idem, not from this header.
            res.AddHeader("Access-Control-Allow-Headers", "Authorization, Content-Type, Idempotency-Key, Accept")
            res.AddHeader("Access-Control-Allow-Methods", "GET, POST, OPTIONS")
            ' Preflight requests carry no Authorization header, so they are answered with 204
            ' before the token check; otherwise every cross-origin call from the WebView would be
            ' rejected.
            If req.HttpMethod = "OPTIONS" Then
                res.StatusCode = 204
                res.Close()
                Return
            End If
            ' Trailing slashes are dropped and the path is lowercased, so "/API/Menu/" matches
            ' "/api/menu"; the query string is not part of AbsolutePath. The root "/" becomes ""
            ' and ends as 404 after the token check.
            Dim ruta As String = req.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant()

            ' /api/health es público (sin token).
            If ruta = "/api/health" AndAlso req.HttpMethod = "GET" Then
                ' Public liveness check: reports the machine name, the bound port and the local
                ' time in sortable ISO form, with no database access.
                Responder(res, 200, New With {
                    .ok = True,
                    .equipo = Environment.MachineName,
                    .puerto = _puerto,
                    .hora = Now.ToString("s")
                })
                Return
            End If

            ' Páginas públicas (sin token): descarga del APK y versión publicada.
            If ruta = "/app" AndAlso req.HttpMethod = "GET" Then AppLanding(res) : Return
            ' In a single-line If every statement after Then, including Return after the colon,
            ' runs only when the condition holds; other methods fall through to the token check.
            If ruta = "/app/download" AndAlso req.HttpMethod = "GET" Then AppDescargar(res) : Return
            If ruta = "/api/app-version" AndAlso req.HttpMethod = "GET" Then AppVersion(res) : Return

            ' Resto de rutas: identificación por token (Authorization: Bearer xxx).
            ' Sin empresa para el token → 401.
            Dim ip As String = req.RemoteEndPoint.Address.ToString()
            ' TokenDe yields an empty string when the header is missing or not in Bearer form; a
            ' Nothing result from the lookup stops the request with 401.
            Dim emp = HubEmpresas.EmpresaDeToken(TokenDe(req), ip)
            If emp Is Nothing Then
                Responder(res, 401, New With {.ok = False, .[error] = "Token inválido o dispositivo no autorizado."})
                Return
            End If

            ' The key joins path and method with a space, so a known path with the wrong method
            ' (for example GET /api/login) falls to Case Else and answers 404, not 405.
            Select Case ruta & " " & req.HttpMethod
                Case "/api/whoami GET"
                    Whoami(res, emp)
                ' Login con PIN: identifica al mozo; el PIN se valida en la API
                ' contra su resumen guardado.
                Case "/api/login POST"
                    LoginPin(req, res, emp)
                ' Heartbeat liviano: refresca "última actividad" del dispositivo
                ' y devuelve la orden pendiente.
                Case "/api/heartbeat POST"
                    Heartbeat(req, res, emp)
                Case "/api/menu GET"
                    Menu(req, res, emp)
                Case "/api/areas GET"
                    Areas(res, emp)
                Case "/api/tables GET"
                    Tables(req, res, emp)
                Case "/api/mesa/cuentas GET"
                    MesaCuentas(req, res, emp)
                Case "/api/orders/open GET"
                    OrdersOpen(res, emp)
                Case "/api/articulo/imagen GET"
                    ' Table and column names are fixed here and only the id value comes from the
                    ' query string: "art" for articles and "id" for categories.
                    ImagenDe(req, res, emp, "tbl_articulos", "id", req.QueryString("art"))
                Case "/api/categoria/imagen GET"
                    ImagenDe(req, res, emp, "tbl_categorias", "id", req.QueryString("id"))
                Case "/api/print/ticket POST"
                    PrintTicket(req, res, emp)
                Case "/api/order/submit POST"
                    OrderSubmit(req, res, emp)
                Case "/api/order/comandar POST"
                    OrderComandar(req, res, emp)
                Case "/api/order/detail GET"
                    OrderDetail(req, res, emp)
                Case "/api/order/item/void POST"
                    VoidItem(req, res, emp)
                Case "/api/order/item/note POST"
                    ItemNote(req, res, emp)
                Case "/api/order/split POST"
                    OrderSplit(req, res, emp)
                Case "/api/comanda/entregada POST"
                    ComandaEntregada(req, res, emp)
                Case Else
                    Responder(res, 404, New With {.ok = False, .[error] = "Ruta no encontrada."})
            End Select

        Catch ex As Exception
            ' The handler may already have written and closed the response before failing, so the
            ' 500 attempt is wrapped and its own failure ignored.
            EventLogHelper.LogError("ApiServer.Atender", ex, Nothing)
            Try
                Responder(ctx.Response, 500, New With {.ok = False, .[error] = ex.Message})
            Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' Extracts the token from "Authorization: Bearer xxx", with the prefix compared
    ''' case-insensitively.
    ''' </summary>
    Private Function TokenDe(req As HttpListenerRequest) As String
        Dim auth As String = req.Headers("Authorization")
        ' A header of just "Bearer" has no trailing space and fails StartsWith, so it yields ""
        ' like a missing header.
        If String.IsNullOrWhiteSpace(auth) OrElse Not auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) Then Return ""
        ' Seven characters skip "Bearer " and the remainder is trimmed: "bearer  abc " gives
        ' "abc".
        Return auth.Substring(7).Trim()
    End Function

    ''' <summary>Encola un ticket (COMANDA, PRECUENTA o PEDIDO) en
    ''' tbl_print_jobs con el SP sp_print_encolar; el job lo toma el servicio
    ''' de impresión.</summary>
    Private Sub PrintTicket(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' A malformed or empty body yields an empty dictionary, so tipo becomes "" and the request
        ' ends with 400.
        Dim d As Dictionary(Of String, Object) = LeerJson(req)
        ' Uppercased before checking, so "precuenta" from the client is accepted as PRECUENTA.
        Dim tipo As String = Str(d, "tipo").ToUpperInvariant()
        If tipo <> "COMANDA" AndAlso tipo <> "PRECUENTA" AndAlso tipo <> "PEDIDO" Then
            Responder(res, 400, New With {.ok = False, .[error] = "tipo debe ser COMANDA, PRECUENTA o PEDIDO."})
            Return
        End If
        ' Precuenta: si la venta tiene bonificaciones (Flag 'V') sin autorizar,
        ' se frena hasta que un supervisor la autorice en la caja.
        If tipo = "PRECUENTA" Then
            ' Terminal and sale come from the body; missing values read as 0, which matches no
            ' lines and lets the pre-bill through.
            Dim terPre As Integer = Ent(d, "id_terminal")
            Dim venPre As Integer = Ent(d, "id_venta")
            Dim conBonif As Boolean = False
            Try
                ' Counts live lines (Estado not 99) flagged 'V'; Val parses the count string. If
                ' the query throws, conBonif stays False and the pre-bill is not held back.
                conBonif = Val(Convert.ToString(HubEmpresas.Escalar(emp.Cs,
                    "select count(*) from tbl_pedidod where id_terminal=@t and id_venta=@v and Flag='V' and Estado<>99",
                    New MySqlParameter("@t", terPre),
                    New MySqlParameter("@v", venPre)))) > 0
            Catch : End Try
            ' The authorization check is consulted only when such lines exist; a 409 tells the app
            ' to stop and send the user to the till.
            If conBonif AndAlso Not BonifAut.EstaAutorizada(terPre, venPre) Then
                Responder(res, 409, New With {.ok = False, .[error] =
                    "La cuenta tiene una bonificación sin autorizar. Pide a un supervisor que la autorice en la caja antes de imprimir."})
                Return
            End If
        End If
        ' Nullable arguments go as DBNull when absent: a non-numeric id_area, an empty printer or
        ' empty content. Copies are at least 1, so a missing or zero copias becomes 1 and 3 stays
        ' 3.
        Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
            "CALL sp_print_encolar(@ori,@tipo,@ter,@ven,@area,@imp,@cop,@cont,@ref,@idem)",
            New MySqlParameter("@ori", "APK"),
            New MySqlParameter("@tipo", tipo),
            New MySqlParameter("@ter", Ent(d, "id_terminal")),
            New MySqlParameter("@ven", Ent(d, "id_venta")),
            New MySqlParameter("@area", EntNull(d, "id_area")),
            New MySqlParameter("@imp", StrNull(d, "impresora")),
            New MySqlParameter("@cop", Math.Max(1, Ent(d, "copias"))),
            New MySqlParameter("@cont", StrNull(d, "contenido")),
            New MySqlParameter("@ref", RefConSolicitante(Str(d, "referencia"), Str(d, "solicitante"))),
            New MySqlParameter("@idem", StrNull(d, "clave_idem")))
        ' Takes id_job from the first row the procedure returns; with no rows the response carries
        ' null for id_job but still reports encolado = true.
        Dim jobId As Object = If(dt IsNot Nothing AndAlso dt.Rows.Count > 0, dt.Rows(0)("id_job"), Nothing)
        Responder(res, 200, New With {.ok = True, .empresa = emp.Id, .id_job = jobId, .encolado = True})
    End Sub

    ''' <summary>Referencia del job con quién lo pidió: "referencia|solicitante".
    ''' Vacía → NULL.</summary>
    Private Function RefConSolicitante(referencia As String, solicitante As String) As Object
        ' Both parts are trimmed before joining. ("M5", "mozo1") gives "M5|mozo1"; ("", "mozo1")
        ' gives "|mozo1"; ("M5", "") gives "M5"; both empty give DBNull so the column stays NULL.
        Dim r As String = If(referencia, "").Trim()
        Dim s As String = If(solicitante, "").Trim()
        If s.Length > 0 Then r = r & "|" & s
        If r.Length = 0 Then Return DBNull.Value
        Return r
    End Function

    ''' <summary>Crea un pedido nuevo o AGREGA una ronda a una cuenta que ya
    ''' está abierta. Si el pedido nuevo viene con mesa, la mesa queda enlazada.
    ''' La ronda se comanda sola salvo que el cliente pida lo contrario.</summary>
    Private Sub OrderSubmit(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' Flow: validate terminal and items, check delivery data for new delivery orders, either
        ' reuse id_venta or create the order (linking the table only when it was just created),
        ' insert the round in one transaction, then optionally issue comandas. The response
        ' reports creado, agregado and comandado separately.
        Dim d As Dictionary(Of String, Object) = LeerJson(req)
        Dim terminal As Integer = Ent(d, "id_terminal")
        ' A missing, zero or non-numeric id_terminal reads as 0 through Ent and is rejected before
        ' anything is written.
        If terminal <= 0 Then
            Responder(res, 400, New With {.ok = False, .[error] = "Falta id_terminal."})
            Return
        End If
        Dim items As Newtonsoft.Json.Linq.JArray = Nothing
        ' Newtonsoft leaves nested arrays in the dictionary as JSON tokens; serializing and
        ' parsing again yields a JArray whatever shape it arrived in. An object or scalar makes
        ' TryCast return Nothing, which is answered below with 400.
        If d.ContainsKey("items") AndAlso d("items") IsNot Nothing Then
            items = TryCast(JsonConvert.DeserializeObject(JsonConvert.SerializeObject(d("items"))), Newtonsoft.Json.Linq.JArray)
        End If
        If items Is Nothing OrElse items.Count = 0 Then
            Responder(res, 400, New With {.ok = False, .[error] = "El pedido no tiene ítems."})
            Return
        End If
        ' Both read 0 when absent: no table link and, for id_venta, a new order.
        Dim idMesa As Integer = Ent(d, "id_mesa")
        Dim idVentaExistente As Integer = Ent(d, "id_venta")
        ' Un pedido nuevo en una mesa de un área "Delivery" tiene que traer la
        ' dirección de entrega.
        Dim esDelivery As Boolean = idMesa > 0 AndAlso EsDeliveryMesa(emp.Cs, idMesa)
        If esDelivery AndAlso idVentaExistente = 0 Then
            ' The phone is normalized by DeliveryEntrega before its length is checked; the raw
            ' value is what GuardarEntregaApi later stores.
            Dim telN As String = DeliveryEntrega.NormalizarTelefono(Str(d, "telefono"))
            ' All three are required: a normalized phone of at least 6 characters plus non-blank
            ' address and district; "  " for the district fails, and any gap is answered 422
            ' before anything is written.
            If telN.Length < 6 OrElse Str(d, "direccion").Trim().Length = 0 OrElse Str(d, "distrito").Trim().Length = 0 Then
                Responder(res, 422, New With {.ok = False, .[error] =
                    "Pedido de delivery: registra la dirección de entrega (teléfono, dirección y distrito)."})
                Return
            End If
        End If
        ' Comanda sola por defecto, salvo que el cliente mande
        ' comandar = false / 0 / no.
        Dim comandarAlEmpujar As Boolean = True
        ' Str turns a JSON false into "False", hence the lowercasing: false, "0", "no" (any case)
        ' disable the automatic comanda; true, "yes", 1 or any other text keep it on.
        If d.ContainsKey("comandar") AndAlso d("comandar") IsNot Nothing Then
            Dim c As String = Convert.ToString(d("comandar")).Trim().ToLowerInvariant()
            comandarAlEmpujar = Not (c = "false" OrElse c = "0" OrElse c = "no")
        End If
        Dim idVenta As Integer
        ' recienCreada is true only when the procedure reports it created the order; agregar
        ' decides whether the round's items get inserted.
        Dim recienCreada As Boolean = False
        Dim agregar As Boolean
        If idVentaExistente > 0 Then
            ' El dispositivo ya la abrió antes: se agrega la ronda.
            idVenta = idVentaExistente
            ' A client-supplied id_venta is used as is; no check here that it belongs to this
            ' terminal or is still open.
            agregar = True
        Else
            ' The idempotency key goes to the creation procedure, so for a new order it is handled
            ' there and is not inserted into tbl_api_idem below.
            Dim nuevoDt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "CALL sp_api_pedido_nuevo(@ter,@cli,@nom,@ven,@idem)",
                New MySqlParameter("@ter", terminal),
                New MySqlParameter("@cli", Str(d, "cliente")),
                New MySqlParameter("@nom", Str(d, "nombre")),
                New MySqlParameter("@ven", Str(d, "vendedor")),
                New MySqlParameter("@idem", Str(d, "clave_idem")))
            ' No row back means the creation failed; nothing else has been written by this method
            ' at this point.
            If nuevoDt Is Nothing OrElse nuevoDt.Rows.Count = 0 Then
                Responder(res, 500, New With {.ok = False, .[error] = "No se pudo crear el pedido."})
                Return
            End If
            idVenta = Convert.ToInt32(nuevoDt.Rows(0)("id_venta"))
            ' When creado is not 1, the returned id_venta is reported but agregar stays False: no
            ' items, no table link, no comanda.
            recienCreada = Convert.ToInt32(nuevoDt.Rows(0)("creado")) = 1
            agregar = recienCreada
            ' Pedido recién creado con mesa: se enlaza la mesa.
            If recienCreada AndAlso idMesa > 0 Then
                ' The linking steps run as separate statements outside any transaction; the first
                ' one that throws skips the rest, is logged, and the round is still inserted. The
                ' Cliente update picks the client whose RUC equals the table id, else the table
                ' and area descriptions ("Mesa 4" in "Terraza" gives "MESA 4 TERRAZA"), else keeps
                ' the current value.
                Try
                    ' INSERT IGNORE makes a repeated link for the same order and table a no-op
                    ' instead of an error, as does the partition insert after it.
                    HubEmpresas.EjecutarNoQuery(emp.Cs,
                        "INSERT IGNORE INTO tbl_pedidomesa (id_terminal, id_venta, id_mesa, Estado) VALUES (@t,@v,@m,1)",
                        New MySqlParameter("@t", terminal), New MySqlParameter("@v", idVenta), New MySqlParameter("@m", idMesa))
                    ' La mesa pasa a ser la partición principal del pedido.
                    HubEmpresas.EjecutarNoQuery(emp.Cs,
                        "INSERT IGNORE INTO tbl_particiones (id_mesa, id_terminal, id_venta, estado) VALUES (@m,@t,@v,1)",
                        New MySqlParameter("@m", idMesa), New MySqlParameter("@t", terminal), New MySqlParameter("@v", idVenta))
                    ' The table id goes as text: compared with c.RUC as a number, a RUC such as 'CEL...'
                    ' would be truncated and, in strict mode, fail the UPDATE.
                    HubEmpresas.EjecutarNoQuery(emp.Cs,
                        "UPDATE tbl_pedidoh p " &
                        "   SET p.id_cliente = @m, " &
                        "       p.Cliente = UPPER(COALESCE( " &
                        "           (SELECT c.Nombre FROM tbl_clientes c WHERE c.RUC = @m LIMIT 1), " &
                        "           (SELECT CONCAT(mm.Descripcion,' ',IFNULL(a.Descripcion,'')) " &
                        "              FROM tbl_mesas mm LEFT JOIN tbl_areas a ON a.id = mm.id_area WHERE mm.id = @m LIMIT 1), " &
                        "           p.Cliente)) " &
                        " WHERE p.id_terminal = @t AND p.id_venta = @v",
                        New MySqlParameter("@m", idMesa.ToString()), New MySqlParameter("@t", terminal), New MySqlParameter("@v", idVenta))
                    ' Delivery: teléfono, dirección, distrito, referencia y, si
                    ' el app mandó coordenadas, la ubicación.
                    If esDelivery Then
                        ' Coordinates are passed as raw strings and parsed inside; that routine
                        ' logs its own errors, so a delivery failure never aborts the order.
                        GuardarEntregaApi(emp.Cs, terminal, idVenta,
                            Str(d, "nombre"), Str(d, "telefono"), Str(d, "direccion"), Str(d, "distrito"),
                            Str(d, "referencia"), Str(d, "lat"), Str(d, "lng"))
                    End If
                Catch ex As Exception
                    ' Logged with the company database name; the request goes on to insert the
                    ' items.
                    EventLogHelper.LogError("ApiServer.OrderSubmit: enlazar mesa", ex, emp.BDNom)
                End Try
            End If
        End If
        ' Los ítems viajan en UNA sola transacción: si alguno falla se
        ' revierte la ronda completa.
        If agregar Then
            ' Used only for rounds added to an existing order, since new orders passed the key to
            ' the creation procedure.
            Dim claveIdem As String = Str(d, "clave_idem")
            ' A dedicated connection carries one transaction for the idempotency row and every
            ' item, so a failing item rolls back the whole round.
            Using bd As New MySqlConnection(emp.Cs)
                bd.Open()
                Using tr As MySqlTransaction = bd.BeginTransaction()
                    Try
                        Dim ok As Boolean = True
                        ' Clave idempotente: si ya estaba registrada, la ronda
                        ' no se repite.
                        If claveIdem <> "" AndAlso Not recienCreada Then
                            ' If the key is already stored, the INSERT IGNORE affects zero rows:
                            ' ok becomes False, no items are inserted, the empty transaction
                            ' commits and agregar ends False, so a retried round is neither
                            ' duplicated nor comanded again.
                            Using cm As New MySqlCommand(
                                "INSERT IGNORE INTO tbl_api_idem (clave_idem, id_terminal, id_venta) VALUES (@k,@t,@v)", bd, tr)
                                cm.Parameters.AddWithValue("@k", claveIdem)
                                cm.Parameters.AddWithValue("@t", terminal)
                                cm.Parameters.AddWithValue("@v", idVenta)
                                If cm.ExecuteNonQuery() = 0 Then ok = False
                            End Using
                        End If
                        If ok Then
                            For Each it In items
                                ' Items without an article id are skipped silently instead of
                                ' failing the round.
                                Dim idArt As String = Convert.ToString(it("id_articulo"))
                                If String.IsNullOrWhiteSpace(idArt) Then Continue For
                                Dim cant As Decimal
                                ' Parsed with the invariant culture: "1.5" gives 1.5; anything
                                ' unparsable, zero or negative becomes 1. NumberStyles.Any also
                                ' accepts a thousands separator, so "1,5" reads as 15.
                                If Not Decimal.TryParse(Convert.ToString(it("cantidad")), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, cant) OrElse cant <= 0 Then cant = 1
                                Using cmd As New MySqlCommand(
                                    "CALL sp_api_pedido_item(@ter,@ven,@art,@cant,@nota)", bd, tr)
                                    cmd.Parameters.AddWithValue("@ter", terminal)
                                    cmd.Parameters.AddWithValue("@ven", idVenta)
                                    cmd.Parameters.AddWithValue("@art", idArt)
                                    cmd.Parameters.AddWithValue("@cant", cant)
                                    ' The note is the item's text or "" when the item has none.
                                    cmd.Parameters.AddWithValue("@nota", Convert.ToString(it("nota")))
                                    cmd.ExecuteNonQuery()
                                End Using
                            Next
                        End If
                        ' Commits even when ok is False; the transaction then holds nothing, so
                        ' this just closes it.
                        tr.Commit()
                        agregar = ok
                    Catch exTx As Exception
                        ' A failed rollback is ignored. The order header and table link written
                        ' earlier are outside this transaction and remain.
                        Try : tr.Rollback() : Catch : End Try
                        EventLogHelper.LogError("ApiServer.OrderSubmit: ronda agregar", exTx, emp.BDNom)
                        Responder(res, 500, New With {.ok = False, .[error] = "No se pudo agregar la ronda (se revirtió completa)."})
                        Return
                    End Try
                End Using
            End Using
        End If
        ' Comandas are issued only when a round was actually inserted and the client did not opt
        ' out.
        Dim comandado As Boolean = agregar AndAlso comandarAlEmpujar
        If comandado Then
            Try
                ' RegistrarComandas logs and rethrows; here the failure only turns comandado to
                ' False, because the items are already committed and the answer stays 200.
                RegistrarComandas(emp, terminal, idVenta, Str(d, "mesa"))
            Catch ex As Exception
                comandado = False
            End Try
        End If
        Responder(res, 200, New With {.ok = True, .empresa = emp.Id, .id_terminal = terminal,
            .id_venta = idVenta, .creado = recienCreada, .agregado = agregar, .comandado = comandado})
    End Sub

    ''' <summary>Comanda lo que falta del pedido en las áreas de atención
    ''' (cantidad total menos lo ya comandado), agrupado por estación.</summary>
    Private Sub OrderComandar(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' Re-issues comandas for whatever is still pending; a call with nothing pending writes
        ' nothing, so repeating it does not duplicate kitchen tickets.
        Dim d As Dictionary(Of String, Object) = LeerJson(req)
        Dim terminal As Integer = Ent(d, "id_terminal")
        Dim venta As Integer = Ent(d, "id_venta")
        ' Both ids must be positive; Ent gives 0 for missing or non-numeric values.
        If terminal <= 0 OrElse venta <= 0 Then
            Responder(res, 400, New With {.ok = False, .[error] = "Falta id_terminal o id_venta."})
            Return
        End If
        Try
            RegistrarComandas(emp, terminal, venta, Str(d, "mesa"))
            Responder(res, 200, New With {.ok = True, .id_terminal = terminal, .id_venta = venta})
        Catch ex As Exception
            EventLogHelper.LogError("ApiServer.OrderComandar", ex, emp.BDNom)
            ' The raw exception message is returned to the app along with the 500.
            Responder(res, 500, New With {.ok = False, .[error] = ex.Message})
        End Try
    End Sub

    ''' <summary>Garantiza las columnas de trazabilidad de quién mandó (y desde
    ''' qué dispositivo) cada comanda. ADD COLUMN IF NOT EXISTS es inocuo si ya
    ''' existen. Se hace una sola vez por cadena de conexión.</summary>
    Private ReadOnly _envioAsegurado As New System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Only a confirmed column is cached, so a database where the ALTER fails is retried on every
    ''' call. The lock covers only the set, so two threads may both run the ALTER for the same
    ''' connection string; IF NOT EXISTS lets the second one add nothing.
    ''' </summary>
    Private Function AsegurarColumnasEnvio(cs As String) As Boolean
        SyncLock _envioAsegurado
            If _envioAsegurado.Contains(cs) Then Return True
        End SyncLock
        Try
            Try
                HubEmpresas.EjecutarNoQuery(cs,
                    "ALTER TABLE tbl_comandas " &
                    " ADD COLUMN IF NOT EXISTS enviada_por    VARCHAR(60) DEFAULT NULL AFTER mozo," &
                    " ADD COLUMN IF NOT EXISTS terminal_envio VARCHAR(60) DEFAULT NULL AFTER enviada_por")
            Catch : End Try
            ' The ALTER's own error is ignored; this catalog check of the current database is what
            ' decides the result.
            Dim v As Object = HubEmpresas.Escalar(cs,
                "SELECT COUNT(*) FROM information_schema.columns " &
                "WHERE table_schema = DATABASE() AND table_name = 'tbl_comandas' AND column_name = 'enviada_por'")
            ' A count of zero, NULL or a failed query all return False, and callers then omit the
            ' traceability columns from their inserts.
            If v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso Convert.ToInt32(v) > 0 Then
                SyncLock _envioAsegurado
                    _envioAsegurado.Add(cs)
                End SyncLock
                Return True
            End If
        Catch : End Try
        Return False
    End Function

    ''' <summary>Arma las comandas agrupando lo pendiente por estación y,
    ''' cuando la estación imprime, encola la impresión en tbl_print_jobs con
    ''' sp_print_encolar. Cada comanda queda marcada con el mozo del pedido y,
    ''' si existen las columnas, con quién la envió desde el APK.</summary>
    Private Sub RegistrarComandas(emp As HubEmpresas.Empresa, terminal As Integer, venta As Integer, mesa As String)
        ' Steps: detect the traceability columns, resolve the waiter's name, read pending
        ' quantities per station, then per station create a numbered comanda, its items and, when
        ' the station prints, a print job. Errors are logged and rethrown, except printing errors,
        ' which are only logged.
        Try
            Dim tieneEnvio As Boolean = AsegurarColumnasEnvio(emp.Cs)
            ' El mozo del pedido (tbl_pedidoh.id_vendedor → usuario o vendedor).
            Dim mozo As String = ""
            Try
                ' Falls back from user name to seller name to the raw id (unless it is '0') to '';
                ' collations are forced on both sides so the joins compare text the same way
                ' whatever each table's default is.
                Dim vm As Object = HubEmpresas.Escalar(emp.Cs,
                    "SELECT COALESCE(NULLIF(TRIM(u.Nombres COLLATE utf8mb4_uca1400_ai_ci),''), NULLIF(TRIM(ve.Nombres COLLATE utf8mb4_uca1400_ai_ci),''), NULLIF(h.id_vendedor COLLATE utf8mb4_uca1400_ai_ci,'0'), '') " &
                    "FROM tbl_pedidoh h " &
                    "LEFT JOIN tbl_usuarios  u  ON u.id  COLLATE utf8mb4_uca1400_ai_ci = h.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
                    "LEFT JOIN tbl_vendedores ve ON ve.id COLLATE utf8mb4_uca1400_ai_ci = h.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
                    "WHERE h.id_terminal=@t AND h.id_venta=@v LIMIT 1",
                    New MySqlParameter("@t", terminal), New MySqlParameter("@v", venta))
                ' A NULL or missing result leaves the name empty, and it is stored as "" in the
                ' comanda.
                mozo = If(vm Is Nothing OrElse IsDBNull(vm), "", Convert.ToString(vm))
            Catch : End Try
            ' Lo pendiente de comandar, por estación (área de tipo=2 donde se
            ' prepara cada artículo).
            Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "SELECT a.id id_area, UPPER(IFNULL(a.destino,'IMPRESORA')) destino, IFNULL(a.minutos_alerta,10) minutos_alerta, " &
                "       d.Secuencia, d.id_articulo, " &
                "       LEFT(COALESCE(NULLIF(TRIM(aa.parte),''), ar.Descripcion, d.id_articulo),120) descripcion, " &
                "       IFNULL(d.Comentarios,'') nota, " &
                "       d.Cantidad - IFNULL((SELECT SUM(ci.cantidad) FROM tbl_comanda_items ci " &
                "           JOIN tbl_comandas c ON c.id=ci.id_comanda " &
                "          WHERE c.id_terminal=d.id_terminal AND c.id_venta=d.id_venta AND c.id_area=a.id " &
                "            AND c.estado<>'ANULADA' AND ci.secuencia=d.Secuencia),0) pendiente " &
                "FROM tbl_pedidod d " &
                "JOIN tbl_articulo_areas_atencion aa ON aa.id_articulo=d.id_articulo " &
                "JOIN tbl_areas a ON a.id=aa.id_area AND a.tipo=2 AND a.activo=1 " &
                "LEFT JOIN tbl_articulos ar ON ar.id=d.id_articulo " &
                "WHERE d.id_terminal=@t AND d.id_venta=@v AND d.flag='P' " &
                "HAVING pendiente>0 " &
                "ORDER BY IFNULL(a.orden,a.id), d.Secuencia",
                New MySqlParameter("@t", terminal), New MySqlParameter("@v", venta))
            ' pendiente is the line quantity minus what non-annulled comandas of the same area and
            ' sequence already hold: 3 ordered with 2 sent gives 1; if that comanda was ANULADA it
            ' gives 3. Only flag 'P' lines count, and an article served by two stations yields one
            ' row per station. Nothing pending means no writes.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return

            ' Groups rows by station while keeping the first-seen order, which follows the SQL
            ' ordering by area order and then sequence.
            Dim estaciones As New List(Of Integer)
            Dim porEstacion As New Dictionary(Of Integer, List(Of DataRow))
            ' The first row per station supplies destino and minutos_alerta, which depend only on
            ' the area and are the same on every row of that group.
            Dim cabEstacion As New Dictionary(Of Integer, DataRow)
            For Each r As DataRow In dt.Rows
                Dim idArea As Integer = Convert.ToInt32(r("id_area"))
                If Not porEstacion.ContainsKey(idArea) Then
                    porEstacion(idArea) = New List(Of DataRow)
                    cabEstacion(idArea) = r
                    estaciones.Add(idArea)
                End If
                porEstacion(idArea).Add(r)
            Next

            For Each idArea In estaciones
                Dim r = cabEstacion(idArea)
                ' Already uppercased by the SQL with IMPRESORA as the default, so only surrounding
                ' spaces need removing.
                Dim destino As String = Convert.ToString(r("destino")).Trim()
                Dim minAlerta As Integer = Convert.ToInt32(r("minutos_alerta"))

                ' Número de comanda por terminal y día, con hasta 5 intentos.
                Dim idCom As Integer = 0
                ' The number is the day's highest for this terminal plus one (comandas 1 to 7
                ' today give 8). Any exception retries with a freshly read number; on the fifth it
                ' is rethrown, the outer handler logs and rethrows, and stations not yet reached
                ' get no comanda.
                For intento As Integer = 1 To 5
                    Try
                        Dim nro As Integer = 1
                        Dim vn As Object = HubEmpresas.Escalar(emp.Cs,
                            "SELECT IFNULL(MAX(numero),0)+1 FROM tbl_comandas WHERE id_terminal=@t AND fecha=CURDATE()",
                            New MySqlParameter("@t", terminal))
                        If vn IsNot Nothing AndAlso Not IsDBNull(vn) Then nro = Convert.ToInt32(vn)
                        ' Guards against a zero or negative value read back from the table.
                        If nro <= 0 Then nro = 1

                        Dim sNames As String = "(id_terminal,id_venta,id_area,numero,fecha,destino,estado,minutos_alerta,mesa,mozo"
                        Dim sVals As String = "(@t,@v,@a,@n,CURDATE(),@dest,'ENVIADA',@min,@mesa,@mozo"
                        Dim sPars As New List(Of MySqlParameter) From {
                            New MySqlParameter("@t", terminal),
                            New MySqlParameter("@v", venta),
                            New MySqlParameter("@a", idArea),
                            New MySqlParameter("@n", nro),
                            New MySqlParameter("@dest", destino),
                            New MySqlParameter("@min", minAlerta),
                            New MySqlParameter("@mesa", If(mesa, "")),
                            New MySqlParameter("@mozo", mozo)
                        }
                        ' Traceability columns are added only when they are confirmed to exist;
                        ' enviada_por repeats the waiter's name and terminal_envio is the literal
                        ' 'APK'.
                        If tieneEnvio Then
                            sNames &= ",enviada_por,terminal_envio"
                            sVals &= ",@env,'APK'"
                            sPars.Add(New MySqlParameter("@env", mozo))
                        End If
                        HubEmpresas.EjecutarNoQuery(emp.Cs,
                            "INSERT INTO tbl_comandas " & sNames & ") VALUES " & sVals & ")",
                            sPars.ToArray())
                        ' The new row is found as the highest id with this terminal, today's date
                        ' and the number just used.
                        Dim vid As Object = HubEmpresas.Escalar(emp.Cs,
                            "SELECT IFNULL(MAX(id),0) FROM tbl_comandas WHERE id_terminal=@t AND fecha=CURDATE() AND numero=@n",
                            New MySqlParameter("@t", terminal), New MySqlParameter("@n", nro))
                        idCom = If(vid Is Nothing OrElse IsDBNull(vid), 0, Convert.ToInt32(vid))
                    Catch
                        If intento = 5 Then Throw
                        Continue For
                    End Try
                    ' An attempt that did not throw but found no id moves on to the next attempt;
                    ' after five such attempts idCom stays 0 and the station is skipped.
                    If idCom > 0 Then Exit For
                Next
                If idCom = 0 Then Continue For

                For Each it As DataRow In porEstacion(idArea)
                    ' Se resta en Decimal: un Integer convertiría fracciones
                    ' pendientes en "0".
                    Dim pend As Decimal = 0
                    ' A value that does not parse leaves pend at 0 and the line is skipped by the
                    ' check below.
                    Decimal.TryParse(Convert.ToString(it("pendiente")), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, pend)
                    If pend <= 0 Then Continue For
                    HubEmpresas.EjecutarNoQuery(emp.Cs,
                        "INSERT INTO tbl_comanda_items (id_comanda,secuencia,id_articulo,descripcion,cantidad,nota) VALUES (@c,@s,@art,@desc,@cant,@nota)",
                        New MySqlParameter("@c", idCom),
                        New MySqlParameter("@s", Convert.ToInt32(it("Secuencia"))),
                        New MySqlParameter("@art", Convert.ToString(it("id_articulo"))),
                        New MySqlParameter("@desc", Convert.ToString(it("descripcion"))),
                        New MySqlParameter("@cant", pend),
                        New MySqlParameter("@nota", Convert.ToString(it("nota"))))
                Next

                ' La comanda se encola en print_jobs con una clave idempotente
                ' por terminal, venta, área y comanda.
                If destino = "IMPRESORA" OrElse destino = "AMBAS" Then
                    Try
                        ' One key per comanda: terminal 2, sale 150, area 7, comanda 31 give
                        ' "cmd-2-150-7-31"; since each run creates a new comanda id, reprinting
                        ' requires a new comanda.
                        Dim evento As String = String.Format("cmd-{0}-{1}-{2}-{3}", terminal, venta, idArea, idCom)
                        ' With the traceability columns, the enqueue and the job-to-comanda link
                        ' share one transaction on their own connection; without them the job is
                        ' only enqueued, with identical arguments.
                        If tieneEnvio Then
                            ' Encolado y enlace del job a la comanda en una sola
                            ' transacción.
                            Using cn As New MySqlConnection(emp.Cs)
                                cn.Open()
                                Using trEv = cn.BeginTransaction()
                                    Dim idJob As Integer = 0
                                    Using cm As New MySqlCommand("CALL sp_print_encolar('APK','COMANDA',@t,@v,@a,NULL,1,NULL,@ref,@idem)", cn, trEv)
                                        cm.Parameters.AddWithValue("@t", terminal)
                                        cm.Parameters.AddWithValue("@v", venta)
                                        cm.Parameters.AddWithValue("@a", idArea)
                                        ' A blank table label goes as "" rather than NULL as the
                                        ' job reference.
                                        cm.Parameters.AddWithValue("@ref", If(String.IsNullOrWhiteSpace(mesa), "", mesa))
                                        cm.Parameters.AddWithValue("@idem", evento)
                                        ' The reader is disposed before the UPDATE because a
                                        ' connection can have only one open reader at a time.
                                        Using rd As MySqlDataReader = cm.ExecuteReader()
                                            If rd.Read() Then
                                                Dim jv As Object = rd("id_job")
                                                If jv IsNot Nothing AndAlso Not Convert.IsDBNull(jv) Then idJob = Convert.ToInt32(jv)
                                            End If
                                        End Using
                                    End Using
                                    If idJob > 0 Then
                                        ' Links only a job that has no comanda yet, leaving an
                                        ' already-linked job untouched.
                                        Using cm As New MySqlCommand("UPDATE tbl_print_jobs SET id_comanda=@c WHERE id=@j AND id_comanda IS NULL", cn, trEv)
                                            cm.Parameters.AddWithValue("@c", idCom)
                                            cm.Parameters.AddWithValue("@j", idJob)
                                            cm.ExecuteNonQuery()
                                        End Using
                                    End If
                                    ' If anything throws before this commit, disposing the
                                    ' transaction rolls it back; the comanda and its items remain,
                                    ' and the print failure is only logged by the Catch below.
                                    trEv.Commit()
                                End Using
                            End Using
                        Else
                            HubEmpresas.Consultar(emp.Cs,
                                "CALL sp_print_encolar('APK','COMANDA',@t,@v,@a,NULL,1,NULL,@ref,@idem)",
                                New MySqlParameter("@t", terminal),
                                New MySqlParameter("@v", venta),
                                New MySqlParameter("@a", idArea),
                                New MySqlParameter("@ref", If(String.IsNullOrWhiteSpace(mesa), "", mesa)),
                                New MySqlParameter("@idem", evento))
                        End If
                    Catch ex As Exception
                        EventLogHelper.LogError("ApiServer.RegistrarComandas: imprimir", ex, emp.BDNom)
                    End Try
                End If
            Next
        Catch ex As Exception
            ' Rethrown so OrderSubmit can report comandado = false and OrderComandar can answer
            ' 500.
            EventLogHelper.LogError("ApiServer.RegistrarComandas", ex, emp.BDNom)
            Throw
        End Try
    End Sub

    ''' <summary>Detalle de una cuenta (para la vista del mozo en el celular):
    ''' cabecera (mesa, mozo, total) y los ítems vivos con la secuencia que el
    ''' cliente necesita para anularlos.</summary>
    Private Sub OrderDetail(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' Terminal and sale come from the query parameters t and v; missing or non-numeric values
        ' stay 0 and are answered with 400.
        Dim terminal As Integer = 0, venta As Integer = 0
        Integer.TryParse(req.QueryString("t"), terminal)
        Integer.TryParse(req.QueryString("v"), venta)
        If terminal <= 0 OrElse venta <= 0 Then
            Responder(res, 400, New With {.ok = False, .[error] = "Faltan t y v."})
            Return
        End If
        ' The table label comes from the link with the highest table id, whatever that link's
        ' estado; the waiter uses the same user, seller, raw id fallback chain as comandas.
        Dim cab As DataTable = HubEmpresas.Consultar(emp.Cs,
            "SELECT p.id_venta, IFNULL(p.Total,0) total, " &
            "  COALESCE(NULLIF(TRIM(u.Nombres),''), NULLIF(TRIM(ve.Nombres),''), NULLIF(p.id_vendedor,'0'), '') mozo, " &
            "  IFNULL((SELECT CONCAT('Mesa ', m.Numero) FROM tbl_pedidomesa pm " &
            "          JOIN tbl_mesas m ON m.id = pm.id_mesa " &
            "          WHERE pm.id_terminal=p.id_terminal AND pm.id_venta=p.id_venta ORDER BY pm.id_mesa DESC LIMIT 1),'') mesa " &
            "FROM tbl_pedidoh p " &
            "LEFT JOIN tbl_usuarios  u  ON u.id  COLLATE utf8mb4_uca1400_ai_ci = p.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
            "LEFT JOIN tbl_vendedores ve ON ve.id COLLATE utf8mb4_uca1400_ai_ci = p.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
            "WHERE p.id_terminal=@t AND p.id_venta=@v LIMIT 1",
            New MySqlParameter("@t", terminal), New MySqlParameter("@v", venta))
        ' No header row for that terminal and sale means the account does not exist, answered with
        ' 404.
        If cab Is Nothing OrElse cab.Rows.Count = 0 Then
            Responder(res, 404, New With {.ok = False, .[error] = "Cuenta no encontrada."})
            Return
        End If
        ' Solo ítems vivos: los anulados (Estado 99) no se listan.
        Dim itemsDt As DataTable = HubEmpresas.Consultar(emp.Cs,
            "SELECT d.Secuencia, d.id_articulo, a.Descripcion, d.Cantidad, d.Precio, d.Total, d.Flag, " &
            "       IFNULL(d.Comentarios,'') nota " &
            "FROM tbl_pedidod d JOIN tbl_articulos a ON a.id = d.id_articulo " &
            "WHERE d.id_terminal=@t AND d.id_venta=@v AND IFNULL(d.Estado,0)<>99 " &
            "  AND d.Flag IN ('P','B','R','V') " &
            "ORDER BY d.Secuencia",
            New MySqlParameter("@t", terminal), New MySqlParameter("@v", venta))
        ' The item query inner-joins articles, so a line whose article row is missing does not
        ' appear even if it is live.
        Dim items As New List(Of Object)
        If itemsDt IsNot Nothing Then
            For Each r As DataRow In itemsDt.Rows
                items.Add(New With {
                    .secuencia = Convert.ToInt32(r("Secuencia")),
                    .id_articulo = Convert.ToString(r("id_articulo")),
                    .nombre = Convert.ToString(r("Descripcion")),
                    .cantidad = Convert.ToDecimal(r("Cantidad")),
                    .precio = Convert.ToDecimal(r("Precio")),
                    .total = Convert.ToDecimal(r("Total")),
                    .flag = Convert.ToString(r("Flag")).Trim(),
                    .nota = Convert.ToString(r("nota"))
                })
            Next
        End If
        ' The total is the header's stored Total, not a sum of the listed items.
        Responder(res, 200, New With {
            .ok = True,
            .id_terminal = terminal,
            .id_venta = venta,
            .mesa = Convert.ToString(cab.Rows(0)("mesa")),
            .mozo = Convert.ToString(cab.Rows(0)("mozo")),
            .total = Convert.ToDecimal(cab.Rows(0)("total")),
            .items = items
        })
    End Sub

    ''' <summary>Anula un ítem vivo de una cuenta abierta. Si el control
    ''' ANULARITEMPEDIDO está activo, sin PIN la API responde 409 con
    ''' requiere_autorizacion=true para que la app pida un PIN de supervisor;
    ''' un PIN sin permiso o incorrecto recibe 403. Solo el borrado real
    ''' (borrado>0) se anota en la auditoría. El borrado lo hace el SP
    ''' sp_api_void_item.</summary>
    Private Sub VoidItem(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' Order of checks: required ids, account exists, account still open, labels read,
        ' supervisor PIN when the control is on, deletion by the procedure, audit on real
        ' deletion, fresh total.
        Dim d As Dictionary(Of String, Object) = LeerJson(req)
        Dim terminal As Integer = Ent(d, "id_terminal")
        Dim venta As Integer = Ent(d, "id_venta")
        Dim sec As Integer = Ent(d, "secuencia")
        Dim vendedor As String = Str(d, "vendedor")
        Dim pinAut As String = Str(d, "pin_autoriza")
        If terminal <= 0 OrElse venta <= 0 OrElse sec <= 0 Then
            Responder(res, 400, New With {.ok = False, .[error] = "Faltan id_terminal, id_venta y secuencia."})
            Return
        End If
        ' Si la cuenta ya no está abierta (estado 1 o 2) no se anula nada.
        Dim vEst As Object = HubEmpresas.Escalar(emp.Cs,
            "SELECT Estado FROM tbl_pedidoh WHERE id_terminal=@t AND id_venta=@v LIMIT 1",
            New MySqlParameter("@t", terminal),
            New MySqlParameter("@v", venta))
        ' No header row gives Nothing; a NULL Estado fails the integer parse, reads as 0 and is
        ' refused below as not open.
        If vEst Is Nothing Then
            Responder(res, 404, New With {.ok = False, .[error] = "Cuenta no encontrada."})
            Return
        End If
        Dim est As Integer = 0
        Integer.TryParse(Convert.ToString(vEst), est)
        ' Only states 1 and 2 count as open, matching the filters used by the table and account
        ' queries.
        If est <> 1 AndAlso est <> 2 Then
            Responder(res, 409, New With {.ok = False, .[error] = "La cuenta ya no está abierta; no se puede anular."})
            Return
        End If
        ' Etiquetas de lo que se anula (para la auditoría). Se leen antes de
        ' borrar.
        Dim artDesc As String = Convert.ToString(HubEmpresas.Escalar(emp.Cs,
            "SELECT LEFT(IFNULL(ar.Descripcion, d.id_articulo),80) FROM tbl_pedidod d LEFT JOIN tbl_articulos ar ON ar.id=d.id_articulo " &
            "WHERE d.id_terminal=@t AND d.id_venta=@v AND d.Secuencia=@s LIMIT 1",
            New MySqlParameter("@t", terminal),
            New MySqlParameter("@v", venta),
            New MySqlParameter("@s", sec)))
        ' Padded labels: terminal 3 and sale 152 give "PD 003-000152"; longer numbers are not cut,
        ' so sale 1234567 gives "PD 003-1234567".
        Dim docLabel As String = "PD " & terminal.ToString().PadLeft(3, "0"c) & "-" & venta.ToString().PadLeft(6, "0"c)
        ' Read before the deletion so the audit can still name the article; "Elimina: PIZZA (sec
        ' 4)", or "ítem" when nothing was found.
        Dim detalle As String = "Elimina: " & If(String.IsNullOrEmpty(artDesc), "ítem", artDesc) & " (sec " & sec & ")"
        ' Sin PIN se frena el pedido (409) y el cliente pide el PIN; con PIN que
        ' no autoriza → 403; supervisor válido → anula a su nombre.
        Dim requiere As Boolean = RequiereAutorizacion(emp, "ANULARITEMPEDIDO")
        Dim supervisor As String = ""
        ' With the control off no PIN is asked for and supervisor stays "", which the audit
        ' records together with a "control desactivado" note.
        If requiere Then
            If String.IsNullOrWhiteSpace(pinAut) Then
                Responder(res, 409, New With {.ok = False, .requiere_autorizacion = True,
                    .accion = "Eliminar ítem del pedido", .[error] = "Requiere autorización de un supervisor."})
                Return
            End If
            ' Distinguishes a PIN that matches no active user from a valid PIN lacking
            ' AUT_ANULARITEMPEDIDO, so the app can show the right message.
            Dim ver As AutorizacionService.Verificacion = VerificarPinAut(emp, "ANULARITEMPEDIDO", pinAut)
            If Not ver.Autoriza Then
                Dim why As String = If(ver.PinValido, " · sin permiso para anular", " · PIN no válido")
                ' Refused attempts are audited with concedida = False; the supervisor field holds
                ' the matched user id, which is empty when the PIN matched no one.
                AnotarAuditoria(emp, "ANULARITEMPEDIDO", vendedor, ver.Usuario, docLabel, detalle & why, False)
                Responder(res, 403, New With {.ok = False, .requiere_autorizacion = True,
                    .[error] = If(ver.PinValido, "Ese PIN no tiene permiso para anular.", "PIN incorrecto.")})
                Return
            End If
            ' The approving supervisor is recorded in the audit only; the procedure below receives
            ' the requesting seller as its user.
            supervisor = ver.Usuario
        End If
        Dim borrado As Integer = 0
        Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
            "CALL sp_api_void_item(@t,@v,@s,@u)",
            New MySqlParameter("@t", terminal),
            New MySqlParameter("@v", venta),
            New MySqlParameter("@s", sec),
            New MySqlParameter("@u", vendedor))
        ' borrado comes from the procedure's first row; no row or NULL leaves 0, meaning nothing
        ' was removed.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("borrado")) Then
            borrado = Convert.ToInt32(dt.Rows(0)("borrado"))
        End If
        ' Sólo el borrado real se anota.
        If borrado > 0 Then
            AnotarAuditoria(emp, "ANULARITEMPEDIDO", vendedor, supervisor, docLabel,
                detalle & If(Not requiere, "  ·  (control desactivado)", ""), True)
        End If
        ' Total is re-read after the deletion; a NULL Total reads 0 through IFNULL and a missing
        ' row returns Nothing, also sent as 0.
        Dim tot As Object = HubEmpresas.Escalar(emp.Cs,
            "SELECT IFNULL(Total,0) FROM tbl_pedidoh WHERE id_terminal=@t AND id_venta=@v LIMIT 1",
            New MySqlParameter("@t", terminal),
            New MySqlParameter("@v", venta))
        Responder(res, 200, New With {
            .ok = True,
            .borrado = borrado,
            .total = If(tot Is Nothing, 0D, Convert.ToDecimal(tot))
        })
    End Sub

    ''' <summary>¿Está activo el control del tipo dado en tbl_passwords
    ''' (Controlar=1 y con clave)?</summary>
    Private Function RequiereAutorizacion(emp As HubEmpresas.Empresa, tipo As String) As Boolean
        ' Uses the first row for the type; the control is on only when Controlar is 1 and a
        ' non-blank password is configured. Any error is logged and reads as control off.
        Try
            Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "SELECT IFNULL(Controlar,0) c, IFNULL(Password,'') p FROM tbl_passwords WHERE Tipo=@t LIMIT 1",
                New MySqlParameter("@t", tipo))
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return False
            Return Convert.ToInt32(dt.Rows(0)("c")) = 1 AndAlso Convert.ToString(dt.Rows(0)("p")).Trim().Length > 0
        Catch ex As Exception
            EventLogHelper.LogError("ApiServer.RequiereAutorizacion", ex, emp.BDNom)
            Return False
        End Try
    End Function

    ''' <summary>Verifica un PIN de supervisor para el tipo dado (resumen del
    ''' PIN, permiso "AUT_" + tipo y usuario activo), distinguiendo "PIN válido
    ''' sin ese permiso" del PIN incorrecto.</summary>
    Private Function VerificarPinAut(emp As HubEmpresas.Empresa, tipo As String, pin As String) As AutorizacionService.Verificacion
        ' A blank PIN returns the default result untouched, without querying.
        Dim r As New AutorizacionService.Verificacion()
        If String.IsNullOrWhiteSpace(pin) Then Return r
        Try
            ' The PIN is matched by its ResumenPin value against active users with a non-empty
            ' pin; the permission id is "AUT_" plus the uppercased type, e.g.
            ' "AUT_ANULARITEMPEDIDO". MAX over the permission rows, or 0 without any, decides
            ' TienePermiso.
            Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "SELECT u.id, IFNULL(u.Nombres,'') nombre, " &
                "  IFNULL((SELECT MAX(c.Permiso) FROM tbl_controlaccess c WHERE c.id_user=u.id AND c.id=@perm),0) permiso " &
                "FROM tbl_usuarios u WHERE u.Estado=1 AND IFNULL(u.pin,'')<>'' AND u.pin=@h LIMIT 1",
                New MySqlParameter("@perm", "AUT_" & tipo.Trim().ToUpperInvariant()),
                New MySqlParameter("@h", AutorizacionService.ResumenPin(pin)))
            ' Any match sets PinValido even when the permission is missing; this is what lets
            ' callers answer "sin permiso" rather than "PIN incorrecto".
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                r.PinValido = True
                r.Usuario = Convert.ToString(dt.Rows(0)("id"))
                r.Nombre = Convert.ToString(dt.Rows(0)("nombre"))
                r.TienePermiso = Convert.ToInt32(dt.Rows(0)("permiso")) = 1
            End If
        Catch ex As Exception
            ' A query error is logged and leaves the result as if the PIN were not valid.
            EventLogHelper.LogError("ApiServer.VerificarPinAut", ex, emp.BDNom)
        End Try
        Return r
    End Function

    ''' <summary>Quién autorizó qué (tbl_autorizaciones_log).</summary>
    Private Sub AnotarAuditoria(emp As HubEmpresas.Empresa, tipo As String, usuario As String, supervisor As String, documento As String, detalle As String, concedida As Boolean)
        ' Every text field is trimmed and cut to a fixed length before insertion; a failed insert
        ' is logged and never interrupts the action being audited.
        Try
            HubEmpresas.EjecutarNoQuery(emp.Cs,
                "INSERT INTO tbl_autorizaciones_log (Tipo,Usuario,Supervisor,Documento,Detalle,Concedida) VALUES (@t,@u,@s,@d,@x,@c)",
                New MySqlParameter("@t", RecortarTxt(tipo, 30)),
                New MySqlParameter("@u", RecortarTxt(usuario, 60)),
                New MySqlParameter("@s", RecortarTxt(supervisor, 60)),
                New MySqlParameter("@d", RecortarTxt(documento, 40)),
                New MySqlParameter("@x", RecortarTxt(detalle, 255)),
                New MySqlParameter("@c", If(concedida, 1, 0)))
        Catch ex As Exception
            EventLogHelper.LogError("ApiServer.AnotarAuditoria", ex, emp.BDNom)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing becomes ""; otherwise the text is trimmed and then cut, so a 300-character detail
    ''' keeps its first 255 characters.
    ''' </summary>
    Private Function RecortarTxt(t As String, largo As Integer) As String
        If t Is Nothing Then Return ""
        t = t.Trim()
        Return If(t.Length <= largo, t, t.Substring(0, largo))
    End Function

    ''' <summary>Nota de un ítem de una cuenta abierta (la nota se manda entera
    ''' en cada cambio; vacía la quita). No toca ítems con Flag 'S'.</summary>
    Private Sub ItemNote(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' Same account checks as VoidItem (exists, state 1 or 2) but no supervisor control: any
        ' device with a valid token can change notes.
        Dim d As Dictionary(Of String, Object) = LeerJson(req)
        Dim terminal As Integer = Ent(d, "id_terminal")
        Dim venta As Integer = Ent(d, "id_venta")
        Dim sec As Integer = Ent(d, "secuencia")
        Dim nota As String = Str(d, "nota")
        If terminal <= 0 OrElse venta <= 0 OrElse sec <= 0 Then
            Responder(res, 400, New With {.ok = False, .[error] = "Faltan id_terminal, id_venta y secuencia."})
            Return
        End If
        Dim vEst As Object = HubEmpresas.Escalar(emp.Cs,
            "SELECT Estado FROM tbl_pedidoh WHERE id_terminal=@t AND id_venta=@v LIMIT 1",
            New MySqlParameter("@t", terminal),
            New MySqlParameter("@v", venta))
        If vEst Is Nothing Then
            Responder(res, 404, New With {.ok = False, .[error] = "Cuenta no encontrada."})
            Return
        End If
        Dim est As Integer = 0
        Integer.TryParse(Convert.ToString(vEst), est)
        If est <> 1 AndAlso est <> 2 Then
            Responder(res, 409, New With {.ok = False, .[error] = "La cuenta ya no está abierta."})
            Return
        End If
        ' An empty note is written as NULL. Lines flagged 'S' or a sequence that does not exist
        ' update nothing, and the answer is still 200 with actualizado = 0.
        Dim filas As Integer = HubEmpresas.EjecutarNoQuery(emp.Cs,
            "UPDATE tbl_pedidod SET Comentarios=@nota WHERE id_terminal=@t AND id_venta=@v AND Secuencia=@s AND Flag<>'S'",
            New MySqlParameter("@nota", If(String.IsNullOrEmpty(nota), DirectCast(DBNull.Value, Object), CType(nota, Object))),
            New MySqlParameter("@t", terminal),
            New MySqlParameter("@v", venta),
            New MySqlParameter("@s", sec))
        Responder(res, 200, New With {.ok = True, .actualizado = filas})
    End Sub

    ''' <summary>Divide la cuenta en una cuenta NUEVA moviendo las líneas que el
    ''' cliente elija (SP sp_api_dividir). Las reglas de la división viven en el
    ''' SP; esta ruta solo pasa el vendedor y la clave idempotente, y propaga un
    ''' rechazo del SP como mensaje. Devuelve el id de la cuenta nueva.</summary>
    Private Sub OrderSplit(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' The line list is passed to the procedure as the raw string received; its format and
        ' every splitting rule belong to the procedure.
        Dim d As Dictionary(Of String, Object) = LeerJson(req)
        Dim terminal As Integer = Ent(d, "id_terminal")
        Dim venta As Integer = Ent(d, "id_venta")
        Dim lineas As String = Str(d, "lineas")
        Dim vendedor As String = Str(d, "vendedor")
        Dim claveIdem As String = Str(d, "clave_idem")
        ' A blank lineas is refused before calling the procedure, as are missing ids.
        If terminal <= 0 OrElse venta <= 0 OrElse String.IsNullOrWhiteSpace(lineas) Then
            Responder(res, 400, New With {.ok = False, .[error] = "Faltan id_terminal, id_venta y las líneas a mover."})
            Return
        End If
        Try
            ' Vendedor vacío va como "0"; clave vacía como NULL.
            Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "CALL sp_api_dividir(@t,@p,@l,@c,@n,@u,@k)",
                New MySqlParameter("@t", terminal),
                New MySqlParameter("@p", venta),
                New MySqlParameter("@l", lineas),
                New MySqlParameter("@c", ""),
                New MySqlParameter("@n", ""),
                New MySqlParameter("@u", If(String.IsNullOrWhiteSpace(vendedor), "0", vendedor)),
                New MySqlParameter("@k", If(String.IsNullOrEmpty(claveIdem), DirectCast(DBNull.Value, Object), CType(claveIdem, Object))))
            ' The new account id comes from column nuevo of the first row; no row or NULL reports
            ' 0.
            Dim nuevo As Integer = 0
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("nuevo")) Then
                nuevo = Convert.ToInt32(dt.Rows(0)("nuevo"))
            End If
            Responder(res, 200, New With {.ok = True,
                .id_terminal = terminal, .id_venta = venta, .nueva_cuenta = nuevo})
        Catch ex As Exception
            EventLogHelper.LogError("ApiServer.OrderSplit", ex, emp.BDNom)
            ' Any exception, including a refusal raised by the procedure, is answered 400 with its
            ' message so the app can show the reason.
            Responder(res, 400, New With {.ok = False, .[error] = ex.Message})
        End Try
    End Sub

    ''' <summary>Marca la comanda como ENTREGADA. Solo afecta las que están
    ''' LISTA; devuelve cuántas se actualizaron (0 o 1).</summary>
    Private Sub ComandaEntregada(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' The comanda id is the only input; the row is matched by id alone.
        Dim d As Dictionary(Of String, Object) = LeerJson(req)
        Dim id As Integer = Ent(d, "id")
        If id <= 0 Then
            Responder(res, 400, New With {.ok = False, .[error] = "Falta id de comanda."})
            Return
        End If
        ' The state condition makes the change one-way and repeatable: a comanda not in LISTA,
        ' already ENTREGADA, or missing updates 0 rows.
        Dim n As Integer = HubEmpresas.EjecutarNoQuery(emp.Cs,
            "UPDATE tbl_comandas SET estado='ENTREGADA', actualizada_en=NOW(), actualizada_por='APK' " &
            "WHERE id=@id AND estado='LISTA'",
            New MySqlParameter("@id", id))
        Responder(res, 200, New With {.ok = True, .actualizado = n})
    End Sub

    ''' <summary>
    ''' Tells the paired device which company, mode and order terminal it is serving; an empty mode
    ''' is reported as RESTAURANTE.
    ''' </summary>
    Private Sub Whoami(res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        Responder(res, 200, New With {
            .ok = True,
            .empresa = emp.Id,
            .empresa_nombre = emp.Nombre,
            .modo = If(String.IsNullOrEmpty(emp.Modo), "RESTAURANTE", emp.Modo),
            .id_terminal = TerminalDe(emp)
        })
    End Sub

    ''' <summary>Login con PIN: la app manda el PIN en el body y acá se valida
    ''' contra el resumen guardado del usuario activo.</summary>
    Private Sub LoginPin(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' A blank PIN is refused with 400 before any database access.
        Dim d As Dictionary(Of String, Object) = LeerJson(req)
        Dim pin As String = Str(d, "pin")
        If String.IsNullOrWhiteSpace(pin) Then
            Responder(res, 400, New With {.ok = False, .[error] = "Ingrese su PIN."})
            Return
        End If
        Try
            ' The PIN is compared through its ResumenPin value and never as entered; only active
            ' users with a non-empty stored pin can match.
            Dim h As String = AutorizacionService.ResumenPin(pin)
            Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "SELECT id, IFNULL(Nombres,'') nombre FROM tbl_usuarios WHERE Estado=1 AND IFNULL(pin,'')<>'' AND pin=@h LIMIT 1",
                New MySqlParameter("@h", h))
            ' With several users sharing the same stored value, LIMIT 1 returns whichever the
            ' database finds first.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Responder(res, 200, New With {
                    .ok = True,
                    .usuario = New With {
                        .id = Convert.ToString(dt.Rows(0)("id")),
                        .nombre = Convert.ToString(dt.Rows(0)("nombre")).Trim()
                    }
                })
            Else
                ' No match returns 401, the same status as a bad token, but with its own message.
                Responder(res, 401, New With {.ok = False, .[error] = "PIN incorrecto."})
            End If
        Catch ex As Exception
            EventLogHelper.LogError("ApiServer.LoginPin", ex, emp.BDNom)
            Responder(res, 500, New With {.ok = False, .[error] = "No se pudo validar el PIN."})
        End Try
    End Sub

    ''' <summary>Heartbeat de la app: (1) registra la actividad del dispositivo
    ''' (tbl_api_dispositivos.ultima_actividad), (2) devuelve la orden pendiente
    ''' de los últimos 3 minutos y (3) las comandas LISTA de las últimas 8 horas
    ''' del terminal, para que el mozo las entregue (/api/comanda/entregada).</summary>
    Private Sub Heartbeat(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' Atender only passes the company, so the token is read again here to find this device's
        ' row in the shared registry.
        Dim tok As String = TokenDe(req)
        Dim d As Dictionary(Of String, Object) = LeerJson(req)
        Dim actividad As String = Str(d, "actividad")

        ' (1) latido tolerante a bases sin migrar (si la columna no existe, se ignora).
        Try
            ' An empty activity is stored as NULL; errors such as a missing column are swallowed
            ' so the heartbeat still answers.
            HubEmpresas.EjecutarNoQuery(HubEmpresas.CsPara("sociedades"),
                "UPDATE tbl_api_dispositivos SET ultima_actividad=@a WHERE token=@t",
                New MySqlParameter("@a", If(actividad.Length <> 0, CType(actividad, Object), DBNull.Value)),
                New MySqlParameter("@t", tok))
        Catch : End Try

        ' (2) orden pendiente y reciente.
        Dim orden As String = ""
        Try
            ' Only orders set within the last three minutes are returned, and nothing here clears
            ' them: an order set at minute 0 is delivered on every heartbeat until minute 3, then
            ' ignored.
            Dim r As Object = HubEmpresas.Escalar(HubEmpresas.CsPara("sociedades"),
                "SELECT orden FROM tbl_api_dispositivos WHERE token=@t " &
                "AND orden IS NOT NULL AND orden_fecha >= (NOW() - INTERVAL 3 MINUTE)",
                New MySqlParameter("@t", tok))
            If r IsNot Nothing AndAlso Not IsDBNull(r) Then orden = Convert.ToString(r)
        Catch : End Try

        ' (3) comandas listas pendientes de entregar.
        Dim comandas As New List(Of Object)
        Try
            ' TerminalDe never returns 0 or less, so this guard only matters if that changes.
            Dim term As Integer = TerminalDe(emp)
            If term > 0 Then
                ' Ready comandas of this terminal updated within eight hours, newest first, at
                ' most 30; the app confirms delivery through /api/comanda/entregada.
                Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
                    "SELECT c.id, IFNULL(c.numero,0) numero, IFNULL(c.mesa,'') mesa, " &
                    "       IFNULL(a.Descripcion,'') area, c.id_venta " &
                    "FROM tbl_comandas c LEFT JOIN tbl_areas a ON a.id=c.id_area " &
                    "WHERE c.id_terminal=@t AND c.estado='LISTA' " &
                    "  AND c.actualizada_en >= (NOW() - INTERVAL 8 HOUR) ORDER BY c.actualizada_en DESC LIMIT 30",
                    New MySqlParameter("@t", term))
                If dt IsNot Nothing Then
                    For Each r As DataRow In dt.Rows
                        comandas.Add(New With {
                            .id = Convert.ToInt32(r("id")),
                            .numero = Convert.ToInt32(r("numero")),
                            .mesa = Convert.ToString(r("mesa")),
                            .area = Convert.ToString(r("area")),
                            .id_venta = Convert.ToInt32(r("id_venta"))})
                    Next
                End If
            End If
        Catch : End Try

        ' Each part fails independently: a failed step yields an empty command or an empty list
        ' while the response stays 200.
        Responder(res, 200, New With {.ok = True, .comando = orden, .listos = comandas})
    End Sub

    ''' <summary>Dispositivos activos con uso en los últimos 90 s.</summary>
    Public Function DispositivosConectados() As Integer
        ' Counts active devices by ultimo_uso, a different column from the ultima_actividad
        ' written by Heartbeat; NULL, no row or any error give 0.
        Try
            Dim v As Object = HubEmpresas.Escalar(HubEmpresas.CsPara("sociedades"),
                "SELECT COUNT(*) FROM tbl_api_dispositivos WHERE activo=1 " &
                "AND ultimo_uso IS NOT NULL AND ultimo_uso >= (NOW() - INTERVAL 90 SECOND)")
            Return If(v Is Nothing OrElse IsDBNull(v), 0, Convert.ToInt32(v))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>Deja una orden "CERRAR" a cada dispositivo activo; el próximo
    ''' heartbeat se la devuelve.</summary>
    Public Sub OrdenarCerrarTodos()
        ' Every active device gets the order with the current time, so only heartbeats in the next
        ' three minutes receive it; the next Iniciar also clears it.
        Try
            HubEmpresas.EjecutarNoQuery(HubEmpresas.CsPara("sociedades"),
                "UPDATE tbl_api_dispositivos SET orden='CERRAR', orden_fecha=NOW() WHERE activo=1")
        Catch ex As Exception
            EventLogHelper.LogError("ApiServer.OrdenarCerrarTodos", ex, Nothing)
        End Try
    End Sub

    ''' <summary>Menú para el celular: categorías activas, artículos activos
    ''' con precio > 0 en la lista de precios del terminal, y en un bloque
    ''' aparte los modificadores: grupos activos con sus opciones y el mapeo
    ''' artículo → grupos.</summary>
    Private Sub Menu(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' The price list follows the terminal, so the same article can show different prices on
        ' devices bound to different terminals.
        Dim term As Integer = TerminalDe(emp)
        Dim lista As Integer = ListaDe(emp, term)

        ' Categorías activas.
        Dim catsDt As DataTable = HubEmpresas.Consultar(emp.Cs,
            "SELECT id, Descripcion, (Imagen IS NOT NULL AND LENGTH(Imagen)>0) img " &
            "FROM tbl_categorias WHERE Estado=1 ORDER BY Descripcion")
        Dim cats As New List(Of Object)
        ' Category rows are used directly; image presence travels as a boolean so the list stays
        ' small and the blob is fetched per category.
        For Each r As DataRow In catsDt.Rows
            cats.Add(New With {
                .id = Convert.ToInt32(r("id")),
                .nombre = Convert.ToString(r("Descripcion")).Trim(),
                .img = Convert.ToInt32(r("img")) = 1})
        Next

        ' Artículos activos con precio > 0 en la lista del terminal. La imagen
        ' viaja como bandera (el blob lo sirve /api/articulo/imagen).
        Dim artsDt As DataTable = HubEmpresas.Consultar(emp.Cs,
            "SELECT a.id, a.Descripcion, a.id_categorias, a.UMedida, IFNULL(a.EAN,'') ean, " &
            "       a.Inventariable, " &
            "       IFNULL(a.Comentarios,'') descripcion, " &
            "       (a.Imagen IS NOT NULL AND LENGTH(a.Imagen)>0) img, IFNULL(p.Precio,0) precio " &
            "FROM tbl_articulos a " &
            "LEFT JOIN tbl_listadepreciosdn p ON p.id=@lista AND p.Id_Articulo=a.id " &
            "WHERE a.Estado=1 AND IFNULL(p.Precio,0) > 0 ORDER BY a.id_categorias, a.Descripcion",
            New MySqlParameter("@lista", lista))
        ' Filtering on the price turns the LEFT JOIN into a required match: an article missing
        ' from the list, or priced at 0 there, is left out of the menu.
        Dim arts As New List(Of Object)
        For Each r As DataRow In artsDt.Rows
            arts.Add(New With {
                .id = Convert.ToString(r("id")).Trim(),
                .nombre = Convert.ToString(r("Descripcion")).Trim(),
                .cat = Convert.ToInt32(r("id_categorias")),
                .um = Convert.ToString(r("UMedida")).Trim(),
                .ean = Convert.ToString(r("ean")).Trim(),
                .inv = Convert.ToInt32(r("Inventariable")) = 1,
                .desc = Convert.ToString(r("descripcion")).Trim(),
                .img = Convert.ToInt32(r("img")) = 1,
                .precio = Convert.ToDecimal(r("precio"))})
        Next

        ' Modificadores: arreglo de grupos (cada uno con sus opciones) + mapa
        ' artículo → [ids de grupo] que la app usa para saber cuáles mostrar.
        Dim gruposOut As New List(Of Object)
        ' Keyed by trimmed article id; the app looks up an article's group ids here and then finds
        ' those groups in the groups list.
        Dim mapaOut As New Dictionary(Of String, List(Of Integer))
        ' The modifier block is optional: any failure empties both collections so the menu still
        ' answers with categories and items.
        Try
            ' Options are pre-grouped by group id in the SQL order (group, option order, id), so
            ' each group's options come out already sorted.
            Dim optsDt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "SELECT id_grupo, id, nombre, IFNULL(precio_extra,0) precio_extra, orden " &
                "FROM tbl_pos_modificadores WHERE activo=1 AND IFNULL(id_grupo,0)>0 " &
                "ORDER BY id_grupo, orden, id")
            Dim optsPorGrupo As New Dictionary(Of Integer, List(Of Object))
            For Each r As DataRow In optsDt.Rows
                Dim idG As Integer = Convert.ToInt32(r("id_grupo"))
                If Not optsPorGrupo.ContainsKey(idG) Then optsPorGrupo(idG) = New List(Of Object)
                optsPorGrupo(idG).Add(New With {
                    .id = Convert.ToInt32(r("id")),
                    .nombre = Convert.ToString(r("nombre")).Trim(),
                    .precio = Convert.ToDecimal(r("precio_extra")),
                    .orden = Convert.ToInt32(r("orden"))})
            Next
            ' A group with no active options gets an empty list; options whose group is inactive
            ' or missing are silently left out.
            Dim gruposDt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "SELECT id, nombre, seleccion, obligatorio, orden " &
                "FROM tbl_modificador_grupos WHERE activo=1 " &
                "ORDER BY orden, id")
            For Each g As DataRow In gruposDt.Rows
                Dim idGr As Integer = Convert.ToInt32(g("id"))
                gruposOut.Add(New With {
                    .id = idGr,
                    .nombre = Convert.ToString(g("nombre")).Trim(),
                    .seleccion = Convert.ToString(g("seleccion")).Trim(),
                    .obligatorio = Convert.ToInt32(g("obligatorio")) = 1,
                    .orden = Convert.ToInt32(g("orden")),
                    .opciones = If(optsPorGrupo.ContainsKey(idGr), optsPorGrupo(idGr), New List(Of Object))})
            Next
            ' Mapeo artículo → grupos desde la vista vw_articulo_modificadores.
            Dim mapaDt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "SELECT id_articulo, id_grupo FROM vw_articulo_modificadores")
            ' Blank article ids are skipped; a repeated article and group pair in the view appears
            ' twice in that article's list.
            For Each m As DataRow In mapaDt.Rows
                Dim idArt As String = Convert.ToString(m("id_articulo")).Trim()
                If idArt.Length = 0 Then Continue For
                If Not mapaOut.ContainsKey(idArt) Then mapaOut(idArt) = New List(Of Integer)
                mapaOut(idArt).Add(Convert.ToInt32(m("id_grupo")))
            Next
        Catch ex As Exception
            ' Si el bloque de modificadores falla no tira abajo el menú
            ' entero: responde sin modificadores.
            gruposOut.Clear() : mapaOut.Clear()
        End Try

        Responder(res, 200, New With {.ok = True, .id_terminal = term, .lista = lista,
            .categorias = cats, .items = arts,
            .modificadores = New With {.grupos = gruposOut, .por_articulo = mapaOut}})
    End Sub

    ''' <summary>Áreas de mesas (tipo 1) con su conteo de mesas y cuántas están
    ''' ocupadas: una mesa está ocupada si tiene una partición abierta o un
    ''' enlace activo en tbl_pedidomesa con documento abierto (1) o en caja (2).</summary>
    Private Sub Areas(res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' Counts non-deleted tables per active table area (tipo 1) and drops areas with none; a
        ' table counts as occupied once even when it has both an open partition and an open link.
        Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
            "SELECT a.id, a.Descripcion, IFNULL(a.color,'#2980B9') color, a.orden, " &
            "  IFNULL(a.es_delivery,0) es_delivery, " &
            "  (SELECT COUNT(*) FROM tbl_mesas m WHERE m.id_area=a.id AND IFNULL(m.Estado,0)<>99) mesas, " &
            "  (SELECT COUNT(*) FROM tbl_mesas m WHERE m.id_area=a.id AND IFNULL(m.Estado,0)<>99 AND ( " &
            "     EXISTS(SELECT 1 FROM tbl_particiones pt JOIN tbl_pedidoh h ON h.id_terminal=pt.id_terminal AND h.id_venta=pt.id_venta " &
            "             WHERE pt.id_mesa=m.id AND pt.estado=1 AND h.Estado IN(1,2)) " &
            "   OR EXISTS(SELECT 1 FROM tbl_pedidomesa pm JOIN tbl_pedidoh h ON h.id_terminal=pm.id_terminal AND h.id_venta=pm.id_venta " &
            "             WHERE pm.id_mesa=m.id AND pm.estado=1 AND h.Estado IN(1,2)))) ocupadas " &
            "FROM tbl_areas a WHERE a.tipo=1 AND a.activo=1 AND IFNULL(a.Estado,0)=1 " &
            "HAVING mesas > 0 ORDER BY IFNULL(a.orden, a.id), a.id")
        Dim out As New List(Of Object)
        For Each r As DataRow In dt.Rows
            out.Add(New With {
                .id = Convert.ToInt32(r("id")),
                .nombre = Convert.ToString(r("Descripcion")).Trim(),
                .color = Convert.ToString(r("color")).Trim(),
                .es_delivery = Convert.ToInt32(r("es_delivery")) = 1,
                .mesas = Convert.ToInt32(r("mesas")),
                .ocupadas = Convert.ToInt32(r("ocupadas"))})
        Next
        Responder(res, 200, New With {.ok = True, .areas = out})
    End Sub

    ''' <summary>Mesas de un área con su estado y el total de la cuenta abierta
    ''' (si está ocupada), para pintar el salón en el celular.</summary>
    Private Sub Tables(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' A missing or non-numeric area reads 0, which returns tables of every area.
        Dim area As Integer = 0
        Integer.TryParse(req.QueryString("area"), area)
        ' Ocupada = partición abierta o enlace activo con documento abierto (1)
        ' o en caja (2). El documento de la mesa es el de más ítems vivos y,
        ' a igualdad, el más reciente; el total suma todas las cuentas abiertas.
        Dim sql As String =
            "SELECT m.id, m.Numero, m.Descripcion, m.id_area, IFNULL(m.estado,0) mestado, " &
            "  IF(EXISTS(SELECT 1 FROM tbl_particiones pt JOIN tbl_pedidoh h ON h.id_terminal=pt.id_terminal AND h.id_venta=pt.id_venta " &
            "             WHERE pt.id_mesa=m.id AND pt.estado=1 AND h.Estado IN(1,2)) " &
            "   OR EXISTS(SELECT 1 FROM tbl_pedidomesa pm2 JOIN tbl_pedidoh h ON h.id_terminal=pm2.id_terminal AND h.id_venta=pm2.id_venta " &
            "             WHERE pm2.id_mesa=m.id AND pm2.estado=1 AND h.Estado IN(1,2)),1,0) mocup, " &
            "  (SELECT COUNT(*) FROM tbl_pedidomesa pm3 JOIN tbl_pedidoh h3 ON h3.id_terminal=pm3.id_terminal AND h3.id_venta=pm3.id_venta " &
            "     WHERE pm3.id_mesa=m.id AND pm3.estado=1 AND h3.Estado IN(1,2)) cuentas, " &
            "  o.id_terminal term, o.id_venta ven, IFNULL(o.Total,0) total, " &
            "  IF(o.FechaHora IS NULL,0,TIMESTAMPDIFF(MINUTE,o.FechaHora,NOW())) min, IFNULL(o.Estado,0) est, " &
            "  (SELECT COUNT(*) FROM tbl_pedidod d WHERE d.id_terminal=o.id_terminal AND d.id_venta=o.id_venta " &
            "     AND IFNULL(d.Estado,0)<>99 AND d.Flag IN ('P','B','R','V')) nitems, " &
            "  (SELECT GROUP_CONCAT(CONCAT(TRIM(TRAILING '.' FROM TRIM(TRAILING '0' FROM d.Cantidad)),'× ',a.Descripcion) ORDER BY d.Secuencia SEPARATOR '||') " &
            "     FROM tbl_pedidod d JOIN tbl_articulos a ON a.id=d.id_articulo " &
            "    WHERE d.id_terminal=o.id_terminal AND d.id_venta=o.id_venta AND IFNULL(d.Estado,0)<>99 " &
            "      AND d.Flag IN ('P','B','R','V')) preview, " &
            "  (SELECT COALESCE(NULLIF(TRIM(u.Nombres COLLATE utf8mb4_uca1400_ai_ci),''), NULLIF(TRIM(ve.Nombres COLLATE utf8mb4_uca1400_ai_ci),''), NULLIF(hh.id_vendedor COLLATE utf8mb4_uca1400_ai_ci,'0'), '') " &
            "     FROM tbl_pedidoh hh " &
            "     LEFT JOIN tbl_usuarios  u  ON u.id  COLLATE utf8mb4_uca1400_ai_ci = hh.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
            "     LEFT JOIN tbl_vendedores ve ON ve.id COLLATE utf8mb4_uca1400_ai_ci = hh.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
            "    WHERE hh.id_terminal=o.id_terminal AND hh.id_venta=o.id_venta LIMIT 1) mozo, " &
            "  (SELECT hv.id_vendedor FROM tbl_pedidoh hv WHERE hv.id_terminal=o.id_terminal AND hv.id_venta=o.id_venta LIMIT 1) vendedor_id, " &
            "  (SELECT GROUP_CONCAT(DISTINCT m2.Numero ORDER BY CAST(m2.Numero AS UNSIGNED) SEPARATOR ',') " &
            "     FROM tbl_pedidomesa px " &
            "     JOIN tbl_pedidoh hx ON hx.id_terminal=px.id_terminal AND hx.id_venta=px.id_venta AND hx.Estado IN(1,2) " &
            "     JOIN tbl_pedidomesa py ON py.id_terminal=px.id_terminal AND py.id_venta=px.id_venta AND py.estado=1 AND py.id_mesa<>m.id " &
            "     JOIN tbl_mesas m2 ON m2.id=py.id_mesa " &
            "    WHERE px.id_mesa=m.id AND px.estado=1) unidas, " &
            "  (SELECT COUNT(DISTINCT CONCAT(pz.id_terminal,'-',pz.id_venta)) " &
            "     FROM tbl_pedidomesa pa " &
            "     JOIN tbl_pedidomesa pmemb ON pmemb.id_terminal=pa.id_terminal AND pmemb.id_venta=pa.id_venta AND pmemb.estado=1 " &
            "     JOIN tbl_pedidomesa pz ON pz.id_mesa=pmemb.id_mesa AND pz.estado=1 " &
            "     JOIN tbl_pedidoh hz ON hz.id_terminal=pz.id_terminal AND hz.id_venta=pz.id_venta AND hz.Estado IN(1,2) " &
            "    WHERE pa.id_mesa=m.id AND pa.estado=1 " &
            "      AND EXISTS(SELECT 1 FROM tbl_pedidoh ha WHERE ha.id_terminal=pa.id_terminal AND ha.id_venta=pa.id_venta AND ha.Estado IN(1,2))) docsgrupo " &
            "FROM tbl_mesas m " &
            "LEFT JOIN ( SELECT pm.id_mesa, SUM(IFNULL(h.Total,0)) Total, MAX(h.FechaHora) FechaHora, " &
            "                   MAX(h.Estado) Estado, " &
            "                   CAST(SUBSTRING_INDEX(GROUP_CONCAT(h.id_terminal ORDER BY IFNULL(hc.nit,0) DESC, h.FechaHora DESC, h.id_venta DESC),',',1) AS UNSIGNED) id_terminal, " &
            "                   CAST(SUBSTRING_INDEX(GROUP_CONCAT(h.id_venta ORDER BY IFNULL(hc.nit,0) DESC, h.FechaHora DESC, h.id_venta DESC),',',1) AS UNSIGNED) id_venta " &
            "            FROM tbl_pedidomesa pm JOIN tbl_pedidoh h " &
            "              ON h.id_terminal=pm.id_terminal AND h.id_venta=pm.id_venta AND h.Estado IN(1,2) " &
            "            LEFT JOIN ( SELECT id_terminal, id_venta, COUNT(*) nit FROM tbl_pedidod " &
            "                        WHERE IFNULL(Estado,0)<>99 AND Flag IN ('P','B','R','V') " &
            "                        GROUP BY id_terminal, id_venta ) hc " &
            "              ON hc.id_terminal=h.id_terminal AND hc.id_venta=h.id_venta " &
            "            WHERE pm.estado=1 GROUP BY pm.id_mesa ) o ON o.id_mesa=m.id " &
            "WHERE IFNULL(m.estado,0)<>99 "
        ' The area filter and its parameter are added together, and the call below passes the
        ' parameter only in the same case.
        If area > 0 Then sql &= "AND m.id_area=@a "
        ' Sorts numerically first, then as text: "2", "10" and "A" come out as "A", "2", "10",
        ' because CAST of non-numeric text gives 0.
        sql &= "ORDER BY CAST(m.Numero AS UNSIGNED), m.Numero"

        ' The o subquery sums totals over all open accounts of a table and picks the one with most
        ' live items, then latest, then highest sale: accounts A (3 items, 20.00) and B (5 items,
        ' 12.50) report B's ids with total 32.50.
        Dim dt As DataTable = If(area > 0,
            HubEmpresas.Consultar(emp.Cs, sql, New MySqlParameter("@a", area)),
            HubEmpresas.Consultar(emp.Cs, sql))
        Dim out As New List(Of Object)
        For Each r As DataRow In dt.Rows
            ' Occupied comes from partitions or links, but the account fields come only from
            ' links: a table occupied only through a partition reports terminal and venta as 0.
            Dim ocup As Boolean = Convert.ToInt32(r("mocup")) = 1
            Dim hayDoc As Boolean = Not IsDBNull(r("term"))
            ' Preview de ítems vivos ("2× Pizza||1× Gaseosa"), solo para
            ' mesas ocupadas.
            Dim prev As New List(Of String)
            ' The preview arrives as one string with "||" between lines: "2× Pizza||1× Gaseosa"
            ' becomes two entries; empty pieces are dropped.
            If ocup AndAlso Not IsDBNull(r("preview")) Then
                For Each s As String In Convert.ToString(r("preview")).Split(New String() {"||"}, StringSplitOptions.RemoveEmptyEntries)
                    prev.Add(s)
                Next
            End If
            ' unidas lists the other tables sharing an open account (for example "2,3"); docsgrupo
            ' counts distinct open accounts across that whole group; mestado 2 marks the table as
            ' reserved.
            out.Add(New With {
                .id = Convert.ToInt32(r("id")),
                .numero = Convert.ToString(r("Numero")).Trim(),
                .nombre = Convert.ToString(r("Descripcion")).Trim(),
                .area = Convert.ToInt32(r("id_area")),
                .ocupada = ocup,
                .terminal = If(hayDoc, Convert.ToInt32(r("term")), 0),
                .venta = If(hayDoc, Convert.ToInt32(r("ven")), 0),
                .total = If(hayDoc, Convert.ToDecimal(r("total")), 0D),
                .minutos = If(hayDoc, Convert.ToInt32(r("min")), 0),
                .nitems = If(hayDoc AndAlso Not IsDBNull(r("nitems")), Convert.ToInt32(r("nitems")), 0),
                .cuentas = If(IsDBNull(r("cuentas")), 0, Convert.ToInt32(r("cuentas"))),
                .mozo = If(hayDoc AndAlso Not IsDBNull(r("mozo")), Convert.ToString(r("mozo")).Trim(), ""),
                .vendedor_id = If(hayDoc AndAlso Not IsDBNull(r("vendedor_id")), Convert.ToString(r("vendedor_id")).Trim(), ""),
                .reservada = (Convert.ToInt32(r("mestado")) = 2),
                .unida = (Not IsDBNull(r("unidas")) AndAlso Convert.ToString(r("unidas")).Trim() <> ""),
                .unidas = If(IsDBNull(r("unidas")), "", Convert.ToString(r("unidas")).Trim()),
                .docsgrupo = If(IsDBNull(r("docsgrupo")), 0, Convert.ToInt32(r("docsgrupo"))),
                .preview = prev})
        Next
        Responder(res, 200, New With {.ok = True, .area = area, .tables = out})
    End Sub

    ''' <summary>Cuentas abiertas (estado 1 o 2) enlazadas a una mesa, con
    ''' total, minutos, mozo, cantidad de ítems y preview. No filtra por
    ''' vendedor.</summary>
    Private Sub MesaCuentas(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' The table id comes from the query parameter mesa; 0 or non-numeric is refused with 400.
        Dim mesa As Integer = 0
        Integer.TryParse(req.QueryString("mesa"), mesa)
        If mesa <= 0 Then
            Responder(res, 400, New With {.ok = False, .[error] = "Falta la mesa."})
            Return
        End If
        ' Returns every open account linked to the table, oldest first, each with its own total,
        ' waiter, live item count and preview, unlike Tables which merges them.
        Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
            "SELECT h.id_terminal term, h.id_venta ven, IFNULL(h.Total,0) total, " &
            "  TIMESTAMPDIFF(MINUTE, h.FechaHora, NOW()) min, " &
            "  COALESCE(NULLIF(TRIM(u.Nombres COLLATE utf8mb4_uca1400_ai_ci),''), NULLIF(TRIM(ve.Nombres COLLATE utf8mb4_uca1400_ai_ci),''), NULLIF(h.id_vendedor COLLATE utf8mb4_uca1400_ai_ci,'0'), '') mozo, " &
            "  (SELECT COUNT(*) FROM tbl_pedidod d WHERE d.id_terminal=h.id_terminal AND d.id_venta=h.id_venta " &
            "     AND IFNULL(d.Estado,0)<>99 AND d.Flag IN('P','B','R','V')) nitems, " &
            "  (SELECT GROUP_CONCAT(CONCAT(TRIM(TRAILING '.' FROM TRIM(TRAILING '0' FROM d.Cantidad)),'× ',a.Descripcion) ORDER BY d.Secuencia SEPARATOR '||') " &
            "     FROM tbl_pedidod d JOIN tbl_articulos a ON a.id=d.id_articulo " &
            "    WHERE d.id_terminal=h.id_terminal AND d.id_venta=h.id_venta AND IFNULL(d.Estado,0)<>99 " &
            "      AND d.Flag IN('P','B','R','V')) preview " &
            "FROM tbl_pedidomesa pm JOIN tbl_pedidoh h ON h.id_terminal=pm.id_terminal AND h.id_venta=pm.id_venta " &
            "LEFT JOIN tbl_usuarios  u  ON u.id  COLLATE utf8mb4_uca1400_ai_ci = h.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
            "LEFT JOIN tbl_vendedores ve ON ve.id COLLATE utf8mb4_uca1400_ai_ci = h.id_vendedor COLLATE utf8mb4_uca1400_ai_ci " &
            "WHERE pm.id_mesa=@m AND pm.estado=1 AND h.Estado IN(1,2) " &
            "ORDER BY h.FechaHora, h.id_venta",
            New MySqlParameter("@m", mesa))
        Dim cuentas As New List(Of Object)
        If dt IsNot Nothing Then
            For Each r As DataRow In dt.Rows
                Dim prev As New List(Of String)
                If Not IsDBNull(r("preview")) Then
                    For Each s As String In Convert.ToString(r("preview")).Split(New String() {"||"}, StringSplitOptions.RemoveEmptyEntries)
                        prev.Add(s)
                    Next
                End If
                cuentas.Add(New With {
                    .terminal = Convert.ToInt32(r("term")),
                    .venta = Convert.ToInt32(r("ven")),
                    .total = Convert.ToDecimal(r("total")),
                    .minutos = If(IsDBNull(r("min")), 0, Convert.ToInt32(r("min"))),
                    .mozo = Convert.ToString(r("mozo")),
                    .nitems = If(IsDBNull(r("nitems")), 0, Convert.ToInt32(r("nitems"))),
                    .preview = prev})
            Next
        End If
        Responder(res, 200, New With {.ok = True, .mesa = mesa, .cuentas = cuentas})
    End Sub

    ''' <summary>Pedidos PD abiertos o en caja (estado 1 o 2), los 60 más
    ''' recientes, con la mesa a la que están enlazados si la hay, un estado
    ''' visual según el atraso y sus primeros 4 ítems vivos.</summary>
    Private Sub OrdersOpen(res As HttpListenerResponse, emp As HubEmpresas.Empresa)
        ' Only PD documents in state 1 or 2, the 60 most recent; the table label is "Numero|Área"
        ' from the first link found, or NULL when unlinked.
        Dim dt As DataTable = HubEmpresas.Consultar(emp.Cs,
            "SELECT h.id_terminal terminal, h.id_venta venta, IFNULL(h.Cliente,'') cliente, IFNULL(h.Total,0) total, " &
            "  TIMESTAMPDIFF(MINUTE, h.FechaHora, NOW()) min, h.Estado, " &
            "  (SELECT CONCAT(IFNULL(m.Numero,''),'|',IFNULL(a.Descripcion,'')) FROM tbl_pedidomesa pm " &
            "     JOIN tbl_mesas m ON m.id=pm.id_mesa LEFT JOIN tbl_areas a ON a.id=m.id_area " &
            "   WHERE pm.id_terminal=h.id_terminal AND pm.id_venta=h.id_venta LIMIT 1) mesa " &
            "FROM tbl_pedidoh h WHERE h.TipDoc='PD' AND h.Estado IN (1,2) " &
            "ORDER BY h.FechaHora DESC LIMIT 60")
        Dim arr As New List(Of Object)
        For Each d As DataRow In dt.Rows
            Dim terminal As Integer = Convert.ToInt32(d("terminal"))
            Dim venta As Integer = Convert.ToInt32(d("venta"))
            Dim mins As Integer = If(IsDBNull(d("min")), 0, Convert.ToInt32(d("min")))
            Dim est As Integer = Convert.ToInt32(d("Estado"))
            Dim mesa As String = If(IsDBNull(d("mesa")), "", Convert.ToString(d("mesa")))
            Dim numMesa As String = "", areaMesa As String = ""
            ' "4|Terraza" gives table "4" and room "Terraza"; without a link the card is labelled
            ' "Pedido" plus the sale number.
            If mesa.Contains("|") Then
                Dim pp = mesa.Split("|"c)
                numMesa = pp(0) : areaMesa = pp(1)
            End If
            ' Escalones de atraso: menos de 15 min, de 15 a 25, 25 o más.
            Dim st As String, stx As String
            ' State 1 is always "open" whatever its age; state 2 steps by minutes: 14 gives
            ' kitchen, 15 to 24 late, 25 or more crit.
            If est = 1 Then
                st = "open" : stx = "Abierto"
            ElseIf mins >= 25 Then
                st = "crit" : stx = "En cocina"
            ElseIf mins >= 15 Then
                st = "late" : stx = "En cocina"
            Else
                st = "kitchen" : stx = "En cocina"
            End If

            ' Primeros 4 ítems vivos (sin anulados).
            Dim idt As DataTable = HubEmpresas.Consultar(emp.Cs,
                "SELECT d.Cantidad, IFNULL(a.Descripcion, d.id_articulo) descripcion, IFNULL(d.Comentarios,'') nota " &
                "FROM tbl_pedidod d LEFT JOIN tbl_articulos a ON a.id=d.id_articulo " &
                "WHERE d.id_terminal=@t AND d.id_venta=@v AND IFNULL(d.Estado,0)<>99 " &
                "ORDER BY d.Secuencia LIMIT 4",
                New MySqlParameter("@t", terminal),
                New MySqlParameter("@v", venta))
            Dim items As New List(Of Object)
            For Each r As DataRow In idt.Rows
                items.Add(New With {
                    .cantidad = Convert.ToDecimal(r("Cantidad")),
                    .descripcion = Convert.ToString(r("descripcion")).Trim(),
                    .nota = Convert.ToString(r("nota")).Trim()})
            Next
            ' Counts every non-annulled line with no flag filter; mas is what the four shown lines
            ' leave out, so 7 lines give 4 items and mas = 3. Each order costs two extra queries.
            Dim total As Integer = Convert.ToInt32(HubEmpresas.Escalar(emp.Cs,
                "SELECT COUNT(*) FROM tbl_pedidod WHERE id_terminal=@t AND id_venta=@v AND IFNULL(Estado,0)<>99",
                New MySqlParameter("@t", terminal),
                New MySqlParameter("@v", venta)))
            arr.Add(New With {
                .terminal = terminal, .venta = venta,
                .mesa = If(numMesa <> "", "Mesa " & numMesa, "Pedido " & venta),
                .salon = areaMesa, .estado_visual = st, .chip = stx, .minutos = mins,
                .total = Convert.ToDecimal(d("total")),
                .items = items, .mas = Math.Max(0, total - items.Count)})
        Next
        Responder(res, 200, New With {.ok = True, .orders = arr})
    End Sub

    ''' <summary>Sirve el blob de Imagen de una fila (artículo o categoría).
    ''' Como las demás rutas, exige el token del dispositivo.</summary>
    Private Sub ImagenDe(req As HttpListenerRequest, res As HttpListenerResponse, emp As HubEmpresas.Empresa,
                         tabla As String, col As String, idval As String)
        ' A blank id is refused with 400 before touching the database.
        If String.IsNullOrWhiteSpace(idval) Then
            Responder(res, 400, New With {.ok = False, .[error] = "Falta el identificador."})
            Return
        End If
        ' Los ids son texto: se comparan con el cotejo utf8mb4_unicode_ci.
        Dim v As Object = HubEmpresas.Escalar(emp.Cs,
            "SELECT Imagen FROM " & tabla & " WHERE " & col & " = @id COLLATE utf8mb4_unicode_ci LIMIT 1",
            New MySqlParameter("@id", idval))
        ' No row and a NULL image both end as 404.
        If v Is Nothing OrElse IsDBNull(v) Then
            Responder(res, 404, New With {.ok = False, .[error] = "Sin imagen."})
            Return
        End If
        ' The column is expected to come back as a byte array; any other type makes DirectCast
        ' throw, which Atender answers with 500.
        Dim bytes As Byte() = DirectCast(v, Byte())
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            Responder(res, 404, New With {.ok = False, .[error] = "Sin imagen."})
            Return
        End If
        ' The content type is guessed from the bytes and the response is cacheable for a day.
        ResponderBytes(res, 200, TipoImagen(bytes), bytes)
    End Sub

    ''' <summary>Terminal de pedidos (PD) que atiende el celular: el de la
    ''' empresa o, si no, el primero PD; 1 si no hay ninguno.</summary>
    Private Function TerminalDe(emp As HubEmpresas.Empresa) As Integer
        ' The company's configured terminal wins; otherwise the lowest-id PD terminal; 1 when none
        ' exists or the query fails.
        If emp.Terminal > 0 Then Return emp.Terminal
        Try
            Dim v As Object = HubEmpresas.Escalar(emp.Cs,
                "SELECT id FROM tbl_terminales WHERE tipdoc='PD' ORDER BY id LIMIT 1")
            If v IsNot Nothing AndAlso Not IsDBNull(v) Then Return Convert.ToInt32(v)
        Catch : End Try
        Return 1
    End Function

    ''' <summary>Lista de precios del terminal (tbl_terminales.ListPrecios),
    ''' 101 si no está seteada.</summary>
    Private Function ListaDe(emp As HubEmpresas.Empresa, terminal As Integer) As Integer
        ' A NULL ListPrecios becomes 101 in SQL; no matching PD terminal or an error also give
        ' 101.
        Try
            Dim v As Object = HubEmpresas.Escalar(emp.Cs,
                "SELECT IFNULL(ListPrecios,101) FROM tbl_terminales WHERE id=@t AND tipdoc='PD' LIMIT 1",
                New MySqlParameter("@t", terminal))
            If v IsNot Nothing AndAlso Not IsDBNull(v) Then Return Convert.ToInt32(v)
        Catch : End Try
        Return 101
    End Function

    ' Tipo MIME por la firma del archivo (PNG, JPEG, GIF); si no se
    ' reconoce, JPEG.
    Private Function TipoImagen(b As Byte()) As String
        ' Only the first two bytes are compared, each check with its own minimum length; anything
        ' unrecognised, including short arrays, is served as JPEG.
        If b.Length >= 4 AndAlso b(0) = &H89 AndAlso b(1) = &H50 Then Return "image/png"
        If b.Length >= 3 AndAlso b(0) = &HFF AndAlso b(1) = &HD8 Then Return "image/jpeg"
        If b.Length >= 6 AndAlso b(0) = &H47 AndAlso b(1) = &H49 Then Return "image/gif"
        Return "image/jpeg"
    End Function

    ' ─────────────────────────────────────────────────────────────────
    ' DESCARGA DEL APK: el archivo vive en la carpeta apk\ junto al programa.
    ' ─────────────────────────────────────────────────────────────────
    Private Function RutaApk() As String
        ' Resolved from the application's base directory, so it depends on where the program runs,
        ' not on the current directory.
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "apk", "RalraLio.apk")
    End Function

    ''' <summary>Devuelve el version.json publicado junto al APK (GET
    ''' /api/app-version) para que la app sepa si hay una versión más nueva.
    ''' Sin archivo responde versión vacía.</summary>
    Private Sub AppVersion(res As HttpListenerResponse)
        ' The file is sent exactly as stored, without parsing or validating its JSON; a missing
        ' file or a read error falls through to an empty version with build 0.
        Try
            Dim vf As String = Path.Combine(Path.GetDirectoryName(RutaApk()), "version.json")
            If File.Exists(vf) Then
                Dim json As String = File.ReadAllText(vf)
                Dim b As Byte() = Encoding.UTF8.GetBytes(json)
                res.StatusCode = 200
                res.ContentType = "application/json; charset=utf-8"
                res.ContentLength64 = b.Length
                res.OutputStream.Write(b, 0, b.Length)
                res.OutputStream.Close()
                Return
            End If
        Catch ex As Exception
            EventLogHelper.LogError("ApiServer.AppVersion", ex, Nothing)
        End Try
        Responder(res, 200, New With {.version = "", .build = 0})
    End Sub

    Private Sub AppLanding(res As HttpListenerResponse)
        ' Both the size and the page depend on the file existing when the request arrives; a file
        ' published later shows up without restarting.
        Dim hay As Boolean = File.Exists(RutaApk())
        Dim mb As String = "0"
        ' Bytes divided by 1048576 give megabytes with one decimal: 5242880 bytes show "5.0",
        ' formatted with the current culture's decimal separator.
        If hay Then mb = (New FileInfo(RutaApk()).Length / 1048576.0).ToString("0.0")
        Dim cuerpo As String
        If hay Then
            cuerpo = "<a class='btn' href='/app/download'>Descargar Nano Invoice (" & mb & " MB)</a>" &
                     "<ol><li>Toca <b>Descargar</b> y abre el archivo .apk.</li>" &
                     "<li>Si Android lo pide, permite <b>instalar apps de esta fuente</b>.</li>" &
                     "<li>Abre la app y toca <b>Escanear QR</b> para emparejarla.</li></ol>"
        Else
            cuerpo = "<p class='muted'>El instalable aún no está publicado en este servidor.</p>" &
                     "<p class='muted'>Coloca <code>RalraLio.apk</code> en la carpeta <code>\apk\</code> junto al programa.</p>"
        End If
        Dim html As String = "<!doctype html><html lang='es'><head><meta charset='utf-8'>" &
            "<meta name='viewport' content='width=device-width,initial-scale=1'>" &
            "<title>Nano Invoice</title><style>" &
            "body{margin:0;background:#13161B;color:#EAEEF3;font-family:system-ui,sans-serif;display:flex;min-height:100vh;align-items:center;justify-content:center;padding:24px}" &
            ".card{max-width:420px;text-align:center}h1{font-size:26px;margin:0 0 4px}h1 b{color:#52C8FA}" &
            ".sub{color:#AEB9C6;margin:0 0 24px}" &
            ".btn{display:block;background:#52C8FA;color:#08222E;text-decoration:none;padding:16px;border-radius:12px;font-size:17px;font-weight:700;margin:8px 0 20px}" &
            "ol{text-align:left;color:#AEB9C6;line-height:1.7}code{color:#52C8FA}.muted{color:#75818F}" &
            "</style></head><body><div class='card'><h1>Nano <b>Invoice</b></h1>" &
            "<p class='sub'>Toma de pedidos</p>" & cuerpo & "</div></body></html>"
        ' Written by hand rather than through Responder because the body is HTML, not JSON.
        Dim b As Byte() = Encoding.UTF8.GetBytes(html)
        res.StatusCode = 200
        res.ContentType = "text/html; charset=utf-8"
        res.ContentLength64 = b.Length
        res.OutputStream.Write(b, 0, b.Length)
        res.OutputStream.Close()
    End Sub

    Private Sub AppDescargar(res As HttpListenerResponse)
        Dim ruta As String = RutaApk()
        If Not File.Exists(ruta) Then
            Responder(res, 404, New With {.ok = False, .[error] = "APK no publicado."})
            Return
        End If
        ' The whole APK is read into memory before sending, so memory use grows with the file size
        ' on every download.
        Dim b As Byte() = File.ReadAllBytes(ruta)
        res.StatusCode = 200
        res.ContentType = "application/vnd.android.package-archive"
        res.AddHeader("Content-Disposition", "attachment; filename=RalraLio.apk")
        res.ContentLength64 = b.Length
        res.OutputStream.Write(b, 0, b.Length)
        res.OutputStream.Close()
    End Sub

    Private Sub ResponderBytes(res As HttpListenerResponse, codigo As Integer, contentType As String, bytes As Byte())
        res.StatusCode = codigo
        res.ContentType = contentType
        ' Cache lifetime of 86400 seconds, i.e. one day, so the app can reuse images without
        ' asking again.
        res.AddHeader("Cache-Control", "public, max-age=86400")
        res.ContentLength64 = bytes.Length
        res.OutputStream.Write(bytes, 0, bytes.Length)
        res.OutputStream.Close()
    End Sub

    ''' <summary>
    ''' Always decodes as UTF-8 whatever the request declares; a blank body, malformed JSON or a
    ''' top-level array yield an empty dictionary. Nested objects and arrays stay as JSON tokens.
    ''' </summary>
    Private Function LeerJson(req As HttpListenerRequest) As Dictionary(Of String, Object)
        Try
            ' JSON travels in UTF-8; ContentEncoding is never Nothing (without a charset it is the
            ' machine's default code page), so it would garble accents.
            Using rd As New StreamReader(req.InputStream, Encoding.UTF8)
                Dim txt As String = rd.ReadToEnd()
                If String.IsNullOrWhiteSpace(txt) Then Return New Dictionary(Of String, Object)
                Return JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(txt)
            End Using
        Catch
            Return New Dictionary(Of String, Object)
        End Try
    End Function

    ''' <summary>
    ''' Missing keys and JSON null give ""; other values use Convert.ToString, so 5 gives "5" and
    ''' true gives "True".
    ''' </summary>
    Private Function Str(d As Dictionary(Of String, Object), k As String) As String
        If d IsNot Nothing AndAlso d.ContainsKey(k) AndAlso d(k) IsNot Nothing Then Return Convert.ToString(d(k))
        Return ""
    End Function

    ''' <summary>
    ''' Only the exact empty string becomes DBNull; "  " is passed through unchanged.
    ''' </summary>
    Private Function StrNull(d As Dictionary(Of String, Object), k As String) As Object
        Dim s As String = Str(d, k)
        Return If(s.Length <> 0, CType(s, Object), DBNull.Value)
    End Function

    ''' <summary>
    ''' Missing, null or unparsable values give 0: "12" gives 12, while 2.5 or "abc" give 0, so
    ''' callers treat 0 as absent.
    ''' </summary>
    Private Function Ent(d As Dictionary(Of String, Object), k As String) As Integer
        Dim v As Integer = 0
        If d IsNot Nothing AndAlso d.ContainsKey(k) AndAlso d(k) IsNot Nothing Then Integer.TryParse(Convert.ToString(d(k)), v)
        Return v
    End Function

    ''' <summary>
    ''' Unlike Ent, a missing or unparsable value becomes DBNull while a real 0 stays 0, so the
    ''' procedure can tell them apart.
    ''' </summary>
    Private Function EntNull(d As Dictionary(Of String, Object), k As String) As Object
        If d IsNot Nothing AndAlso d.ContainsKey(k) AndAlso d(k) IsNot Nothing Then
            Dim v As Integer
            If Integer.TryParse(Convert.ToString(d(k)), v) Then Return CType(v, Object)
        End If
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Serializes with Newtonsoft defaults, so anonymous-type property names become the JSON keys
    ''' as written; the stream is closed, which ends the response.
    ''' </summary>
    Private Sub Responder(res As HttpListenerResponse, codigo As Integer, cuerpo As Object)
        Dim json As String = JsonConvert.SerializeObject(cuerpo)
        Dim buf As Byte() = Encoding.UTF8.GetBytes(json)
        res.StatusCode = codigo
        res.ContentType = "application/json; charset=utf-8"
        res.ContentLength64 = buf.Length
        res.OutputStream.Write(buf, 0, buf.Length)
        res.OutputStream.Close()
    End Sub

    ' ─────────────────────────────────────────────────────────────────
    ' ENTREGA A DOMICILIO: guarda teléfono/dirección/GPS que mandó el
    ' celular y registra al cliente de delivery.
    ' ─────────────────────────────────────────────────────────────────

    Private Function EsDeliveryMesa(cs As String, idMesa As Integer) As Boolean
        ' An unknown table, a table without an area, or any error count as not delivery.
        Try
            Dim dt As DataTable = HubEmpresas.Consultar(cs,
                "SELECT IFNULL(a.es_delivery,0) v FROM tbl_mesas m INNER JOIN tbl_areas a ON a.id=m.id_area WHERE m.id=@m",
                New MySqlParameter("@m", idMesa))
            Return dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Convert.ToInt32(dt.Rows(0)(0)) > 0
        Catch
            Return False
        End Try
    End Function

    Private Sub GuardarEntregaApi(cs As String, terminal As Integer, idVenta As Integer,
                                  nombre As String, tel As String, direccion As String,
                                  distrito As String, referencia As String,
                                  latS As String, lngS As String)
        ' Coordinates parse with the invariant culture; both must be non-zero, so "-12.05" with
        ' "0" stores no location and no geo source.
        Try
            Dim lat As Double = 0, lng As Double = 0
            Double.TryParse(latS, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, lat)
            Double.TryParse(lngS, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, lng)
            Dim conGeo As Boolean = (lat <> 0 AndAlso lng <> 0)
            ' On a duplicate key the existing row is overwritten field by field with the new
            ' values, including resetting the coordinates to NULL when none were sent.
            HubEmpresas.EjecutarNoQuery(cs,
                "INSERT INTO tbl_pedidoentrega (id_terminal,id_venta,Nombres,Telefono,Direccion,Distrito,referencia,lat,lng,geo_fuente) " &
                "VALUES (@t,@v,@nom,@tel,@dir,@dis,@ref,@lat,@lng,@geo) " &
                "ON DUPLICATE KEY UPDATE Nombres=VALUES(Nombres),Telefono=VALUES(Telefono),Direccion=VALUES(Direccion)," &
                "Distrito=VALUES(Distrito),referencia=VALUES(referencia),lat=VALUES(lat),lng=VALUES(lng),geo_fuente=VALUES(geo_fuente)",
                New MySqlParameter("@t", terminal), New MySqlParameter("@v", idVenta),
                New MySqlParameter("@nom", nombre.Trim()), New MySqlParameter("@tel", tel.Trim()),
                New MySqlParameter("@dir", direccion.Trim()), New MySqlParameter("@dis", distrito.Trim()),
                New MySqlParameter("@ref", referencia.Trim()),
                New MySqlParameter("@lat", If(conGeo, CType(lat, Object), DBNull.Value)),
                New MySqlParameter("@lng", If(conGeo, CType(lng, Object), DBNull.Value)),
                New MySqlParameter("@geo", If(conGeo, CType("mapa", Object), DBNull.Value)))
            ' Runs only after the delivery row was written, since an exception above skips it; its
            ' own errors are logged inside it.
            RegistrarClienteDeliveryApi(cs, tel, nombre, direccion)
        Catch ex As Exception
            EventLogHelper.LogError("ApiServer.GuardarEntregaApi", ex, Nothing)
        End Try
    End Sub

    ''' <summary>Registra/actualiza al cliente de delivery por su teléfono
    ''' normalizado, sin pisar a un cliente real que ya tenga ese teléfono.</summary>
    Private Sub RegistrarClienteDeliveryApi(cs As String, tel As String, nombre As String, direccion As String)
        ' A delivery client is keyed by "CEL" plus the normalized phone; a real client (RUC not
        ' starting with CEL) holding that phone blocks the insert.
        Try
            Dim telNorm As String = DeliveryEntrega.NormalizarTelefono(tel)
            ' A short normalized phone or an empty address skips registration silently.
            If telNorm.Length < 6 OrElse direccion.Trim().Length = 0 Then Return
            ' No pisar un cliente real que ya tenga este teléfono.
            Dim dt As DataTable = HubEmpresas.Consultar(cs,
                "SELECT COUNT(*) FROM tbl_clientes WHERE telefono_norm=@n AND RUC NOT LIKE 'CEL%'",
                New MySqlParameter("@n", telNorm))
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Convert.ToInt32(dt.Rows(0)(0)) > 0 Then Return
            ' A blank name becomes "CLIENTE DELIVERY" plus the phone, e.g. "CLIENTE DELIVERY
            ' 5550123" with RUC "CEL5550123"; given names are uppercased.
            Dim nom As String = If(String.IsNullOrWhiteSpace(nombre), "CLIENTE DELIVERY " & telNorm, nombre.Trim().ToUpper())
            HubEmpresas.EjecutarNoQuery(cs,
                "INSERT INTO tbl_clientes (id_tipdoc,Nombre,Direccion,RUC,id_ubigeo,email,Telefonos,id_condpago,id_listaprecios,proveedor,telefono_norm) " &
                "VALUES ('0',@nom,@dir,@ruc,'1','',@tel,1,(SELECT ID FROM tbl_listapreciosh WHERE ESTADO=1 AND ID_MASTER=1),0,@norm) " &
                "ON DUPLICATE KEY UPDATE Nombre=VALUES(Nombre),Direccion=VALUES(Direccion),Telefonos=VALUES(Telefonos),telefono_norm=VALUES(telefono_norm)",
                New MySqlParameter("@nom", nom),
                New MySqlParameter("@dir", direccion.Trim().ToUpper()),
                New MySqlParameter("@ruc", "CEL" & telNorm),
                New MySqlParameter("@tel", tel.Trim()),
                New MySqlParameter("@norm", telNorm))
        Catch ex As Exception
            EventLogHelper.LogError("ApiServer.RegistrarClienteDeliveryApi", ex, Nothing)
        End Try
    End Sub

End Module
