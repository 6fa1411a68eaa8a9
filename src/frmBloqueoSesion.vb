' Shows a full-screen, topmost lock screen that stays up until a six-digit PIN is accepted or the
' user picks the username-and-password link. Construir builds a centered card holding a clock, PIN
' indicator dots, an error label and a 3×4 keypad, and Reubicar places them on load, on resize,
' when shown and on every clock tick. Keypad clicks and physical keys both go through Digitar,
' Retroceso and Limpiar, which edit the shared _pin string and repaint the dots. Reaching six
' digits calls ValidarPin, which asks AutorizacionService for the user tied to the PIN. Both ways
' out set _autorizado before Close, because OnFormClosing cancels any other close except an
' application exit or a Windows shutdown; the caller then reads DialogResult and
' UsuarioDesbloqueo.
Imports System.Drawing.Drawing2D

Public Class frmBloqueoSesion
    Inherits Form

    ''' <summary>
    ''' PIN length. It sets how many dots Dots_Paint draws, the cutoff in Digitar and the point at
    ''' which validation runs by itself. The Enter message in ProcessCmdKey writes "6" literally, so
    ''' that text must change along with this value.
    ''' </summary>
    Private Const LARGO_PIN As Integer = 6
    ''' <summary>
    ''' Card width. Every card child uses it for its width or for centering, including the logo, the
    ''' keypad panel and the gold strip.
    ''' </summary>
    Private Const CARD_W As Integer = 380

    ' ───────────────────────────────────────────────────────────────────────
    '   PALETA — estética Nano Invoice (navy + oro de la marca)
    ' ───────────────────────────────────────────────────────────────────────
    Private Shared ReadOnly C_FONDO1 As Color = Color.FromArgb(11, 16, 30)     ' navy profundo
    Private Shared ReadOnly C_FONDO2 As Color = Color.FromArgb(20, 27, 46)     ' navy medio
    Private Shared ReadOnly C_TARJETA As Color = Color.FromArgb(24, 31, 51)    ' superficie tarjeta
    Private Shared ReadOnly C_ORO As Color = Color.FromArgb(231, 180, 76)      ' oro RalraLio
    Private Shared ReadOnly C_TEXTO As Color = Color.White
    Private Shared ReadOnly C_TENUE As Color = Color.FromArgb(150, 160, 182)
    Private Shared ReadOnly C_TECLA As Color = Color.FromArgb(35, 44, 66)
    Private Shared ReadOnly C_TECLA_HOVER As Color = Color.FromArgb(48, 60, 88)
    Private Shared ReadOnly C_ROJO As Color = Color.FromArgb(235, 110, 110)

    ' ───────────────────────────────────────────────────────────────────────
    '   Controles
    ' ───────────────────────────────────────────────────────────────────────
    Private ReadOnly _card As New Panel
    Private ReadOnly _dots As New Panel
    Private ReadOnly _lblError As New Label
    Private ReadOnly _lblReloj As New Label
    Private ReadOnly _lblFecha As New Label
    Private WithEvents _reloj As New Timer

    ''' <summary>
    ''' Digits typed so far, from 0 to LARGO_PIN characters. ValidarPin empties it after a failed
    ''' attempt.
    ''' </summary>
    Private _pin As String = ""
    ''' <summary>
    ''' Close gate read by OnFormClosing. It is set only by a successful ValidarPin and by
    ''' UsarLoginClasico.
    ''' </summary>
    Private _autorizado As Boolean = False
    ''' <summary>
    ''' Holds the user name after a PIN unlock. UsarLoginClasico resets it to empty so the caller
    ''' can tell the two exits apart.
    ''' </summary>
    Private _usuarioDesbloqueo As String = ""

    ''' <summary>Usuario del NI que desbloqueó con su PIN. Vacío si entró por login clásico.</summary>
    Public ReadOnly Property UsuarioDesbloqueo As String
        Get
            Return _usuarioDesbloqueo
        End Get
    End Property

    ''' <summary>
    ''' No border, maximized, topmost, no taskbar button and no control box, so the form covers the
    ''' screen and offers no window buttons. Double buffering keeps the full-screen gradient from
    ''' flickering on repaint.
    ''' </summary>
    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        WindowState = FormWindowState.Maximized
        StartPosition = FormStartPosition.CenterScreen
        TopMost = True
        ShowInTaskbar = False
        ControlBox = False
        KeyPreview = True
        DoubleBuffered = True
        BackColor = C_FONDO1
        Text = "Nano Invoice"
        Construir()
    End Sub

    ' ───────────────────────────────────────────────────────────────────────
    '   FONDO — degradado diagonal + resplandor suave centrado
    ' ───────────────────────────────────────────────────────────────────────
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        ' Diagonal gradient at 60 degrees across the whole client area, painted before any child
        ' control.
        Using br As New LinearGradientBrush(ClientRectangle, C_FONDO1, C_FONDO2, 60.0F)
            e.Graphics.FillRectangle(br, ClientRectangle)
        End Using
        ' Resplandor (se recalcula con el tamaño del formulario)
        Try
            ' The glow is a circle of radius 520 around the client center. At 1920×1080 the center
            ' is (960,540) and the bounding box starts at (440,20) with side 1040.
            Dim cx As Integer = ClientSize.Width \ 2
            Dim cy As Integer = ClientSize.Height \ 2
            Dim r As Integer = 520
            Using path As New GraphicsPath
                path.AddEllipse(cx - r, cy - r, r * 2, r * 2)
                ' The path brush fades from a translucent tint (alpha 60) at the center to full
                ' transparency at the rim. The empty Catch keeps a failure in this step from
                ' breaking background painting.
                Using pgb As New PathGradientBrush(path)
                    pgb.CenterColor = Color.FromArgb(60, 46, 60, 100) ' tinte navy suave
                    pgb.SurroundColors = {Color.FromArgb(0, C_FONDO1)}
                    e.Graphics.FillPath(pgb, path)
                End Using
            End Using
        Catch
        End Try
    End Sub

    ' ───────────────────────────────────────────────────────────────────────
    '   CONSTRUCCIÓN
    ' ───────────────────────────────────────────────────────────────────────
    Private Sub Construir()
        ' Reloj (fuera de la tarjeta, arriba derecha)
        _lblReloj.Font = New Font("Segoe UI Semilight", 30.0F)
        ' The clock and date labels belong to the form, not the card. AutoSize makes their width
        ' follow the text, which Reubicar uses to right-align them.
        _lblReloj.ForeColor = C_TEXTO
        _lblReloj.AutoSize = True
        _lblReloj.BackColor = Color.Transparent
        _lblFecha.Font = New Font("Segoe UI", 10.5F)
        _lblFecha.ForeColor = C_TENUE
        _lblFecha.AutoSize = True
        _lblFecha.BackColor = Color.Transparent
        Controls.Add(_lblReloj)
        Controls.Add(_lblFecha)

        ' Tarjeta central
        _card.Size = New Size(CARD_W, 612)
        _card.BackColor = C_TARJETA
        ' Card_Paint also sets the card's Region, which clips the card and its children to the
        ' rounded shape.
        AddHandler _card.Paint, AddressOf Card_Paint

        ' Logo de la empresa (carpeta Logos) o candado de respaldo
        Dim pic As Control = CargarLogo(CARD_W)

        Dim lblEmpresa As New Label With {
            .Text = "Nano Invoice",
            .Font = New Font("Segoe UI", 21.0F, FontStyle.Bold),
            .ForeColor = C_TEXTO,
            .AutoSize = False,
            .BackColor = Color.Transparent,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Visible = False,
            .Size = New Size(CARD_W, 34),
            .Location = New Point(0, 112)
        }
        Dim lblTag As New Label With {
            .Text = "PUNTO DE VENTA INTELIGENTE",
            .Font = New Font("Segoe UI", 8.0F, FontStyle.Bold),
            .ForeColor = C_ORO,
            .AutoSize = False,
            .BackColor = Color.Transparent,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Size = New Size(CARD_W, 16),
            .Location = New Point(0, 148)
        }
        Dim lblHead As New Label With {
            .Text = "I N I C I A R   S E S I Ó N",
            .Font = New Font("Segoe UI", 8.0F, FontStyle.Bold),
            .ForeColor = C_TENUE,
            .AutoSize = False,
            .BackColor = Color.Transparent,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Size = New Size(CARD_W, 18),
            .Location = New Point(0, 188)
        }
        Dim lblPid As New Label With {
            .Text = "Ingresa tu PIN para continuar",
            .Font = New Font("Segoe UI", 12.5F, FontStyle.Regular),
            .ForeColor = C_TEXTO,
            .AutoSize = False,
            .BackColor = Color.Transparent,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Size = New Size(CARD_W, 26),
            .Location = New Point(0, 206)
        }

        ' Indicadores de PIN (bolitas dibujadas, no glifo de fuente)
        _dots.Size = New Size(CARD_W, 26)
        ' A 26-pixel strip at y 244 on which Dots_Paint draws the indicators. Each PIN change
        ' calls Invalidate on it to repaint them.
        _dots.Location = New Point(0, 244)
        _dots.BackColor = Color.Transparent
        AddHandler _dots.Paint, AddressOf Dots_Paint

        ' Starts empty. Digitar and Limpiar clear it; ValidarPin and the Enter key fill it.
        _lblError.Text = ""
        _lblError.Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)
        _lblError.ForeColor = C_ROJO
        _lblError.AutoSize = False
        _lblError.BackColor = Color.Transparent
        _lblError.TextAlign = ContentAlignment.MiddleCenter
        _lblError.Size = New Size(CARD_W, 18)
        _lblError.Location = New Point(0, 274)

        ' Teclado numérico
        Dim panTeclas As New Panel With {
            .Size = New Size(CARD_W, 300),
            .Location = New Point(0, 296),
            .BackColor = Color.Transparent
        }
        ' The keypad grid is 290 pixels tall, so it fits inside this 300-pixel panel at y 296 and
        ' ends at 586.
        panTeclas.Controls.Add(ConstruirTeclado())

        ' Salida hacia el login clásico (usuario + contraseña)
        Dim linkLogin As New LinkLabel With {
            .Text = "Ingresar con usuario y contraseña",
            .Font = New Font("Segoe UI", 8.5F),
            .LinkColor = C_TENUE,
            .ActiveLinkColor = C_ORO,
            .AutoSize = False,
            .BackColor = Color.Transparent,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Size = New Size(CARD_W, 20),
            .Location = New Point(0, 588)
        }
        ' The link is the only on-screen exit other than a valid PIN.
        AddHandler linkLogin.LinkClicked, AddressOf UsarLoginClasico

        ' The AddRange order sets the z-order, with earlier entries in front. linkLogin comes
        ' before panTeclas, so the link stays clickable where their bounds overlap (y 588–596).
        _card.Controls.AddRange(New Control() {pic, lblEmpresa, lblTag, lblHead, lblPid, _dots, _lblError, linkLogin, panTeclas})
        Controls.Add(_card)

        ' Aviso: la impresión y las tablets siguen activas durante el bloqueo
        Dim lblAviso As New Label With {
            .Text = "La impresión de comandas y la atención a las tablets siguen funcionando.",
            .Font = New Font("Segoe UI", 9.0F),
            .ForeColor = Color.FromArgb(110, 118, 138),
            .AutoSize = False,
            .BackColor = Color.Transparent,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Dock = DockStyle.Bottom,
            .Height = 40
        }
        ' A notice only. Nothing on this form stops or starts any printing or tablet service.
        Controls.Add(lblAviso)
        lblAviso.BringToFront()

        ' Pie: sitio web en paleta oro de la marca, centrado
        Dim lblWeb As New Label With {
            .Text = "puntoventa.example",
            .Font = New Font("Segoe UI Semibold", 11.0F, FontStyle.Bold),
            .ForeColor = C_ORO,
            .AutoSize = False,
            .BackColor = Color.Transparent,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Dock = DockStyle.Bottom,
            .Height = 26
        }
        Controls.Add(lblWeb)

        ' One-second interval. Each tick refreshes the clock text and repeats the layout.
        _reloj.Interval = 1000
        _reloj.Start()

        ' Shown runs Reubicar once more after the maximized window reaches its final size; Resize
        ' covers later size changes.
        AddHandler Load, AddressOf frmBloqueoSesion_Load
        AddHandler Resize, AddressOf Reubicar
        AddHandler Shown, AddressOf Reubicar
    End Sub

    ''' <summary>Tarjeta redondeada con borde sutil y franja superior dorada.</summary>
    Private Sub Card_Paint(sender As Object, e As PaintEventArgs)
        ' The rectangle is one pixel smaller than the card so the 1-pixel border falls inside the
        ' bounds instead of being clipped.
        Dim rc As New Rectangle(0, 0, _card.Width - 1, _card.Height - 1)
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Using path As GraphicsPath = RectRedondeado(rc, 18)
            ' The Region is rebuilt on every paint from the same radius-18 path; the path itself
            ' is disposed after the border is drawn.
            _card.Region = New Region(path)
            Using brBorde As New Pen(Color.FromArgb(60, 255, 255, 255), 1.0F)
                e.Graphics.DrawPath(brBorde, path)
            End Using
        End Using
        ' Franja superior dorada
        Using brOro As New SolidBrush(C_ORO)
            ' Gold strip 3 pixels tall, inset 24 pixels on each side. With width 380 it runs from
            ' x 24 to x 356, a width of 332.
            e.Graphics.FillRectangle(brOro, 24, 0, _card.Width - 48, 3)
        End Using
    End Sub

    ''' <summary>Dibuja los 6 indicadores del PIN: relleno (oro) los ya digitados.</summary>
    Private Sub Dots_Paint(sender As Object, e As PaintEventArgs)
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Dim d As Integer = 16
        Dim gap As Integer = 16
        ' Total row width is 6 dots of 16 plus 5 gaps of 16, which is 176. With a 380 strip, x0 =
        ' 102 and y0 = (26−16)\2 = 5, so dot i starts at 102 + 32·i.
        Dim ancho As Integer = LARGO_PIN * d + (LARGO_PIN - 1) * gap
        Dim x0 As Integer = (_dots.Width - ancho) \ 2
        Dim y0 As Integer = (_dots.Height - d) \ 2
        For i As Integer = 0 To LARGO_PIN - 1
            Dim rc As New Rectangle(x0 + i * (d + gap), y0, d, d)
            ' Dots with an index below the typed length are filled gold; the rest are drawn as
            ' grey outlines.
            If i < _pin.Length Then
                Using br As New SolidBrush(C_ORO)
                    e.Graphics.FillEllipse(br, rc)
                End Using
            Else
                Using p As New Pen(Color.FromArgb(90, 100, 122), 2.0F)
                    e.Graphics.DrawEllipse(p, rc)
                End Using
            End If
        Next
    End Sub

    ''' <summary>Teclado numérico 3×4 con teclas redondeadas y efecto hover.</summary>
    Private Function ConstruirTeclado() As Control
        ' The grid measures 3 keys of 90 plus 2 gaps of 14 (298 wide) by 4 keys of 62 plus 3 gaps
        ' of 14 (290 tall). It is centered in the card at x (380−298)\2 = 41.
        Dim gp As New TableLayoutPanel With {
            .ColumnCount = 3,
            .RowCount = 4,
            .BackColor = Color.Transparent,
            .Width = 90 * 3 + 14 * 2,
            .Height = 62 * 4 + 14 * 3
        }
        gp.Location = New Point((CARD_W - gp.Width) \ 2, 0)
        For c As Integer = 0 To 2
            ' The first two columns are 104 wide (key plus gap) and the last is 90, matching each
            ' button's 14-pixel right and bottom margin. The rows follow the same rule: 76, 76,
            ' 76, then 62.
            gp.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90 + If(c = 2, 0, 14)))
        Next
        For r As Integer = 0 To 3
            gp.RowStyles.Add(New RowStyle(SizeType.Absolute, 62 + If(r = 3, 0, 14)))
        Next

        ' Labels are read row by row through idx, so the bottom row becomes C, 0 and backspace.
        Dim labels As String() = {"1", "2", "3", "4", "5", "6", "7", "8", "9", "C", "0", "⌫"}
        Dim idx As Integer = 0
        For r As Integer = 0 To 3
            For c As Integer = 0 To 2
                Dim t As String = labels(idx)
                idx += 1
                Dim btn As New Button With {
                    .Text = t,
                    .Size = New Size(90, 62),
                    .Font = New Font("Segoe UI", 17.0F, FontStyle.Bold),
                    .ForeColor = C_TEXTO,
                    .BackColor = C_TECLA,
                    .FlatStyle = FlatStyle.Flat,
                    .Margin = New Padding(0, 0, 14, 14),
                    .TabStop = False,
                    .Cursor = Cursors.Hand
                }
                btn.FlatAppearance.BorderSize = 0
                btn.FlatAppearance.MouseOverBackColor = C_TECLA_HOVER
                btn.FlatAppearance.MouseDownBackColor = C_TECLA_HOVER
                ' Each key is clipped to a rectangle with corner radius 12, so the flat button
                ' draws with rounded corners.
                btn.Region = New Region(RectRedondeado(New Rectangle(0, 0, btn.Width, btn.Height), 12))
                If t = "⌫" Then
                    btn.ForeColor = C_TENUE
                    AddHandler btn.Click, Sub() Retroceso()
                ElseIf t = "C" Then
                    btn.ForeColor = C_TENUE
                    AddHandler btn.Click, Sub() Limpiar()
                Else
                    ' Each lambda captures this per-iteration copy, so every key sends its own
                    ' digit.
                    Dim digito As String = t
                    AddHandler btn.Click, Sub() Digitar(digito)
                End If
                gp.Controls.Add(btn, c, r)
            Next
        Next
        Return gp
    End Function

    ''' <summary>
    ''' Builds a closed rounded-rectangle path from four arcs of diameter 2×radio: top-left from
    ''' 180°, top-right from 270°, bottom-right from 0° and bottom-left from 90°. CloseFigure joins
    ''' them with straight edges. The rectangle must be at least 2×radio wide and tall for the arcs
    ''' not to overlap.
    ''' </summary>
    Private Shared Function RectRedondeado(r As Rectangle, radio As Integer) As GraphicsPath
        Dim path As New GraphicsPath
        Dim d As Integer = radio * 2
        path.AddArc(r.X, r.Y, d, d, 180, 90)
        path.AddArc(r.Right - d, r.Y, d, d, 270, 90)
        path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
        path.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
        path.CloseFigure()
        Return path
    End Function

    ' ───────────────────────────────────────────────────────────────────────
    '   LAYOUT Y RELOJ
    ' ───────────────────────────────────────────────────────────────────────
    Private Sub Reubicar(sender As Object, e As EventArgs)
        ' Centra la tarjeta
        _card.Location = New Point((ClientSize.Width - _card.Width) \ 2, Math.Max(10, (ClientSize.Height - _card.Height) \ 2))
        ' Reloj arriba derecha
        _lblReloj.Location = New Point(ClientSize.Width - _lblReloj.Width - 40, 34)
        _lblFecha.Location = New Point(ClientSize.Width - _lblFecha.Width - 40, 82)
        ' Redibuja el fondo al nuevo tamaño
        Invalidate()
    End Sub

    Private Sub frmBloqueoSesion_Load(sender As Object, e As EventArgs)
        ActualizarReloj()
        Reubicar(Me, EventArgs.Empty)
        ' Leaves no keypad button focused. Keys are handled in ProcessCmdKey either way.
        ActiveControl = Nothing
    End Sub

    Private Sub reloj_Tick(sender As Object, e As EventArgs) Handles _reloj.Tick
        ActualizarReloj()
    End Sub

    Private Sub ActualizarReloj()
        Dim ahora As DateTime = DateTime.Now
        ' 24-hour time, hours and minutes only.
        _lblReloj.Text = ahora.ToString("HH:mm")
        ' Weekday, day and month name in the current culture with a literal "de". ToTitleCase then
        ' capitalizes every word, so the literal also shows as "De".
        _lblFecha.Text = Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(ahora.ToString("dddd, dd 'de' MMMM"))
        Reubicar(Me, EventArgs.Empty)
    End Sub

    ' ───────────────────────────────────────────────────────────────────────
    '   LÓGICA DEL PIN
    ' ───────────────────────────────────────────────────────────────────────
    Private Sub Digitar(d As String)
        ' Input past six digits is ignored. Any new digit clears the previous error.
        If _pin.Length >= LARGO_PIN Then Return
        _lblError.Text = ""
        _pin &= d
        _dots.Invalidate()
        ' Validation starts at the sixth digit without Enter. After a failure ValidarPin empties
        ' _pin, so a full PIN remains only when the form closes.
        If _pin.Length = LARGO_PIN Then ValidarPin()
    End Sub

    Private Sub Retroceso()
        If _pin.Length > 0 Then
            ' Drops only the last digit. Unlike Limpiar, it leaves the error text showing.
            _pin = _pin.Substring(0, _pin.Length - 1)
            _dots.Invalidate()
        End If
    End Sub

    Private Sub Limpiar()
        _pin = ""
        _lblError.Text = ""
        _dots.Invalidate()
    End Sub

    ''' <summary>Permite usar el teclado físico: 0-9, Retroceso, Supr (borrar), Enter para validar.</summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' keyData includes modifier bits, so combinations such as Shift plus a digit match no case
        ' and go to the base handler. Returning True marks a key as consumed.
        Select Case keyData
            Case Keys.D0, Keys.NumPad0 : Digitar("0") : Return True
            Case Keys.D1, Keys.NumPad1 : Digitar("1") : Return True
            Case Keys.D2, Keys.NumPad2 : Digitar("2") : Return True
            Case Keys.D3, Keys.NumPad3 : Digitar("3") : Return True
            Case Keys.D4, Keys.NumPad4 : Digitar("4") : Return True
            Case Keys.D5, Keys.NumPad5 : Digitar("5") : Return True
            Case Keys.D6, Keys.NumPad6 : Digitar("6") : Return True
            Case Keys.D7, Keys.NumPad7 : Digitar("7") : Return True
            Case Keys.D8, Keys.NumPad8 : Digitar("8") : Return True
            Case Keys.D9, Keys.NumPad9 : Digitar("9") : Return True
            Case Keys.Back : Retroceso() : Return True
            Case Keys.Delete : Limpiar() : Return True
            Case Keys.Enter
                ' A full PIN at this point is validated again. One to five digits shows the length
                ' message. An empty PIN does nothing, but Enter is still consumed.
                If _pin.Length = LARGO_PIN Then
                    ValidarPin()
                ElseIf _pin.Length > 0 Then
                    _lblError.Text = "El PIN es de 6 dígitos."
                End If
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub ValidarPin()
        Dim usuario As String = ""
        Try
            ' Any exception from the service leaves usuario empty, so it is treated as a wrong
            ' PIN.
            usuario = AutorizacionService.UsuarioDelPin(_pin)
        Catch
        End Try
        ' Any non-empty result counts as an unlock and is stored as the unlocking user.
        If usuario.Length > 0 Then
            _usuarioDesbloqueo = usuario
            ' The flag must be set before Close, or OnFormClosing would cancel it.
            _autorizado = True
            DialogResult = DialogResult.OK
            Close()
        Else
            ' On failure the whole PIN is discarded and the dots are repainted empty.
            _pin = ""
            _dots.Invalidate()
            _lblError.Text = "PIN incorrecto. Intenta de nuevo."
        End If
    End Sub

    ''' <summary>
    ''' Salida hacia el login clásico (usuario + contraseña).
    ''' Cierra el bloqueo con DialogResult.Cancel y SIN usuario de desbloqueo.
    ''' </summary>
    Private Sub UsarLoginClasico(sender As Object, e As LinkLabelLinkClickedEventArgs)
        _usuarioDesbloqueo = ""
        _autorizado = True
        ' Cancel, together with an empty UsuarioDesbloqueo, tells the caller to show the
        ' username-and-password login.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Logo de la empresa desde Logos\logonano_oscuro.png (respaldo logonano.png),
    ''' ajustado con Zoom dentro de la tarjeta. Si no hay archivo o falla la carga,
    ''' muestra un candado como respaldo.
    ''' </summary>
    Private Function CargarLogo(cardWidth As Integer) As Control
        Try
            Dim raizApp As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
            ' Looks for logonano_oscuro.png in the Logos folder next to the executable, then for
            ' logonano.png. If neither exists, the padlock label is used.
            Dim ruta As String = System.IO.Path.Combine(raizApp, "Logos", "logonano_oscuro.png")
            If Not System.IO.File.Exists(ruta) Then ruta = System.IO.Path.Combine(raizApp, "Logos", "logonano.png")
            If System.IO.File.Exists(ruta) Then
                ' With a card width of 380 the logo box is 316×84, centered at x 32 and placed at
                ' y 22.
                Dim logoW As Integer = cardWidth - 64   ' ancho seguro dentro de la tarjeta
                Dim logoH As Integer = 84
                Dim pic As New PictureBox With {
                    .Size = New Size(logoW, logoH),
                    .Location = New Point((cardWidth - logoW) \ 2, 22),
                    .SizeMode = PictureBoxSizeMode.Zoom,
                    .BackColor = Color.Transparent
                }
                ' Lee el archivo a memoria y copia la imagen para no dejar el archivo bloqueado
                Dim bytes() As Byte = System.IO.File.ReadAllBytes(ruta)
                Using ms As New System.IO.MemoryStream(bytes)
                    Using img As Image = Image.FromStream(ms)
                        ' Image.FromStream needs its stream to stay open for the image's lifetime.
                        ' The Bitmap copy lets both the stream and the source image be disposed,
                        ' and the file is never held open.
                        pic.Image = New Bitmap(img)
                    End Using
                End Using
                Return pic
            End If
        Catch
            ' se usa el respaldo
        End Try
        ' Returned when no logo file exists or when anything above throws.
        Return New Label With {
            .Text = "🔒",
            .Font = New Font("Segoe UI Emoji", 44.0F),
            .ForeColor = Color.Gainsboro,
            .AutoSize = False,
            .BackColor = Color.Transparent,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Size = New Size(cardWidth, 80),
            .Location = New Point(0, 28)
        }
    End Function

    ' ───────────────────────────────────────────────────────────────────────
    '   CIERRE
    ' ───────────────────────────────────────────────────────────────────────
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Any close without _autorizado is cancelled unless the application is exiting or Windows
        ' is shutting down. This covers Alt+F4 and closes requested by Task Manager.
        If Not _autorizado AndAlso e.CloseReason <> CloseReason.ApplicationExitCall AndAlso e.CloseReason <> CloseReason.WindowsShutDown Then
            e.Cancel = True
            Return
        End If
        Try
            ' Stops the clock so no further tick repeats the layout on a closing form. Any error
            ' while stopping is ignored so the close goes on.
            _reloj.Stop()
        Catch
        End Try
        MyBase.OnFormClosing(e)
    End Sub

End Class
