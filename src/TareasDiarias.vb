Imports System.Threading
Imports RalraLio.DatabaseHelper

''' <summary>
''' Agenda de tareas que el sistema ejecuta una vez al día.
''' El estado vive en la base, no en la memoria del equipo, así que el
''' resultado lo ven todos los puestos.
''' </summary>
Public Module TareasDiarias

    ''' <summary>Dispara todas las tareas diarias en segundo plano.</summary>
    Public Sub Iniciar()
        Try
            ' Background thread so startup is not blocked and the process can exit without
            ' waiting for it.
            Dim hilo As New Thread(AddressOf Correr) With {
                .IsBackground = True,
                .Priority = ThreadPriority.BelowNormal
            }
            hilo.Start()
        Catch ex As Exception
            LogError("TareasDiarias.Iniciar", ex)
        End Try
    End Sub

    Private Sub Correr()
        Try
            ' Pequeña pausa antes de empezar.
            Thread.Sleep(4000)
            EjecutarTarea("TIPO_CAMBIO", AddressOf TareaTipoCambio)
            ' Tasks run one after another, and each takes its own lock, so one task being
            ' skipped does not stop the next.
            EjecutarTarea("SIRE_COMPRAS", AddressOf TareaSireCompras)
        Catch ex As Exception
            LogError("TareasDiarias.Correr", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Corre una tarea con cerrojo sobre la base: el UPDATE atómico solo
    ''' toma la tarea el primer equipo que llegue; los demás se hacen a un
    ''' lado. Así la corrida ocurre una vez al día sin importar cuántos
    ''' puestos tenga el cliente.
    ''' </summary>
    Private Sub EjecutarTarea(nombre As String, tarea As Func(Of Resultado))
        If Not TomarCerrojo(nombre) Then Return
        Dim r As Resultado
        Try
            r = tarea()
        Catch ex As Exception
            LogError("TareasDiarias." & nombre, ex)
            ' A thrown task becomes an ERROR result, so the lock below is still released.
            r = New Resultado With {.Estado = "ERROR", .Mensaje = ex.Message}
        End Try
        ' Releasing stamps ultima_ejecucion even on ERROR. The task then fails the date test
        ' in TomarCerrojo and is not retried until the next day.
        SoltarCerrojo(nombre, r)
        ' Deja huella en la bitácora.
        LogInfo("Tarea diaria " & nombre, r.Estado & ": " & r.Mensaje)
    End Sub

    ''' <summary>Marca la tarea como en curso si está activa, libre y no
    ''' corrió hoy. Libera además tareas que quedaron enganchadas (un puesto
    ''' que se cerró a mitad de corrida) después de dos horas.</summary>
    Private Function TomarCerrojo(nombre As String) As Boolean
        Try
            ' The WHERE clause is the lock. Only a row that is active, has not run today, and
            ' is idle or stuck for more than two hours gets updated, so only one station sees
            ' a count above zero.
            Dim filas = ExecuteNonQuery("UPDATE tbl_tareas_sistema " &
                "   SET en_curso = 1, inicio_curso = NOW(), usuario = @u " &
                " WHERE tarea = @t " &
                "   AND activa = 1 " &
                "   AND (ultima_ejecucion IS NULL OR DATE(ultima_ejecucion) < CURDATE()) " &
                "   AND (en_curso = 0 OR inicio_curso < DATE_SUB(NOW(), INTERVAL 2 HOUR))",
                New MySql.Data.MySqlClient.MySqlParameter("@t", nombre),
                New MySql.Data.MySqlClient.MySqlParameter("@u", BDTools._usuarioLogueado))
            ' Zero rows means another station holds the task, it already ran today, or it is
            ' inactive.
            Return filas > 0
        Catch ex As Exception
            ' A database error counts as not getting the lock, so the task is skipped this
            ' time.
            Return False
        End Try
    End Function

    Private Sub SoltarCerrojo(nombre As String, r As Resultado)
        Try
            ' An empty Estado is stored as OK. The message is cut to 500 characters.
            ExecuteNonQuery("UPDATE tbl_tareas_sistema " &
                "   SET en_curso = 0, inicio_curso = NULL, " &
                "       ultima_ejecucion = NOW(), ultimo_resultado = @e, mensaje = @m " &
                " WHERE tarea = @t",
                New MySql.Data.MySqlClient.MySqlParameter("@t", nombre),
                New MySql.Data.MySqlClient.MySqlParameter("@e", If(String.IsNullOrEmpty(r.Estado), "OK", r.Estado)),
                New MySql.Data.MySqlClient.MySqlParameter("@m", Left(If(r.Mensaje, ""), 500)))
        Catch ex As Exception
            LogError("TareasDiarias.SoltarCerrojo", ex, nombre)
        End Try
    End Sub

#Region "Tareas"

    ''' <summary>Sincroniza el tipo de cambio SUNAT del mes en curso y, en
    ''' los primeros días del mes, también del mes anterior.</summary>
    Private Function TareaTipoCambio() As Resultado
        Dim hoy = Date.Today
        ' En los primeros cinco días también se revisa el mes anterior.
        Dim desde = New Date(hoy.Year, hoy.Month, 1)
        ' Example: on March 3, desde becomes February 1 and February is checked again. On
        ' March 6 only March is checked.
        If hoy.Day <= 5 Then desde = desde.AddMonths(-1)

        Dim sincronizacion = TipoCambioService.SincronizarMeses(desde, hoy, 2)
        Dim registrados = sincronizacion.Item1
        Dim limitado = sincronizacion.Item2
        ' registrados counts what was stored before SUNAT started refusing requests.
        If limitado Then
            Return New Resultado With {.Estado = "PARCIAL",
                .Mensaje = "SUNAT limitó las consultas. Se registraron " & registrados & "."}
        End If
        Return New Resultado With {.Estado = "OK",
            .Mensaje = If(registrados > 0,
                "Se registraron " & registrados & " tipo(s) de cambio.",
                "Sin novedades: el período ya estaba completo.")}
    End Function

    ''' <summary>Aún no se automatiza: la tarea queda marcada como
    ''' omitida.</summary>
    Private Function TareaSireCompras() As Resultado
        Return New Resultado With {.Estado = "OMITIDA",
            .Mensaje = "Pendiente de validar el flujo SIRE antes de automatizarlo."}
    End Function

#End Region

    Private Structure Resultado
        Public Estado As String
        Public Mensaje As String
    End Structure

End Module
