' Obtains SUNAT SIRE purchase and sales proposal files. It gets an OAuth token for the SIRE scope,
' requests an export ticket, polls the ticket status until a ready or error code appears, then
' downloads the report bytes into a local folder. One shared instance is created lazily under a
' lock and holds the token service that every call reuses. For purchases,
' DescargarPropuestaCompletaAsync tries four sources in turn: a MySQL-backed ticket cache, a
' guessed file name with generated tickets, a summary export, and finally the
' request/poll/download chain, and it records tickets that worked back in the cache. Every SIRE
' request in this class goes through two GET helpers. They map 404 to Nothing and other HTTP
' failures to exceptions, which most public methods turn into failed result objects.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace JalraLia

    ''' <summary>
    ''' Cliente para los servicios SIRE del Libro Electrónico SUNAT (SEE_SIRE).
    '''   1. OAuth2 con scope SIRE ("https://api-sire.sunat.gob.pe")
    '''   2. 5.34 — GET solicitar propuesta
    '''   3. 5.31 — GET consultar estado del ticket
    '''   4. 5.32 — GET descargar ZIP
    ''' </summary>
    Public Class SunatSireApiClient

        ''' <summary>
        ''' The single shared client. ObtenerInstancia sets it and ResetearInstancia clears it, both
        ''' under _lock.
        ''' </summary>
        Private Shared _instancia As SunatSireApiClient

        ''' <summary>
        ''' Common prefix for every SIRE endpoint. The URL properties append a book segment to it,
        ''' and each finished URL is passed through JalraLiaConfig.Redirigir before it is sent.
        ''' </summary>
        Private Const BASE_SIRE As String = "https://api-sire.sunat.gob.pe/v1/contribuyente/migeigv/"
        ''' <summary>
        ''' Scope string handed to the token service on every token request in this class, so each
        ''' endpoint here is called with a SIRE-scoped bearer token.
        ''' </summary>
        Private Const SCOPE_SIRE As String = "https://api-sire.sunat.gob.pe"
        ''' <summary>
        ''' Sent as codLibro by the periods query, the cached and normal purchase downloads and the
        ''' 5.35 export. The guessed-name download writes the same value as a literal in its URL,
        ''' and DescargarArchivoAsync uses it as its default codLibro.
        ''' </summary>
        Private Const COD_LIBRO_COMPRAS As String = "080000"
        ''' <summary>
        ''' Passed as codLibro only when the sales pipeline downloads its report.
        ''' </summary>
        Private Const COD_LIBRO_VENTAS As String = "140000"
        ''' <summary>
        ''' Used with COD_TIPO_ARCHIVO as the two query parameters of both 5.34 proposal requests,
        ''' for purchases and for sales.
        ''' </summary>
        Private Const COD_ORIGEN_ENVIO As String = "2"
        Private Const COD_TIPO_ARCHIVO As String = "0"

        ''' <summary>
        ''' Created once in the private constructor and reused by every method of the instance.
        ''' Resetting the instance discards it, and the next instance builds a fresh one.
        ''' </summary>
        Private ReadOnly _tokenService As JalraLiaTokenService
        ''' <summary>
        ''' Guards both creation in ObtenerInstancia and clearing in ResetearInstancia, so a reset
        ''' cannot interleave with a half-finished creation.
        ''' </summary>
        Private Shared ReadOnly _lock As Object = New Object()

        Public Shared Function ObtenerInstancia() As SunatSireApiClient
            ' Double-checked creation. The outer test skips the lock once the instance exists. The
            ' inner test stops two threads that both saw Nothing from each building their own
            ' client.
            If _instancia Is Nothing Then
                SyncLock _lock
                    If _instancia Is Nothing Then _instancia = New SunatSireApiClient()
                End SyncLock
            End If
            Return _instancia
        End Function

        ''' <summary>
        ''' The next ObtenerInstancia call builds a new client with a new JalraLiaTokenService.
        ''' </summary>
        Public Shared Sub ResetearInstancia()
            SyncLock _lock
                _instancia = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' Private so that instances come only from ObtenerInstancia.
        ''' </summary>
        Private Sub New()
            _tokenService = New JalraLiaTokenService()
        End Sub

        ' ---------------------------------------------------------------------------
        '  URLs
        ' ---------------------------------------------------------------------------

        Private ReadOnly Property URL_RCE As String
            Get
                ' The trailing slash lets callers append segments directly, e.g. URL_RCE &
                ' "propuesta/..." yields ".../libros/rce/propuesta/...".
                Return BASE_SIRE & "libros/rce/"
            End Get
        End Property
        Private ReadOnly Property URL_RVIE As String
            Get
                Return BASE_SIRE & "libros/rvie/"
            End Get
        End Property
        Private ReadOnly Property URL_RVIERCE As String
            Get
                Return BASE_SIRE & "libros/rvierce/"
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        '  Caché de tickets (tbl_sire_tickets_cache)
        ' ---------------------------------------------------------------------------

        Private Sub GuardarTicketEnCache(periodo As String, numTicket As String, nombreArchivo As String, nombreContenido As String, codTipoArchivo As String)
            ' Records the ticket for a period after a download succeeds. Any error, including a
            ' missing table or an unreachable database, is only written to debug output, so a
            ' failed save never turns the download that triggered it into a failure. Null names
            ' are stored as empty strings and a null type code as "00", which matches the column
            ' default.
            Try
                Using conn As MySqlConnection = DatabaseHelper.GetConnection()
                    conn.Open()
                    ' periodo is the primary key, so each period keeps one row. A newer ticket
                    ' replaces the older one, fecha_generacion is reset only when the ticket
                    ' changes, and intentos_exitosos counts successful saves.
                    Dim sql As String = "INSERT INTO tbl_sire_tickets_cache 
                              (periodo, num_ticket, nombre_archivo, nombre_contenido, cod_tipo_archivo, 
                               fecha_generacion, estado, intentos_exitosos) 
                              VALUES (@periodo, @ticket, @archivo, @contenido, @codTipo, NOW(), 1, 1)
                              ON DUPLICATE KEY UPDATE 
                              fecha_generacion = IF(num_ticket = @ticket, fecha_generacion, NOW()),
                              num_ticket = @ticket, nombre_archivo = @archivo, nombre_contenido = @contenido,
                              cod_tipo_archivo = @codTipo, fecha_descarga = NOW(), estado = 1,
                              intentos_exitosos = intentos_exitosos + 1"
                    Using cmd As New MySqlCommand(sql, conn)
                        cmd.Parameters.AddWithValue("@periodo", periodo)
                        cmd.Parameters.AddWithValue("@ticket", numTicket)
                        cmd.Parameters.AddWithValue("@archivo", If(nombreArchivo, String.Empty))
                        cmd.Parameters.AddWithValue("@contenido", If(nombreContenido, String.Empty))
                        cmd.Parameters.AddWithValue("@codTipo", If(codTipoArchivo, "00"))
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                Debug.WriteLine($"[CACHE] Ticket {numTicket} guardado para período {periodo}")
            Catch ex As Exception
                Debug.WriteLine($"[CACHE] Error al guardar: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Returns (found, ticket, file name, content name, type code). Found is True only for a
        ''' row with estado 1 whose fecha_generacion lies within the last 30 days. Null columns
        ''' become empty strings, or "00" for the type. When no row matches or the query throws, it
        ''' returns False with Nothing in the other four items, and the caller checks Item1 and
        ''' Item2 before using the rest.
        ''' </summary>
        Private Function ObtenerTicketDeCache(periodo As String) As (Boolean, String, String, String, String)
            Try
                Using conn As MySqlConnection = DatabaseHelper.GetConnection()
                    conn.Open()
                    Dim sql As String = "SELECT num_ticket, nombre_archivo, nombre_contenido, cod_tipo_archivo 
                              FROM tbl_sire_tickets_cache 
                              WHERE periodo = @periodo AND estado = 1 
                              AND fecha_generacion > DATE_SUB(NOW(), INTERVAL 30 DAY)
                              LIMIT 1"
                    Using cmd As New MySqlCommand(sql, conn)
                        cmd.Parameters.AddWithValue("@periodo", periodo)
                        Using reader As MySqlDataReader = cmd.ExecuteReader()
                            If reader.Read() Then
                                Dim ticket As String = reader.GetString(0)
                                Dim archivo As String = If(reader.IsDBNull(1), String.Empty, reader.GetString(1))
                                Dim contenido As String = If(reader.IsDBNull(2), String.Empty, reader.GetString(2))
                                Dim codTipo As String = If(reader.IsDBNull(3), "00", reader.GetString(3))
                                Return (True, ticket, archivo, contenido, codTipo)
                            End If
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                Debug.WriteLine($"[CACHE] Error al consultar: {ex.Message}")
            End Try
            Return (False, Nothing, Nothing, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' DescargarPropuestaCompletaAsync calls this before each cache read, so reads and later
        ''' saves find the table even on a fresh database. IF NOT EXISTS makes repeat calls
        ''' harmless, and errors are only logged. periodo is six characters (AAAAMM) and is the
        ''' primary key that the upsert in GuardarTicketEnCache relies on.
        ''' </summary>
        Private Sub CrearTablaCacheSiNoExiste()
            Try
                Using conn As MySqlConnection = DatabaseHelper.GetConnection()
                    conn.Open()
                    Dim sql As String = "CREATE TABLE IF NOT EXISTS `tbl_sire_tickets_cache` (
                              `periodo` VARCHAR(6) NOT NULL,
                              `num_ticket` VARCHAR(20) NOT NULL,
                              `nombre_archivo` VARCHAR(255) DEFAULT NULL,
                              `nombre_contenido` VARCHAR(255) DEFAULT NULL,
                              `cod_tipo_archivo` VARCHAR(2) DEFAULT '00',
                              `fecha_generacion` DATETIME NOT NULL,
                              `fecha_descarga` DATETIME DEFAULT NULL,
                              `estado` TINYINT(1) DEFAULT 1,
                              `intentos_exitosos` INT DEFAULT 0,
                              PRIMARY KEY (`periodo`)
                              ) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4"
                    Using cmd As New MySqlCommand(sql, conn)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception
                Debug.WriteLine($"[CACHE] Error al crear tabla: {ex.Message}")
            End Try
        End Sub

        ' ---------------------------------------------------------------------------
        '  Modelos de respuesta
        ' ---------------------------------------------------------------------------

        Private Class SireTicketResponse
            ''' <summary>
            ''' Filled by Json.NET from the 5.34 response. If the key is absent the property stays
            ''' Nothing, which both SolicitarPropuesta methods report as "no ticket" even when the
            ''' HTTP status was 2xx.
            ''' </summary>
            Public Property numTicket As String
        End Class

        ''' <summary>
        ''' One element of the top-level JSON array returned by 5.33. Each element groups the
        ''' pending periods of one fiscal year in lisPeriodos.
        ''' </summary>
        Private Class SirePeriodoEjercicioResponse
            Public Property numEjercicio As String
            Public Property desEstado As String
            Public Property lisPeriodos As List(Of SirePeriodoItem)
        End Class

        ''' <summary>
        ''' ConsultarPeriodosAsync reads only perTributario. The state fields are deserialized but
        ''' not used in this class.
        ''' </summary>
        Private Class SirePeriodoItem
            Public Property perTributario As String
            Public Property codEstado As String
            Public Property desEstado As String
        End Class

        ' ---------------------------------------------------------------------------
        '  SIRE 5.33 — Consultar periodos vigentes e impositivos (Omisos COMPRAS)
        '
        '  GET /libros/rvierce/padron/web/omisos/{codLibro}/periodos
        '
        '  Retorna los períodos (AAAAMM) con presentación de libros pendiente.
        ' ---------------------------------------------------------------------------

        Public Async Function ConsultarPeriodosAsync() As Task(Of SirePeriodosResult)
            ' Config row 1 must exist and be valid before any network call, otherwise a failed
            ' result is returned at once. The response must be a JSON array. An object body makes
            ' deserialization throw, and the Catch reports it. A 404 returns Nothing and gives the
            ' "sin respuesta" failure.
            Dim cfg As JalraLiaConfig = JalraLiaConfig.CargarDesdeDb(1)
            If cfg Is Nothing OrElse Not cfg.EsValida Then
                Return SirePeriodosResult.Fallido("No hay configuración de API SUNAT.")
            End If

            Try
                Dim token As String = Await _tokenService.ObtenerTokenAsync(cfg, SCOPE_SIRE)
                Dim url As String = $"{URL_RVIERCE}padron/web/omisos/{COD_LIBRO_COMPRAS}/periodos"
                Dim json As String = Await EjecutarGetAsync(token, url)
                If json Is Nothing Then
                    Return SirePeriodosResult.Fallido("Sin respuesta al consultar periodos SIRE.")
                End If
                Debug.WriteLine($"[SIRE 5.33] Periodos: {json}")
                Dim ejercicios As List(Of SirePeriodoEjercicioResponse) = JsonConvert.DeserializeObject(Of List(Of SirePeriodoEjercicioResponse))(json)

                ' ── Extraer lista plana de períodos tributarios ──────────
                Dim periodos As New List(Of String)()
                ' Flattens the periods of every year into one list, keeping response order. Two
                ' years with 2 and 1 periods give a list of 3. A JSON null body or a year without
                ' lisPeriodos adds nothing, so success with an empty list is possible.
                If ejercicios IsNot Nothing Then
                    For Each ejercicio As SirePeriodoEjercicioResponse In ejercicios
                        If ejercicio.lisPeriodos IsNot Nothing Then
                            For Each item As SirePeriodoItem In ejercicio.lisPeriodos
                                periodos.Add(item.perTributario)
                            Next
                        End If
                    Next
                End If
                Dim resultado As New SirePeriodosResult()
                resultado.Exitoso = True
                resultado.Periodos = periodos
                Return resultado
            Catch ex As Exception
                Return SirePeriodosResult.Fallido($"Error consultando periodos SIRE: {ex.Message}")
            End Try
        End Function

        ' ---------------------------------------------------------------------------
        '  SIRE 5.34 — Solicitar propuesta
        '
        '  GET /libros/rce/propuesta/web/propuesta/{perTributario}/exportacioncomprobantepropuesta
        '  ?codTipoArchivo=0&codOrigenEnvio=2
        ' ---------------------------------------------------------------------------

        Public Async Function SolicitarPropuestaAsync(periodoTributario As String, Optional progreso As Action(Of String) = Nothing) As Task(Of SireTicketResult)
            ' Purchases ticket request (5.34). On success the result carries the ticket and the
            ' period, which are the inputs EsperarTicketAsync and DescargarArchivoAsync need next.
            ' HTTP errors other than 404 and JSON parse errors surface through the Catch as "Error
            ' en 5.34".
            Dim cfg As JalraLiaConfig = JalraLiaConfig.CargarDesdeDb(1)
            If cfg Is Nothing OrElse Not cfg.EsValida Then
                Return SireTicketResult.Fallido("No hay configuración de API SUNAT (tbl_monitor_sunat_api_gre, id=1).")
            End If

            Try
                ' ── Solo "[TOKEN] OK (scope SIRE)" — sin línea BEARER
                Dim token As String = Await _tokenService.ObtenerTokenAsync(cfg, SCOPE_SIRE)
                If progreso IsNot Nothing Then progreso("[TOKEN] OK (scope SIRE)")

                ' ── 5.34 — GET ──────────
                ' URL: .../libros/rce/propuesta/web/propuesta/{periodo}/exportacioncomprobantepropuesta
                ' ?codTipoArchivo=0&codOrigenEnvio=2
                Dim url As String = $"{URL_RCE}propuesta/web/propuesta/{periodoTributario}/exportacioncomprobantepropuesta" &
                                    $"?codTipoArchivo={COD_TIPO_ARCHIVO}&codOrigenEnvio={COD_ORIGEN_ENVIO}"
                If progreso IsNot Nothing Then progreso($"[5.34 GET] {url}")
                Dim json As String = Await EjecutarGetAsync(token, url)
                ' EjecutarGetAsync returns Nothing only for a 404, so "(null/404)" in the progress
                ' log means SUNAT answered 404 to this URL.
                If progreso IsNot Nothing Then progreso($"[5.34 RSP] {If(json, "(null/404)")}")
                If json Is Nothing Then
                    Return SireTicketResult.Fallido("Sin respuesta del servidor SUNAT (SIRE 5.34) - posible 404.")
                End If
                Dim respuesta As SireTicketResponse = JsonConvert.DeserializeObject(Of SireTicketResponse)(json)
                ' A 2xx answer without a numTicket is still a failure. The raw body goes into the
                ' message so the caller can see what SUNAT sent instead.
                If respuesta Is Nothing OrElse String.IsNullOrEmpty(respuesta.numTicket) Then
                    Return SireTicketResult.Fallido($"SUNAT no devolvió ticket. Respuesta: {json}")
                End If
                Dim resultado As New SireTicketResult()
                resultado.Exitoso = True
                resultado.NumTicket = respuesta.numTicket
                resultado.Periodo = periodoTributario
                Return resultado
            Catch ex As Exception
                Return SireTicketResult.Fallido($"Error en 5.34: {ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Same flow as SolicitarPropuestaAsync but against the RVIE base with the
        ''' "exportapropuesta" segment. Its progress and error texts are tagged "Ventas"/"RVIE" so
        ''' the two books can be told apart in a shared log.
        ''' </summary>
        Public Async Function SolicitarPropuestaVentasAsync(periodoTributario As String, Optional progreso As Action(Of String) = Nothing) As Task(Of SireTicketResult)
            Dim cfg As JalraLiaConfig = JalraLiaConfig.CargarDesdeDb(1)
            If cfg Is Nothing OrElse Not cfg.EsValida Then
                Return SireTicketResult.Fallido("No hay configuración de API SUNAT (tbl_monitor_sunat_api_gre, id=1).")
            End If

            Try
                Dim token As String = Await _tokenService.ObtenerTokenAsync(cfg, SCOPE_SIRE)
                If progreso IsNot Nothing Then progreso("[TOKEN] OK (scope SIRE, ventas)")
                Dim url As String = $"{URL_RVIE}propuesta/web/propuesta/{periodoTributario}/exportapropuesta" & $"?codTipoArchivo={COD_TIPO_ARCHIVO}&codOrigenEnvio={COD_ORIGEN_ENVIO}"
                If progreso IsNot Nothing Then progreso($"[5.34 GET Ventas] {url}")
                Dim json As String = Await EjecutarGetAsync(token, url)
                If progreso IsNot Nothing Then progreso($"[5.34 RSP Ventas] {If(json, "(null/404)")}")
                If json Is Nothing Then
                    Return SireTicketResult.Fallido("Sin respuesta del servidor SUNAT (RVIE 5.34) - posible 404 (revisar segmento 'exportapropuesta').")
                End If
                Dim respuesta As SireTicketResponse = JsonConvert.DeserializeObject(Of SireTicketResponse)(json)
                If respuesta Is Nothing OrElse String.IsNullOrEmpty(respuesta.numTicket) Then
                    Return SireTicketResult.Fallido($"SUNAT no devolvió ticket (RVIE). Respuesta: {json}")
                End If
                Dim resultado As New SireTicketResult()
                resultado.Exitoso = True
                resultado.NumTicket = respuesta.numTicket
                resultado.Periodo = periodoTributario
                Return resultado
            Catch ex As Exception
                Return SireTicketResult.Fallido($"Error en 5.34 Ventas: {ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Sales pipeline: request a ticket, wait up to 24 polls 5 seconds apart, then download
        ''' with COD_LIBRO_VENTAS and the "PropuestaVentas" file prefix. Unlike the purchases
        ''' pipeline, it neither reads nor writes the ticket cache and has no fallback sources
        ''' before the request.
        ''' </summary>
        Public Async Function DescargarPropuestaVentasCompletaAsync(periodoTributario As String, Optional carpetaDestino As String = Nothing, Optional progreso As Action(Of String) = Nothing) As Task(Of SireDescargaResult)
            If progreso IsNot Nothing Then progreso($"[RVIE] Solicitando propuesta de ventas para período {periodoTributario}...")
            Dim ticket As SireTicketResult = Await SolicitarPropuestaVentasAsync(periodoTributario, progreso)
            If Not ticket.Exitoso Then
                Return SireDescargaResult.Fallido(ticket.MensajeError)
            End If
            If progreso IsNot Nothing Then progreso($"[5.34] Ticket RVIE: {ticket.NumTicket}")

            Dim estado As SireEstadoResult = Await EsperarTicketAsync(ticket.NumTicket, periodoTributario, 24, 5, progreso)
            If Not estado.Exitoso Then
                Return SireDescargaResult.Fallido(estado.MensajeError)
            End If
            ' EsperarTicketAsync returns Exitoso = True for a ticket SUNAT marked as failed, so
            ' ConError must be checked separately before downloading.
            If estado.ConError Then
                Return SireDescargaResult.Fallido($"SUNAT error (estado {estado.CodEstado}): {estado.MensajeEstado}")
            End If
            ' A finished ticket without a report name cannot be downloaded. JsonRaw is appended so
            ' the status response can be inspected.
            If String.IsNullOrEmpty(estado.NombreArchivo) Then
                Return SireDescargaResult.Fallido("SUNAT no devolvió nombre de archivo (RVIE). JsonRaw: " & estado.JsonRaw)
            End If

            If progreso IsNot Nothing Then progreso($"[5.32] Descargando propuesta ventas: {estado.NombreArchivo}...")
            Dim descarga As SireDescargaResult = Await DescargarArchivoAsync(estado.NombreArchivo, estado.CodTipoArchivoReporte, periodoTributario, ticket.NumTicket, carpetaDestino, progreso, COD_LIBRO_VENTAS, "PropuestaVentas")
            If descarga.Exitoso Then
                Return descarga
            End If

            ' Second attempt with the content file name, made only when it is present and differs
            ' from the report name, so the same request is never sent twice. Its result is
            ' returned whether or not it succeeds. Otherwise the first failure is returned.
            If Not String.IsNullOrEmpty(estado.NombreArchivoContenido) AndAlso estado.NombreArchivoContenido <> estado.NombreArchivo Then
                If progreso IsNot Nothing Then progreso($"[5.32b] Reintentando con contenido: {estado.NombreArchivoContenido}...")
                Return Await DescargarArchivoAsync(estado.NombreArchivoContenido, estado.CodTipoArchivoReporte, periodoTributario, ticket.NumTicket, carpetaDestino, progreso, COD_LIBRO_VENTAS, "PropuestaVentas")
            End If
            Return descarga
        End Function

        ' ---------------------------------------------------------------------------
        '  SIRE 5.31 — Consultar estado del ticket
        '
        '  GET /libros/rvierce/gestionprocesosmasivos/web/masivo/consultaestadotickets
        '        ?perIni=&perFin=&page=1&perPage=20&numTicket=...
        ' ---------------------------------------------------------------------------

        Public Async Function ConsultarTicketAsync(numTicket As String, periodoTributario As String, Optional progreso As Action(Of String) = Nothing) As Task(Of SireEstadoResult)
            ' Ticket status query (5.31). The same period is sent as both perIni and perFin, and
            ' only the ticket is URL-escaped. Period P gives perIni=P&perFin=P. A successful
            ' result only describes the state, and callers poll through EsperarTicketAsync until
            ' Listo or ConError is set.
            Dim cfg As JalraLiaConfig = JalraLiaConfig.CargarDesdeDb(1)
            If cfg Is Nothing OrElse Not cfg.EsValida Then
                Return SireEstadoResult.Fallido("No hay configuración de API SUNAT.")
            End If

            Try
                Dim token As String = Await _tokenService.ObtenerTokenAsync(cfg, SCOPE_SIRE)
                Dim url As String = $"{URL_RVIERCE}gestionprocesosmasivos/web/masivo/consultaestadotickets" & $"?perIni={periodoTributario}&perFin={periodoTributario}" & $"&page=1&perPage=20&numTicket={Uri.EscapeDataString(numTicket)}"
                If progreso IsNot Nothing Then progreso($"[5.31 GET] {url}")
                Dim json As String = Await EjecutarGetAsync(token, url)
                If progreso IsNot Nothing Then progreso($"[5.31 RSP] {If(json, "(null/404)")}")
                If json Is Nothing Then
                    Return SireEstadoResult.Fallido("Sin respuesta al consultar ticket SIRE.")
                End If

                ' Accepts either an object wrapping the list under "registros" or a bare array.
                ' Any other root, or a missing "registros" key, leaves registros as Nothing and
                ' returns a "not found" failure with the body.
                Dim raiz As JToken = JToken.Parse(json)
                Dim registros As JToken = Nothing
                If raiz.Type = JTokenType.Object Then
                    registros = raiz("registros")
                ElseIf raiz.Type = JTokenType.Array Then
                    registros = raiz
                End If
                If registros Is Nothing OrElse registros.Type = JTokenType.Null Then
                    Return SireEstadoResult.Fallido($"No se encontró el ticket {numTicket}. Respuesta: {json}")
                End If

                Dim registro As JToken
                ' Only the first record is read, since the query filters by this ticket. An empty
                ' array is a failure, and a single object is used as the record itself.
                If registros.Type = JTokenType.Array Then
                    If Not registros.HasValues Then
                        Return SireEstadoResult.Fallido($"Lista de registros vacía para ticket {numTicket}.")
                    End If
                    registro = registros(0)
                Else
                    registro = registros
                End If
                If registro.Type <> JTokenType.Object Then
                    Return SireEstadoResult.Fallido($"Formato inesperado en registro del ticket. Respuesta: {json}")
                End If

                Dim codEstado As String = ""
                Dim desEstado As String = ""
                Dim nomArchivo As String = ""
                Dim nomContenido As String = ""
                Dim codTipo As String = Nothing

                ' Normalizes a field that may be an object, an array, null or absent. An array
                ' gives its first element and an empty array gives Nothing. The first element may
                ' still be a non-object, which is why both uses below check the type again.
                Dim primerObjeto As Func(Of JToken, JToken) =
                    Function(t As JToken) As JToken
                        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return Nothing
                        If t.Type = JTokenType.Array Then
                            Return If(t.HasValues, t(0), Nothing)
                        End If
                        If t.Type = JTokenType.Object Then Return t
                        Return Nothing
                    End Function

                ' State comes first from the ticket detail. When that gives no code, the
                ' process-level codEstadoProceso/desEstadoProceso are used instead. An absent key
                ' yields Nothing through ?., which IsNullOrEmpty also catches.
                Dim detalle As JToken = primerObjeto(registro("detalleTicket"))
                If detalle IsNot Nothing AndAlso detalle.Type = JTokenType.Object Then
                    codEstado = detalle("codEstadoEnvio")?.ToString()
                    desEstado = detalle("desEstadoEnvio")?.ToString()
                    nomArchivo = detalle("nomArchivoReporte")?.ToString()
                End If
                If String.IsNullOrEmpty(codEstado) Then
                    codEstado = registro("codEstadoProceso")?.ToString()
                    desEstado = registro("desEstadoProceso")?.ToString()
                End If

                ' A report name taken from the detail wins, and archivoReporte fills it only when
                ' empty. The content name and type code come only from archivoReporte. Without
                ' that block codTipo stays Nothing and DescargarArchivoAsync sends "00". The key
                ' "codTipoAchivoReporte" is read exactly as written.
                Dim archivo As JToken = primerObjeto(registro("archivoReporte"))
                If archivo IsNot Nothing AndAlso archivo.Type = JTokenType.Object Then
                    If String.IsNullOrEmpty(nomArchivo) Then
                        nomArchivo = archivo("nomArchivoReporte")?.ToString()
                    End If
                    nomContenido = archivo("nomArchivoContenido")?.ToString()
                    codTipo = archivo("codTipoAchivoReporte")?.ToString()
                End If

                ' Both zero-padded and unpadded forms are accepted. "06", "6", "03" and "3" mean
                ' ready. "07", "7", "04" and "4" mean error. Any other code, including empty,
                ' leaves both flags False, so EsperarTicketAsync keeps polling.
                Dim listo As Boolean = codEstado = "06" OrElse codEstado = "6" OrElse codEstado = "3" OrElse codEstado = "03"
                Dim conError As Boolean = codEstado = "07" OrElse codEstado = "7" OrElse codEstado = "4" OrElse codEstado = "04"

                Dim resultado As New SireEstadoResult()
                resultado.Exitoso = True
                resultado.NumTicket = numTicket
                resultado.CodEstado = codEstado
                resultado.Listo = listo
                resultado.ConError = conError
                resultado.NombreArchivo = nomArchivo
                resultado.NombreArchivoContenido = nomContenido
                resultado.CodTipoArchivoReporte = codTipo
                resultado.MensajeEstado = desEstado
                ' The raw body travels with the result so that callers can quote it when a ready
                ' ticket lacks a file name.
                resultado.JsonRaw = json
                Return resultado
            Catch ex As Exception
                Return SireEstadoResult.Fallido($"Error en 5.31 (consultar ticket SIRE): {ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Polls up to maxIntentos times and sleeps after every unfinished answer, including the
        ''' last one, before giving up. With the defaults that is 24 × 5 = 120 seconds of sleeping,
        ''' the figure the timeout message reports. A failed query is returned immediately without
        ''' retrying. If maxIntentos is 0 or less, no query is made and the timeout failure is
        ''' returned at once.
        ''' </summary>
        Public Async Function EsperarTicketAsync(numTicket As String, periodoTributario As String, Optional maxIntentos As Integer = 24, Optional intervaloSegundos As Integer = 5, Optional progreso As Action(Of String) = Nothing) As Task(Of SireEstadoResult)
            For intento As Integer = 1 To maxIntentos
                Dim estado As SireEstadoResult = Await ConsultarTicketAsync(numTicket, periodoTributario, progreso)
                If Not estado.Exitoso Then
                    Return estado
                End If
                If estado.Listo OrElse estado.ConError Then
                    Return estado
                End If
                ' En proceso — esperar
                Dim mensaje As String = If(Not String.IsNullOrEmpty(estado.MensajeEstado), estado.MensajeEstado, "En proceso...")
                If progreso IsNot Nothing Then progreso($"[5.31] Intento {intento}/{maxIntentos} – CodEstado={estado.CodEstado} ({mensaje}) NomArch={estado.NombreArchivo}")
                ' Seconds are converted to milliseconds, so the default 5 gives a 5000 ms wait
                ' between polls.
                Await Task.Delay(intervaloSegundos * 1000)
            Next
            Return SireEstadoResult.Fallido($"Tiempo de espera agotado. El ticket {numTicket} no completó en {maxIntentos * intervaloSegundos}s.")
        End Function

        ' ---------------------------------------------------------------------------
        '  SIRE 5.32 — Descargar archivo ZIP de propuesta
        '
        '  GET /libros/rvierce/gestionprocesosmasivos/web/masivo/archivoreporte
        '        ?nomArchivoReporte=...&codTipoArchivoReporte=00&codLibro=080000
        '        &perTributario=YYYYMM&codProceso=10&numTicket=...
        ' ---------------------------------------------------------------------------

        Public Async Function DescargarArchivoAsync(nomArchivo As String, codTipoArchivoReporte As String, periodoTributario As String, numTicket As String, Optional carpetaDestino As String = Nothing, Optional progreso As Action(Of String) = Nothing, Optional codLibro As String = "080000", Optional prefijoNombre As String = "PropuestaCompras") As Task(Of SireDescargaResult)
            ' Report download (5.32). It builds the URL with an escaped file name and ticket,
            ' sends "00" when no type code is given and always sends codProceso=10, retries while
            ' the file is not yet available, then writes the bytes to disk. The default codLibro
            ' equals COD_LIBRO_COMPRAS, and the sales pipeline overrides it.
            Dim cfg As JalraLiaConfig = JalraLiaConfig.CargarDesdeDb(1)
            If cfg Is Nothing OrElse Not cfg.EsValida Then
                Return SireDescargaResult.Fallido("No hay configuración de API SUNAT.")
            End If

            Try
                Dim token As String = Await _tokenService.ObtenerTokenAsync(cfg, SCOPE_SIRE)
                Dim url As String = $"{URL_RVIERCE}gestionprocesosmasivos/web/masivo/archivoreporte" & $"?nomArchivoReporte={Uri.EscapeDataString(nomArchivo)}" & $"&codTipoArchivoReporte={If(String.IsNullOrEmpty(codTipoArchivoReporte), "00", codTipoArchivoReporte)}" & $"&codLibro={codLibro}" & $"&perTributario={periodoTributario}" & "&codProceso=10" & $"&numTicket={Uri.EscapeDataString(numTicket)}"
                If progreso IsNot Nothing Then progreso($"[5.32 GET] nomArch={nomArchivo} codTipo={codTipoArchivoReporte}")
                If progreso IsNot Nothing Then progreso($"[5.32 URL] {url}")

                Dim bytes As Byte() = Nothing
                Dim ultimoError As Exception = Nothing
                ' Up to 5 GETs, 5 seconds apart. EjecutarGetBytesAsync puts the status and body
                ' into the exception message. A message containing "422" or "2244" counts as "not
                ' ready yet" and is retried. Any other error, or the fifth not-ready error, is
                ' rethrown and turned into a failure by the outer Catch. A 404 returns Nothing
                ' without an exception, ends the loop and fails the empty-bytes check below.
                For intento As Integer = 1 To 5
                    ' Cleared on each pass so that a success after an earlier failed attempt exits
                    ' the loop.
                    ultimoError = Nothing
                    Try
                        bytes = Await EjecutarGetBytesAsync(token, url)
                    Catch ex As Exception
                        ultimoError = ex
                    End Try
                    If ultimoError Is Nothing Then Exit For
                    If Not ultimoError.Message.Contains("422") AndAlso Not ultimoError.Message.Contains("2244") Then Throw ultimoError
                    If intento = 5 Then Throw ultimoError
                    If progreso IsNot Nothing Then progreso($"[5.32] Archivo aún no disponible, reintentando ({intento}/5)...")
                    Await Task.Delay(5000)
                Next

                If progreso IsNot Nothing Then progreso($"[5.32 RSP] Bytes recibidos: {If(bytes?.Length, 0)}")
                If bytes Is Nothing OrElse bytes.Length = 0 Then
                    Return SireDescargaResult.Fallido("SUNAT no devolvió el archivo de propuesta (5.32).")
                End If

                ' Without carpetaDestino, files go to SIRE_Propuestas under the application's
                ' startup folder. CreateDirectory does nothing when the folder already exists.
                Dim carpeta As String = If(carpetaDestino, Path.Combine(Application.StartupPath, "SIRE_Propuestas"))
                Directory.CreateDirectory(carpeta)
                ' The extension comes from SUNAT's name, or ".zip" if it has no dot. For
                ' "reporte.txt" with period P and ticket T, the file written is
                ' "PropuestaCompras_P_T.txt". Downloading the same period and ticket again
                ' overwrites that file.
                Dim extension As String = If(nomArchivo.Contains("."), Path.GetExtension(nomArchivo), ".zip")
                Dim nombre As String = $"{prefijoNombre}_{periodoTributario}_{numTicket}{extension}"
                Dim ruta As String = Path.Combine(carpeta, nombre)
                File.WriteAllBytes(ruta, bytes)

                Dim resultado As New SireDescargaResult()
                resultado.Exitoso = True
                resultado.RutaArchivo = ruta
                resultado.NombreArchivo = nombre
                resultado.Periodo = periodoTributario
                resultado.TamanioBytes = bytes.Length
                Return resultado
            Catch ex As Exception
                Return SireDescargaResult.Fallido($"Error en 5.32 (descargar archivo SIRE): {ex.Message}")
            End Try
        End Function

        ' -------------------------------------------------------------------------
        '  Método combinado de descarga de propuesta de COMPRAS:
        '  1) Ticket guardado en caché
        '  2) Descarga directa con patrón de nombre conocido y ticket comodín
        '  3) Descarga directa 5.35
        '  4) Flujo normal 5.34 → 5.31 → 5.32
        ' -------------------------------------------------------------------------

        Public Async Function DescargarPropuestaCompletaAsync(periodoTributario As String, Optional progreso As Action(Of String) = Nothing, Optional carpetaDestino As String = Nothing) As Task(Of SireDescargaResult)
            ' Purchases download that tries, in order, the cached ticket, a guessed file name, the
            ' 5.35 export and finally 5.34→5.31→5.32, and returns the first success. The token
            ' fetched here is used by the guessed-name and 5.35 steps. Being outside any Try, a
            ' token failure propagates to the caller as an exception. Only the cache hit and the
            ' final chain write to the cache.
            Dim cfg As JalraLiaConfig = JalraLiaConfig.CargarDesdeDb(1)
            If cfg Is Nothing OrElse Not cfg.EsValida Then
                Return SireDescargaResult.Fallido("No hay configuración de API SUNAT (tbl_monitor_sunat_api_gre, id=1).")
            End If
            Dim token As String = Await _tokenService.ObtenerTokenAsync(cfg, SCOPE_SIRE)

            ' Must run before ObtenerTicketDeCache and before any later GuardarTicketEnCache,
            ' which both assume the table exists.
            CrearTablaCacheSiNoExiste()
            Dim cache As (Boolean, String, String, String, String) = ObtenerTicketDeCache(periodoTributario)
            ' A hit needs both the found flag and a non-empty ticket. Otherwise the cache step is
            ' skipped silently.
            If cache.Item1 AndAlso Not String.IsNullOrEmpty(cache.Item2) Then
                If progreso IsNot Nothing Then progreso($"[CACHE] ✓ Ticket encontrado: {cache.Item2}")
                If progreso IsNot Nothing Then progreso("[CACHE] Intentando descarga directa con ticket cacheado...")
                Try
                    ' If the cached name is empty, a name built from the period is used, and the
                    ' cached type code is passed through, where empty becomes "00".
                    ' DescargarArchivoAsync's not-ready retries apply here too, so a stale ticket
                    ' can cost up to four 5-second waits before this step gives up.
                    Dim resultadoCache As SireDescargaResult = Await DescargarArchivoAsync(If(Not String.IsNullOrEmpty(cache.Item3), cache.Item3, $"PropuestaCompras_{periodoTributario}.zip"), cache.Item5, periodoTributario, cache.Item2, carpetaDestino, progreso, COD_LIBRO_COMPRAS, "PropuestaCompras")
                    If resultadoCache.Exitoso Then
                        If progreso IsNot Nothing Then progreso("[CACHE] ⚡ Descarga instantánea exitosa!")
                        ' Saving again on a cache hit bumps intentos_exitosos and stamps
                        ' fecha_descarga. fecha_generacion stays unchanged, so the 30-day window
                        ' still counts from when this ticket was first saved.
                        GuardarTicketEnCache(periodoTributario, cache.Item2, cache.Item3, cache.Item4, cache.Item5)
                        Return resultadoCache
                    End If
                    ' The cache row is left untouched, so later calls keep trying this ticket
                    ' until its 30-day window passes or a newer ticket replaces it.
                    If progreso IsNot Nothing Then progreso("[CACHE] Ticket cacheado expiró, continuando con flujo normal...")
                Catch ex As Exception
                    If progreso IsNot Nothing Then progreso($"[CACHE] Error con ticket cacheado: {ex.Message}")
                End Try
            End If

            Try
                If progreso IsNot Nothing Then progreso("[DIRECTO] Intentando descarga con patrón de nombre conocido...")
                ' With no RUC the thrown exception jumps straight to this block's Catch, which
                ' skips the ticket loop and moves on to the 5.35 step.
                Dim ruc As String = Declaraciones.RucdeEmpresa
                If String.IsNullOrWhiteSpace(ruc) Then
                    If progreso IsNot Nothing Then progreso("[DIRECTO] RUC no disponible en variables del sistema, omitiendo...")
                    Throw New Exception("RUC no disponible")
                End If
                If progreso IsNot Nothing Then progreso($"[DIRECTO] Usando RUC: {ruc}")
                ' For RUC R and period P the requested name is "R-P-compras-0800.txt".
                Dim nombreConocido As String = $"{ruc}-{periodoTributario}-compras-0800.txt"

                ' Tries ten generated tickets: today's yyyyMMdd followed by "000" and a four-digit
                ' counter from 2000 down. The first is yyyyMMdd0002000 and the tenth is
                ' yyyyMMdd0001991. There is a 300 ms pause between tries and none after the last.
                For intento As Integer = 0 To 9
                    Dim ticketComodin As String = $"{Date.Now:yyyyMMdd}000{2000 - intento:D4}"
                    Dim urlDirecta As String = $"{URL_RVIERCE}gestionprocesosmasivos/web/masivo/archivoreporte" & $"?nomArchivoReporte={Uri.EscapeDataString(nombreConocido)}" & "&codTipoArchivoReporte=00" & "&codLibro=080000" & $"&perTributario={periodoTributario}" & "&codProceso=10" & $"&numTicket={ticketComodin}"
                    If progreso IsNot Nothing Then progreso($"[DIRECTO] Intento {intento + 1}/10 - Ticket: {ticketComodin}")
                    Try
                        Dim bytesDirectos As Byte() = Await EjecutarGetBytesAsync(token, urlDirecta)
                        ' Only bodies larger than 2048 bytes count as a file. A smaller body, a
                        ' 404 (Nothing) or an exception all move on to the next ticket.
                        If bytesDirectos IsNot Nothing AndAlso bytesDirectos.Length > 2048 Then
                            Dim carpeta As String = If(carpetaDestino, Path.Combine(Application.StartupPath, "SIRE_Propuestas"))
                            Directory.CreateDirectory(carpeta)
                            ' The saved name always ends in "_directo.zip", whatever name was
                            ' requested, so a second success for the same period overwrites the
                            ' first.
                            Dim nombre As String = $"PropuestaCompras_{periodoTributario}_directo.zip"
                            Dim ruta As String = Path.Combine(carpeta, nombre)
                            File.WriteAllBytes(ruta, bytesDirectos)
                            If progreso IsNot Nothing Then progreso($"[DIRECTO] ✓ Descarga exitosa: {nombre} ({bytesDirectos.Length:N0} bytes)")
                            Dim resultadoDirecto As New SireDescargaResult()
                            resultadoDirecto.Exitoso = True
                            resultadoDirecto.RutaArchivo = ruta
                            resultadoDirecto.NombreArchivo = nombre
                            resultadoDirecto.Periodo = periodoTributario
                            resultadoDirecto.TamanioBytes = bytesDirectos.Length
                            Return resultadoDirecto
                        End If
                    Catch ex As Exception
                        ' Archivo no encontrado o error, continuar con siguiente intento
                        Debug.WriteLine($"[DIRECTO] Intento {intento + 1} falló: {ex.Message}")
                    End Try
                    If intento < 9 Then
                        Await Task.Delay(300)
                    End If
                Next
                If progreso IsNot Nothing Then progreso("[DIRECTO] No se encontró archivo con patrón conocido después de 10 intentos.")
            Catch ex As Exception
                ' Si no hay RUC o falla la descarga directa, continuar con flujo normal
                If progreso IsNot Nothing Then progreso($"[DIRECTO] Error: {ex.Message}")
            End Try

            Try
                If progreso IsNot Nothing Then progreso($"[5.35] Intentando descarga directa para período {periodoTributario}...")
                ' Summary export with fixed path segments "1/0" and the purchases book code. It
                ' uses the token obtained at the start of this method.
                Dim url535 As String = $"{URL_RVIERCE}resumen/web/resumencomprobantes/{periodoTributario}/1/0/exporta?codLibro={COD_LIBRO_COMPRAS}"
                If progreso IsNot Nothing Then progreso($"[5.35 GET] {url535}")
                Dim bytes535 As Byte() = Await EjecutarGetBytesAsync(token, url535)
                If progreso IsNot Nothing Then progreso($"[5.35 RSP] Bytes recibidos: {If(bytes535?.Length, 0)}")
                ' A 404 (Nothing) or an empty body falls through to the 5.34 chain with no extra
                ' message. Bodies under 2048 bytes are decoded as UTF-8 and thrown, so their text
                ' shows up in progress before falling through.
                If bytes535 IsNot Nothing AndAlso bytes535.Length > 0 Then
                    If bytes535.Length < 2048 Then
                        Dim texto As String = Encoding.UTF8.GetString(bytes535)
                        If progreso IsNot Nothing Then progreso($"[5.35] Respuesta pequeña detectada ({bytes535.Length} bytes): {texto}")
                        Throw New Exception($"Servicio 5.35 devolvió respuesta inválida: {texto}")
                    End If
                    Dim carpeta As String = If(carpetaDestino, Path.Combine(Application.StartupPath, "SIRE_Propuestas"))
                    Directory.CreateDirectory(carpeta)
                    Dim nombre As String = $"PropuestaCompras_{periodoTributario}_535.zip"
                    Dim ruta As String = Path.Combine(carpeta, nombre)
                    File.WriteAllBytes(ruta, bytes535)
                    If progreso IsNot Nothing Then progreso($"[5.35] Descarga directa exitosa: {nombre}")
                    Dim resultado535 As New SireDescargaResult()
                    resultado535.Exitoso = True
                    resultado535.RutaArchivo = ruta
                    resultado535.NombreArchivo = nombre
                    resultado535.Periodo = periodoTributario
                    resultado535.TamanioBytes = bytes535.Length
                    Return resultado535
                End If
            Catch ex As Exception
                If progreso IsNot Nothing Then progreso($"[5.35] Fallo en descarga directa: {ex.Message}")
                If progreso IsNot Nothing Then progreso("[5.35] Intentando flujo alternativo 5.34→5.31→5.32...")
            End Try

            If progreso IsNot Nothing Then progreso($"[5.34] Solicitando exportación para período {periodoTributario}...")
            ' Last resort. From here on, a failure at any step is returned to the caller instead
            ' of trying another source.
            Dim ticket As SireTicketResult = Await SolicitarPropuestaAsync(periodoTributario, progreso)
            If Not ticket.Exitoso Then
                Return SireDescargaResult.Fallido(ticket.MensajeError)
            End If
            If progreso IsNot Nothing Then progreso($"[5.34] Ticket obtenido: {ticket.NumTicket}")
            If progreso IsNot Nothing Then progreso("[5.31] Consultando estado del ticket...")

            ' Same polling budget as the sales pipeline: 24 queries, 5 seconds apart.
            Dim estado As SireEstadoResult = Await EsperarTicketAsync(ticket.NumTicket, periodoTributario, 24, 5, progreso)
            If Not estado.Exitoso Then
                Return SireDescargaResult.Fallido(estado.MensajeError)
            End If
            If estado.ConError Then
                Return SireDescargaResult.Fallido($"SUNAT error (estado {estado.CodEstado}): {estado.MensajeEstado}")
            End If
            If progreso IsNot Nothing Then progreso($"[5.31] Listo. NomArchivo={estado.NombreArchivo} Contenido={estado.NombreArchivoContenido} CodTipo={estado.CodTipoArchivoReporte}")
            If String.IsNullOrEmpty(estado.NombreArchivo) Then
                Return SireDescargaResult.Fallido("SUNAT no devolvió nombre de archivo. JsonRaw: " & estado.JsonRaw)
            End If

            If progreso IsNot Nothing Then progreso($"[5.32] Descargando: {estado.NombreArchivo}...")
            Dim descarga As SireDescargaResult = Await DescargarArchivoAsync(estado.NombreArchivo, estado.CodTipoArchivoReporte, periodoTributario, ticket.NumTicket, carpetaDestino, progreso, COD_LIBRO_COMPRAS, "PropuestaCompras")
            If descarga.Exitoso Then
                If progreso IsNot Nothing Then progreso($"[CACHE] Guardando ticket {ticket.NumTicket} para reutilización futura...")
                ' Saving the ticket together with the names and type that worked lets the next
                ' call for this period try the cache first.
                GuardarTicketEnCache(periodoTributario, ticket.NumTicket, estado.NombreArchivo, estado.NombreArchivoContenido, estado.CodTipoArchivoReporte)
                Return descarga
            End If

            ' Retries with the content name only when it is present and differs from the report
            ' name, and saves the cache only if that attempt succeeds.
            If Not String.IsNullOrEmpty(estado.NombreArchivoContenido) AndAlso estado.NombreArchivoContenido <> estado.NombreArchivo Then
                If progreso IsNot Nothing Then progreso($"[5.32b] Reintentando con nomArchivoContenido: {estado.NombreArchivoContenido}...")
                Dim descargaContenido As SireDescargaResult = Await DescargarArchivoAsync(estado.NombreArchivoContenido, estado.CodTipoArchivoReporte, periodoTributario, ticket.NumTicket, carpetaDestino, progreso, COD_LIBRO_COMPRAS, "PropuestaCompras")
                If descargaContenido.Exitoso Then
                    ' The content name is stored as nombre_archivo, since that is what
                    ' downloaded. A later cache hit therefore tries the content name.
                    GuardarTicketEnCache(periodoTributario, ticket.NumTicket, estado.NombreArchivoContenido, estado.NombreArchivoContenido, estado.CodTipoArchivoReporte)
                End If
                Return descargaContenido
            End If
            ' Reached when the first download failed and no distinct content name was available,
            ' so that first failure is returned.
            Return descarga
        End Function

        ' ── Helpers HTTP ──────────────────────────────────────────────────────────────

        Private Async Function EjecutarGetAsync(token As String, url As String) As Task(Of String)
            ' The URL is passed through Redirigir before the request. A new HttpClient is used for
            ' each call and disposed at the end. The body is read before the status check so the
            ' error message can include it. A 404 returns Nothing, another non-2xx status throws
            ' "HTTP code: body", and a 2xx returns the body text.
            url = JalraLiaConfig.Redirigir(url)
            Using client As New HttpClient()
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", token)
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                Dim response As HttpResponseMessage = Await client.GetAsync(url)
                Dim body As String = Await response.Content.ReadAsStringAsync()
                Debug.WriteLine($"[SIRE GET] {CInt(response.StatusCode)} {url}")
                If response.StatusCode = HttpStatusCode.NotFound Then
                    Return Nothing
                End If
                If Not response.IsSuccessStatusCode Then Throw New Exception($"HTTP {CInt(response.StatusCode)}: {body}")
                Return body
            End Using
        End Function

        ''' <summary>
        ''' Byte variant of EjecutarGetAsync with the same redirect and headers. A 404 returns
        ''' Nothing. For other errors the body is read as text only to build the "HTTP code: body"
        ''' exception, whose message DescargarArchivoAsync checks for its retry markers. On success
        ''' it returns the raw bytes.
        ''' </summary>
        Private Async Function EjecutarGetBytesAsync(token As String, url As String) As Task(Of Byte())
            url = JalraLiaConfig.Redirigir(url)
            Using client As New HttpClient()
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", token)
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                Dim response As HttpResponseMessage = Await client.GetAsync(url)
                If response.StatusCode = HttpStatusCode.NotFound Then
                    Return Nothing
                End If
                If Not response.IsSuccessStatusCode Then
                    Dim body As String = Await response.Content.ReadAsStringAsync()
                    Throw New Exception($"HTTP {CInt(response.StatusCode)}: {body}")
                End If
                Return Await response.Content.ReadAsByteArrayAsync()
            End Using
        End Function

    End Class

End Namespace
