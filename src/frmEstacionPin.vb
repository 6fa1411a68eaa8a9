Imports RalraLio.ComandasService

''' <summary>
''' Teclado numérico on-screen para que la cajera ingrese el PIN del puesto.
''' Al marcar el PIN se obtiene directamente a qué estación de la cocina se
''' imprime (un PIN por estación).
''' </summary>
Public Class frmEstacionPin
    Inherits Form

    Private Const MAX_INTENTOS = 5
    Private Const LARGO_MAX = 6

    Private ReadOnly _estaciones As List(Of Estacion)
    Private _pin As String = ""
    Private _intentos As Integer = 0
    Private _lblPuntos As Label
    Private _lblAviso As Label
    Private ReadOnly _teclas As New Dictionary(Of String, Button)
    ' Apagón programático de la última tecla pulsada
    Private WithEvents _apagon As Timer
    Private _encendida As Button
    Private _idArea As Integer = 0
    Private _nombreArea As String = ""
    Private _autorizado As Boolean = False
    Private _usuario As String = ""   ' usuario del PIN si autoriza a cajero

    ''' <summary>True si el PIN corresponde a un puesto con PIN (una estación).</summary>
    Public ReadOnly Property EsEstacion As Boolean
        Get
            ' The cashier path sets _idArea to 0, so EsEstacion is False for a cashier even though
            ' the dialog is authorized.
            Return _autorizado AndAlso _idArea > 0
        End Get
    End Property

    ''' <summary>Usuario del PIN (cajero) cuando el PIN NO es de estación.</summary>
    Public ReadOnly Property UsuarioAutorizado As String
        Get
            ' These getters return empty or 0 until authorized, so a cancelled dialog exposes no
            ' user or area.
            Return If(_autorizado, _usuario, "")
        End Get
    End Property

    ''' <summary>Id de la estación a la que corresponde el PIN.</summary>
    Public ReadOnly Property IdAreaAutorizada As Integer
        Get
            Return If(_autorizado, _idArea, 0)
        End Get
    End Property

    ''' <summary>Nombre de la estación a la que corresponde el PIN.</summary>
    Public ReadOnly Property NombreAreaAutorizada As String
        Get
            Return If(_autorizado, _nombreArea, "")
        End Get
    End Property

    ''' <summary>True si se autorizó (PIN de estación o de cajero).</summary>
    Public ReadOnly Property Autorizado As Boolean
        Get
            Return _autorizado
        End Get
    End Property

    Public Sub New(estaciones As List(Of Estacion))
        ' Solo se aceptan estaciones que tengan un PIN válido configurado.
        _estaciones = If(estaciones, New List(Of Estacion)).Where(Function(x) x.TienePin).ToList
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        Me.Text = "Ingresar con PIN"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.BackColor = Color.FromArgb(24, 28, 34)
        Me.KeyPreview = True

        Dim y = 16

        ' ── Encabezado ──
        Me.Controls.Add(New Label() With {
            .Text = "INGRESAR CON PIN", .Left = 0, .Top = y, .Width = 320, .Height = 26,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.White,
            .Font = New Font("Segoe UI", 13.5F, FontStyle.Bold)
        })
        y += 28
        Me.Controls.Add(New Label() With {
            .Text = "Marque su PIN", .Left = 0, .Top = y, .Width = 320, .Height = 17,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.FromArgb(140, 150, 165),
            .Font = New Font("Segoe UI", 9.0F)
        })
        y += 26

        ' ── Display de PIN / aviso ──
        _lblPuntos = New Label() With {
            .Text = "", .Left = 0, .Top = y, .Width = 320, .Height = 38,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.FromArgb(120, 200, 255),
            .Font = New Font("Segoe UI", 20.0F, FontStyle.Bold)
        }
        Me.Controls.Add(_lblPuntos)
        y += 40
        _lblAviso = New Label() With {
            .Text = "", .Left = 0, .Top = y, .Width = 320, .Height = 18,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.FromArgb(217, 143, 20),
            .Font = New Font("Segoe UI", 9.0F)
        }
        Me.Controls.Add(_lblAviso)
        y += 24

        ' ── Teclado numérico 3×3 (1-9), 0, Borrar y Ok ──
        Dim RW = 268
        ' (320 - 268) \ 2 = 26. Three 84 px keys at a 92 px pitch span 2*92 + 84 = 268, which is
        ' RW, so the pad is centered.
        Dim X0 = (320 - RW) \ 2
        Dim Y0 = y

        ' 1..9 (teclado numérico)
        Dim d As Integer = 1
        Do While d <= 9
            ' Example: d = 5 gives row 1, column 1, the center key.
            Dim r As Integer = (d - 1) \ 3
            Dim c As Integer = (d - 1) Mod 3
            ' Declared inside the loop, so each key's lambda keeps its own digit.
            Dim t = d.ToString
            Me.Controls.Add(Tecla(t, X0 + c * 92, Y0 + r * 92, 84, Sub() Digito(t)))
            d += 1
        Loop

        ' Fila 4: Borrar, 0, Ok
        Dim oy = Y0 + 3 * 92
        Me.Controls.Add(Tecla("←", X0, oy, 84, AddressOf Borrar))
        Me.Controls.Add(Tecla("0", X0 + 92, oy, 84, Sub() Digito("0")))
        Dim bOk = Tecla("OK", X0 + 184, oy, 84, AddressOf Validar)
        bOk.BackColor = Color.FromArgb(30, 64, 175)
        bOk.Font = New Font("Segoe UI", 14.0F, FontStyle.Bold)
        Me.Controls.Add(bOk)
        Me.AcceptButton = bOk

        ' ── Cancelar ──
        y = oy + 84 + 10
        Dim b As New Button() With {
            .Text = "Cancelar", .Left = X0, .Top = y, .Width = RW, .Height = 34,
            .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.Cancel,
            .BackColor = Color.FromArgb(38, 44, 52),
            .ForeColor = Color.FromArgb(150, 160, 175),
            .TabStop = False
        }
        b.FlatAppearance.BorderSize = 0
        Me.Controls.Add(b)
        Me.CancelButton = b
        Me.ClientSize = New Size(320, y + 34 + 14)
    End Sub

    ' Crea una tecla del teclado y la registra para el destello.
    Private Function Tecla(texto As String, x As Integer, y As Integer,
                           lado As Integer, accion As Action) As Button
        Dim b As New Button() With {
            .Text = texto, .Left = x, .Top = y, .Width = lado, .Height = lado,
            .FlatStyle = FlatStyle.Flat,
            .BackColor = Color.FromArgb(38, 44, 52),
            .ForeColor = Color.White,
            .Font = New Font("Segoe UI", 16.0F),
            .TabStop = False
        }
        b.FlatAppearance.BorderColor = Color.FromArgb(60, 68, 80)
        b.FlatAppearance.BorderSize = 1
        AddHandler b.Click, Sub(s, e) accion.Invoke()
        ' Keys are indexed by their label, and Destellar looks them up with the same strings
        ' ("0"–"9", "←", "OK").
        _teclas(texto) = b
        Return b
    End Function

#Region "Apagón de teclas: se apaga solo / deja paso a la siguiente tecla"

    ' Hace "destellar" la tecla: la oscurece y deja ENCENDIDA una sola tecla a la
    ' vez. Al pulsar otra, la anterior se apaga de inmediato (encendida en tiempo
    ' real) y la nueva se enciende. Si la tecla queda inactiva, el temporizador
    ' chico la apaga cuando termina de iluminarse.
    Private Sub Destellar(clave As String)
        Dim b As Button = Nothing
        ' Labels with no registered key, or whose key is disposed, are skipped without flashing.
        If Not (_teclas.TryGetValue(clave, b) AndAlso b IsNot Nothing) OrElse b.IsDisposed Then Exit Sub

        ' Apagar (¡en tiempo real!) la tecla que hubiera encendida antes
        Apagar()

        ' Guardar el color real una sola vez y enciendo ésta
        If b.Tag Is Nothing Then b.Tag = New Color() {b.BackColor, b.ForeColor}
        ' The real colors are saved in Tag only on the first flash, so later flashes darken the
        ' restored color and not an already dark one. Example: (38, 44, 52) becomes (30, 34, 41).
        b.BackColor = Oscurecer(b.BackColor, 0.78F)
        b.ForeColor = b.ForeColor

        _encendida = b
        ' The timer is created on first use; assigning the WithEvents field hooks Apagon_Tick.
        ' Stop then Start restarts the 130 ms countdown on every key press.
        If _apagon Is Nothing Then _apagon = New Timer() With {.Interval = 130}
        _apagon.Stop()
        _apagon.Start()
    End Sub

    Private Shared Function Oscurecer(c As Color, factor As Single) As Color
        Return Color.FromArgb(c.A,
                              CInt(Math.Max(0, Math.Min(255, c.R * factor))),
                              CInt(Math.Max(0, Math.Min(255, c.G * factor))),
                              CInt(Math.Max(0, Math.Min(255, c.B * factor))))
    End Function

    ' Restaura y apaga la tecla encendida (sin importar su estado disabled).
    ' Devuelve el color real guardado y limpia _encendida.
    Private Sub Apagar()
        ' A disposed key is only forgotten; its colors are not touched.
        If _encendida Is Nothing OrElse _encendida.IsDisposed Then
            _encendida = Nothing
            Exit Sub
        End If

        Dim col = TryCast(_encendida.Tag, Color())
        If col IsNot Nothing AndAlso col.Length = 2 Then
            _encendida.BackColor = col(0)
            _encendida.ForeColor = col(1)
        End If
        _encendida = Nothing
    End Sub

    Private Sub Apagon_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _apagon.Tick
        ' One-shot: stopped before restoring, so it fires once per flash.
        _apagon.Stop()
        Apagar()
    End Sub

#End Region

#Region "Entrada del PIN"

    Private Sub Digito(d As String)
        If _pin.Length >= LARGO_MAX Then Exit Sub
        _pin &= d
        _lblPuntos.Text = New String("●"c, _pin.Length)
        _lblAviso.Text = ""
        ' The sixth digit validates on its own; the guard above drops any digits typed after that.
        If _pin.Length >= LARGO_MAX Then Validar()
    End Sub

    Private Sub Borrar()
        If _pin.Length > 0 Then _pin = _pin.Substring(0, _pin.Length - 1)
        _lblPuntos.Text = New String("●"c, _pin.Length)
        _lblAviso.Text = ""
    End Sub

    Private Sub Validar()
        ' Once authorized, any further OK press, Enter or sixth digit before the form closes is
        ' ignored.
        If _autorizado Then Exit Sub
        If _pin.Length = 0 Then
            _lblAviso.Text = "Ingrese el PIN."
            Exit Sub
        End If

        ' One match enters directly, none falls back to the cashier lookup, and several ask which
        ' station.
        Dim candidatas = _estaciones.Where(Function(x) x.PinCoincide(_pin)).ToList

        If candidatas.Count = 1 Then
            Entrar(candidatas(0))
            Exit Sub
        End If

        ' Si no es el PIN de ninguna estación, puede ser el PIN de un CAJERO:
        ' ingresa en modo cajero sin estación.
        If candidatas.Count = 0 Then
            Dim usuario_cajero = AutorizacionService.UsuarioDelPin(_pin)
            If usuario_cajero.Length > 0 Then
                _usuario = usuario_cajero
                _idArea = 0                  ' sin estación = modo cajero
                _autorizado = True
                Me.DialogResult = DialogResult.OK
                Me.Close()
                Exit Sub
            End If
        End If

        ' Closing the chooser without picking returns here without counting a failed attempt and
        ' keeps the typed PIN, so OK can reopen the chooser.
        If candidatas.Count > 1 Then
            Dim elegida = PreguntarCual(candidatas)
            If elegida IsNot Nothing Then Entrar(elegida)
            Exit Sub
        End If

        ' PIN inválido
        _intentos += 1
        ' The PIN is cleared after every failure, so the next attempt starts empty.
        _pin = ""
        _lblPuntos.Text = ""
        If _intentos >= MAX_INTENTOS Then
            _lblAviso.Text = "Demasiados intentos."
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Else
            ' Example: after 2 failures the message shows 3 attempts left.
            _lblAviso.Text = $"PIN incorrecto. Quedan {MAX_INTENTOS - _intentos} intento(s)."
        End If
    End Sub

    Private Sub Entrar(est As Estacion)
        _idArea = est.IdArea
        _nombreArea = est.Nombre
        _autorizado = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Function PreguntarCual(candidatas As List(Of Estacion)) As Estacion
        Using frm As New Form()
            frm.Text = "¿Qué puesto?"
            frm.FormBorderStyle = FormBorderStyle.FixedDialog
            frm.MaximizeBox = False
            frm.MinimizeBox = False
            frm.StartPosition = FormStartPosition.CenterParent
            frm.BackColor = Color.FromArgb(24, 28, 34)
            ' Buttons start at 50 with a 48 px pitch. Example: 3 stations give 60 + 144 = 204.
            frm.ClientSize = New Size(300, 60 + candidatas.Count * 48)

            frm.Controls.Add(New Label() With {
                .Text = "Ese PIN corresponde a más de un puesto.",
                .Left = 0, .Top = 14, .Width = 300, .Height = 30,
                .TextAlign = ContentAlignment.MiddleCenter,
                .ForeColor = Color.FromArgb(217, 143, 20),
                .Font = New Font("Segoe UI", 9.0F)
            })

            Dim elegida As Estacion = Nothing
            Dim y = 50
            For Each est In candidatas
                ' Per-iteration copy, so each button's handler picks its own station.
                Dim e = est
                Dim b As New Button() With {
                    .Text = e.Nombre.ToUpperInvariant, .Left = 30, .Top = y,
                    .Width = 240, .Height = 40,
                    .FlatStyle = FlatStyle.Flat,
                    .BackColor = Color.FromArgb(38, 44, 52),
                    .ForeColor = Color.White,
                    .Font = New Font("Segoe UI", 10.5F, FontStyle.Bold)
                }
                b.FlatAppearance.BorderSize = 0
                AddHandler b.Click, Sub()
                                        elegida = e
                                        frm.DialogResult = DialogResult.OK
                                        frm.Close()
                                    End Sub
                frm.Controls.Add(b)
                y += 48
            Next

            frm.ShowDialog(Me)
            ' Nothing if the chooser was closed without a pick.
            Return elegida
        End Using
    End Function

#End Region

    Private Sub frmEstacionPin_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.D0 To Keys.D9
                ' KeyCode minus D0 gives the digit, e.g. D7 gives 7. Only keyboard input flashes a
                ' key; mouse taps call the action directly.
                Destellar((CInt(e.KeyCode) - CInt(Keys.D0)).ToString)
                Digito((CInt(e.KeyCode) - CInt(Keys.D0)).ToString)
            Case Keys.NumPad0 To Keys.NumPad9
                Destellar((CInt(e.KeyCode) - CInt(Keys.NumPad0)).ToString)
                Digito((CInt(e.KeyCode) - CInt(Keys.NumPad0)).ToString)
            Case Keys.Back
                Destellar("←") : Borrar()
            Case Keys.Enter
                Destellar("OK") : Validar()
            Case Keys.Escape
                ' Closing a modal form without setting DialogResult leaves it Cancel, and
                ' _autorizado stays False.
                Me.Close()
            Case Else
                ' Other keys leave without setting Handled, so they reach the controls as usual.
                Exit Sub
        End Select
        ' KeyPreview lets the form see these keys first; marking them handled keeps them from
        ' reaching the focused control as well.
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

End Class
