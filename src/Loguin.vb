''' <summary>
''' Drives the login form and every path that opens a session: password login, PIN re-entry after
''' inactivity, and station mode for a kitchen area. A successful password connection, or
''' IngresarPorPin, ends in CompletarIngresoEmpresa. That method checks the client version against
''' the server, loads company and terminal data into shared globals, enforces any forced password
''' change, and checks the signing certificate before marking SesionAutenticada. If the client is
''' older than the server's last version, it notifies by mail, launches the updater and ends the
''' process. ResolverLogoEmpresaDesdeBD is shared by station mode and full login, and leaves
''' LogoEmpresaPath pointing to a regenerated PNG.
''' </summary>
Public Class Loguin

    ''' <summary>
    ''' Applies the shared form colouring and shows the user that was chosen before this form
    ''' opened, since UsuarioLogin must already be set by the caller.
    ''' </summary>
    Private Sub Loguin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        HtmlString.FormBaccolor(Me)
        LblUserName.Text = UsuarioLogin.ToUpper
    End Sub

    ''' <summary>
    ''' The password is used directly as the MySQL credential, so a failed connection is how a wrong
    ''' password is detected; there is no separate password check here.
    ''' </summary>
    Private Sub Cmdok_Click(sender As Object, e As EventArgs) Handles Cmdok.Click
        If String.IsNullOrWhiteSpace(TxtDato.Text) Then
            MessageBox.Show(Me, "Ingrese su contrasena por favor.", "Control de acceso",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            TxtDato.Focus()
            Exit Sub
        End If

        If BDTools.Conectar(ServerIPBD, UsuarioLogin, TxtDato.Text, BDNom, 3306, False) Then
            ' The form closes only when CompletarIngresoEmpresa returns True; on False (update
            ' required, forced password change refused, or check failure) it stays open, and the
            ' handler exits without showing a connection error.
            If CompletarIngresoEmpresa(TxtDato.Text) Then Me.Close()
            Exit Sub
        End If

        Dim mensaje As String
        Dim icono As MessageBoxIcon = MessageBoxIcon.Warning

        ' Maps the connection error code from the last attempt to a user message; only code 1045
        ' keeps the Warning icon, and every other branch raises it to Error, with unknown codes
        ' showing the raw driver message.
        Select Case BDTools.LastConnectErrorCode
            Case 1045
                mensaje = "Contraseña incorrecta. Verifique e intente de nuevo."
            Case 0, 2003
                mensaje = "No se pudo conectar al servidor de base de datos." & vbCrLf &
                          "Verifique su conexión de red o que el servicio esté activo."
                icono = MessageBoxIcon.Error
            Case 1042, 2005
                mensaje = "No se pudo resolver el servidor de base de datos." & vbCrLf &
                          "Revise la configuración del host/IP."
                icono = MessageBoxIcon.Error
            Case 1049
                mensaje = "La base de datos configurada no existe." & vbCrLf &
                          "Contacte a soporte técnico."
                icono = MessageBoxIcon.Error
            Case Else
                mensaje = "Error al iniciar sesión: " & BDTools.LastConnectErrorMsg
                icono = MessageBoxIcon.Error
        End Select

        MessageBox.Show(Me, mensaje, "Control de acceso",
                        MessageBoxButtons.OK, icono)
        ' Clears the typed password after any failure so the next attempt starts empty.
        TxtDato.Clear()
        TxtDato.Focus()
    End Sub

    ''' <summary>
    ''' Modo estación: abre el tablero de comandas de un área directamente, sin
    ''' sesión de cajero/empleado.
    ''' </summary>
    Public Sub IngresarComoEstacion(ByVal idArea As Integer, ByVal nombreArea As String)
        ' Station mode skips CompletarIngresoEmpresa entirely: no version check, role, terminal
        ' data, password change or certificate check run here, and only work mode, company id and
        ' logo are loaded.
        Try
            ModoTrabajo = CInt(Val(Conexion.BuscarDato("SELECT restaurante FROM tbl_empresa", 0)))
            RucdeEmpresa = Conexion.BuscarDato("SELECT id FROM tbl_empresa", 0)
            ResolverLogoEmpresaDesdeBD(RucdeEmpresa)

            EstacionCocina = idArea
            ' The area name stands in as the logged user for display, while the login credentials
            ' are blanked so no user credential is held in station mode.
            _usuarioLogueado = nombreArea.ToUpperInvariant()
            UsuarioLogin = ""
            PasswordLogin = ""
            SesionAutenticada = True

            Main.TxtUser.Text = nombreArea.ToUpperInvariant()
            Main.RefrescarTopBar()
            Main.CerrarLogin()

            ' The main menu is hidden and disabled so the docked order monitor is the only working
            ' surface; CompletarIngresoEmpresa re-enables it on a normal login.
            Main.MainMenu.Visible = False
            Main.MainMenu.Enabled = False

            Dim monitor As New frmMonitorComandas()
            monitor.Show(Main.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
        Catch ex As Exception
            ' Resets the station marker on any failure so later code does not treat the terminal
            ' as a station; the other globals set above are left as they were.
            EstacionCocina = 0
            EventLogHelper.LogError("Loguin.IngresarComoEstacion", ex, $"area={idArea}")
            MessageBox.Show("No se pudo abrir la estación:" & vbCrLf & vbCrLf & ex.Message,
                            "Estación de cocina", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reingreso en el protector de pantalla tras inactividad: se restaura el
    ''' operador previo sin volver a pedirle la contraseña. Devuelve True si la
    ''' sesión queda restaurada.
    ''' </summary>
    Public Function IngresarPorPin(ByVal idUsuario As String) As Boolean
        Try
            ' A blank id fails at once, without touching session state.
            If String.IsNullOrWhiteSpace(idUsuario) Then Return False

            _usuarioLogueado = idUsuario.Trim()
            UsuarioLogin = _usuarioLogueado

            ' Cache clearing and applying identity to the connection are best effort; failures are
            ' swallowed so the re-entry continues, while Establecer and the audit entry are not
            ' guarded and fall to the outer Catch.
            Try : MenuSecurityHelper.LimpiarCache() : Catch : End Try
            IdentidadSesion.Establecer(_usuarioLogueado)
            Try : IdentidadSesion.Aplicar(BDTools.cnMySQL) : Catch : End Try

            AutorizacionService.Anotar("REINGRESO_PIN", _usuarioLogueado, "",
                "Reingreso por PIN en el protector tras inactividad", True)

            ' An empty password is passed, so TienePrivilegios at the end of the login is
            ' evaluated without the plain password for PIN re-entry.
            Return CompletarIngresoEmpresa("")
        Catch ex As Exception
            EventLogHelper.LogError("Loguin.IngresarPorPin", ex, idUsuario)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the loading overlay and relies on the Finally block to close it on every exit; each
    ''' path that shows a dialog closes it earlier as well. The password is needed only for the
    ''' final privilege check.
    ''' </summary>
    Public Function CompletarIngresoEmpresa(ByVal passwordPlano As String) As Boolean
        LoginCentral.MostrarCargando("Ingresando a NANO Invoice…")
        Try

        Dim ensambla As System.Reflection.AssemblyName = GetType(Main).Assembly.GetName
        Dim versionActual As Version = ensambla.Version
        Dim hayversion As Boolean = True
        ' Backslashes are doubled before quotes are doubled so the user id stays a single MySQL
        ' string literal; an unset user becomes an empty id.
        Declaraciones.Rol = BuscarDato("SELECT ROL FROM tbl_usuarios WHERE ID='" & If(_usuarioLogueado, "").Replace("\", "\\").Replace("'", "''") & "'", 0)
        Dim versionServidor As String = BuscarDato("SELECT IFNULL((SELECT lastversion FROM tbl_software WHERE software='" & ensambla.Name & "'), '0.0.0.0')", 0)
        If Not String.IsNullOrWhiteSpace(versionServidor) AndAlso versionServidor <> "0.0.0.0" Then
            Dim partes = versionServidor.Split("."c)
            If partes.Length = 4 Then
                Dim maj As Integer
                Dim min As Integer
                Dim bld As Integer
                Dim rev As Integer
                If Integer.TryParse(partes(0), maj) AndAlso Integer.TryParse(partes(1), min) AndAlso
                   Integer.TryParse(partes(2), bld) AndAlso Integer.TryParse(partes(3), rev) Then
                    If versionActual.Major > maj OrElse
                       (versionActual.Major = maj AndAlso versionActual.Minor > min) OrElse
                       (versionActual.Major = maj AndAlso versionActual.Minor = min AndAlso versionActual.Build > bld) Then
                        hayversion = True
                    Else
                        hayversion = versionActual.Major = maj AndAlso versionActual.Minor = min AndAlso
                                     versionActual.Build = bld AndAlso Not (versionActual.Revision < rev)
                    End If
                End If
            End If
        End If

        ' Only a current or newer client gets this far; everything below fills the shared globals
        ' that the rest of the program reads.
        If hayversion Then
            LoginsUser.CargaDatosIniciales()
            ModoTrabajo = BuscarDato("SELECT restaurante FROM tbl_empresa", 0)
            RucdeEmpresa = BuscarDato("SELECT id FROM tbl_empresa", 0)
            ResolverLogoEmpresaDesdeBD(RucdeEmpresa)
            UsuarioLogin = ""
            PasswordLogin = ""
            Main.TxtUser.Text = _usuarioLogueado.ToUpper
            Main.RefrescarTopBar()
            Conexion.FactorIGV = BuscarDato("SELECT factor FROM tbl_taxes d INNER JOIN tbl_tax t ON d.id=t.id WHERE defecto=1", 0)
            ' Fetches the user's terminal assignment for document type 03, joined on both terminal
            ' id and tipdoc.
            Dim dt As DataSet = BDTools.CargaDS("SELECT descripcion, t.direccion, telefonos, s.id_terminal, listprecios, id_almacen FROM ((tbl_usuarios u INNER JOIN tbl_usuterminal s ON u.id=s.id_usuario) INNER JOIN tbl_terminales t ON t.id=s.id_terminal AND t.tipdoc=s.tipdoc) WHERE u.id='" & If(_usuarioLogueado, "").Replace("\", "\\").Replace("'", "''") & "' AND s.tipdoc='03'")
            ' Branch, phone, terminal, price list and warehouse are set only when exactly one row
            ' matches; zero or several rows leave the previous values untouched.
            If dt.Tables(0).Rows.Count = 1 Then
                NombreSucursal = dt.Tables(0).Rows(0)(0).ToString
                DireccionSucursal = dt.Tables(0).Rows(0)(1).ToString
                TelefonoSucursal = dt.Tables(0).Rows(0)(2).ToString
                Lblterminal = dt.Tables(0).Rows(0)(3).ToString
                ListaPrecios = dt.Tables(0).Rows(0)(4)
                id_almacen = dt.Tables(0).Rows(0)(5)
            End If
            dt.Dispose()
            AccesosyPermisos()

            ' Cambio de contraseña obligatorio — última gate antes de la sesion.
            Try
                ' The loop repeats the change dialog until the server no longer reports a pending
                ' change. Answering No returns False without setting SesionAutenticada, and any
                ' exception while checking also denies the login.
                If LoginCentral.RequiereCambioPassword(_usuarioLogueado) Then
                    Try : LoginCentral.CerrarCargando() : Catch : End Try
                    Dim listo As Boolean = False
                    Do
                        MessageBox.Show("Por seguridad debe establecer una contraseña nueva antes de continuar.",
                                        "Cambio de contraseña obligatorio",
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Using frm As New CambiarPassword()
                            frm.ShowDialog()
                        End Using
                        ' Completion is re-read from the server after each dialog instead of
                        ' trusting the dialog's result.
                        listo = Not LoginCentral.RequiereCambioPassword(_usuarioLogueado)
                        If Not listo Then
                            If MessageBox.Show("No se cambió la contraseña. ¿Desea intentarlo de nuevo?" & vbCrLf &
                                               "Si elige No, no podrá ingresar al sistema.",
                                               "Cambio obligatorio",
                                               MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                                Return False
                            End If
                        End If
                    Loop While Not listo
                End If
            Catch ex As Exception
                EventLogHelper.LogError("Cambio de contraseña obligatorio: no se pudo verificar", ex,
                    $"usuario={_usuarioLogueado}")
                Try : LoginCentral.CerrarCargando() : Catch : End Try
                MessageBox.Show("No se pudo verificar el cambio de contraseña obligatorio: " & ex.Message,
                                "Cambio de contraseña obligatorio", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try

            SesionAutenticada = True
            Main.CerrarLogin()

            Main.MainMenu.Visible = True
            Main.MainMenu.Enabled = True
            Main.AplicarVisibilidadPorModo()
            ' The certificate path is rebuilt from the executable folder and CertName on each
            ' login, and AsegurarCertificadoLocal may fail silently. The file check below then
            ' decides whether any validation runs.
            Declaraciones.Certificados = My.Application.Info.DirectoryPath & "\certificado\" & CertName
            Try : CertificadoFirma.AsegurarCertificadoLocal() : Catch : End Try
            If System.IO.File.Exists(Certificados) Then
                ' ValidaVigenciaCertificado returns days left, with Integer.MinValue meaning the
                ' file could not be read with CertPassword; these cases drive the messages below.
                Dim dias As Integer = vigenciacertificado.ValidaVigenciaCertificado(Certificados, CertPassword)

                ' Persistimos la fecha de vencimiento en tbl_extensiones_empresa
                ' (entrada "CERT_VENCE"). Best-effort: si la BD no esta
                ' disponible o no hay empresa, fallamos silenciosamente.
                Try
                    Dim fVence? As Date = vigenciacertificado.FechaVencimientoCertificado(Certificados, CertPassword)
                    If fVence.HasValue Then
                        Dim rucEmpLocal As String = Convert.ToString(Conexion.BuscarDato("SELECT id FROM tbl_empresa LIMIT 1", 0))
                        If Not String.IsNullOrWhiteSpace(rucEmpLocal) Then
                            BDTools.UpdateRegistrosS(
                                "INSERT INTO tbl_extensiones_empresa (id, Extension, Contenido) " &
                                "VALUES ('" & rucEmpLocal.Replace("'", "''") & "','CERT_VENCE','" &
                                fVence.Value.ToString("yyyy-MM-dd HH:mm:ss") & "') " &
                                "ON DUPLICATE KEY UPDATE Contenido=VALUES(Contenido)")
                        End If
                    End If
                Catch
                End Try

                ' Cerramos el overlay antes del MsgBox del certificado: si no,
                ' una advertencia de "vence en N dias" o "ya vencio" aparece
                ' bloqueada por el overlay modal compartido que tapa la pantalla.
                Try : LoginCentral.CerrarCargando() : Catch : End Try

                ' Only unreadable, expired or expiring-today certificates raise a message; a
                ' positive day count continues silently.
                If dias = Integer.MinValue Then
                    MsgBox("No se pudo leer el certificado en " & Certificados & ". Revise el archivo o la contraseña.", MsgBoxStyle.Critical, "RalraLio")
                ElseIf dias < 0 Then
                    MsgBox("El certificado YA VENCIÓ hace " & Math.Abs(dias) & " día(s). Renuévelo urgente.", MsgBoxStyle.Critical, "RalraLio")
                ElseIf dias = 0 Then
                    MsgBox("El certificado vence HOY. Renuévelo urgente.", MsgBoxStyle.Critical, "RalraLio")
                End If
            End If
            ' Privilege is computed last, from the logged user and the plain password received;
            ' the login then succeeds regardless of the result.
            Declaraciones.Privilegiado = Declaraciones.TienePrivilegios(_usuarioLogueado, passwordPlano)


            Return True
        End If
        ' Reached only when the client is older than the server version.
        Try : LoginCentral.CerrarCargando() : Catch : End Try
        MessageBox.Show(Me, "Hay una nueva version de Nano Invoice disponible. Por favor actualice.", "Nano Invoice",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
        Try
            EmailSoftware(versionServidor)
        Catch ex As Exception
            EventLogHelper.LogError("Loguin.EmailSoftware", ex, $"version={versionServidor}")
        End Try
        ' Starts the updater from the application folder and then terminates this process, so no
        ' caller sees a return value from this path.
        Dim apt As New Process
        apt.StartInfo.FileName = IO.Path.Combine(My.Application.Info.DirectoryPath, "PrirorioPOSUpdate.exe")
        apt.StartInfo.UseShellExecute = False
        apt.StartInfo.WorkingDirectory = My.Application.Info.DirectoryPath
        apt.Start()
        apt.Close()
        End
        Return False
        Finally
            LoginCentral.CerrarCargando()
        End Try
    End Function

    Private Sub CmdCancelar_Click(sender As Object, e As EventArgs) Handles CmdCancelar.Click
        Close()
    End Sub

    ''' <summary>
    ''' Sets the MySQL session to Spanish (Peru) date names and binds the session identity to the
    ''' shared connection. Unlike in IngresarPorPin these calls are unguarded, so a failure
    ''' propagates out of CompletarIngresoEmpresa.
    ''' </summary>
    Public Sub AccesosyPermisos()
        BDTools.UpdateRegistrosS("SET lc_time_names = 'es_PE';")
        IdentidadSesion.Establecer(_usuarioLogueado)
        IdentidadSesion.Aplicar(BDTools.cnMySQL)
    End Sub

    ''' <summary>
    ''' Sends one update notice through the configured SMTP account. Any exception, including one
    ''' from building the sender address, goes to the caller, which logs it and still launches the
    ''' updater.
    ''' </summary>
    Private Function EmailSoftware(ByVal version As String) As Boolean
        Dim request As New Net.Mail.MailMessage()
        request.Subject = "Nano Invoice - Requiere ser actualizado"
        ' Every EMISOR address becomes a recipient, and the last one read is also used as the
        ' sender.
        Dim dt As DataSet = CargaDS("SELECT email, tipo FROM tbl_email WHERE tipo IN('EMISOR')")
        Dim correoEmisor As String = ""
        If dt.Tables(0).Rows.Count > 0 Then
            For Each row As DataRow In dt.Tables(0).Rows
                request.To.Add(row("email").ToString)
                If row("tipo").ToString = "EMISOR" Then correoEmisor = row("email").ToString
            Next
        End If
        dt.Dispose()
        request.From = New Net.Mail.MailAddress(correoEmisor, NombreSucursal, System.Text.Encoding.UTF8)
        request.Body = "La terminal " & My.Computer.Name() & " debe actualizarse. Version: " & version
        Dim servidor As New Net.Mail.SmtpClient()
        servidor.Host = HostEmail
        servidor.Port = 587
        servidor.EnableSsl = SslEmail
        servidor.Credentials = New System.Net.NetworkCredential(UserEmail, PassEmail)
        servidor.Send(request)
        Return True
    End Function

    ''' <summary>
    ''' Disposes the form when it closes so a fresh instance is needed for the next login.
    ''' </summary>
    Private Sub Login_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        MyBase.Dispose()
    End Sub

    ' ---------------------------------------------------------------------
    ' ResolverLogoEmpresaDesdeBD / PareceImagen — deja
    ' Declaraciones.LogoEmpresaPath apuntando a un PNG decodificable en disco
    ' (Application.Info.DirectoryPath & "\Logos\logo<ruc>.png"):
    ' leer el blob, validar magic bytes, decodificar y re-escribir el PNG.
    ' ---------------------------------------------------------------------
    Private Sub ResolverLogoEmpresaDesdeBD(ByVal ruc As String)
        ' Errors outside image decoding are logged and swallowed, so a missing or bad logo never
        ' stops a login. LogoEmpresaPath changes only after a new PNG is saved.
        Try
            ' Only the first row of tbl_empresa is read; the ruc argument serves only for the file
            ' name and log entries.
            Dim dtLogo As DataSet = BDTools.CargaDS("SELECT Logo FROM tbl_empresa")
            If dtLogo Is Nothing OrElse dtLogo.Tables.Count = 0 OrElse
               dtLogo.Tables(0).Rows.Count = 0 Then
                Return
            End If
            Dim valorLogo As Object = dtLogo.Tables(0).Rows(0)(0)
            If valorLogo Is Nothing OrElse IsDBNull(valorLogo) Then Return
            ' A value that is not a byte array, or is empty, leaves the logo path unchanged.
            Dim bytesLogo As Byte() = TryCast(valorLogo, Byte())
            If bytesLogo Is Nothing OrElse bytesLogo.Length = 0 Then Return
            If Not PareceImagen(bytesLogo) Then
                EventLogHelper.LogInfo("ResolverLogoEmpresaDesdeBD: logo ignorado (no es imagen valida)", "ruc=" & ruc)
                Return
            End If

            Dim carpetaLogos As String = My.Application.Info.DirectoryPath & "\Logos\"
            If Not IO.Directory.Exists(carpetaLogos) Then IO.Directory.CreateDirectory(carpetaLogos)
            ' An empty ruc falls back to the literal name "empresa", so the file is still written.
            Dim rutaPng As String = carpetaLogos & "logo" & If(String.IsNullOrEmpty(ruc), "empresa", ruc) & ".png"

            ' Re-escribimos SIEMPRE el PNG desde los bytes de la BD (aunque
            ' ya exista en disco). Re-codificar a PNG canónico evita que los
            ' reportes encuentren un payload que parecía válido pero no es
            ' decodificable.
            Try
                Using msLogo As New IO.MemoryStream(bytesLogo)
                    Using imgLogo As System.Drawing.Image = System.Drawing.Image.FromStream(msLogo)
                        Dim MAX_W As Integer = 600
                        Dim MAX_H As Integer = 200
                        ' Scales to fit a 600x200 box while keeping proportions, enlarging small
                        ' images too. For 1200x300: min(0.5, 0.667) = 0.5, giving 600x150. For
                        ' 300x100: min(2, 2) = 2, giving 600x200.
                        Dim ratio As Double = Math.Min(CDbl(MAX_W) / CDbl(imgLogo.Width), CDbl(MAX_H) / CDbl(imgLogo.Height))
                        Dim nw As Integer = CInt(imgLogo.Width * ratio)
                        Dim nh As Integer = CInt(imgLogo.Height * ratio)
                        Using bmpLogo As New System.Drawing.Bitmap(nw, nh, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                            bmpLogo.SetResolution(300, 300)
                            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmpLogo)
                                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
                                g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
                                g.Clear(Color.Transparent)
                                g.DrawImage(imgLogo, 0, 0, nw, nh)
                            End Using
                            ' Overwrites any existing file with the same name. A decode or save
                            ' failure returns before the path assignment below.
                            bmpLogo.Save(rutaPng, System.Drawing.Imaging.ImageFormat.Png)
                        End Using
                    End Using
                End Using
            Catch exDecode As Exception
                EventLogHelper.LogInfo("ResolverLogoEmpresaDesdeBD: logo no decodificable (dato corrupto)", "ruc=" & ruc)
                Return
            End Try

            LogoEmpresaPath = rutaPng
        Catch ex As Exception
            EventLogHelper.LogError("ResolverLogoEmpresaDesdeBD", ex, "ruc=" & ruc)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts the bytes only if they start with one of six fixed signatures. Fewer than four bytes
    ''' are rejected even for the signatures that compare only two or three bytes.
    ''' </summary>
    Private Shared Function PareceImagen(ByVal b As Byte()) As Boolean
        If b Is Nothing OrElse b.Length < 4 Then Return False
        If b(0) = &H89I AndAlso b(1) = &H50I AndAlso b(2) = &H4EI AndAlso b(3) = &H47I Then Return True
        If b(0) = &HFFI AndAlso b(1) = &HD8I AndAlso b(2) = &HFFI Then Return True
        If b(0) = &H47I AndAlso b(1) = &H49I AndAlso b(2) = &H46I AndAlso b(3) = &H38I Then Return True
        If b(0) = &H42I AndAlso b(1) = &H4DI Then Return True
        If b(0) = &H49I AndAlso b(1) = &H49I AndAlso b(2) = &H2AI Then Return True
        If b(0) = &H4DI AndAlso b(1) = &H4DI AndAlso b(2) = &H0I AndAlso b(3) = &H2AI Then Return True
        Return False
    End Function


End Class
