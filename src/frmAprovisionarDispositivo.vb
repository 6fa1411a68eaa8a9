' Lets the operator manage the company's paired tablet devices: list them with their live
' connection state, show a pairing QR for the selected one, create new ones, revoke them, or order
' every connected tablet to close. On load the form shows the active server, fills the list and
' starts a 5-second timer that reloads it. CargarLista and MostrarQrSeleccion share
' _tokenQrActual, so a reload that reselects the same device does not redraw its QR. Company and
' terminal data come from the BDTools connection. The device and server tables go through the
' HubEmpresas connection string for "sociedades".
Imports iTextSharp.text.pdf.qrcode
Imports Newtonsoft.Json

Public Class frmAprovisionarDispositivo
    Inherits Form

    ''' <summary>
    ''' Company id read once in the constructor; it filters the list and is stored on new devices.
    ''' An empty value blocks device creation.
    ''' </summary>
    Private ReadOnly _rucEmpresa As String
    Private ReadOnly _lst As New ListView
    Private ReadOnly _pic As New PictureBox
    Private ReadOnly _lblServidor As New Label
    Private ReadOnly _txtPayload As New TextBox
    Private ReadOnly _lblSel As New Label
    Private ReadOnly _timer As New Timer
    ''' <summary>
    ''' Token whose QR is currently drawn, or empty before the first selection; also the fallback
    ''' selection to restore when nothing is selected.
    ''' </summary>
    Private _tokenQrActual As String = ""
    ''' <summary>
    ''' Re-entrancy guard so a timer tick arriving during a reload, or any nested call, skips
    ''' instead of rebuilding the list twice.
    ''' </summary>
    Private _refrescando As Boolean = False

    Public Sub New()
        _rucEmpresa = LeerRucEmpresa()
        Construir()
    End Sub

    Private Function Cs() As String
        Return HubEmpresas.CsPara("sociedades")
    End Function

    ''' <summary>
    ''' Takes the id of the first row of tbl_empresa; a missing row, a null value or any database
    ''' error all yield an empty string.
    ''' </summary>
    Private Function LeerRucEmpresa() As String
        Try
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT id FROM tbl_empresa LIMIT 1", BDTools.cnMySQL)
                Dim v = cmd.ExecuteScalar()
                Return If(v Is Nothing OrElse IsDBNull(v), "", v.ToString().Trim())
            End Using
        Catch
            Return ""
        End Try
    End Function

#Region "Interfaz"

    ''' <summary>
    ''' Builds the whole UI in code and wires handlers; the Load handler defers the first database
    ''' reads until the form is shown.
    ''' </summary>
    Private Sub Construir()
        Text = "Dispositivos APK — emparejamiento por QR"
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(860, 540)
        MinimumSize = New Size(760, 480)
        Font = New Font("Segoe UI", 9.0!)

        Dim ts As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .ImageScalingSize = New Size(20, 20)}
        Dim bNuevo As New ToolStripButton("➕ Nuevo dispositivo") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim bQr As New ToolStripButton("📲 QR de instalación") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim bRevocar As New ToolStripButton("🚫 Revocar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim bDesconectarTodos As New ToolStripButton("🔌 Desconectar todos") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim bRefrescar As New ToolStripButton("↻ Refrescar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim bCerrar As New ToolStripButton("✖ Cerrar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .Alignment = ToolStripItemAlignment.Right}
        ts.Items.AddRange(New ToolStripItem() {bNuevo, bQr, bRevocar, bDesconectarTodos, bRefrescar, bCerrar})
        AddHandler bNuevo.Click, AddressOf NuevoDispositivo
        AddHandler bQr.Click, AddressOf MostrarQrInstalacion
        AddHandler bRevocar.Click, AddressOf RevocarSeleccion
        AddHandler bDesconectarTodos.Click, AddressOf DesconectarTodos
        AddHandler bRefrescar.Click, Sub() CargarLista()
        AddHandler bCerrar.Click, Sub() Close()

        ' Lista (izquierda)
        _lst.View = View.Details
        _lst.FullRowSelect = True
        _lst.HideSelection = False
        _lst.MultiSelect = False
        _lst.Dock = DockStyle.Fill
        _lst.Columns.Add("Dispositivo", 140)
        _lst.Columns.Add("Conexión", 110)
        _lst.Columns.Add("Actividad", 160)
        _lst.Columns.Add("Modo", 80)
        _lst.Columns.Add("Term.", 45)
        _lst.Columns.Add("Último uso", 90)
        _lst.Columns.Add("IP", 100)
        _lst.Columns.Add("Estado", 70)
        AddHandler _lst.SelectedIndexChanged, AddressOf MostrarQrSeleccion

        ' Panel QR (derecha)
        Dim panQr As New Panel With {.Dock = DockStyle.Right, .Width = 320, .Padding = New Padding(14)}
        _lblServidor.Dock = DockStyle.Top
        _lblServidor.Height = 46
        _lblServidor.ForeColor = Color.FromArgb(90, 90, 90)
        _lblSel.Dock = DockStyle.Top
        _lblSel.Height = 24
        _lblSel.Font = New Font("Segoe UI", 10.0!, FontStyle.Bold)
        _pic.Dock = DockStyle.Top
        _pic.Height = 250
        _pic.SizeMode = PictureBoxSizeMode.Zoom
        _pic.BackColor = Color.White
        Dim lblAyuda As New Label With {.Dock = DockStyle.Top, .Height = 34,
            .ForeColor = Color.FromArgb(90, 90, 90),
            .Text = "Escanéalo desde la app: Emparejar → Escanear QR."}
        _txtPayload.Dock = DockStyle.Top
        _txtPayload.Multiline = True
        _txtPayload.ReadOnly = True
        _txtPayload.Height = 60
        _txtPayload.ScrollBars = ScrollBars.Vertical
        _txtPayload.Font = New Font("Consolas", 8.0!)
        ' Top-docked controls stack in reverse of the order they are added, so the visual order
        ' top to bottom is server label, device name, QR, help text, payload box.
        panQr.Controls.Add(_txtPayload)
        panQr.Controls.Add(lblAyuda)
        panQr.Controls.Add(_pic)
        panQr.Controls.Add(_lblSel)
        panQr.Controls.Add(_lblServidor)

        Dim panCentro As New Panel With {.Dock = DockStyle.Fill}
        panCentro.Controls.Add(_lst)
        ' panQr is added after the list so it docks right first and the list fills whatever width
        ' is left; the toolstrip below is added last for the same reason and takes the top strip.
        panCentro.Controls.Add(panQr)

        Controls.Add(panCentro)
        Controls.Add(ts)

        AddHandler Load, Sub()
                             MostrarServidor()
                             CargarLista()
                             _timer.Interval = 5000 ' refresco para ver conexión/actividad en vivo
                             _timer.Start()
                         End Sub
        ' Every tick goes through CargarLista, so the _refrescando guard also covers overlapping
        ' ticks; the timer is stopped when the form closes.
        AddHandler _timer.Tick, Sub() CargarLista()
        AddHandler FormClosed, Sub() _timer.Stop()
    End Sub

    Private Function ServidorUrl() As String
        Try
            Dim dt = HubEmpresas.Consultar(Cs(), "SELECT IFNULL(ip_lan,'') ip, puerto FROM tbl_servidor_impresion WHERE activo=1 AND IFNULL(ip_lan,'')<>'' LIMIT 1")
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim ip = Convert.ToString(dt.Rows(0)("ip")).Trim()
                Dim puerto = Convert.ToInt32(dt.Rows(0)("puerto"))
                If ip.Length > 0 Then Return "http://" & ip & ":" & puerto
            End If
        Catch
        End Try
        Return ""
    End Function

    ' URL del servidor vista desde fuera, si está configurada.
    Private Function ServidorUrlExterna() As String
        Try
            Dim v = HubEmpresas.Escalar(Cs(), "SELECT IFNULL(url_externa,'') FROM tbl_servidor_impresion WHERE activo=1 LIMIT 1")
            ' An empty result covers no active row, a null column and, through the Catch, any
            ' query failure.
            Return If(v Is Nothing OrElse IsDBNull(v), "", Convert.ToString(v).Trim())
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The label turns red with a hint when no server is active; otherwise it turns green and shows
    ''' the LAN URL, the external URL if there is one, and the company id.
    ''' </summary>
    Private Sub MostrarServidor()
        Dim url = ServidorUrl()
        If url = "" Then
            _lblServidor.ForeColor = Color.FromArgb(190, 70, 70)
            _lblServidor.Text = "No hay servidor activo. Actívalo en «Servidor de impresión / API» y vuelve."
        Else
            _lblServidor.ForeColor = Color.FromArgb(60, 120, 60)
            Dim ext = ServidorUrlExterna()
            _lblServidor.Text = "Servidor: " & url & If(ext.Length > 0, "   ·   Externa: " & ext, "") & "   ·   Empresa: " & _rucEmpresa
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from tbl_api_dispositivos. Devices that have been used come first, most
    ''' recent first; never-used ones follow, newest created first. The window title shows how many
    ''' devices are online.
    ''' </summary>
    Private Sub CargarLista()
        If _refrescando Then Exit Sub
        _refrescando = True
        Try
            ' Preservar la fila seleccionada entre refrescos.
            Dim tokenSel As String = If(_lst.SelectedItems.Count > 0, Convert.ToString(_lst.SelectedItems(0).Tag), _tokenQrActual)
            Dim dt = HubEmpresas.Consultar(Cs(),
                "SELECT token, nombre, modo, IFNULL(id_terminal,0) term, activo, " &
                "       IFNULL(DATE_FORMAT(ultimo_uso,'%d/%m %H:%i'),'—') uso, IFNULL(ultimo_ip,'') ip, " &
                "       IFNULL(ultima_actividad,'') actividad, " &
                "       IF(ultimo_uso IS NULL, -1, TIMESTAMPDIFF(SECOND, ultimo_uso, NOW())) seg " &
                "FROM tbl_api_dispositivos WHERE id_empresa=@e COLLATE utf8mb4_unicode_ci " &
                "ORDER BY (ultimo_uso IS NULL), ultimo_uso DESC, creado DESC",
                New MySql.Data.MySqlClient.MySqlParameter("@e", _rucEmpresa))
            _lst.BeginUpdate()
            Dim online As Integer = 0
            Try
                _lst.Items.Clear()
                For Each r As DataRow In dt.Rows
                    Dim activo As Boolean = Convert.ToInt32(r("activo")) = 1
                    Dim seg As Long = Convert.ToInt64(r("seg"))
                    Dim conexion As String, colorFila As Color
                    ' Connection state comes from seconds since last use (seg, -1 when never
                    ' used). For active devices, 0–90 means online and only these are counted,
                    ' 91–600 means recent, and anything over 600 means disconnected; e.g. seg=120
                    ' shows "Reciente". Revoked devices show a dash whatever their seg.
                    If Not activo Then
                        conexion = "—" : colorFila = Color.Gray
                    ElseIf seg < 0 Then
                        conexion = "Nunca conectó" : colorFila = Color.Gray
                    ElseIf seg <= 90 Then
                        conexion = "🟢 En línea" : colorFila = Color.FromArgb(30, 130, 60) : online += 1
                    ElseIf seg <= 600 Then
                        conexion = "🟡 Reciente" : colorFila = Color.FromArgb(150, 110, 20)
                    Else
                        conexion = "⚪ Desconectado" : colorFila = Color.FromArgb(120, 120, 120)
                    End If
                    Dim actividad As String = Convert.ToString(r("actividad"))
                    If actividad.Length = 0 Then actividad = "—"
                    Dim it As New ListViewItem(Convert.ToString(r("nombre")))
                    it.SubItems.Add(conexion)
                    it.SubItems.Add(actividad)
                    it.SubItems.Add(Convert.ToString(r("modo")))
                    it.SubItems.Add(Convert.ToString(r("term")))
                    it.SubItems.Add(Convert.ToString(r("uso")))
                    it.SubItems.Add(Convert.ToString(r("ip")))
                    it.SubItems.Add(If(activo, "Activo", "Revocado"))
                    ' The token is kept in Tag; selection restore, QR drawing and revocation all
                    ' identify the device by it.
                    it.Tag = Convert.ToString(r("token"))
                    it.ForeColor = colorFila
                    _lst.Items.Add(it)
                Next
            Finally
                _lst.EndUpdate()
            End Try
            ' Restaurar selección (o la primera si ya no está).
            Dim sel As ListViewItem = Nothing
            For Each it As ListViewItem In _lst.Items
                If Convert.ToString(it.Tag) = tokenSel Then sel = it : Exit For
            Next
            ' When the remembered device is no longer listed, the first row is selected instead;
            ' an empty list leaves nothing selected.
            If sel Is Nothing AndAlso _lst.Items.Count > 0 Then sel = _lst.Items(0)
            ' Setting Selected raises SelectedIndexChanged, so MostrarQrSeleccion runs on every
            ' reload. It only redraws when the token changed.
            If sel IsNot Nothing Then sel.Selected = True
            Text = "Dispositivos APK — " & online & " en línea"
        Catch ex As Exception
            EventLogHelper.LogError("frmAprovisionarDispositivo.CargarLista", ex)
        Finally
            _refrescando = False
        End Try
    End Sub

    Private Sub MostrarQrSeleccion(sender As Object, e As EventArgs)
        If _lst.SelectedItems.Count = 0 Then Exit Sub
        Dim token = Convert.ToString(_lst.SelectedItems(0).Tag)
        ' Skipping the redraw avoids regenerating the bitmap and rereading the server URLs every 5
        ' seconds.
        If token = _tokenQrActual Then Exit Sub ' ya pintado: no re-renderizar en los refrescos
        _tokenQrActual = token
        _lblSel.Text = _lst.SelectedItems(0).Text
        PintarQr(token)
    End Sub

    ''' <summary>
    ''' Builds the pairing payload as JSON with server, token and an empty lan, plus server_ext when
    ''' an external URL is set. It shows the payload as text and draws it as a 260-pixel QR.
    ''' </summary>
    Private Sub PintarQr(token As String)
        Dim url = ServidorUrl()
        ' The old image is captured before being replaced and disposed only after the PictureBox
        ' holds the new one, so the control never displays a disposed bitmap.
        Dim anterior = _pic.Image
        If url = "" Then
            _pic.Image = Nothing
            If anterior IsNot Nothing Then anterior.Dispose()
            _txtPayload.Text = ""
            Exit Sub
        End If
        ' Si hay URL externa (dispositivos fuera de la LAN) se incluye en el QR.
        Dim ext = ServidorUrlExterna()
        Dim payload = If(ext.Length > 0,
            JsonConvert.SerializeObject(New With {.server = url, .server_ext = ext, .token = token, .lan = ""}),
            JsonConvert.SerializeObject(New With {.server = url, .token = token, .lan = ""}))
        _txtPayload.Text = payload
        Try
            ' If encoding fails, the picture is cleared and the error logged; the payload text
            ' stays visible so it can still be copied by hand.
            _pic.Image = GenerarQr(payload, 260)
        Catch ex As Exception
            _pic.Image = Nothing
            EventLogHelper.LogError("frmAprovisionarDispositivo.PintarQr", ex)
        End Try
        If anterior IsNot Nothing Then anterior.Dispose()
    End Sub

    ''' <summary>
    ''' Copies the encoder's matrix into a bitmap pixel by pixel, mapping 0 to black and any other
    ''' value to white. The bitmap takes the matrix's own width and height, with ladoPx passed to
    ''' the encoder as the requested size.
    ''' </summary>
    Private Function GenerarQr(contenido As String, ladoPx As Integer) As Bitmap
        Dim bm As ByteMatrix = New QRCodeWriter().Encode(contenido, ladoPx, ladoPx)
        Dim w = bm.GetWidth(), h = bm.GetHeight()
        Dim bmp As New Bitmap(w, h)
        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                bmp.SetPixel(x, y, If(bm.Get(x, y) = 0, Color.Black, Color.White))
            Next
        Next
        Return bmp
    End Function

#End Region

#Region "Acciones"

    ''' <summary>
    ''' Warns with the current connection count from ApiServer, then hands the close order to
    ''' ApiServer.OrdenarCerrarTodos only after the user confirms.
    ''' </summary>
    Private Sub DesconectarTodos(sender As Object, e As EventArgs)
        Dim conectados = ApiServer.DispositivosConectados()
        Dim msg As String = If(conectados > 0,
            $"Se enviará la orden de cierre a {conectados} tablet(s) conectada(s). Dejarán de tomar pedidos.",
            "No hay tablets conectadas en este momento. La orden quedará lista para las que reconecten en los próximos minutos.")
        If MessageBox.Show(msg & vbCrLf & vbCrLf & "¿Continuar?", "Desconectar dispositivos",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub
        ApiServer.OrdenarCerrarTodos()
        MessageBox.Show("Orden enviada. Las tablets se cerrarán en su próximo latido (unos segundos).",
                        "Desconectar dispositivos", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Shows a modal dialog with a QR of the fixed download address and a clickable link to it. The
    ''' Using block disposes the dialog and its controls once it closes.
    ''' </summary>
    Private Sub MostrarQrInstalacion(sender As Object, e As EventArgs)
        Const urlApp As String = "https://descargas.example/app"

        Using dlg As New Form()
            dlg.Text = "Instalar la app — escanea con la cámara de la tablet"
            dlg.StartPosition = FormStartPosition.CenterParent
            dlg.FormBorderStyle = FormBorderStyle.FixedDialog
            dlg.MaximizeBox = False : dlg.MinimizeBox = False
            dlg.ClientSize = New Size(340, 400)

            Dim lbl As New Label With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter,
                .Text = "Escanea con la CÁMARA de la tablet" & vbCrLf & "para descargar e instalar la app"}
            Dim pic As New PictureBox With {.Dock = DockStyle.Top, .Height = 280, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.White}
            Try
                ' A failed encoding just leaves the picture empty; the link below still offers the
                ' address.
                pic.Image = GenerarQr(urlApp, 280)
            Catch
            End Try

            Dim lnk As New LinkLabel With {.Dock = DockStyle.Top, .Height = 30, .TextAlign = ContentAlignment.MiddleCenter, .Text = urlApp}
            AddHandler lnk.LinkClicked, Sub()
                                             Try
                                                 System.Diagnostics.Process.Start(urlApp)
                                             Catch ex As Exception
                                                 MessageBox.Show("No se pudo abrir el navegador: " & ex.Message, "Instalación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                             End Try
                                         End Sub

            Dim cerrar As New Button With {.Dock = DockStyle.Bottom, .Height = 40, .Text = "Cerrar"}
            AddHandler cerrar.Click, Sub() dlg.Close()

            ' Added in reverse of their visual order so the top-docked label, QR and link stack
            ' top to bottom; the close button docks at the bottom.
            dlg.Controls.Add(lnk) : dlg.Controls.Add(pic) : dlg.Controls.Add(lbl) : dlg.Controls.Add(cerrar)
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Needs an active server and a known company id before asking for a name. The default name
    ''' counts the current rows, e.g. 3 rows suggest "Tablet 4". Mode follows the company's
    ''' restaurant flag, and the device gets the default terminal and a fresh random token.
    ''' </summary>
    Private Sub NuevoDispositivo(sender As Object, e As EventArgs)
        If ServidorUrl() = "" Then
            MessageBox.Show("Primero activa el servidor de impresión / API en esta u otra máquina de la red.", "Sin servidor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If _rucEmpresa = "" Then
            MessageBox.Show("No se pudo determinar la empresa actual.", "Dispositivos", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim nombre = InputBox("Nombre del dispositivo (p. ej. «Tablet Mozo 1»):", "Nuevo dispositivo", "Tablet " & (_lst.Items.Count + 1))
        If String.IsNullOrWhiteSpace(nombre) Then Exit Sub

        Dim modo = If(EsRestaurante(), "RESTAURANTE", "RETAIL")
        Dim terminal = TerminalPorDefecto()
        Dim token = NuevoToken()
        Try
            HubEmpresas.EjecutarNoQuery(Cs(),
                "INSERT INTO tbl_api_dispositivos (token, nombre, id_empresa, id_terminal, modo, activo, creado_por) " &
                "VALUES (@tok,@nom,@emp,@term,@modo,1,@por)",
                New MySql.Data.MySqlClient.MySqlParameter("@tok", token),
                New MySql.Data.MySqlClient.MySqlParameter("@nom", nombre.Trim()),
                New MySql.Data.MySqlClient.MySqlParameter("@emp", _rucEmpresa),
                New MySql.Data.MySqlClient.MySqlParameter("@term", terminal),
                New MySql.Data.MySqlClient.MySqlParameter("@modo", modo),
                New MySql.Data.MySqlClient.MySqlParameter("@por", IdentidadSesion.UsuarioActual))
            ' After reloading, selecting the new token's row deselects the previous one, since
            ' MultiSelect is off. The selection change then draws the new device's QR for pairing.
            CargarLista()
            For Each it As ListViewItem In _lst.Items
                If Convert.ToString(it.Tag) = token Then it.Selected = True : Exit For
            Next
            MessageBox.Show("Dispositivo creado. Escanea el QR desde la app para emparejarlo.", "Dispositivos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("No se pudo crear el dispositivo: " & ex.Message, "Dispositivos", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Revocation sets activo=0 rather than deleting. The row stays listed, shown as "Revocado" in
    ''' gray.
    ''' </summary>
    Private Sub RevocarSeleccion(sender As Object, e As EventArgs)
        If _lst.SelectedItems.Count = 0 Then Exit Sub
        Dim token = Convert.ToString(_lst.SelectedItems(0).Tag)
        Dim nombre = _lst.SelectedItems(0).Text
        If MessageBox.Show("¿Revocar «" & nombre & "»? La tablet dejará de tener acceso de inmediato.", "Revocar dispositivo", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub
        Try
            HubEmpresas.EjecutarNoQuery(Cs(), "UPDATE tbl_api_dispositivos SET activo=0 WHERE token=@t", New MySql.Data.MySqlClient.MySqlParameter("@t", token))
            CargarLista()
        Catch ex As Exception
            MessageBox.Show("No se pudo revocar: " & ex.Message, "Dispositivos", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Apoyo"

    ''' <summary>
    ''' Reads the first company row's restaurant flag; a database error falls back to True, i.e.
    ''' restaurant mode.
    ''' </summary>
    Private Function EsRestaurante() As Boolean
        Try
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT IFNULL(Restaurante,0) FROM tbl_empresa LIMIT 1", BDTools.cnMySQL)
                Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
            End Using
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Picks the lowest-id terminal with tipdoc 'PD'; no such row, a null id or an error all fall
    ''' back to terminal 1.
    ''' </summary>
    Private Function TerminalPorDefecto() As Integer
        Try
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT id FROM tbl_terminales WHERE tipdoc='PD' ORDER BY id LIMIT 1", BDTools.cnMySQL)
                Dim v = cmd.ExecuteScalar()
                If v IsNot Nothing AndAlso Not IsDBNull(v) Then Return Convert.ToInt32(v)
            End Using
        Catch
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Draws 32 cryptographically random bytes and writes each as two lowercase hex digits, giving
    ''' a 64-character token; e.g. a byte of 10 becomes "0a".
    ''' </summary>
    Private Function NuevoToken() As String
        Dim bytes(31) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(bytes)
        End Using
        Dim sb As New System.Text.StringBuilder(64)
        For Each b As Byte In bytes
            sb.Append(b.ToString("x2"))
        Next
        Return sb.ToString()
    End Function

#End Region

End Class
