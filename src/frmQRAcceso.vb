' Shows two QR codes for setting up a tablet: one encodes a fixed app download address, and the
' other pairs the tablet with the active print server. The constructor reads the company id from
' the local tbl_empresa, then builds the controls. PintarAmbos draws both codes on Load and again
' after the device dialog closes. The pairing code needs an active server with a LAN IP
' (ServidorUrl) and a token from TokenParaAcoplar, and is drawn from a JSON payload through
' GenerarQr. Local company data is read through BDTools.cnMySQL, and the server and device tables
' through HubEmpresas with the "sociedades" connection.
Imports System.Text
Imports System.Windows.Forms
Imports Newtonsoft.Json

Partial Public Class frmQRAcceso
    Inherits Form

    ''' <summary>
    ''' This is read once in the constructor and is empty if the query fails or returns no row;
    ''' TokenParaAcoplar then returns "" and no pairing code is drawn.
    ''' </summary>
    Private ReadOnly _rucEmpresa As String

    Public Sub New()
        MyBase.New()
        _rucEmpresa = LeerRucEmpresa()
        Construir()
    End Sub

    Private Function Cs() As String
        Return HubEmpresas.CsPara("sociedades")
    End Function

    ''' <summary>True si existe al menos un servidor activo con IP LAN.</summary>
    Public Shared Function HayServidorActivo() As Boolean
        ' This is Shared, so it can be called without creating the form. A null, DBNull or blank
        ' ip, or any exception, counts as no server.
        Try
            Dim r = HubEmpresas.Escalar(HubEmpresas.CsPara("sociedades"),
                "SELECT IFNULL(ip_lan,'') FROM tbl_servidor_impresion WHERE activo=1 AND IFNULL(ip_lan,'')<>'' LIMIT 1")
            Return Not (r Is Nothing OrElse IsDBNull(r) OrElse Convert.ToString(r).Trim().Length = 0)
        Catch
            Return False
        End Try
    End Function

    Private Function LeerRucEmpresa() As String
        Try
            ' This reads the local company table through BDTools.cnMySQL, not through HubEmpresas.
            Using c As New MySql.Data.MySqlClient.MySqlCommand("SELECT id FROM tbl_empresa LIMIT 1", BDTools.cnMySQL)
                Dim r = c.ExecuteScalar()
                Return If(r Is Nothing OrElse IsDBNull(r), "", r.ToString().Trim())
            End Using
        Catch
            Return ""
        End Try
    End Function

    Private Function ServidorUrl() As String
        Try
            Dim dt = HubEmpresas.Consultar(Cs(), "SELECT IFNULL(ip_lan,'') ip, puerto FROM tbl_servidor_impresion WHERE activo=1 AND IFNULL(ip_lan,'')<>'' LIMIT 1")
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim ip As String = Convert.ToString(dt.Rows(0)("ip")).Trim()
                Dim puerto As Integer = Convert.ToInt32(dt.Rows(0)("puerto"))
                If ip.Length > 0 Then Return "http://" & ip & ":" & puerto
            End If
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>URL pública del servidor ('' si no tiene una configurada).</summary>
    Private Function ServidorUrlExterna() As String
        Try
            ' This only needs an active row, not one with ip_lan; a null column, DBNull or an
            ' error gives "".
            Dim r = HubEmpresas.Escalar(Cs(),
                "SELECT IFNULL(url_externa,'') FROM tbl_servidor_impresion WHERE activo=1 LIMIT 1")
            Return If(r Is Nothing OrElse IsDBNull(r), "", Convert.ToString(r).Trim())
        Catch
            Return ""
        End Try
    End Function

#Region "Construcción del formulario"

    Private Sub Construir()
        Me.Text = "Códigos QR — instalar y acoplar tablet"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.BackColor = Color.White
        Me.Font = New Font("Segoe UI", 9.0!)
        Me.ClientSize = New Size(700, 470)

        Dim azul As Color = Color.FromArgb(33, 73, 117)

        ' --- Banner superior ---
        Dim banner As New Panel With {.Dock = DockStyle.Top, .Height = 60, .BackColor = azul}
        ' The banner labels use fixed positions and sizes with AutoSize off, so their text does
        ' not resize the layout.
        banner.Controls.Add(New Label With {.Text = "Conectar una tablet", .ForeColor = Color.White,
            .AutoSize = False, .Font = New Font("Segoe UI", 14.0!, FontStyle.Bold),
            .Location = New Point(18, 10), .Size = New Size(500, 28)})
        banner.Controls.Add(New Label With {.Text = "1) Instala la app  ·  2) Acopla la tablet a este servidor",
            .ForeColor = Color.FromArgb(198, 214, 236), .AutoSize = False, .Font = New Font("Segoe UI Semibold", 9.5!),
            .Location = New Point(19, 38), .Size = New Size(560, 18)})
        Me.Controls.Add(banner)

        ' --- Área de tarjetas ---
        Dim body As New Panel With {.Dock = DockStyle.Fill, .Padding = New Padding(16)}
        Me.Controls.Add(body)
        ' The banner is brought in front of the filling body so it stays visible over the body's
        ' top; this is why the cards start at y 74, below the 60-pixel banner.
        banner.BringToFront()

        ' The install card gets the link label for the download address; the pairing card gets no
        ' link but the _lblAcoplar status label in the same spot at the bottom of the card.
        body.Controls.Add(TarjetaQr(New Point(16, 74), "📲  Instalar app",
            "Escanea con la CÁMARA de la tablet para descargar la app.", _picInstalar, _lblInstalarUrl, True))
        body.Controls.Add(TarjetaQr(New Point(354, 74), "🔗  Acoplar tablet",
            "En la app: Emparejar → Escanear QR. Queda ligada a este servidor.", _picAcoplar, Nothing, False, _lblAcoplar))

        ' --- Gestión ---
        Dim lnkGestion As New LinkLabel With {.Text = "Administrar dispositivos (revocar, renombrar, ver conexión)…",
            .AutoSize = True, .Location = New Point(18, 438), .LinkColor = azul}
        ' Both codes are redrawn after the dialog closes, even if opening it failed, so the
        ' pairing code reflects whichever token is the newest active one at that point.
        AddHandler lnkGestion.LinkClicked, Sub(s2, e2)
                                               Try
                                                   Using d As New frmAprovisionarDispositivo()
                                                       d.ShowDialog(Me)
                                                   End Using
                                               Catch
                                               End Try
                                               PintarAmbos()
                                           End Sub
        Me.Controls.Add(lnkGestion)
        lnkGestion.BringToFront()

        Dim btnCerrar As New Button With {.Text = "Cerrar", .Location = New Point(596, 430), .Size = New Size(88, 30),
            .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(240, 242, 245), .ForeColor = Color.FromArgb(90, 100, 112)}
        btnCerrar.FlatAppearance.BorderSize = 0
        AddHandler btnCerrar.Click, Sub(s2, e2) Me.Close()
        Me.Controls.Add(btnCerrar)
        ' The link and the close button are added straight to the form, so BringToFront keeps them
        ' above the body panel, which fills the client area.
        btnCerrar.BringToFront()

        ' Drawing is deferred to Load rather than done in the constructor, so any message box from
        ' PintarAmbos appears as the form opens.
        AddHandler Me.Load, Sub(s2, e2) PintarAmbos()
    End Sub

    ''' <summary>
    ''' The picture box and labels passed in are created by the caller; this function moves them
    ''' into a new card panel and styles them, so pic must not be Nothing. The link and the extra
    ''' label share the same bounds, so a card uses at most one of them.
    ''' </summary>
    Private Function TarjetaQr(pos As Point, titulo As String, ayuda As String, pic As PictureBox,
                               lnkUrl As LinkLabel, esInstalar As Boolean, Optional lblExtra As Label = Nothing) As Panel
        Dim p As New Panel With {.Location = pos, .Size = New Size(324, 350),
            .BackColor = Color.FromArgb(248, 249, 251), .BorderStyle = BorderStyle.FixedSingle}
        p.Controls.Add(New Label With {.Text = titulo, .Font = New Font("Segoe UI Semibold", 11.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(33, 73, 117), .AutoSize = False, .Location = New Point(14, 12), .Size = New Size(296, 26)})
        p.Controls.Add(New Label With {.Text = ayuda, .Font = New Font("Segoe UI", 8.5!),
            .ForeColor = Color.FromArgb(100, 108, 118), .AutoSize = False,
            .Location = New Point(14, 38), .Size = New Size(296, 32)})

        pic.SetBounds(42, 74, 240, 240)
        pic.SizeMode = PictureBoxSizeMode.Zoom
        pic.BackColor = Color.White
        pic.BorderStyle = BorderStyle.FixedSingle
        p.Controls.Add(pic)

        If lnkUrl IsNot Nothing Then
            lnkUrl.SetBounds(14, 320, 296, 22)
            lnkUrl.TextAlign = ContentAlignment.MiddleCenter
            lnkUrl.Font = New Font("Segoe UI", 8.5!)
            AddHandler lnkUrl.LinkClicked, Sub(s2, e2)
                                               ' Clicking opens the label's text through the shell;
                                               ' any failure is ignored.
                                               Try : Process.Start(lnkUrl.Text) : Catch : End Try
                                           End Sub
            p.Controls.Add(lnkUrl)
        End If

        If lblExtra IsNot Nothing Then
            lblExtra.SetBounds(14, 320, 296, 22)
            lblExtra.TextAlign = ContentAlignment.MiddleCenter
            lblExtra.Font = New Font("Segoe UI", 8.5!)
            lblExtra.ForeColor = Color.FromArgb(100, 108, 118)
            p.Controls.Add(lblExtra)
        End If
        Return p
    End Function

#End Region

#Region "QR"

    Private Sub PintarAmbos()
        ' Instalación: página pública de descarga de la app.
        Dim urlApp As String = "https://instalador.example/app"
        _lblInstalarUrl.Text = urlApp
        Try
            ' The install code is drawn before any server check, so it stays available even when
            ' pairing cannot be prepared.
            PonerImagen(_picInstalar, GenerarQr(urlApp, 240))
        Catch
        End Try

        ' Acople: sin servidor activo no hay acople posible, solo se puede instalar.
        Dim srv As String = ServidorUrl()
        ' Each failed pairing step clears the pairing image and explains the cause in _lblAcoplar.
        ' Without a server, this message box appears again on every redraw.
        If srv = "" Then
            PonerImagen(_picAcoplar, Nothing)
            _lblAcoplar.Text = "Activa el servidor de impresión / API para acoplar."
            MessageBox.Show(Me, "La app se instala desde instalador.example (QR de la izquierda)." & vbCrLf & vbCrLf &
                            "Para ACOPLAR la tablet a este servidor, activa el servidor de impresión / API y vuelve a abrir esta ventana.",
                            "Sin servidor para acoplar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim tok As String = TokenParaAcoplar()
        If tok = "" Then
            PonerImagen(_picAcoplar, Nothing)
            _lblAcoplar.Text = "No se pudo preparar el acoplamiento."
            Return
        End If

        ' Si el servidor tiene una URL pública, se incluye como "x" en el QR.
        Dim urlExt As String = ServidorUrlExterna()
        Dim payload As String
        If urlExt.Length > 0 Then
            payload = JsonConvert.SerializeObject(
                New With {.u = srv, .x = urlExt, .t = tok, .f = ""})
        Else
            payload = JsonConvert.SerializeObject(
                New With {.u = srv, .t = tok, .f = ""})
        End If
        Try
            ' If encoding fails, the previous image stays, but the label below still names the
            ' server.
            PonerImagen(_picAcoplar, GenerarQr(payload, 240))
        Catch
        End Try
        _lblAcoplar.Text = "Servidor " & srv
    End Sub

    ''' <summary>Devuelve un token de acoplamiento vigente de la empresa (tabla <c>tbl_api_dispositivos</c>).
    ''' Reusa el activo más reciente; si no hay, crea uno nuevo.</summary>
    Private Function TokenParaAcoplar() As String
        Try
            ' Without a company id, no token is looked up or created.
            If _rucEmpresa = "" Then Return ""
            ' Reusa un token activo de esta empresa.
            Dim r = HubEmpresas.Escalar(Cs(),
                "SELECT token FROM tbl_api_dispositivos WHERE id_empresa=@e COLLATE utf8mb4_unicode_ci AND activo=1 ORDER BY creado DESC LIMIT 1",
                New MySql.Data.MySqlClient.MySqlParameter("@e", _rucEmpresa))
            If r IsNot Nothing AndAlso Not IsDBNull(r) AndAlso Convert.ToString(r).Trim().Length > 0 Then
                Return Convert.ToString(r).Trim()
            End If
            ' Ninguno vigente → registra uno nuevo.
            Dim tok As String = NuevoToken()
            Dim modo As String = If(EsRestaurante(), "RESTAURANTE", "RETAIL")
            HubEmpresas.EjecutarNoQuery(Cs(),
                "INSERT INTO tbl_api_dispositivos (token, nombre, id_empresa, id_terminal, modo, activo, creado_por) " &
                "VALUES (@tok,@nom,@emp,@term,@modo,1,@por)",
                New MySql.Data.MySqlClient.MySqlParameter("@tok", tok),
                New MySql.Data.MySqlClient.MySqlParameter("@nom", "Tablet 1"),
                New MySql.Data.MySqlClient.MySqlParameter("@emp", _rucEmpresa),
                New MySql.Data.MySqlClient.MySqlParameter("@term", TerminalPorDefecto()),
                New MySql.Data.MySqlClient.MySqlParameter("@modo", modo),
                New MySql.Data.MySqlClient.MySqlParameter("@por", IdentidadSesion.UsuarioActual))
            Return tok
        Catch ex As Exception
            EventLogHelper.LogError("frmQRAcceso.TokenParaAcoplar", ex, Nothing)
            Return ""
        End Try
    End Function

    Private Function EsRestaurante() As Boolean
        Try
            Using c As New MySql.Data.MySqlClient.MySqlCommand("SELECT IFNULL(Restaurante,0) FROM tbl_empresa LIMIT 1", BDTools.cnMySQL)
                ' No row makes ExecuteScalar return Nothing, which converts to 0, so the result is
                ' False; a null column is turned into 0 by IFNULL.
                Return Convert.ToInt32(c.ExecuteScalar()) = 1
            End Using
        Catch
            ' On error the company is treated as a restaurant, so a new token gets mode
            ' RESTAURANTE.
            Return True
        End Try
    End Function

    Private Function TerminalPorDefecto() As Integer
        ' Primer terminal con tipdoc='PD'.
        Try
            Using c As New MySql.Data.MySqlClient.MySqlCommand("SELECT id FROM tbl_terminales WHERE tipdoc='PD' ORDER BY id LIMIT 1", BDTools.cnMySQL)
                Dim r = c.ExecuteScalar()
                If r IsNot Nothing AndAlso Not IsDBNull(r) Then Return Convert.ToInt32(r)
            End Using
        Catch
        End Try
        ' If there is no PD terminal, or the query fails, terminal 1 is used.
        Return 1
    End Function

    Private Function NuevoToken() As String
        ' The array bound 31 gives 32 bytes. Each byte becomes two lowercase hex digits (for
        ' example, 171 gives "ab"), so the token is always 64 characters long.
        Dim bytes(31) As Byte
        Dim sb As StringBuilder
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(bytes)
        End Using
        sb = New StringBuilder(64)
        For Each b As Byte In bytes
            sb.Append(b.ToString("x2"))
        Next
        Return sb.ToString()
    End Function

    Private Sub PonerImagen(pic As PictureBox, img As Image)
        Dim anterior As Image = pic.Image
        pic.Image = img
        ' The old image is disposed only after the picture box points to the new one, and not when
        ' the same instance is set again. Passing Nothing clears the box and disposes what it
        ' held.
        If anterior IsNot Nothing AndAlso anterior IsNot img Then anterior.Dispose()
    End Sub

    ''' <summary>
    ''' ladoPx is the size requested from the encoder for both sides; the bitmap takes the matrix's
    ''' actual width and height. Cells equal to 0 are painted black and all others white, one pixel
    ''' per cell. The caller owns the returned bitmap, which PonerImagen disposes when it is
    ''' replaced.
    ''' </summary>
    Private Function GenerarQr(contenido As String, ladoPx As Integer) As Bitmap
        Dim writer As New iTextSharp.text.pdf.qrcode.QRCodeWriter()
        Dim matriz As iTextSharp.text.pdf.qrcode.ByteMatrix = writer.Encode(contenido, ladoPx, ladoPx)
        Dim ancho As Integer = matriz.GetWidth()
        Dim alto As Integer = matriz.GetHeight()
        Dim bmp As New Bitmap(ancho, alto)
        For y As Integer = 0 To alto - 1
            For x As Integer = 0 To ancho - 1
                bmp.SetPixel(x, y, If(matriz.Get(x, y) = 0, Color.Black, Color.White))
            Next
        Next
        Return bmp
    End Function

#End Region

End Class
