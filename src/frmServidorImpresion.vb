' Shows and changes whether this machine is the single print/API server recorded in
' tbl_servidor_impresion, keyed by the machine name in _equipo. The constructor builds every
' control in code and then calls Cargar. Cargar makes sure the table and this machine's row exist,
' fills the controls from that row, and locks the form if another machine has activo=1. Guardar
' and TomarServidorAqui write the row, start the print worker and the API (or stop the API), and
' then call Cargar again to repaint. All database access goes through HubEmpresas with the
' connection string from Cs.
Imports MySql.Data.MySqlClient

''' <summary>
''' Configura esta máquina como servidor de impresión (worker de la cola de
''' impresión y servidor de la API del APK) y la IP que usarán las tablets.
'''
''' Solo UNA máquina del sistema puede ser el servidor: una sola alimentación de
''' cola y una sola IP para que las tablets siempre acoplen al mismo sitio.
''' Esta pantalla muestra/cambia esa máquina, resuelta por fila en
''' tbl_servidor_impresion (activo = 1).
''' </summary>
Public Class frmServidorImpresion

    ' Nombre de esta máquina: clave de su fila en tbl_servidor_impresion.
    Private ReadOnly _equipo As String

    ''' <summary>
    ''' Every query calls this again, so the connection string is looked up on each call rather than
    ''' cached in the form.
    ''' </summary>
    Private Function Cs() As String
        ' La tabla de servidores vive en la BD de sociedades.
        Return HubEmpresas.CsPara("sociedades")
    End Function

    ' Toda la UI se construye por código.
    Public Sub New()
        ' _equipo has to be set before Construir, which shows it in lblNombre, and before Cargar,
        ' which uses it as the row key. Construir must run before Cargar because Cargar writes
        ' into the controls Construir creates; reversing the calls would fail, even inside
        ' Cargar's error handler.
        _equipo = Environment.MachineName
        Construir()
        Cargar()
    End Sub

    Private Sub Construir()
        Text = "Servidor de impresión y API"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Drawing.Size(470, 396)
        BackColor = Drawing.Color.White
        Font = New Drawing.Font("Segoe UI", 9.75!)

        ' --- Esta máquina --------------------------------------------------
        Dim lbl0 As New Label() With {
            .Text = "Esta máquina:", .Location = New Drawing.Point(20, 20), .AutoSize = True
        }
        Dim lblNombre As New Label() With {
            .Text = _equipo, .Location = New Drawing.Point(130, 20), .AutoSize = True,
            .Font = New Drawing.Font("Segoe UI", 9.75!, Drawing.FontStyle.Bold)
        }
        ' chkActivo, lblOtro, btnTomar, txtPuerto, lblIp, txtUrlExterna, lblEstado and btnGuardar
        ' are kept in class members, unlike lbl0 and the other locals, because Cargar, Guardar and
        ' TomarServidorAqui read or change them later.
        chkActivo = New CheckBox() With {
            .Text = "Esta máquina es el servidor de impresión / API",
            .Location = New Drawing.Point(20, 54), .AutoSize = True,
            .Font = New Drawing.Font("Segoe UI", 10.0!, Drawing.FontStyle.Bold)
        }
        ' lblOtro starts empty; Cargar fills it only when another machine holds the server and
        ' clears it otherwise.
        lblOtro = New Label() With {
            .Location = New Drawing.Point(38, 78), .Size = New Drawing.Size(410, 20),
            .ForeColor = Drawing.Color.FromArgb(180, 120, 20), .Font = New Drawing.Font("Segoe UI", 8.75!)
        }
        ' The button starts hidden; Cargar shows it only when another machine is active and
        ' EsAdminServidor returns True.
        btnTomar = New Button() With {
            .Text = "Tomar el servidor aquí",
            .Location = New Drawing.Point(272, 100), .Size = New Drawing.Size(178, 28),
            .FlatStyle = FlatStyle.Flat,
            .BackColor = Drawing.Color.FromArgb(191, 130, 20), .ForeColor = Drawing.Color.White,
            .Font = New Drawing.Font("Segoe UI", 8.75!, Drawing.FontStyle.Bold),
            .Visible = False, .Cursor = Cursors.Hand
        }
        btnTomar.FlatAppearance.BorderSize = 0
        AddHandler btnTomar.Click, AddressOf TomarServidorAqui

        ' --- Red y API ------------------------------------------------------
        Dim lbl2 As New Label() With {
            .Text = "Puerto de la API:", .Location = New Drawing.Point(20, 112), .AutoSize = True
        }
        ' The default 8787 matches the column default and the fallback in TomarServidorAqui;
        ' Cargar overwrites it with the stored port.
        txtPuerto = New TextBox() With {
            .Location = New Drawing.Point(130, 109), .Width = 80,
            .Text = "8787", .TextAlign = HorizontalAlignment.Right
        }
        Dim lbl3 As New Label() With {
            .Text = "IP en la red local:", .Location = New Drawing.Point(20, 146), .AutoSize = True
        }
        ' lblIp is filled once at the end of Construir and Cargar does not refresh it, while saves
        ' call IpLocal again.
        lblIp = New Label() With {
            .Location = New Drawing.Point(130, 146), .AutoSize = True,
            .Font = New Drawing.Font("Consolas", 10.0!, Drawing.FontStyle.Bold),
            .ForeColor = Drawing.Color.FromArgb(33, 118, 174)
        }
        Dim lbl4 As New Label() With {
            .Text = "Dirección externa (opcional):", .Location = New Drawing.Point(20, 180), .AutoSize = True
        }
        txtUrlExterna = New TextBox() With {
            .Location = New Drawing.Point(20, 204), .Width = 430
        }
        Dim lblExt As New Label() With {
            .Text = "Ej. http://100.x.x.x:8787 (Tailscale) o http://midominio.duckdns.org:8787. " _
                  & "Para emparejar/operar desde otra red (4G). Vacío = solo la red local.",
            .Location = New Drawing.Point(20, 232), .Size = New Drawing.Size(440, 34),
            .ForeColor = Drawing.Color.FromArgb(120, 130, 140),
            .Font = New Drawing.Font("Segoe UI", 8.5!)
        }
        ' lblEstado shows either the worker's last heartbeat or the reason Cargar could not read
        ' the settings.
        lblEstado = New Label() With {
            .Location = New Drawing.Point(20, 268), .Size = New Drawing.Size(430, 40),
            .ForeColor = Drawing.Color.FromArgb(90, 100, 110)
        }

        ' --- Botones --------------------------------------------------------
        Dim btnCola As New Button() With {
            .Text = "Ver cola de impresión", .Location = New Drawing.Point(20, 340),
            .Size = New Drawing.Size(180, 40), .FlatStyle = FlatStyle.Flat
        }
        ' The lambda drops the sender and event arguments because AbrirCola takes none.
        AddHandler btnCola.Click, Sub() AbrirCola()
        btnGuardar = New Button() With {
            .Text = "Guardar", .Location = New Drawing.Point(250, 340),
            .Size = New Drawing.Size(120, 40),
            .BackColor = Drawing.Color.FromArgb(33, 118, 174), .ForeColor = Drawing.Color.White,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Drawing.Font("Segoe UI", 10.0!, Drawing.FontStyle.Bold)
        }
        AddHandler btnGuardar.Click, AddressOf Guardar
        Dim btnCerrar As New Button() With {
            .Text = "Cerrar", .Location = New Drawing.Point(380, 340),
            .Size = New Drawing.Size(80, 40), .FlatStyle = FlatStyle.Flat
        }
        AddHandler btnCerrar.Click, Sub() Close()

        ' Controls are added in one call; BringToFront afterwards puts btnTomar at the top of the
        ' z-order so it draws above any sibling whose bounds it shares.
        Controls.AddRange({lbl0, lblNombre, chkActivo, lblOtro, btnTomar, lbl2, txtPuerto,
                           lbl3, lblIp, lbl4, txtUrlExterna, lblExt, lblEstado,
                           btnCola, btnGuardar, btnCerrar})
        btnTomar.BringToFront()

        lblIp.Text = IpLocal()
    End Sub

    ''' <summary>
    ''' Cargar runs at construction, after each save, after a blocked save and after a takeover.
    ''' AsegurarEsquema and then AsegurarFila run before the SELECT so that the query always finds
    ''' the table and, normally, this machine's row.
    ''' </summary>
    Private Sub Cargar()
        Try
            AsegurarEsquema()
            AsegurarFila()
            Dim dt = HubEmpresas.Consultar(Cs(),
                "SELECT activo, puerto, IFNULL(url_externa,'') url_externa, ultimo_latido FROM tbl_servidor_impresion WHERE equipo=@e",
                New MySqlParameter("@e", _equipo))
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' activo is compared through Convert.ToInt32, so the result is the same whether
                ' the driver returns the TINYINT(1) as a number or as a Boolean.
                chkActivo.Checked = Convert.ToInt32(dt.Rows(0)("activo")) = 1
                txtPuerto.Text = Convert.ToString(dt.Rows(0)("puerto"))
                txtUrlExterna.Text = Convert.ToString(dt.Rows(0)("url_externa"))
                Dim latido = dt.Rows(0)("ultimo_latido")
                ' A NULL heartbeat gives the "not yet" text; otherwise the date is shown day
                ' first, for example 05/03/2024 14:07:09.
                lblEstado.Text = If(latido Is Nothing OrElse IsDBNull(latido),
                    "El worker aún no ha reportado actividad.",
                    "Último latido del worker: " & Convert.ToDateTime(latido).ToString("dd/MM/yyyy HH:mm:ss"))
            End If

            ' ¿Hay otra máquina marcada como activo=1?
            Dim otro = Convert.ToString(HubEmpresas.Escalar(Cs(),
                "SELECT equipo FROM tbl_servidor_impresion WHERE activo=1 AND equipo<>@e LIMIT 1",
                New MySqlParameter("@e", _equipo)))
            ' Convert.ToString turns both Nothing and DBNull into "", so when no other machine is
            ' active, otro is empty and the form stays unlocked.
            If Not String.IsNullOrEmpty(otro) Then
                ' Bloqueado: lo es otra máquina. Se ofrece el botón "Tomar el
                ' servidor aquí" para reasignarlo en un click.
                chkActivo.Enabled = False
                ' Port, external URL and the Save button are all disabled, so only the takeover
                ' path can change this machine's row while another machine is the server.
                txtPuerto.Enabled = False
                txtUrlExterna.Enabled = False
                btnGuardar.Enabled = False
                lblOtro.ForeColor = Drawing.Color.FromArgb(180, 120, 20)
                lblOtro.Text = $"El servidor está en «{otro}»."
                ' Users who are not admins see who holds the server but get no button to take it.
                btnTomar.Visible = EsAdminServidor()
            Else
                ' This branch re-enables everything because an earlier Cargar call, before a save
                ' or takeover, may have disabled the controls.
                chkActivo.Enabled = True
                txtPuerto.Enabled = True
                txtUrlExterna.Enabled = True
                btnGuardar.Enabled = True
                lblOtro.Text = ""
                btnTomar.Visible = False
            End If
        Catch ex As Exception
            ' Any failure, including schema or row creation, is reported here and leaves the
            ' controls as they were, so the form still opens.
            lblEstado.Text = "No se pudo leer la configuración: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' equipo is the primary key, so the IGNORE leaves an existing row untouched. For example, a
    ''' stored activo=1 with puerto=9000 survives reopening the form.
    ''' </summary>
    Private Sub AsegurarFila()
        ' INSERT IGNORE con activo = 0 para tener registro de la máquina sin
        ' reclamar el servidor ni pisar a Cargar/Guardar.
        HubEmpresas.EjecutarNoQuery(Cs(),
            "INSERT IGNORE INTO tbl_servidor_impresion (equipo, activo, puerto) VALUES (@e, 0, 8787)",
            New MySqlParameter("@e", _equipo))
    End Sub

    ''' <summary>
    ''' Auto-migraciones defensivas (no rompen en despliegues viejos ni nuevos):
    ''' esquema base y las columnas que se añadieron después (ip_lan, url_externa).
    ''' Todo con IF NOT EXISTS, idempotente.
    ''' </summary>
    Private Sub AsegurarEsquema()
        ' Each statement has its own Try, so a rejected statement does not stop the next one.
        ' Errors are discarded, so a real problem shows up only when Cargar queries the table.
        Try
            HubEmpresas.EjecutarNoQuery(Cs(),
                "CREATE TABLE IF NOT EXISTS tbl_servidor_impresion (" &
                "equipo VARCHAR(80) NOT NULL, " &
                "activo TINYINT(1) NOT NULL DEFAULT 0, " &
                "puerto INT NOT NULL DEFAULT 8787, " &
                "ip_lan VARCHAR(45) NULL, " &
                "url_externa VARCHAR(255) NULL, " &
                "ultimo_latido DATETIME NULL, " &
                "actualizado DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP, " &
                "PRIMARY KEY (equipo)" &
                ") ENGINE=InnoDB DEFAULT CHARSET=utf8mb4")
        Catch
        End Try
        ' ip_lan is added before url_externa because the url_externa statement places its column
        ' AFTER ip_lan.
        Try
            HubEmpresas.EjecutarNoQuery(Cs(),
                "ALTER TABLE tbl_servidor_impresion ADD COLUMN IF NOT EXISTS ip_lan VARCHAR(45) NULL AFTER puerto")
        Catch
        End Try
        Try
            HubEmpresas.EjecutarNoQuery(Cs(),
                "ALTER TABLE tbl_servidor_impresion ADD COLUMN IF NOT EXISTS url_externa VARCHAR(255) NULL AFTER ip_lan")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Click handler for btnGuardar. It validates, checks that the server is unique, writes the
    ''' row, and then starts or stops the services.
    ''' </summary>
    Private Sub Guardar(sender As Object, e As EventArgs)
        Dim puerto As Integer
        ' The port is trimmed before parsing and must be between 1024 and 65535. " 8787 " passes,
        ' while "80" and "abc" both stop here with nothing saved.
        If Not Integer.TryParse(txtPuerto.Text.Trim(), puerto) OrElse puerto < 1024 OrElse puerto > 65535 Then
            MessageBox.Show("El puerto debe ser un número entre 1024 y 65535.", "Servidor",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' Guardia de servidor único: antes de marcar esta como activa,
        ' comprobamos si ya hay otra; si la hay, avisamos y recargamos para
        ' reasignar desde "Tomar el servidor aquí".
        Dim otro = Convert.ToString(HubEmpresas.Escalar(Cs(),
            "SELECT equipo FROM tbl_servidor_impresion WHERE activo=1 AND equipo<>@e LIMIT 1",
            New MySqlParameter("@e", _equipo)))
        ' The check only blocks when the box is ticked, so saving with the box cleared still goes
        ' through while another machine is active.
        If chkActivo.Checked AndAlso Not String.IsNullOrEmpty(otro) Then
            MessageBox.Show($"«{otro}» ya es el servidor. Desactívelo primero desde esa máquina.",
                "Servidor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Reloading locks the controls and, for admins, shows "Tomar el servidor aquí".
            Cargar()
            Return
        End If

        ' Normaliza la URL externa: acepta "http://host:8787", "https://...",
        ' "host:8787" o sólo el host (a los que antepone http://).
        Dim ext = txtUrlExterna.Text.Trim()
        If ext.Length > 0 AndAlso
           Not ext.StartsWith("http://", StringComparison.OrdinalIgnoreCase) AndAlso
           Not ext.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
            ext = "http://" & ext
        End If
        ext = ext.TrimEnd("/"c)

        Try
            ' The UPDATE relies on the row that AsegurarFila created; with no row it changes
            ' nothing and raises no error. ip_lan is recomputed now through IpLocal, and an empty
            ' external URL is stored as NULL, which Cargar reads back as "" through IFNULL.
            HubEmpresas.EjecutarNoQuery(Cs(),
                "UPDATE tbl_servidor_impresion SET activo=@a, puerto=@p, ip_lan=@ip, url_externa=@x WHERE equipo=@e",
                New MySqlParameter("@a", If(chkActivo.Checked, 1, 0)),
                New MySqlParameter("@p", puerto),
                New MySqlParameter("@ip", IpLocal()),
                New MySqlParameter("@x", If(ext.Length = 0, CType(DBNull.Value, Object), CType(ext, Object))),
                New MySqlParameter("@e", _equipo))

            If chkActivo.Checked Then
                ' Arranca el worker y el servidor de la API (sólo las máquinas marcadas).
                Try
                    ' Start failures go on to the error message below instead of the success
                    ' message.
                    ColaImpresionWorker.Iniciar()
                Catch
                    Throw
                End Try
                ' The API is stopped and started again on every save, then Escuchando is checked.
                ' A False result becomes an exception naming the port, which ends up in the outer
                ' "No se pudo guardar" message after the row has already been written with
                ' activo=1.
                Try
                    ApiServer.Detener()
                    ApiServer.Iniciar()
                    If Not ApiServer.Escuchando() Then Throw New InvalidOperationException($"La API no pudo escuchar en el puerto {puerto} (¿puerto en uso?).")
                Catch
                    Throw
                End Try
                Dim msg = $"Esta máquina quedó como servidor.{vbCrLf}El APK se conecta a  {IpLocal()}:{puerto}"
                If ext.Length > 0 Then msg &= $"{vbCrLf}Desde otra red:  {ext}"
                MessageBox.Show(msg, "Servidor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' Deja de ser servidor: se para la API.
                Try
                    ' Errors while stopping are ignored, so the confirmation still appears and the
                    ' row already holds activo=0.
                    ApiServer.Detener()
                Catch
                End Try
                MessageBox.Show("Esta máquina ya no es el servidor.", "Servidor",
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Re-pinta el estado (y bloquea el control si OTRA máquina quedó marcada,
            ' dando opción a "Tomar el servidor aquí").
            Cargar()
        Catch ex As Exception
            ' This catches failures from the UPDATE and from starting the services. Because the
            ' final Cargar is skipped on that path, the form keeps its current state.
            MessageBox.Show("No se pudo guardar: " & ex.Message, "Servidor",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>¿Puede el usuario actual tomar/cambiar el servidor?
    ''' (admin/superadmin o permiso configuracion.servidor).</summary>
    Private Function EsAdminServidor() As Boolean
        ' The checks run in order: the role, trimmed and upper-cased so that " superadmin "
        ' matches; then the superuser flag; then the configuracion.servidor permission. Any
        ' exception returns False, so the takeover button stays hidden.
        Try
            Dim r = UCase(Trim(Declaraciones.Rol))
            If r = "ADMINISTRADOR" OrElse r = "SUPERADMIN" Then Return True
            If PermisosHelper.EsSuperUsuario() Then Return True
            Return PermisosHelper.PuedeVer("configuracion.servidor")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Reasigna el servidor a esta máquina desde un click: pone a las
    ''' demás en activo=0 y marca esta. La IP del servidor CAMBIA (habrá que
    ''' re-acoplar las tablets).</summary>
    Private Sub TomarServidorAqui(sender As Object, e As EventArgs)
        ' The active machine is read again because it may have changed since Cargar ran.
        Try
            Dim viejo = Convert.ToString(HubEmpresas.Escalar(Cs(),
                "SELECT equipo FROM tbl_servidor_impresion WHERE activo=1 AND equipo<>@e LIMIT 1",
                New MySqlParameter("@e", _equipo)))
            If String.IsNullOrEmpty(viejo) Then
                ' If no other machine is active any more, Cargar unlocks the form and hides this
                ' button.
                Cargar() : Return ' ya no hay otro activo
            End If

            ' Unlike Guardar, an invalid port does not abort here; it falls back to 8787. While
            ' the form is locked, txtPuerto still holds the port Cargar read from this machine's
            ' row.
            Dim puerto As Integer
            If Not Integer.TryParse(txtPuerto.Text.Trim(), puerto) _
               OrElse puerto < 1024 OrElse puerto > 65535 Then puerto = 8787

            Dim msg = $"El servidor de impresión / API está en «{viejo}»." & vbCrLf & vbCrLf &
                      $"¿Tomarlo en esta máquina ({_equipo})?" & vbCrLf & vbCrLf &
                      $"• «{viejo}» dejará de ser el servidor." & vbCrLf &
                      $"• La IP del servidor cambia a {IpLocal()}:{puerto}. Las tablets que apuntaban a la IP" & vbCrLf &
                      "  anterior deberán RE-ACOPLARSE (escanear el QR nuevo)."
            ' Answering No or closing the dialog returns before anything is written.
            If MessageBox.Show(Me, msg, "Tomar el servidor", MessageBoxButtons.YesNo,
                               MessageBoxIcon.Warning) <> DialogResult.Yes Then Return

            Dim ext = txtUrlExterna.Text.Trim()
            If ext.Length > 0 AndAlso Not ext.StartsWith("http://", StringComparison.OrdinalIgnoreCase) AndAlso Not ext.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then ext = "http://" & ext
            ext = ext.TrimEnd("/"c)

            ' Quita a la vieja y marca esta máquina.
            HubEmpresas.EjecutarNoQuery(Cs(),
                "UPDATE tbl_servidor_impresion SET activo=0 WHERE activo=1 AND equipo<>@e",
                New MySqlParameter("@e", _equipo))
            ' The previous UPDATE clears every other active row, not only viejo; only then is this
            ' row set to activo=1 with the port, the current IP and the URL.
            HubEmpresas.EjecutarNoQuery(Cs(),
                "UPDATE tbl_servidor_impresion SET activo=1, puerto=@p, ip_lan=@ip, url_externa=@x WHERE equipo=@e",
                New MySqlParameter("@p", puerto),
                New MySqlParameter("@ip", IpLocal()),
                New MySqlParameter("@x", If(ext.Length = 0, CType(DBNull.Value, Object), CType(ext, Object))),
                New MySqlParameter("@e", _equipo))
            ' Start failures are re-thrown into the outer catch, after the database has already
            ' been switched to this machine.
            Try
                ColaImpresionWorker.Iniciar()
            Catch
                Throw
            End Try
            Try
                ApiServer.Detener()
                ApiServer.Iniciar()
                If Not ApiServer.Escuchando() Then Throw New InvalidOperationException($"La API no pudo escuchar en el puerto {puerto} (¿puerto en uso?).")
            Catch
                Throw
            End Try

            MessageBox.Show(Me, $"Listo. Esta máquina ({_equipo}) es ahora el servidor en {IpLocal()}:{puerto}." _
                & vbCrLf & vbCrLf & "Vuelve a mostrar el QR (barra superior ▦ QR) para re-acoplar las tablets.",
                "Servidor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Reloading now finds no other active machine, so it re-enables the controls and hides
            ' the takeover button.
            Cargar()
        Catch ex As Exception
            MessageBox.Show(Me, "No se pudo tomar el servidor: " & ex.Message, "Servidor",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function IpLocal() As String
        Try
            For Each ip In System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName()).AddressList
                If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork AndAlso
                   Not System.Net.IPAddress.IsLoopback(ip) Then Return ip.ToString()
            Next
        Catch
        End Try
        Return "127.0.0.1"
    End Function

    Private Sub AbrirCola()
        ' The queue window opens modally over this form and is disposed when it closes.
        Using dlg As New frmColaImpresion()
            dlg.ShowDialog(Me)
        End Using
    End Sub

End Class
