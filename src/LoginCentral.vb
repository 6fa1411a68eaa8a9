Imports RalraLio.ConstantesDE.EspacioNombres
Imports MySql.Data.MySqlClient
Imports System.Text
Imports System.Security.Cryptography
Imports System.Threading

''' <summary>
''' Groups the login support code: a loading splash that runs on its own UI thread, SHA-256 hex
''' hashing, resolving a local user's company accesses from the central "sociedades" database (with
''' a lockout counter shared by the global user), central-password checks, and a modal company
''' picker whose row order matches the access table.
''' </summary>
Module LoginCentral

    ' Splash propio, mostrado en un hilo aparte
    Private _splash As Form
    ''' <summary>
    ''' Kept so that later calls to MostrarCargando can change the message without rebuilding the
    ''' form.
    ''' </summary>
    Private _splashLbl As Label
    ''' <summary>
    ''' Runs the splash's own message loop, so the splash stays responsive while the caller's thread
    ''' is busy.
    ''' </summary>
    Private _splashThread As Thread

    ''' <summary>
    ''' If a splash already has a window handle, only its text is updated. Otherwise any old splash
    ''' is cleared and a new one is started on an STA background thread. The caller then waits up to
    ''' 1.5 s for it to be shown. Every error is swallowed, so showing the splash never interrupts
    ''' the login flow.
    ''' </summary>
    Public Sub MostrarCargando(texto As String)
        Try
            If _splash IsNot Nothing AndAlso _splash.IsHandleCreated Then
                Dim lbl = _splashLbl
                ' The label belongs to the splash thread, so the new text is posted to that thread
                ' with BeginInvoke; the caller does not block waiting for it.
                If lbl IsNot Nothing AndAlso lbl.IsHandleCreated Then lbl.BeginInvoke(Sub() lbl.Text = texto)
                Return
            End If
            ' Clears fields left over from a splash that was closed or never got a handle, so the
            ' new one starts from empty state.
            CerrarCargando()
            ' Signalled from the form's Shown event, so the caller continues only once the splash
            ' is actually on screen or the wait times out.
            Dim listo As New ManualResetEventSlim(False)
            _splashThread = New Thread(Sub()
                                           Dim f As New Form() With {
                                               .FormBorderStyle = FormBorderStyle.None,
                                               .StartPosition = FormStartPosition.CenterScreen,
                                               .Size = New Size(340, 130),
                                               .BackColor = Color.White,
                                               .ControlBox = False,
                                               .ShowInTaskbar = False,
                                               .TopMost = True
                                           }
                                           Dim pnl As New Panel() With {
                                               .Dock = DockStyle.Fill,
                                               .BackColor = Color.White,
                                               .BorderStyle = BorderStyle.FixedSingle,
                                               .Padding = New Padding(14)
                                           }
                                           Dim lbl As New Label() With {
                                               .Text = texto,
                                               .Dock = DockStyle.Fill,
                                               .TextAlign = ContentAlignment.MiddleCenter,
                                               .Font = New Font("Segoe UI Semibold", 12.0!),
                                               .ForeColor = Color.FromArgb(33, 73, 117)
                                           }
                                           Dim pb As New ProgressBar() With {
                                               .Style = ProgressBarStyle.Marquee,
                                               .MarqueeAnimationSpeed = 30,
                                               .Dock = DockStyle.Bottom,
                                               .Height = 10
                                           }
                                           pnl.Controls.Add(lbl)
                                           pnl.Controls.Add(pb)
                                           f.Controls.Add(pnl)
                                           AddHandler f.Shown, Sub() listo.Set()
                                           ' The fields are assigned from the splash thread before
                                           ' its loop starts; CerrarCargando and CargandoVisible
                                           ' read them from the caller's thread.
                                           _splash = f
                                           _splashLbl = lbl
                                           ' Blocks this thread until the form closes; that close
                                           ' ends the thread.
                                           Application.Run(f)
                                       End Sub)
            ' WinForms controls require a single-threaded apartment.
            _splashThread.SetApartmentState(ApartmentState.STA)
            ' As a background thread, it does not keep the process alive if the application exits
            ' while the splash is open.
            _splashThread.IsBackground = True
            _splashThread.Start()
            ' The wait is bounded. If Shown has not fired after 1500 ms, the method returns anyway
            ' and the splash may appear a moment later.
            listo.Wait(1500)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Posts Close to the splash thread, which ends Application.Run there. The fields are cleared
    ''' immediately, so the next MostrarCargando builds a fresh splash rather than reusing this one.
    ''' </summary>
    Public Sub CerrarCargando()
        Try
            Dim f = _splash
            If f IsNot Nothing Then
                Try
                    ' Close must run on the thread that owns the form, hence BeginInvoke instead
                    ' of a direct call.
                    If f.IsHandleCreated Then f.BeginInvoke(Sub() f.Close())
                Catch
                End Try
            End If
            _splash = Nothing
            _splashThread = Nothing
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' True only when the splash exists, has a handle and is not disposed; any exception reads as
    ''' not visible.
    ''' </summary>
    Public Function CargandoVisible() As Boolean
        Try
            Dim f = _splash
            Return f IsNot Nothing AndAlso f.IsHandleCreated AndAlso Not f.IsDisposed
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A null input is hashed as the empty string. The UTF-8 bytes give a 32-byte digest, returned
    ''' as 64 lowercase hex characters, which is the form compared with and stored in password_hash.
    ''' </summary>
    Public Function Sha256Hex(texto As String) As String
        Using h = SHA256.Create()
            Dim bytes = h.ComputeHash(Encoding.UTF8.GetBytes(If(texto, "")))
            Dim sb As New StringBuilder(bytes.Length * 2)
            For Each b In bytes
                ' "x2" zero-pads each byte to two lowercase digits, e.g. 10 becomes "0a" and 255
                ' becomes "ff".
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Dado el nombre de usuario local, resuelve todos los accesos (empresa + usuario local)
    ''' consultando tbl_accesos (canales POS/AMBOS) y tbl_empresas en la BD "sociedades".
    ''' No valida contraseña. Devuelve DataTable: id (id_empresa), Nombre, BDNom, ServerIPBD, 
    ''' id_usuario_local (el usuario con el que se entra a cada empresa). Vacío si no hay accesos.
    ''' </summary>
    Public Function ResolverAccesosPorUsuario(cn As MySqlConnection,
                                              login As String,
                                              ByRef mensaje As String) As DataTable
        mensaje = ""

        ' The columns are untyped strings, with the same shape as ResolverAccesosPOS, so callers
        ' and ElegirEmpresaModal handle both results alike.
        Dim dtAccesos As New DataTable()
        dtAccesos.Columns.Add("id")
        dtAccesos.Columns.Add("Nombre")
        dtAccesos.Columns.Add("BDNom")
        dtAccesos.Columns.Add("ServerIPBD")
        dtAccesos.Columns.Add("id_usuario_local")

        Try
            Dim dt As New DataTable()
            ' Only active POS or AMBOS accesses to active companies that have a database name
            ' qualify. The LEFT JOIN keeps accesses whose global user is missing or inactive, and
            ' those rows read lockout_time as NULL. Ordering by name sets the order shown in the
            ' picker.
            Using cmd As New MySqlCommand(
                "SELECT a.id_usuario_local, a.id_empresa, e.Nombre, e.BDNom, e.ServerIPBD, " &
                "       g.lockout_time " &
                "FROM sociedades.tbl_accesos a " &
                "JOIN sociedades.tbl_empresas e ON e.id = a.id_empresa " &
                "LEFT JOIN sociedades.tbl_usuarios_globales g " &
                "ON g.id = a.id_usuario_global AND g.estado = 1 " &
                "WHERE a.id_usuario_local = @u " &
                "AND a.canal IN ('POS','AMBOS') AND a.estado = 1   " &
                "AND e.estado = 1 " &
                "AND IFNULL(e.BDNom,'') <> '' " &
                "ORDER BY e.Nombre", cn)
                cmd.Parameters.AddWithValue("@u", login)
                Using da As New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using

            ' No qualifying access gives an empty table plus a message; callers should check the
            ' row count, not just the message.
            If dt.Rows.Count = 0 Then
                mensaje = "Ese PIN corresponde a un usuario sin empresas asignadas."
                Return dtAccesos
            End If

            ' Chequeo de bloqueo temporal a nivel de usuario global (compartido entre empresas)
            For Each r As DataRow In dt.Rows
                ' One future lockout on any row blocks every company, because the lock lives on
                ' the shared global user. Example: lockout 10:00:30 and now 10:00:10 means
                ' blocked; at 10:00:31 it passes.
                If Not IsDBNull(r("lockout_time")) AndAlso CDate(r("lockout_time")) > DateTime.Now Then
                    mensaje = "El ingreso de este usuario está bloqueado. Intente en un minuto."
                    Return dtAccesos
                End If
            Next

            For Each r As DataRow In dt.Rows
                Dim bd As String = If(IsDBNull(r("BDNom")), "", r("BDNom").ToString())
                Dim srv As String = If(IsDBNull(r("ServerIPBD")), "", r("ServerIPBD").ToString())
                ' An access whose company has no server of its own falls back to the module-level
                ' central server address.
                If srv.Length = 0 Then srv = ServerIPBD
                dtAccesos.Rows.Add(r("id_empresa").ToString(),
                                   r("Nombre").ToString(),
                                   bd,
                                   srv,
                                   r("id_usuario_local").ToString())
            Next

        Catch ex As Exception
            ' On an exception, rows already added stay in the returned table, so the caller sees
            ' both a message and possibly partial results.
            mensaje = "No se pudieron resolver los accesos: " & ex.Message
            EventLogHelper.LogError("LoginCentral.ResolverAccesosPorUsuario", ex, login)
        End Try

        Return dtAccesos
    End Function

    ''' <summary>
    ''' Resuelve los accesos que puede tener el usuario (login+pass) consultando
    ''' tbl_usuarios_globales, tbl_accesos y tbl_empresas en la BD "sociedades" del servidor central.
    ''' Devuelve un DataTable con columnas: id (id_empresa), Nombre, BDNom, ServerIPBD,
    ''' id_usuario_local (para setear la variable global con el usuario elegido).
    ''' </summary>
    Public Function ResolverAccesosPOS(cn As MySqlConnection,
                                        login As String,
                                        password As String,
                                        ByRef mensaje As String) As DataTable

        mensaje = ""

        Dim dtAccesos As New DataTable()
        dtAccesos.Columns.Add("id")
        dtAccesos.Columns.Add("Nombre")
        dtAccesos.Columns.Add("BDNom")
        dtAccesos.Columns.Add("ServerIPBD")
        dtAccesos.Columns.Add("id_usuario_local")

        Try
            Dim dt As New DataTable()
            ' This is the same filter as ResolverAccesosPorUsuario, plus the global id and stored
            ' hash, which are needed for password checks and attempt counting.
            Using cmd As New MySqlCommand(
                "SELECT a.id_usuario_global AS gid, a.id_usuario_local, a.id_empresa, " &
                "       e.Nombre, e.BDNom, e.ServerIPBD, g.password_hash, g.lockout_time " &
                "FROM sociedades.tbl_accesos a " &
                "JOIN sociedades.tbl_empresas e ON e.id = a.id_empresa " &
                "LEFT JOIN sociedades.tbl_usuarios_globales g " &
                "ON g.id = a.id_usuario_global AND g.estado = 1 " &
                "WHERE a.id_usuario_local = @u " &
                "AND a.canal IN ('POS','AMBOS') AND a.estado = 1   " &
                "AND e.estado = 1 " &
                "AND IFNULL(e.BDNom,'') <> '' " &
                "ORDER BY e.Nombre", cn)
                cmd.Parameters.AddWithValue("@u", login)
                Using da As New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using

            ' An unknown user gets the same message as a wrong password.
            If dt.Rows.Count = 0 Then
                mensaje = "Credenciales incorrectas."
                Return dtAccesos
            End If

            ' Verificar bloqueo temporal
            For Each r As DataRow In dt.Rows
                ' The lockout is checked before any password, so while locked no password is tried
                ' and the attempt counter is not touched.
                If Not IsDBNull(r("lockout_time")) AndAlso CDate(r("lockout_time")) > DateTime.Now Then
                    mensaje = "Tu inicio de sesión está bloqueado. Intenta nuevamente en un minuto."
                    Return dtAccesos
                End If
            Next

            Dim hash As String = Sha256Hex(password)

            ' Para cada fila: validar password (primero SHA-256, luego MySQL nativo).
            ' Recolectar gids que autenticaron bien para resetear contador.
            Dim gidsExitosos As New List(Of Integer)
            For Each r As DataRow In dt.Rows
                Dim passDB As String = If(IsDBNull(r("password_hash")), "", r("password_hash").ToString())
                Dim bd As String = If(IsDBNull(r("BDNom")), "", r("BDNom").ToString())
                Dim srv As String = If(IsDBNull(r("ServerIPBD")), "", r("ServerIPBD").ToString())
                If srv.Length = 0 Then srv = ServerIPBD
                ' A value of 0 marks a row with no linked global user; such rows never have their
                ' hash backfilled or their counters changed.
                Dim gid As Integer = If(IsDBNull(r("gid")), 0, CInt(r("gid")))

                Dim passValido As Boolean = False
                ' This is an ordinal, case-sensitive comparison with the lowercase hex hash, so a
                ' stored hash must be in that exact form to match.
                If passDB.Length > 0 AndAlso String.Equals(passDB, hash, StringComparison.Ordinal) Then
                    passValido = True
                ElseIf bd.Length > 0 AndAlso ValidarMySQLNativo(srv, login, password, bd) Then
                    passValido = True
                    ' Si el usuario global no tenía hash SHA-256 y entró con la clave nativa,
                    ' se guarda el hash ahora.
                    If gid > 0 AndAlso passDB.Length = 0 Then
                        Try
                            Using upH As New MySqlCommand("UPDATE sociedades.tbl_usuarios_globales SET password_hash=@h WHERE id=@id", cn)
                                upH.Parameters.AddWithValue("@h", hash)
                                upH.Parameters.AddWithValue("@id", gid)
                                upH.ExecuteNonQuery()
                            End Using
                        Catch
                            ' si falla el backfill no bloqueamos al usuario
                        End Try
                    End If
                End If

                If passValido Then
                    dtAccesos.Rows.Add(r("id_empresa").ToString(),
                                       r("Nombre").ToString(),
                                       bd,
                                       srv,
                                       r("id_usuario_local").ToString())
                    ' One global user may appear on several company rows, so ids are kept once
                    ' each.
                    If gid > 0 AndAlso Not gidsExitosos.Contains(gid) Then gidsExitosos.Add(gid)
                End If
            Next

            ' This collects every distinct global user involved, including those whose password
            ' failed, for counting failures.
            Dim gidsTodos As New List(Of Integer)
            For Each r As DataRow In dt.Rows
                If Not IsDBNull(r("gid")) Then
                    Dim gidFila As Integer = CInt(r("gid"))
                    If gidFila > 0 AndAlso Not gidsTodos.Contains(gidFila) Then gidsTodos.Add(gidFila)
                End If
            Next

            ' Attempts are counted only when no row at all authenticated. Example: stored attempts
            ' 2 gives 3, which sets a lockout one minute ahead and stores 0. Stored attempts 0
            ' gives 1 and clears lockout_time with NULL.
            If dtAccesos.Rows.Count = 0 Then
                For Each gidFallido As Integer In gidsTodos
                    Dim intentos As Integer = 0
                    Using cmd2 As New MySqlCommand("SELECT IFNULL(login_attempts,0) FROM sociedades.tbl_usuarios_globales WHERE id=@id", cn)
                        cmd2.Parameters.AddWithValue("@id", gidFallido)
                        intentos = CInt(Val(cmd2.ExecuteScalar())) + 1
                    End Using
                    Dim lockTime As Object = DBNull.Value
                    If intentos >= 3 Then
                        lockTime = DateTime.Now.AddMinutes(1)
                        intentos = 0
                    End If
                    Using cmd3 As New MySqlCommand("UPDATE sociedades.tbl_usuarios_globales SET login_attempts=@a, lockout_time=@l WHERE id=@id", cn)
                        cmd3.Parameters.AddWithValue("@a", intentos)
                        cmd3.Parameters.AddWithValue("@l", lockTime)
                        cmd3.Parameters.AddWithValue("@id", gidFallido)
                        cmd3.ExecuteNonQuery()
                    End Using
                Next
                mensaje = "Credenciales incorrectas."
                Return dtAccesos
            End If

            ' Login exitoso: resetear el contador del usuario global (compartido entre empresas).
            For Each gidOk In gidsExitosos
                Using cmd4 As New MySqlCommand("UPDATE sociedades.tbl_usuarios_globales SET login_attempts=0, lockout_time=NULL, ultimo_acceso=NOW() WHERE id=@id", cn)
                    cmd4.Parameters.AddWithValue("@id", gidOk)
                    cmd4.ExecuteNonQuery()
                End Using
            Next

        Catch ex As Exception
            ' Unlike ResolverAccesosPorUsuario, this error is not logged. Rows added before the
            ' failure remain in the result.
            mensaje = "Error de autenticación: " & ex.Message
        End Try

        Return dtAccesos
    End Function

    ''' <summary>
    ''' Builds the connection string for the central "sociedades" database from the module's server,
    ''' port and key. A non-numeric Puerto becomes 0 through Val. Connection attempts time out after
    ''' 5 seconds.
    ''' </summary>
    Public Function CadenaSociedades() As String
        Return String.Format("Server={0};Database=sociedades;Port={1};", ServerIPBD, CInt(Val(Puerto))) &
               String.Format("UserID=nanouser;Password={0};", CredencialesBD.ClaveBD) &
               "SslMode=None;Connection Timeout=5;Charset=utf8mb4;"
    End Function

    ' -----------------------------------------------------------------------------------
    ' VALIDACIONES CON LA CLAVE CENTRAL (tbl_usuarios_globales)
    ' -----------------------------------------------------------------------------------

    ''' <summary>
    ''' True si el usuario local (PIN) pertenece a un id_usuario_global con estado=1
    ''' y la cuenta está marcada para forzar cambio de password.
    ''' </summary>
    Public Function RequiereCambioPassword(usuarioLocal As String) As Boolean
        ' A blank user is answered without querying the database.
        If String.IsNullOrWhiteSpace(usuarioLocal) Then Return False
        Try
            Using cn As New MySqlConnection(CadenaSociedades())
                cn.Open()
                ' Table names are unqualified and resolve in "sociedades", the connection's
                ' default database. A single flagged active global user linked to the local user
                ' is enough to return True.
                Using cmd As New MySqlCommand(
                    "SELECT COUNT(*) FROM tbl_usuarios_globales g  " &
                    " JOIN tbl_accesos a ON a.id_usuario_global = g.id " &
                    " WHERE a.id_usuario_local = @u AND g.estado = 1 " &
                    "   AND g.debe_cambiar_password = 1", cn)
                    cmd.Parameters.AddWithValue("@u", usuarioLocal)
                    Return CInt(Val(cmd.ExecuteScalar())) > 0
                End Using
            End Using
        Catch
            ' A failed check is not read as "no change required": the error reaches the login gate.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Hashes the key with Sha256Hex (null as empty) and counts active global users linked to the
    ''' local user whose stored hash matches. Unlike RequiereCambioPassword, any error returns False
    ''' instead of propagating.
    ''' </summary>
    Public Function ValidarClaveCentral(usuarioLocal As String, clave As String) As Boolean
        If String.IsNullOrWhiteSpace(usuarioLocal) Then Return False
        Try
            Dim hash As String = Sha256Hex(clave)
            Using cn As New MySqlConnection(CadenaSociedades())
                cn.Open()
                Using cmd As New MySqlCommand(
                    "SELECT COUNT(*) FROM tbl_usuarios_globales g  " &
                    " JOIN tbl_accesos a ON a.id_usuario_global = g.id " &
                    " WHERE a.id_usuario_local = @u AND g.estado = 1 " &
                    "   AND g.password_hash = @h", cn)
                    cmd.Parameters.AddWithValue("@u", usuarioLocal)
                    cmd.Parameters.AddWithValue("@h", hash)
                    Return CInt(Val(cmd.ExecuteScalar())) > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only if the server accepts these credentials for the given database. An unreachable
    ''' server or a timeout also gives False, the same result as a wrong password.
    ''' </summary>
    Private Function ValidarMySQLNativo(server As String, usuario As String, clave As String, bd As String) As Boolean
        Try
            Dim cadena As String = String.Format(
                "Server={0};Database={1};Port={2};" &
                "SslMode=None;Connection Timeout=5;Pooling=True;default command timeout=8;" &
                "Charset=utf8mb4;Allow User Variables=True;",
                server, bd, CInt(Val(Puerto))
            )
            ' The user and password are set through the builder rather than formatted into the
            ' string, so characters such as ";" in them cannot alter other connection settings.
            Dim csb As New MySqlConnectionStringBuilder(cadena) With {.UserID = usuario, .Password = clave}
            Using c3 As New MySqlConnection(csb.ConnectionString)
                c3.Open()
                Return c3.State = ConnectionState.Open
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Modal de selección de empresa: lista las empresas del DataTable y devuelve
    ''' la fila elegida, o Nothing si se cancela.
    ''' </summary>
    Public Function ElegirEmpresaModal(dt As DataTable) As DataRow
        ' The fonts and the form are disposed together when the Using block ends, after the dialog
        ' has closed and the chosen row has been read.
        Using fntLista As New Font("Segoe UI", 11.0!), fntBoton As New Font("Segoe UI Semibold", 10.0!), frmEmpresas As New Form() With {
            .Text = "Seleccione la empresa",
            .FormBorderStyle = FormBorderStyle.FixedDialog,
            .StartPosition = FormStartPosition.CenterScreen,
            .MinimizeBox = False, .MaximizeBox = False,
            .ClientSize = New Size(380, 320)
        }
        Dim lb As New ListBox() With {
            .Dock = DockStyle.Top, .Height = 260,
            .Font = fntLista
        }
        ' The items are added in table order, so the list index maps directly back to dt.Rows.
        For Each r As DataRow In dt.Rows
            lb.Items.Add(r("Nombre").ToString())
        Next
        ' Preselecting the first company lets Enter confirm it at once. An empty table leaves the
        ' index at -1.
        If lb.Items.Count > 0 Then lb.SelectedIndex = 0
        Dim btn As New Button() With {
            .Text = "Ingresar", .Dock = DockStyle.Bottom, .Height = 46,
            .DialogResult = DialogResult.OK, .Font = fntBoton
        }
        ' A double-click confirms the highlighted company just like the button does.
        AddHandler lb.DoubleClick, Sub() frmEmpresas.DialogResult = DialogResult.OK
        frmEmpresas.Controls.Add(lb)
        frmEmpresas.Controls.Add(btn)
        ' Enter triggers the button, whose OK DialogResult closes the modal.
        frmEmpresas.AcceptButton = btn
        ' Closing the dialog, or an empty list with index -1, returns Nothing.
        If frmEmpresas.ShowDialog() = DialogResult.OK AndAlso lb.SelectedIndex >= 0 Then
            Return dt.Rows(lb.SelectedIndex)
        End If
        End Using
        Return Nothing
    End Function

End Module
