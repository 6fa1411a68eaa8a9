' Keeps the application updated from a JSON manifest, whose URL comes from the config table or a
' built-in default. A background thread reads the manifest and downloads the installer into a
' per-user cache folder, verifying its SHA-256. It then launches the installer after asking the
' user (or straight away if the update is mandatory), and writes a pending-update marker either
' way. At the next startup, AplicarPendienteSiHay reads that marker and runs the cached installer
' if it still matches its hash, cancelling startup. The installer runs through a hidden cmd.exe,
' which reopens the app with /postfallo when setup exits with an error. The module also creates or
' refreshes desktop and Start-menu shortcuts.
Imports System.IO
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json.Linq

Public Module ActualizadorApp

    Private Const URL_VERSION_DEFECTO As String = "https://updates.example/app/version.json"
    Public Const MUTEX_APP As String = "RalraLioRunning"

    Private ReadOnly _http As New HttpClient() With {.Timeout = TimeSpan.FromMinutes(20)}
    Private _yaCorrioEstaSesion As Boolean = False
    Private _reabiertaTrasFallo As Boolean = False
    Private ReadOnly _gate As New Object()

    ''' <summary>
    ''' Points both shortcuts at the running executable through the WScript.Shell COM object; every
    ''' failure here is swallowed.
    ''' </summary>
    Public Sub AsegurarAccesoDirecto()
        Try
            Dim exe As String = Process.GetCurrentProcess().MainModule.FileName
            If String.IsNullOrEmpty(exe) OrElse Not File.Exists(exe) Then Exit Sub
            Dim carpeta As String = Path.GetDirectoryName(exe)
            Dim wsh As Object = CreateObject("WScript.Shell")
            CrearOActualizarAcceso(wsh, Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "Nano Invoice.lnk"), exe, carpeta)
            Dim dirMenu As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Programs), "Nano Invoice")
            ' If the Start-menu folder can't be created, the next shortcut save fails inside its
            ' own Try and is ignored.
            Try : Directory.CreateDirectory(dirMenu) : Catch : End Try
            CrearOActualizarAcceso(wsh, Path.Combine(dirMenu, "Nano Invoice.lnk"), exe, carpeta)
        Catch
        End Try
    End Sub

    Private Sub CrearOActualizarAcceso(wsh As Object, rutaLnk As String, exe As String, carpeta As String)
        Try
            ' A shortcut that already targets this exe (compared case-insensitively) is left
            ' alone; one with a different or unreadable target is rewritten.
            If File.Exists(rutaLnk) Then
                Try
                    Dim prev = wsh.CreateShortcut(rutaLnk)
                    If String.Equals(Convert.ToString(prev.TargetPath), exe, StringComparison.OrdinalIgnoreCase) Then Exit Sub
                Catch
                End Try
            End If
            Dim s = wsh.CreateShortcut(rutaLnk)
            s.TargetPath = exe
            s.WorkingDirectory = carpeta
            ' ",0" selects the first icon embedded in the executable.
            s.IconLocation = exe & ",0"
            s.Description = "Nano Invoice"
            s.Save()
        Catch
        End Try
    End Sub

    Private Function CarpetaCache() As String
        ' The directory is created on every call, so callers can write into the returned path
        ' directly; CreateDirectory does nothing if it already exists.
        Dim d As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "RalraLio", "Update")
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' The marker records a downloaded update that is not yet installed, so the next startup can
    ''' apply it.
    ''' </summary>
    Private Function RutaMarcador() As String
        Return Path.Combine(CarpetaCache(), "update-pending.json")
    End Function

    Private Function VersionInstalada() As Version
        Try
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Catch
            Return New Version(0, 0, 0, 0)
        End Try
    End Function

    Private Function ParseVer(s As String) As Version
        Dim v As Version = Nothing
        If Version.TryParse((If(s, "")).Trim(), v) Then Return v
        Return New Version(0, 0, 0, 0)
    End Function

    ''' <summary>
    ''' Runs at startup. A marker with no version is deleted, and an outdated one is cleaned up. A
    ''' missing or hash-mismatched setup drops only the marker. A non-writable install folder keeps
    ''' the marker for a later run.
    ''' </summary>
    Public Sub AplicarPendienteSiHay(e As ApplicationServices.StartupEventArgs)
        Try
            If e IsNot Nothing AndAlso e.CommandLine IsNot Nothing Then
                For Each arg As String In e.CommandLine
                    ' /postfallo means the installer just failed and reopened the app; returning
                    ' here keeps the same failing setup from being relaunched in a loop.
                    If String.Equals(arg, "/postfallo", StringComparison.OrdinalIgnoreCase) Then
                        _reabiertaTrasFallo = True : Return
                    End If
                Next
            End If
            Dim rutaM As String = RutaMarcador()
            If Not File.Exists(rutaM) Then Exit Sub
            Dim info As InfoActualizacion = LeerMarcador(rutaM)
            If info Is Nothing OrElse String.IsNullOrEmpty(info.Version) Then TryDelete(rutaM) : Exit Sub
            If ParseVer(info.Version) <= VersionInstalada() Then LimpiarPendiente(info) : Exit Sub
            Dim setupPath As String = RutaSetupLocal(info)
            If Not File.Exists(setupPath) OrElse Not VerificaSha(setupPath, info.Sha256) Then
                TryDelete(rutaM) : Exit Sub
            End If
            If Not InstalacionEsEscribible() Then Exit Sub
            LanzarInstalador(setupPath)
            ' Cancelling startup lets the installer replace the program's files once this process
            ' exits.
            e.Cancel = True
        Catch ex As Exception
            Try : EventLogHelper.LogError("ActualizadorApp.AplicarPendienteSiHay", ex, "") : Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' Starts at most one check per process; the flag is set under the lock, so concurrent callers
    ''' can't both start a thread.
    ''' </summary>
    Public Sub IniciarChequeoEnFondo()
        SyncLock _gate
            If _yaCorrioEstaSesion Then Exit Sub
            _yaCorrioEstaSesion = True
        End SyncLock
        Try
            ' As a background thread, it doesn't keep the process alive after the UI closes.
            Dim hilo As New Threading.Thread(AddressOf Correr) With {.IsBackground = True, .Name = "ActualizadorApp"}
            hilo.Start()
        Catch ex As Exception
            Try : EventLogHelper.LogError("ActualizadorApp.IniciarChequeoEnFondo", ex, "") : Catch : End Try
        End Try
    End Sub

    Private Sub Correr()
        Try
            Dim info As InfoActualizacion = BuscarActualizacion()
            If info Is Nothing Then Exit Sub
            If ParseVer(info.Version) <= VersionInstalada() Then Exit Sub
            Dim setupPath As String = DescargarSiFalta(info)
            If setupPath Is Nothing Then Exit Sub
            Dim intentos As Integer = 0
            ' Waits up to 40 × 250 ms = 10 s for the loading screen to close, then continues
            ' regardless.
            Do While LoginCentral.CargandoVisible() AndAlso intentos < 40
                Threading.Thread.Sleep(250) : intentos += 1
            Loop
            Dim forms = Application.OpenForms
            Dim ancla As Form = Nothing
            ' The first open form is used only to marshal the prompt onto the UI thread; with no
            ' open form, the prompt runs on this background thread.
            If forms IsNot Nothing AndAlso forms.Count > 0 Then ancla = forms(0)
            Dim mostrar As Action =
                Sub()
                    Try
                        ' Mandatory updates skip the question unless the app was reopened after a
                        ' failed install. The marker is written even when the user declines, so
                        ' the update installs at the next startup.
                        Dim aplicar As Boolean = ((info.Obligatoria AndAlso Not _reabiertaTrasFallo) OrElse frmAvisoActualizacion.Preguntar(info))
                        EscribirMarcador(info, setupPath)
                        If aplicar Then
                            ' The installer starts only if the app agrees to close; otherwise the
                            ' marker is left for the next startup.
                            If Main.PrepararCierreParaActualizacion() Then
                                LanzarInstalador(setupPath)
                                Application.Exit()
                            End If
                        End If
                    Catch ex As Exception
                        Try : EventLogHelper.LogError("ActualizadorApp.mostrar", ex, "") : Catch : End Try
                    End Try
                End Sub
            If ancla IsNot Nothing AndAlso ancla.InvokeRequired Then ancla.BeginInvoke(mostrar) Else mostrar()
        Catch ex As Exception
            Try : EventLogHelper.LogError("ActualizadorApp.Correr", ex, "") : Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' A missing key, a NULL value and a failed query all return "", which callers treat as unset.
    ''' </summary>
    Private Function LeerConfig(clave As String) As String
        Try
            Dim v = DatabaseHelper.ExecuteScalar("SELECT valor FROM tbl_config_apis_externas WHERE clave=@c LIMIT 1",
                {MySqlParameterHelper.CreateParameter("@c", clave, Nothing)})
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            Return v.ToString().Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Fields of the manifest; Version stays as text and is compared through ParseVer.
    ''' </summary>
    Public Class InfoActualizacion
        Public Property Version As String
        Public Property Url As String
        Public Property Sha256 As String
        Public Property Bytes As Long
        Public Property Notas As String
        Public Property Obligatoria As Boolean
    End Class

    ''' <summary>
    ''' Blocks the calling thread on the HTTP call, limited by the client's 20-minute timeout.
    ''' Absent optional keys get defaults, and any network or JSON error is logged and returns
    ''' Nothing.
    ''' </summary>
    Public Function BuscarActualizacion() As InfoActualizacion
        Dim urlManifiesto As String = LeerConfig("app_update_url")
        If urlManifiesto.Length = 0 Then urlManifiesto = URL_VERSION_DEFECTO
        Try
            Dim json As String = _http.GetStringAsync(urlManifiesto).GetAwaiter().GetResult()
            Dim o As JObject = JObject.Parse(json)
            Return New InfoActualizacion With {
                .Version = CStr(o("version")),
                .Url = ResolverUrl(urlManifiesto, CStr(o("url"))),
                .Sha256 = If(o("sha256") Is Nothing, "", CStr(o("sha256"))),
                .Bytes = If(o("bytes") Is Nothing, 0, CLng(o("bytes"))),
                .Notas = If(o("notas") Is Nothing, "", CStr(o("notas"))),
                .Obligatoria = (o("obligatoria") IsNot Nothing AndAlso CBool(o("obligatoria")))
            }
        Catch ex As Exception
            Try : EventLogHelper.LogError("ActualizadorApp.BuscarActualizacion", ex, urlManifiesto) : Catch : End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' An absolute setup URL is kept as is. A relative one such as "files/setup.exe" replaces the
    ''' last segment of the manifest URL.
    ''' </summary>
    Private Function ResolverUrl(urlManifiesto As String, urlSetup As String) As String
        If String.IsNullOrWhiteSpace(urlSetup) Then Return ""
        Dim abs As Uri = Nothing
        If Uri.TryCreate(urlSetup, UriKind.Absolute, abs) Then Return urlSetup
        Return New Uri(New Uri(urlManifiesto), urlSetup).ToString()
    End Function

    Private Function RutaSetupLocal(info As InfoActualizacion) As String
        ' A version like "2.1 beta" becomes "RalraLioSetup-2.1_beta.exe"; a null version gives
        ' "x".
        Return Path.Combine(CarpetaCache(), "RalraLioSetup-" & LimpiarNombre(info.Version) & ".exe")
    End Function

    ''' <summary>
    ''' Reuses a cached setup whose hash matches. Otherwise it streams the download to a ".part"
    ''' file and checks the hash before renaming it, so only verified content reaches the final
    ''' name.
    ''' </summary>
    Private Function DescargarSiFalta(info As InfoActualizacion) As String
        Dim setupPath As String = RutaSetupLocal(info)
        Try
            If File.Exists(setupPath) AndAlso VerificaSha(setupPath, info.Sha256) Then Return setupPath
            If String.IsNullOrWhiteSpace(info.Url) Then Return Nothing
            Dim parcial As String = setupPath & ".part"
            TryDelete(parcial)
            Using resp As HttpResponseMessage = _http.GetAsync(info.Url, HttpCompletionOption.ResponseHeadersRead).GetAwaiter().GetResult()
                resp.EnsureSuccessStatusCode()
                Using flujo As Stream = resp.Content.ReadAsStreamAsync().GetAwaiter().GetResult()
                    Using fw As New FileStream(parcial, FileMode.Create, FileAccess.Write, FileShare.None)
                        ' Copies through a 131072-byte (128 KiB) buffer.
                        flujo.CopyTo(fw, 131072)
                    End Using
                End Using
            End Using
            If Not VerificaSha(parcial, info.Sha256) Then
                TryDelete(parcial)
                Try : EventLogHelper.LogInfo("ActualizadorApp", "SHA-256 no coincide; descarga descartada.") : Catch : End Try
                Return Nothing
            End If
            ' File.Move throws if the destination exists, so any stale setup is removed first.
            TryDelete(setupPath)
            File.Move(parcial, setupPath)
            Return setupPath
        Catch ex As Exception
            Try : EventLogHelper.LogError("ActualizadorApp.DescargarSiFalta", ex, If(info.Url, "")) : Catch : End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' An empty expected hash returns False, so a manifest without sha256 never yields an
    ''' installable setup.
    ''' </summary>
    Private Function VerificaSha(ruta As String, shaEsperado As String) As Boolean
        If String.IsNullOrWhiteSpace(shaEsperado) Then Return False
        Try
            Using fs As FileStream = File.OpenRead(ruta)
                Using sha As SHA256 = SHA256.Create()
                    ' The computed hash is lowercase hex with the dashes removed; the expected
                    ' value is trimmed and lowercased to match.
                    Dim h As String = BitConverter.ToString(sha.ComputeHash(fs)).Replace("-", "").ToLowerInvariant()
                    Return h = shaEsperado.Trim().ToLowerInvariant()
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Probes by writing and deleting a uniquely named temp file in the program folder; any
    ''' exception means the folder is not writable.
    ''' </summary>
    Private Function InstalacionEsEscribible() As Boolean
        Try
            Dim d As String = AppDomain.CurrentDomain.BaseDirectory
            Dim t As String = Path.Combine(d, ".w_" & Guid.NewGuid().ToString("N") & ".tmp")
            File.WriteAllText(t, "x") : File.Delete(t)
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Sub LanzarInstalador(setupPath As String)
        ' A writable folder gets an unattended run; otherwise only /NORESTART is passed.
        Dim arg As String = If(InstalacionEsEscribible(), "/SILENT /SUPPRESSMSGBOXES /NOCANCEL /NORESTART", "/NORESTART")
        Dim dir As String = ""
        Try : dir = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c) : Catch : End Try
        If dir.Length > 0 Then arg &= " /DIR=""" & dir & """"
        Try : arg &= " /LOG=""" & Path.Combine(CarpetaCache(), "setup.log") & """" : Catch : End Try
        Dim postfallo As String = ""
        Try
            Dim exeActual = Process.GetCurrentProcess().MainModule.FileName
            ' Appends a "||" clause that reopens the current exe with /postfallo, only if the exe
            ' still exists.
            If Not String.IsNullOrEmpty(exeActual) Then postfallo = " || if exist """ & exeActual & """ start """" """ & exeActual & """ /postfallo"
        Catch
        End Try
        ' ping -n 3 waits about two seconds so this process can exit first. In cmd, "||" binds
        ' tighter than "&", so the reopen clause runs only when setup returns a nonzero exit code.
        Dim cmdLine As String = "/c ping -n 3 127.0.0.1 >nul & """ & setupPath & """ " & arg & postfallo
        Dim psi As New ProcessStartInfo("cmd.exe", cmdLine) With {.CreateNoWindow = True, .UseShellExecute = False, .WindowStyle = ProcessWindowStyle.Hidden}
        Process.Start(psi)
    End Sub

    ''' <summary>
    ''' Notas and Obligatoria are not stored. "setup" is written but never read back, because the
    ''' path is recomputed from the version. The file is saved as UTF-8 without BOM.
    ''' </summary>
    Private Sub EscribirMarcador(info As InfoActualizacion, setupPath As String)
        Try
            Dim o As New JObject()
            o("version") = info.Version : o("url") = info.Url : o("sha256") = info.Sha256
            o("bytes") = info.Bytes : o("setup") = setupPath
            File.WriteAllText(RutaMarcador(), o.ToString(), New UTF8Encoding(False))
        Catch ex As Exception
            Try : EventLogHelper.LogError("ActualizadorApp.EscribirMarcador", ex, "") : Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' Any read or parse error returns Nothing, which AplicarPendienteSiHay treats as a bad marker
    ''' and deletes.
    ''' </summary>
    Private Function LeerMarcador(ruta As String) As InfoActualizacion
        Try
            Dim o As JObject = JObject.Parse(File.ReadAllText(ruta))
            Return New InfoActualizacion With {
                .Version = CStr(o("version")),
                .Url = If(o("url") Is Nothing, "", CStr(o("url"))),
                .Sha256 = If(o("sha256") Is Nothing, "", CStr(o("sha256"))),
                .Bytes = If(o("bytes") Is Nothing, 0, CLng(o("bytes")))
            }
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes the marker and the cached setup once the installed version has caught up.
    ''' </summary>
    Private Sub LimpiarPendiente(info As InfoActualizacion)
        Try : TryDelete(RutaMarcador()) : TryDelete(RutaSetupLocal(info)) : Catch : End Try
    End Sub

    ''' <summary>
    ''' Keeps letters, digits and dots and turns every other character into "_", so the version can
    ''' be used in a file name.
    ''' </summary>
    Private Function LimpiarNombre(s As String) As String
        If s Is Nothing Then Return "x"
        Dim sb As New StringBuilder()
        For Each c As Char In s
            If Char.IsLetterOrDigit(c) OrElse c = "."c Then sb.Append(c) Else sb.Append("_"c)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Delete failures, such as a locked file, are ignored.
    ''' </summary>
    Private Sub TryDelete(ruta As String)
        Try
            If File.Exists(ruta) Then File.Delete(ruta)
        Catch
        End Try
    End Sub

End Module
