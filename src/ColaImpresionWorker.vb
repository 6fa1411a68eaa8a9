''' <summary>Trabajador de la cola de impresión (sin UI): reclama trabajos en
''' todas las empresas, los ejecuta con las plantillas EscPos* y los completa
''' OK/error.</summary>
Public Module ColaImpresionWorker

    Private _timer As Threading.Timer
    Private Const INTERVALO_MS As Integer = 4000
    Private Const SEG_HUERFANO As Integer = 120
    Private ReadOnly _lock As New Object
    Private _ocupado As Boolean = False

    ''' <summary>
    ''' Starts the timer only once: while a timer exists, further calls return without effect. The
    ''' first tick comes after 3000 ms, and later ticks every INTERVALO_MS (4000 ms).
    ''' </summary>
    Public Sub Iniciar()
        SyncLock _lock
            If _timer IsNot Nothing Then Exit Sub
            _timer = New Threading.Timer(AddressOf Tick, Nothing, 3000, INTERVALO_MS)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Disposes the timer and clears the field, so a later Iniciar can create a new one. Calling it
    ''' with no timer does nothing.
    ''' </summary>
    Public Sub Detener()
        SyncLock _lock
            If _timer IsNot Nothing Then _timer.Dispose() : _timer = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' Timer callbacks run on pool threads and can overlap when a tick lasts longer than the
    ''' interval. The _ocupado flag, read and set under _lock, makes an overlapping tick return at
    ''' once.
    ''' </summary>
    Private Sub Tick(state As Object)
        SyncLock _lock
            If _ocupado Then Exit Sub
            _ocupado = True
        End SyncLock
        Try
            ' An Exit Sub inside the Try still runs the Finally, so _ocupado is cleared even when
            ' this machine is not the active server.
            If Not EsServidor() Then Exit Sub
            Latido()
            ' Each company is wrapped in its own Try, so an error in one company is logged and the
            ' loop goes on to the next company.
            For Each emp In HubEmpresas.Empresas()
                Try
                    ' Reclama y completa varios trabajos por ciclo, con tope (no acaparar).
                    For t = 1 To 50
                        ' Stops at the first call that finds no job, or after 50 jobs for this
                        ' company in this tick.
                        If Not ProcesarSiguiente(emp) Then Exit For
                    Next
                Catch ex As Exception
                    EventLogHelper.LogError("ColaImpresionWorker: empresa " & emp.BDNom, ex, Nothing)
                End Try
            Next
        Catch ex As Exception
            EventLogHelper.LogError("ColaImpresionWorker.Tick", ex, Nothing)
        Finally
            SyncLock _lock
                _ocupado = False
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row exists for this machine with activo equal to 1. A missing row,
    ''' a NULL value or any database error gives False, which stops all processing for the tick.
    ''' </summary>
    Private Function EsServidor() As Boolean
        Try
            Dim v = HubEmpresas.Escalar(HubEmpresas.CsPara("sociedades"),
                "SELECT activo FROM tbl_servidor_impresion WHERE equipo=@e LIMIT 1",
                New MySql.Data.MySqlClient.MySqlParameter("@e", Equipo()))
            Return v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso Convert.ToInt32(v) = 1
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stamps ultimo_latido for this machine's row. Errors are swallowed, so a failed heartbeat
    ''' does not stop job processing.
    ''' </summary>
    Private Sub Latido()
        Try
            HubEmpresas.EjecutarNoQuery(HubEmpresas.CsPara("sociedades"),
                "UPDATE tbl_servidor_impresion SET ultimo_latido=NOW() WHERE equipo=@e",
                New MySql.Data.MySqlClient.MySqlParameter("@e", Equipo()))
        Catch
        End Try
    End Sub

    ''' <summary>Reclama y ejecuta el siguiente trabajo de una empresa. False si no hay.</summary>
    Private Function ProcesarSiguiente(emp As HubEmpresas.Empresa) As Boolean
        ' SEG_HUERFANO is passed as the second argument of sp_print_reclamar, and the machine name
        ' as the first.
        Dim dt = HubEmpresas.Consultar(emp.Cs, "CALL sp_print_reclamar(@m, @s)",
            New MySql.Data.MySqlClient.MySqlParameter("@m", Equipo()),
            New MySql.Data.MySqlClient.MySqlParameter("@s", SEG_HUERFANO))
        ' Only this case returns False. Any claimed job, whether it prints or fails, returns True,
        ' so the caller's loop keeps going.
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)("id")) Then Return False

        Dim r As DataRow = dt.Rows(0)
        ' Conversions and the origen query run before the Try. If they throw, the exception
        ' reaches the per-company handler in Tick, and Completar is not called for this job.
        Dim idJob As Integer = Convert.ToInt32(r("id"))
        Dim tipo As String = Convert.ToString(r("tipo")).ToUpperInvariant()
        Dim iTerm As Integer = Convert.ToInt32(r("id_terminal"))
        Dim iVenta As Integer = Convert.ToInt32(r("id_venta"))
        Dim iArea As Integer = If(IsDBNull(r("id_area")), 0, Convert.ToInt32(r("id_area")))
        Dim ref As String = Convert.ToString(r("referencia"))
        Dim copias As Integer = Convert.ToInt32(r("copias"))
        Dim imprJob As String = If(IsDBNull(r("impresora")), "", Convert.ToString(r("impresora")))
        Dim idComanda As Integer = 0
        ' The result set may lack id_comanda. In that case, or when it is NULL, 0 is passed to
        ' EscPosComanda.
        If dt.Columns.Contains("id_comanda") AndAlso Not IsDBNull(r("id_comanda")) Then idComanda = Convert.ToInt32(r("id_comanda"))
        ' Origen del trabajo (tbl_print_jobs.origen): distingue lo que llega desde
        ' fuera (APK/API/móvil/web/tablet) del resto.
        Dim origen As String = Convert.ToString(HubEmpresas.Escalar(emp.Cs,
            "SELECT IFNULL(origen,'') FROM tbl_print_jobs WHERE id=@id",
            New MySql.Data.MySqlClient.MySqlParameter("@id", idJob)))

        ' Any failure while resolving the printer or printing is recorded through Completar with
        ' ok = False, and the method still returns True.
        Try
            Dim imp As String = ResolverImpresora(emp.Cs, imprJob, tipo, iArea, iTerm, iVenta, origen)
            If String.IsNullOrWhiteSpace(imp) Then Throw New Exception("No se pudo resolver la impresora destino.")
            ' tipo is upper-cased when read, so "precuenta" matches. PRECUENTA and PEDIDO use the
            ' same class and differ only in the True/False argument.
            Select Case tipo
                Case "COMANDA"
                    Dim b = New EscPosComanda(imp, emp.Cs)
                    b.Imprimir(iTerm, iVenta, iArea, ref, copias, idComanda)
                Case "PRECUENTA"
                    Dim b = New EscPosDocumentoVenta(imp, emp.Cs)
                    b.Imprimir(iTerm, iVenta, True, ref, copias)
                Case "PEDIDO"
                    Dim b = New EscPosDocumentoVenta(imp, emp.Cs)
                    b.Imprimir(iTerm, iVenta, False, ref, copias)
                Case Else
                    Throw New Exception("Tipo de trabajo no reconocido: " & tipo)
            End Select
            Completar(emp.Cs, idJob, True, Nothing)
        Catch ex As Exception
            Completar(emp.Cs, idJob, False, ex.Message)
            EventLogHelper.LogError("ColaImpresionWorker: falló un trabajo", ex, emp.BDNom & " job " & idJob)
        End Try
        Return True
    End Function

    ''' <summary>Orígenes remotos, que sí pasan por el override de impresora de mesa.</summary>
    Private Function EsRemoto(origen As String) As Boolean
        ' A Nothing origin becomes "". The value is trimmed and upper-cased, so " web " returns
        ' True, and both MOVIL and MÓVIL count as remote.
        Select Case (If(origen, "")).Trim().ToUpperInvariant()
            Case "APK", "API", "MOVIL", "MÓVIL", "WEB", "TABLET" : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>impresora del trabajo &gt; override de área (comanda) &gt;
    ''' override por id_venta (precuenta/pedido, último ciclo, ir sumando) &gt;
    ''' tbl_imprinters del equipo &gt; impresora predeterminada. El cs es el de la
    ''' empresa destino.</summary>
    Private Function ResolverImpresora(cs As String, impresoraJob As String, tipo As String, area As Integer, terminal As Integer, Optional venta As Integer = 0, Optional origen As String = "") As String
        ' A printer set on the job always wins over every other lookup.
        If Not String.IsNullOrWhiteSpace(impresoraJob) Then Return impresoraJob
        ' For example, a COMANDA with area 3 and no job printer uses tbl_areas.impresora of row 3
        ' when that value is not blank. Area 0 skips this step.
        If tipo = "COMANDA" AndAlso area > 0 Then
            Dim c As String = Convert.ToString(HubEmpresas.Escalar(cs,
                "SELECT impresora FROM tbl_areas WHERE id=@a",
                New MySql.Data.MySqlClient.MySqlParameter("@a", area)))
            If Not String.IsNullOrWhiteSpace(c) Then Return c
        End If

        ' Override de mesa (precuenta/pedido), igual que una comanda por área:
        ' la impresora configurada (tbl_areas.impresora) en la última mesa del
        ' ciclo, para que se vayan sumando los platos. Solo si no hay override
        ' explícito del trabajo y el origen es remoto.
        If tipo = "PRECUENTA" OrElse tipo = "PEDIDO" Then
            ' venta defaults to 0, which skips the table lookup. Among the sale's tables whose
            ' area has a printer, the one with the highest id_mesa is chosen.
            If venta > 0 AndAlso EsRemoto(origen) Then
                Dim pre As String = Convert.ToString(HubEmpresas.Escalar(cs,
                    "SELECT ar.impresora FROM tbl_pedidomesa pm " &
                    "JOIN tbl_mesas m ON m.id = pm.id_mesa " &
                    "JOIN tbl_areas ar ON ar.id = m.id_area " &
                    "WHERE pm.id_terminal=@t AND pm.id_venta=@v AND IFNULL(ar.impresora,'')<>'' " &
                    "ORDER BY pm.id_mesa DESC LIMIT 1",
                    New MySql.Data.MySqlClient.MySqlParameter("@t", terminal),
                    New MySql.Data.MySqlClient.MySqlParameter("@v", venta)))
                If Not String.IsNullOrWhiteSpace(pre) Then Return pre
            End If
        End If

        ' Looks up the printer by series equal to the job's terminal number and terminal column
        ' equal to this machine's name.
        Dim s As String = Convert.ToString(HubEmpresas.Escalar(cs,
            "SELECT Impresora FROM tbl_imprinters WHERE Serie=@s AND terminal=@eq AND IFNULL(Impresora,'')<>'' LIMIT 1",
            New MySql.Data.MySqlClient.MySqlParameter("@s", terminal),
            New MySql.Data.MySqlClient.MySqlParameter("@eq", Equipo())))
        If Not String.IsNullOrWhiteSpace(s) Then Return s
        Try
            ' Falls back to the default printer. If reading it fails, "" is returned, and
            ' ProcesarSiguiente turns that into an exception.
            Return (New Printing.PrinterSettings()).PrinterName
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Errors are logged and not rethrown, so a failure here inside ProcesarSiguiente's Catch does
    ''' not escape. A Nothing error message is sent as "".
    ''' </summary>
    Private Sub Completar(cs As String, id As Integer, ok As Boolean, error_ As String)
        Try
            HubEmpresas.EjecutarNoQuery(cs, "CALL sp_print_completar(@id, @ok, @err)",
                New MySql.Data.MySqlClient.MySqlParameter("@id", id),
                New MySql.Data.MySqlClient.MySqlParameter("@ok", If(ok, 1, 0)),
                New MySql.Data.MySqlClient.MySqlParameter("@err", If(error_, "")))
        Catch ex As Exception
            EventLogHelper.LogError("ColaImpresionWorker.Completar", ex, "job " & id)
        End Try
    End Sub

    Private Function Equipo() As String
        ' Used as the key in tbl_servidor_impresion and tbl_imprinters, and for sp_print_reclamar.
        ' For example, "CAJA'1 " becomes "CAJA1".
        Return Environment.MachineName.Replace("'", "").Trim()
    End Function

End Module
