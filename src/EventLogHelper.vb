Imports System.IO

''' <summary>
''' Logger centralizado basado en archivo.
''' ---------------------------------------------------------------------
''' Ruta: <AppDir>\logs\app.log
''' Rotación: cuando el archivo supera 5 MB, se renombra a app.log.1
'''           (mantiene hasta 3 históricos: app.log.1, .2, .3)
''' Thread-safe (lock interno).
''' Tolerante a fallos: si la escritura falla (sin permisos, disco lleno),
''' se ignora silenciosamente — el log no debe interrumpir el flujo.
''' ---------------------------------------------------------------------
''' Uso:
'''     EventLogHelper.LogError("Falló X al calcular costos", ex, "DatosBD.vb")
'''     EventLogHelper.LogInfo("Sesión iniciada por " & usuario)
''' </summary>
Public Module EventLogHelper

    Private Const MAX_BYTES As Long = 5 * 1024 * 1024  ' 5 MB
    Private Const HISTORICOS As Integer = 3
    Private ReadOnly _lockObj As New Object()
    Private ReadOnly _logFilePath As String = Path.Combine(
        AppDomain.CurrentDomain.BaseDirectory, "logs", "app.log")

    ''' <summary>
    ''' Registra un error en archivo de log.
    ''' </summary>
    Public Sub LogError(mensaje As String, ex As Exception, Optional contexto As String = Nothing)
        Dim contextoTxt As String = If(String.IsNullOrWhiteSpace(contexto), "", $" | Contexto: {contexto}")
        ' A null exception still produces a line, labelled "Exception" with no stack trace.
        Dim exTxt As String = If(ex Is Nothing, "Exception", ex.GetType().Name)
        Dim msgTxt As String = If(ex Is Nothing, "(sin excepción)", ex.Message)
        Dim stackTxt As String = If(ex Is Nothing, "", ex.StackTrace)
        Dim linea As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} | ERROR | {mensaje}{contextoTxt} | {exTxt}: {msgTxt}{Environment.NewLine}{stackTxt}{Environment.NewLine}"
        Escribir(linea)
        ' Reporte a Telemetría
        Try
            ' A telemetry failure is swallowed so reporting never hides the original error. The
            ' report is still attempted when the file write failed.
            TelemetriaHelper.Reportar("ERROR", mensaje, msgTxt,
                                      (If(String.IsNullOrWhiteSpace(contexto), "", "Contexto: " & contexto & Environment.NewLine)) & stackTxt)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Registra un mensaje informativo.
    ''' </summary>
    Public Sub LogInfo(mensaje As String, Optional contexto As String = Nothing)
        Dim contextoTxt As String = If(String.IsNullOrWhiteSpace(contexto), "", $" | {contexto}")
        Dim linea As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} | INFO  | {mensaje}{contextoTxt}{Environment.NewLine}"
        Escribir(linea)
    End Sub

    Private Sub Escribir(linea As String)
        Try
            ' Asegurar que existe el directorio /logs
            Dim dir As String = Path.GetDirectoryName(_logFilePath)
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)

            SyncLock _lockObj
                ' Rotation and append share the lock so no thread appends while app.log is being
                ' renamed.
                RotarSiHaceFalta()
                File.AppendAllText(_logFilePath, linea)
            End SyncLock
        Catch
            ' El logger nunca debe romper el flujo de la app.
        End Try
    End Sub

    ''' <summary>
    ''' Rota app.log -> app.log.1 -> .2 -> .3 al superar MAX_BYTES.
    ''' Debe llamarse dentro del SyncLock.
    ''' </summary>
    Private Sub RotarSiHaceFalta()
        Try
            Dim fi As New FileInfo(_logFilePath)
            ' Rotation only happens once the file has reached 5 MB, so the active file can exceed
            ' MAX_BYTES by one entry.
            If Not fi.Exists OrElse fi.Length < MAX_BYTES Then Return

            ' Borrar el más viejo
            Dim masVieja As String = $"{_logFilePath}.{HISTORICOS}"
            ' The oldest history file is deleted first because File.Move cannot overwrite.
            ' Otherwise .2 could never become .3.
            If File.Exists(masVieja) Then File.Delete(masVieja)

            ' Mover en cascada hacia arriba
            For i As Integer = HISTORICOS - 1 To 1 Step -1
                Dim origen As String = $"{_logFilePath}.{i}"
                If File.Exists(origen) Then
                    File.Move(origen, $"{_logFilePath}.{i + 1}")
                End If
            Next

            ' Mover el actual a .1
            File.Move(_logFilePath, $"{_logFilePath}.1")
        Catch
            ' No bloquear el log si la rotación falla
        End Try
    End Sub

End Module
