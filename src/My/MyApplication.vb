' Handles application-level events: startup asks for DPI awareness, creates a named mutex and runs
' the two ActualizadorApp steps, each in its own Try so one failure doesn't skip the rest. A
' second launch brings the running main window forward, restoring it first if minimized. Unhandled
' exceptions are logged and the application keeps running.
Imports System.Runtime.InteropServices
Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' ShowWindow command that restores a minimized window to its previous size and position.
        ''' </summary>
        Private Const SW_RESTORE As Integer = 9

        <DllImport("user32.dll", EntryPoint:="SetProcessDPIAware")>
        Private Shared Function SetProcessDPIAware() As Boolean : End Function

        <DllImport("user32.dll", EntryPoint:="SetForegroundWindow")>
        Private Shared Function SetForegroundWindow(hWnd As IntPtr) As Boolean : End Function

        <DllImport("user32.dll", EntryPoint:="ShowWindow")>
        Private Shared Function ShowWindow(hWnd As IntPtr, nCmdShow As Integer) As Boolean : End Function

        ''' <summary>
        ''' Held in a field so the named mutex stays referenced while the application runs; it is
        ''' created without initial ownership.
        ''' </summary>
        Private _mutexApp As Threading.Mutex

        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) _
            Handles Me.Startup
            Try : SetProcessDPIAware() : Catch : End Try
            Try : _mutexApp = New Threading.Mutex(False, "RalraLioRunning") : Catch : End Try
            Try : ActualizadorApp.AplicarPendienteSiHay(e) : Catch : End Try
            Try : ActualizadorApp.AsegurarAccesoDirecto() : Catch : End Try
        End Sub

        Private Sub MyApplication_StartupNextInstance(sender As Object, e As ApplicationServices.StartupNextInstanceEventArgs) _
            Handles Me.StartupNextInstance
            Try
                e.BringToForeground = True
                If Me.MainForm IsNot Nothing Then
                    Dim h = Me.MainForm.Handle
                    ' SetForegroundWindow alone leaves a minimized window iconic, so it is
                    ' restored first.
                    If Me.MainForm.WindowState = FormWindowState.Minimized Then ShowWindow(h, SW_RESTORE)
                    SetForegroundWindow(h)
                End If
            Catch : End Try
        End Sub

        Private Sub MyApplication_UnhandledException(sender As Object,
                                             e As ApplicationServices.UnhandledExceptionEventArgs) _
            Handles Me.UnhandledException
            Try : EventLogHelper.LogError("Excepción no controlada (global)", e.Exception, "UnhandledException") : Catch : End Try
            ' False keeps the process alive after the logged error instead of ending it.
            Try : e.ExitApplication = False : Catch : End Try
        End Sub

    End Class
End Namespace
