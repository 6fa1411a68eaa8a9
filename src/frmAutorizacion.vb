Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Diálogo de autorización de operaciones sensibles: pide el PIN del supervisor y
''' lo valida con <see cref="AutorizacionService"/>.
'''
''' Teclado numérico grande en pantalla y visor de dígitos en puntos. La forma de uso
''' es clásica: solo si se confirma el PIN requerido, el llamador ejecuta la operación sensible.
'''
''' Devuelve el resultado en la propiedad <see cref="Autorizado"/> y, si el llamador
''' lo desea, captura también el supervisor y el motivo del rechazo para auditar.
''' </summary>
Public Class frmAutorizacion
    Inherits Form

#Region "Estado"

    Private Const MAX_INTENTOS As Integer = 3
    Private Const LARGO_MAX As Integer = 6

    Private ReadOnly _tipo As String
    Private _pin As String = ""
    Private _intentos As Integer = 0
    Private _lblPuntos As Label
    Private _lblAviso As Label
    Private _autorizado As Boolean = False
    Private _supervisor As String = ""
    Private _motivo As String = ""

#End Region

#Region "Constructor"

    ''' <param name="tipo">Tipo de acción (clave canónica de AutorizacionService).</param>
    ''' <param name="documento">Referencia del comprobante (opcional).</param>
    ''' <param name="detalle">Detalle breve de qué se autoriza (opcional).</param>
    Public Sub New(ByVal tipo As String, ByVal documento As String, ByVal detalle As String)
        _tipo = tipo
        ' documento and detalle must not be Nothing, because the layout calls Trim() on both.
        ArmarInterfaz(documento, detalle)
    End Sub

#End Region

#Region "Interfaz"

    ''' <summary>Arma la interfaz y la dimensiona al contenido real.</summary>
    Private Sub ArmarInterfaz(ByVal documento As String, ByVal detalle As String)
        Me.Text = "Autorización requerida"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.BackColor = Color.White
        Me.Font = New Drawing.Font("Segoe UI", 9.0F)
        ' KeyPreview lets the form's KeyDown see physical keys before the focused control does.
        Me.KeyPreview = True

        Dim y As Integer = 0
        ' Heights match the labels: with detail, that label ends at 53 + 26 = 79, plus 5 of
        ' padding gives 84. Without it, the document label ends at 34 + 17 = 51, plus padding
        ' gives 62.
        Dim altoContexto As Integer = If(detalle.Trim().Length > 0, 84, 62)

        ' ── Tarjeta de contexto ─────────────────────────────────────────────
        Dim contexto As New Panel With {
            .Left = 0, .Top = 0, .Width = 340, .Height = altoContexto,
            .BackColor = Color.FromArgb(255, 248, 230)}
        contexto.Controls.Add(New Label With {
            .Text = AutorizacionService.NombreDeAccion(_tipo),
            .Left = 16, .Top = 10, .Width = 308, .Height = 24,
            .ForeColor = Color.FromArgb(146, 90, 8),
            .Font = New Drawing.Font("Segoe UI Semibold", 12.0F, FontStyle.Regular)})
        contexto.Controls.Add(New Label With {
            .Text = If(documento.Trim().Length > 0, documento, "(sin documento)"),
            .Left = 16, .Top = 34, .Width = 308, .Height = 17,
            .ForeColor = Color.FromArgb(160, 120, 60),
            .Font = New Drawing.Font("Segoe UI", 8.5F)})
        If detalle.Trim().Length > 0 Then
            contexto.Controls.Add(New Label With {
                .Text = detalle,
                .Left = 16, .Top = 53, .Width = 308, .Height = 26,
                .ForeColor = Color.FromArgb(90, 60, 20),
                .Font = New Drawing.Font("Segoe UI", 9.5F)})
        End If
        Me.Controls.Add(contexto)
        y = altoContexto + 10

        ' ── Título del área de PIN ──────────────────────────────────────────
        Me.Controls.Add(New Label With {
            .Text = "PIN del supervisor",
            .Left = 0, .Top = y, .Width = 340, .Height = 18,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.FromArgb(107, 118, 132),
            .Font = New Drawing.Font("Segoe UI", 9.0F)})
        y += 20

        ' ── Visor de puntos ─────────────────────────────────────────────────
        _lblPuntos = New Label With {
            .Text = "",
            .Left = 0, .Top = y, .Width = 340, .Height = 34,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.FromArgb(13, 110, 106),
            .Font = New Drawing.Font("Segoe UI", 20.0F, FontStyle.Bold)}
        Me.Controls.Add(_lblPuntos)
        y += 36

        ' ── Aviso de error ───────────────────────────────────────────────────
        _lblAviso = New Label With {
            .Text = "",
            .Left = 8, .Top = y, .Width = 324, .Height = 22,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.FromArgb(192, 57, 43),
            .Font = New Drawing.Font("Segoe UI Semibold", 10.0F, FontStyle.Regular)}
        Me.Controls.Add(_lblAviso)
        y += 26

        ' ── Teclas: 3 columnas × 4 filas ────────────────────────────────────
        Dim lado As Integer = 76
        Dim gap As Integer = 8
        Dim stride As Integer = lado + gap
        Dim gridAncho As Integer = 3 * lado + 2 * gap
        ' 3 * 76 + 2 * 8 = 244, so x0 = (340 - 244) \ 2 = 48, which centres the grid.
        Dim x0 As Integer = (340 - gridAncho) \ 2
        Dim yfila As Integer = y

        ' Dígitos 1..9 y 0
        For n As Integer = 1 To 9
            ' Digits fill rows left to right: n = 5 gives row 1, column 1, the centre key.
            Dim fila As Integer = (n - 1) \ 3
            Dim col As Integer = (n - 1) Mod 3
            ' dig is declared inside the loop, so each lambda captures its own digit.
            Dim dig As String = n.ToString()
            Me.Controls.Add(Tecla(dig, x0 + col * stride, yfila + fila * stride, lado,
                                  Sub() Digito(dig)))
        Next
        ' The bottom row sits three strides below the first: 3 * 84 = 252.
        Dim yAbajo As Integer = yfila + 3 * stride
        Me.Controls.Add(Tecla("←", x0, yAbajo, lado, Sub() Borrar()))
        Me.Controls.Add(Tecla("0", x0 + stride, yAbajo, lado, Sub() Digito("0")))
        Dim btnOk As Button = Tecla("OK", x0 + 2 * stride, yAbajo, lado, Sub() Validar())
        btnOk.BackColor = Color.FromArgb(13, 110, 106)
        btnOk.ForeColor = Color.White
        btnOk.Font = New Drawing.Font("Segoe UI", 13.0F, FontStyle.Bold)
        Me.Controls.Add(btnOk)
        y = yAbajo + lado + 10

        ' ── Cancelar ─────────────────────────────────────────────────────────
        Dim btnCancel As New Button With {
            .Text = "Cancelar",
            .Left = x0, .Top = y, .Width = gridAncho, .Height = 32,
            .FlatStyle = FlatStyle.Flat,
            .DialogResult = DialogResult.Cancel,
            .BackColor = Color.FromArgb(240, 242, 245),
            .ForeColor = Color.FromArgb(90, 100, 112)}
        btnCancel.FlatAppearance.BorderSize = 0
        Me.Controls.Add(btnCancel)
        Me.CancelButton = btnCancel

        ' Height covers the Cancel button's top, its 32 of height and a 14 margin.
        Me.ClientSize = New Size(340, y + 32 + 14)
    End Sub

    ''' <summary>Crea una tecla del teclado y la registra para poder destellarla desde el teclado físico.</summary>
    Private Function Tecla(ByVal texto As String, ByVal x As Integer, ByVal y As Integer,
                           ByVal lado As Integer, ByVal accion As Action) As Button
        Dim b As New Button With {
            .Text = texto,
            .Left = x, .Top = y, .Width = lado, .Height = lado,
            .FlatStyle = FlatStyle.Flat,
            .BackColor = Color.FromArgb(246, 248, 250),
            .ForeColor = Color.FromArgb(31, 39, 51),
            .Font = New Drawing.Font("Segoe UI", 15.0F),
            .TabStop = False}
        b.FlatAppearance.BorderColor = Color.FromArgb(222, 228, 235)
        b.FlatAppearance.BorderSize = 1
        AddHandler b.Click, Sub(s, e) accion.Invoke()
        ' The key text is the lookup used by Destellar, so it must equal the strings KeyDown
        ' passes ("0".."9", "←", "OK"). A repeated text overwrites the earlier button.
        _teclas(texto) = b
        Return b
    End Function

    ' Mapa texto-de-la-tecla → botón (para iluminarla desde el teclado físico)
    Private ReadOnly _teclas As New Dictionary(Of String, Button)

    ' Botón ENCENDIDO actualmente y un timer autónomo que lo apaga (barrido independiente
    ' del teclado: nunca se apoya en el repeat rate del driver).
    Private _encendida As Button
    Private WithEvents _apagon As Timer

    ''' <summary>Destella el botón correspondiente (al tocar la tecla física). Si otro estaba
    ''' encendido lo apaga primero, asegurando un único botón prendido a la vez.</summary>
    Private Sub Destellar(ByVal clave As String)
        Dim b As Button = Nothing
        ' Exits when no button is registered for the key or the button is disposed.
        If Not (_teclas.TryGetValue(clave, b) AndAlso Not b Is Nothing) OrElse b.IsDisposed Then Exit Sub

        ' Restoring the previous button first keeps at most one key lit.
        Apagar()   ' apaga el anterior antes de encender el nuevo

        ' guarda los colores originales en el Tag antes de oscurecer
        If b.Tag Is Nothing Then b.Tag = New Color() {b.BackColor, b.ForeColor}
        ' Each channel is scaled and clamped. For example, (246, 248, 250) becomes (192, 193,
        ' 195).
        b.BackColor = Oscurecer(b.BackColor, 0.78F)
        b.ForeColor = b.ForeColor   ' se mantiene el color del texto
        _encendida = b

        ' Created on first use. Assigning the WithEvents field connects Apagon_Tick.
        If _apagon Is Nothing Then _apagon = New Timer With {.Interval = 130}
        ' Stop then Start restarts the 130 ms countdown, so quick repeated presses keep the newest
        ' key lit for the full interval.
        _apagon.Stop()
        _apagon.Start()
    End Sub

    Private Shared Function Oscurecer(ByVal c As Color, ByVal factor As Single) As Color
        Return Color.FromArgb(c.A,
                              CInt(Math.Max(0.0F, Math.Min(255.0F, c.R * factor))),
                              CInt(Math.Max(0.0F, Math.Min(255.0F, c.G * factor))),
                              CInt(Math.Max(0.0F, Math.Min(255.0F, c.B * factor))))
    End Function

    ''' <summary>Restaura el color original del botón actualmente encendido.</summary>
    Private Sub Apagar()
        If _encendida Is Nothing OrElse _encendida.IsDisposed Then
            _encendida = Nothing : Exit Sub
        End If
        Dim orig() As Color = TryCast(_encendida.Tag, Color())
        If Not orig Is Nothing AndAlso orig.Length = 2 Then
            _encendida.BackColor = orig(0)
            _encendida.ForeColor = orig(1)
        End If
        _encendida = Nothing
    End Sub

    Private Sub Apagon_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _apagon.Tick
        ' Stopping makes each flash end after a single tick.
        _apagon.Stop()
        Apagar()
    End Sub

#End Region

#Region "Comportamiento"

    ''' <summary>Agrega un dígito al PIN, tope LARGO_MAX.</summary>
    Private Sub Digito(ByVal d As String)
        ' Digits beyond LARGO_MAX are dropped silently.
        If _pin.Length >= LARGO_MAX Then Exit Sub
        _pin &= d
        RestablecerVisor()
        ' The viewer shows only one dot per digit, never the digits themselves.
        _lblPuntos.Text = New String("●"c, _pin.Length)
        _lblAviso.Text = ""
    End Sub

    ''' <summary>Restaura el estilo normal del visor (deja atrás el estilo de error).</summary>
    Private Sub RestablecerVisor()
        _lblPuntos.ForeColor = Color.FromArgb(13, 110, 106)
        Dim anterior As Drawing.Font = _lblPuntos.Font
        _lblPuntos.Font = New Drawing.Font("Segoe UI", 20.0F, FontStyle.Bold)
        If Not anterior Is Nothing AndAlso Not anterior Is Me.Font Then anterior.Dispose()
    End Sub

    ''' <summary>Borra el último dígito del PIN.</summary>
    Private Sub Borrar()
        ' On an empty PIN nothing is removed, but the viewer style and warning are still reset.
        If _pin.Length > 0 Then _pin = _pin.Substring(0, _pin.Length - 1)
        RestablecerVisor()
        _lblPuntos.Text = New String("●"c, _pin.Length)
        _lblAviso.Text = ""
    End Sub

    ''' <summary>Valida el PIN ingresado contra la autorización para el tipo de acción.
    ''' Distingue el motivo del rechazo para informarlo en pantalla y dejarlo listo
    ''' para el registro de auditoría.</summary>
    Private Sub Validar()
        ' An empty PIN does not use up an attempt.
        If _pin.Length = 0 Then
            _lblAviso.Text = "Ingrese el PIN."
            Return
        End If
        Dim res As AutorizacionService.Verificacion = AutorizacionService.Verificar(_tipo, _pin)
        If res.Autoriza Then
            RestablecerVisor()
            _autorizado = True
            ' The authorising supervisor is reported and any earlier rejection reason is cleared.
            _supervisor = res.Usuario
            _motivo = ""
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            ' Unrecognised PINs and PINs without permission both count as attempts.
            _intentos += 1
            ' The PIN is cleared so the next digit starts a new entry. Digito restores the normal
            ' viewer style over the error text.
            _pin = ""
            _lblPuntos.Text = "✕  PIN INCORRECTO"
            _lblPuntos.ForeColor = Color.FromArgb(192, 57, 43)
            _lblPuntos.Font = New Drawing.Font("Segoe UI Semibold", 13.0F, FontStyle.Regular)
            ' The PIN matched a user who lacks permission for _tipo, so that user is kept for
            ' auditing.
            If res.PinValido Then
                _supervisor = res.Usuario
                ' The reason starts with a separator, like the one in the next branch.
                _motivo = "  ·  " & res.Usuario & " no tiene permiso para esta acción"
                _lblAviso.Text = "Ese PIN no tiene permiso para esta acción."
            Else
                ' _supervisor is left as it was, so a user identified on an earlier attempt is
                ' still reported.
                _motivo = "  ·  PIN no reconocido"
                ' Counted after the increment: the first failure shows 2 remaining.
                _lblAviso.Text = String.Format("PIN no reconocido. Quedan {0} intento(s).", MAX_INTENTOS - _intentos)
            End If
            ' On the third failure the dialog closes with Cancel. _autorizado stays False, and the
            ' supervisor and reason keep the last attempt's values.
            If _intentos >= MAX_INTENTOS Then
                _lblAviso.Text = "Demasiados intentos."
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>Enter valida el PIN aunque un botón tenga el foco.</summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.Return Then
            Destellar("OK") : Validar()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>Captura teclado físico: dígitos, Backspace, Enter y Escape (con destello).</summary>
    Private Sub frmAutorizacion_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            ' D0..D9 are consecutive key codes, so the offset from D0 is the digit.
            Case Keys.D0 To Keys.D9
                Destellar((CInt(e.KeyCode) - CInt(Keys.D0)).ToString())
                Digito((CInt(e.KeyCode) - CInt(Keys.D0)).ToString())
            ' NumPad0..NumPad9 are consecutive as well.
            Case Keys.NumPad0 To Keys.NumPad9
                Destellar((CInt(e.KeyCode) - CInt(Keys.NumPad0)).ToString())
                Digito((CInt(e.KeyCode) - CInt(Keys.NumPad0)).ToString())
            Case Keys.Back
                Destellar("←") : Borrar()
            Case Keys.Return
                Destellar("OK") : Validar()
            Case Keys.Escape
                Me.Close()
            Case Else
                ' Other keys return before being marked handled.
                Return
        End Select
        ' SuppressKeyPress also stops the matching KeyPress from reaching controls.
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

#End Region

#Region "Estado de salida"

    ''' <summary>True si se identificó a un supervisor válido y autorizó la acción.</summary>
    Public ReadOnly Property Autorizado() As Boolean
        Get
            Return _autorizado
        End Get
    End Property

    ''' <summary>Supervisor identificado (válido o rechazado por falta de permiso).</summary>
    Public ReadOnly Property SupervisorIdentificado() As String
        Get
            Return _supervisor
        End Get
    End Property

    ''' <summary>Motivo del rechazo para auditar: PIN no reconocido, sin permiso, o
    ''' vacío si el diálogo terminó autorizado.</summary>
    Public ReadOnly Property MotivoDelRechazo() As String
        Get
            Return _motivo
        End Get
    End Property

#End Region
End Class
