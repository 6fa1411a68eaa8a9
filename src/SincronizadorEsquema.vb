Imports MySql.Data.MySqlClient

''' <summary>
''' Sincronizador automático del esquema al arrancar la SAE.
'''
''' Al arrancar, en segundo plano, busca los correctores pendientes y los
''' aplica con la misma maquinaria que el botón manual (ActualizadorEsquema).
'''
''' Quién la activa: basta con que el servidor de actualizaciones esté
''' configurado. Si no lo está, el sistema corre igual, intacto.
'''
''' Seguridad:
'''  - Se salta si no hay servidor configurado (no rompe instalaciones sin servidor).
'''  - Chequea línea base antes de tocar nada.
'''  - Candado con GET_LOCK por base: dos PCs a la vez no se pisan.
'''  - NO auto-aplica los correctores "pesados" (colación, conversión de
'''    charset); los deja para que un administrador los aplique a mano
'''    en la nivelación.
'''  - Avisa a Main del resultado (al día / actualizando / fallo).
''' </summary>
Public Module SincronizadorEsquema

    ''' <summary>
    ''' Keys are trimmed, lowercased database names, so each database is attempted at most once per
    ''' process.
    ''' </summary>
    Private ReadOnly _sincronizados As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _gate As New Object()

    ' Última vez que intentó sincronizar y cómo quedó.
    Public Property UltimoEstado As String = ""      ' texto plano del último resultado
    Public Property UltimoNivel As Integer = 0        ' 0=al día (verde), 1=actualizando, 2=fallo (ámbar)
    Public Property UltimoInstante As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Punto de entrada llamado desde Main al arrancar. Lanza el hilo y vuelve
    ''' de inmediato (no bloquea la apertura de la ventana).
    ''' </summary>
    Public Sub IniciarEnFondo()
        ' Se intenta UNA vez por base y por proceso, sin importar el resultado:
        ' no hay que martillar el servidor (si falla, vuelve a intentarlo la
        ' próxima vez que abra la SAE).
        ' Se captura TODO dentro del try porque esta rutina corre en el hilo
        ' principal y no puede tumbar nada.
        Dim clave As String
        Try
            clave = (If(Declaraciones.BDNom, "")).Trim().ToLowerInvariant()
        Catch ex As Exception
            clave = ""
        End Try
        ' An unreadable database name shares the single key "?".
        If clave.Length = 0 Then clave = "?"
        SyncLock _gate
            If _sincronizados.Contains(clave) Then Exit Sub
            ' The key is stored before the thread starts, so even a failed start is not retried in
            ' this process.
            _sincronizados.Add(clave)
        End SyncLock
        Try
            Dim t As New Threading.Thread(AddressOf Correr)
            ' As a background thread it does not keep the process alive; closing the app abandons
            ' a run in progress.
            t.IsBackground = True
            t.Name = "SincronizadorEsquema"
            t.Start()
        Catch ex As Exception
            Try : EventLogHelper.LogError("SincronizadorEsquema.IniciarEnFondo", ex, "") : Catch : End Try
        End Try
    End Sub

    Private Sub Correr()
        Try
            ' Without a server nothing is reported, and UltimoEstado stays "".
            If Not ActualizadorEsquema.EstaConfigurado() Then Exit Sub

            ' Sin línea base no tocamos nada.
            If Not TieneLineaBase() Then
                Reportar("Esquema: falta la linea base — no se auto-actualiza. Avisar a TI.", 2)
                Exit Sub
            End If

            ' A lock held by another station means it is already syncing, so this exits silently.
            If Not TomarLock() Then Exit Sub
            Try
                Dim total = 0
                Dim hechos = 0
                Dim pendientes = ActualizadorEsquema.BuscarPendientes()
                ' Every Exit Sub inside this Try still runs the Finally and releases the lock.
                If pendientes Is Nothing OrElse pendientes.Count = 0 Then
                    Reportar("Esquema al dia.", 0)
                    Exit Sub
                End If

                ' Los correctores pesados (colación, cambio de charset) no se
                ' auto-aplican: eso lo aplica un administrador a mano en la
                ' nivelación. Si hay alguno PENDIENTE, se avisa y no se aplica nada.
                If pendientes.Any(AddressOf EsCorrectorPesado) Then
                    Reportar("Esquema: hay actualizaciones de mantenimiento pendientes (colación). Un administrador debe aplicarlas en «Nivelar base de datos (todo el servidor)»; no se auto-aplican para no romper las rutinas.", 2)
                    Exit Sub
                End If

                total = pendientes.Count
                hechos = 0
                Reportar("Actualizando esquema… 0/" & total, 1)

                Dim resultados = ActualizadorEsquema.AplicarPendientes(pendientes,
                        Sub(msg)
                            ' The counter advances once per callback whatever the message says.
                            ' With total 5 the status reads 0/5, 1/5 and so on.
                            hechos += 1
                            Reportar("Actualizando esquema… " & hechos & "/" & total, 1)
                        End Sub)

                Dim aplicadosOk = resultados.Where(Function(r) r.Estado = ActualizadorEsquema.EstadoAplicacion.OK).Count()
                ' Only the first failure is reported. The success message counts only results
                ' marked OK.
                Dim conFallo = resultados.FirstOrDefault(Function(r) r.Estado = ActualizadorEsquema.EstadoAplicacion.Fallo)
                If conFallo IsNot Nothing Then
                    Dim donde = If(conFallo.Script Is Nothing, "?", conFallo.Script.Carpeta & "/" & conFallo.Script.Archivo)
                    Reportar("Esquema: fallo en " & donde & " — " & conFallo.Mensaje, 2)
                Else
                    Reportar("Esquema actualizado: " & aplicadosOk & " corrector(es) nuevo(s).", 0)
                End If
            Finally
                SoltarLock()
            End Try
        Catch ex As Exception
            Try : EventLogHelper.LogError("SincronizadorEsquema.Correr", ex, "") : Catch : End Try
            Reportar("Esquema: error — " & ex.Message, 2)
        End Try
    End Sub

    ''' <summary>
    ''' Registra el último resultado, lo anota en el registro de eventos (salvo
    ''' el nivel 1, actualizando) y avisa a Main para que refresque sus alertas.
    ''' </summary>
    Private Sub Reportar(texto As String, nivel As Integer)
        UltimoEstado = texto
        UltimoNivel = nivel
        UltimoInstante = DateTime.Now
        ' Level 1 is not logged, which avoids one log entry per corrector.
        If nivel <> 1 Then
            Try : EventLogHelper.LogInfo("SincronizadorEsquema", texto) : Catch : End Try
        End If
        Try
            Dim f = System.Windows.Forms.Application.OpenForms.OfType(Of Main)().FirstOrDefault()
            If f IsNot Nothing AndAlso f.IsHandleCreated Then f.BeginInvoke(New System.Windows.Forms.MethodInvoker(Sub() f.RefrescarAlertasDesdeSync()))
        Catch : End Try
    End Sub

    ''' <summary>
    ''' Criterio "esta SAE merece tocarla": ya hay al menos una versión aplicada
    ''' con resultado OK. Sin eso no se auto-actualiza.
    ''' </summary>
    Private Function TieneLineaBase() As Boolean
        Try
            Dim lb = DatabaseHelper.ExecuteScalar("SELECT COUNT(*) FROM tbl_bd_versiones WHERE resultado='OK'")
            ' A NULL result reads as 0. A query error also returns False, so it is reported as a
            ' missing baseline.
            Return CInt(Val(Convert.ToString(lb))) > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' GET_LOCK belongs to this session, so the connection must stay open while correctors apply;
    ''' closing it releases the lock.
    ''' </summary>
    Private _lockConn As MySqlConnection = Nothing
    ''' <summary>
    ''' GET_LOCK names are server-wide in MySQL, so stations using other databases on the same
    ''' server contend for this name too.
    ''' </summary>
    Private Const NOMBRE_LOCK As String = "ralralio_schema_sync"

    Private Function TomarLock() As Boolean
        Try
            _lockConn = DatabaseHelper.GetConnection()
            _lockConn.Open()
            ' A timeout of 0 returns at once: 1 when acquired, 0 when another session holds the
            ' lock.
            Using cmd As New MySqlCommand("SELECT GET_LOCK(@n, 0)", _lockConn)
                cmd.Parameters.AddWithValue("@n", NOMBRE_LOCK)
                Dim r = cmd.ExecuteScalar()
                If r IsNot Nothing AndAlso Convert.ToString(r) = "1" Then Return True
            End Using
        Catch ex As Exception
            Try : EventLogHelper.LogError("SincronizadorEsquema.TomarLock", ex, "") : Catch : End Try
        End Try
        Try
            ' In a single-line If, both Close and Dispose run only when the connection exists.
            If _lockConn IsNot Nothing Then _lockConn.Close() : _lockConn.Dispose()
        Catch : End Try
        _lockConn = Nothing
        Return False
    End Function

    Private Sub SoltarLock()
        Try
            If _lockConn IsNot Nothing AndAlso _lockConn.State = ConnectionState.Open Then
                Using cmd As New MySqlCommand("SELECT RELEASE_LOCK(@n)", _lockConn)
                    cmd.Parameters.AddWithValue("@n", NOMBRE_LOCK)
                    cmd.ExecuteScalar()
                End Using
            End If
        Catch : End Try
        Try
            If _lockConn IsNot Nothing Then _lockConn.Close() : _lockConn.Dispose()
        Catch : End Try
        _lockConn = Nothing
    End Sub

    ''' <summary>
    ''' Los correctores pesados (colación, cambio de charset) no se
    ''' auto-aplican: para eso está «Nivelar base de datos» con un admin.
    ''' Los demás correctores sí se aplican solos.
    ''' </summary>
    Private Function EsCorrectorPesado(s As ActualizadorEsquema.ScriptRemoto) As Boolean
        ' Only the file name is checked, case-insensitively; the folder is ignored.
        Dim arch As String = LCase(If(s.Archivo, ""))
        Return arch.Contains("colacion") OrElse arch.Contains("colación") OrElse arch.Contains("collation") OrElse arch.Contains("charset")
    End Function

End Module
