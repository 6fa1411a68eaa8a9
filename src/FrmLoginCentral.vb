''' <summary>
''' Login dialog whose controls are all built in code, returning the typed credentials through two
''' read-only properties after it closes. The caller tells the outcome apart by DialogResult: OK
''' from the Ingresar button and Retry from the PIN link. "Salir del sistema" ends the application
''' after a confirmation prompt. If no logo image loads, a text label takes its place in the same
''' area.
''' </summary>
Public Class FrmLoginCentral

    Public ReadOnly Property Usuario As String
        Get
            ' The user name is trimmed, so leading or trailing spaces never reach the caller.
            Return txtUser.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property Password As String
        Get
            ' Unlike Usuario, the password is returned untrimmed, so spaces are kept as typed.
            Return txtPass.Text
        End Get
    End Property

    Public Sub New()
        ' This one blue is shared by the labels, the text fallback, the button fill and the PIN
        ' link.
        Dim _azul As Color = Color.FromArgb(33, 73, 117)

        Text = "Iniciar sesión"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MinimizeBox = False
        MaximizeBox = False
        ' With no control box, the only ways out are the button (OK), the PIN link (Retry) or
        ' exiting the application.
        ControlBox = False
        ClientSize = New Size(360, 312)
        BackColor = Color.White

        ' Logo HD (PictureBox arriba)
        Dim picLogo As New PictureBox With {
            .Size = New Size(300, 96),
            .Location = New Point((ClientSize.Width - 300) \ 2, 16),
            .SizeMode = PictureBoxSizeMode.Zoom,
            .BackColor = Color.White,
            .BorderStyle = BorderStyle.None
        }
        ' Any failure while loading the logo is swallowed, so picLogo.Image stays Nothing and the
        ' text fallback is shown below.
        Try
            ' The path is resolved next to the executable, not the working directory, so it does
            ' not depend on how the program was launched.
            Dim rutaLogo As String = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "Logos", "logonano.png")
            If IO.File.Exists(rutaLogo) Then
                Dim img As Image = Image.FromFile(rutaLogo)
                ' Drawing into a new Bitmap copies the pixels, so the loaded image can be disposed
                ' and the file lock released.
                Dim hd As New Bitmap(img.Width, img.Height)
                Using g As Graphics = Graphics.FromImage(hd)
                    g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    g.DrawImage(img, 0, 0, img.Width, img.Height)
                End Using
                picLogo.Image = hd
                img.Dispose()
            End If
        Catch
        End Try

        ' Ajuste de tamaño al contenido
        ClientSize = New Size(360, 396)

        ' Fallback: si no hay logo, usar texto
        Dim lblFallback As New Label With {
            .Text = "NANO Invoice",
            .Font = New Font("Segoe UI Semibold", 16, FontStyle.Bold),
            .ForeColor = _azul,
            .AutoSize = False,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Location = New Point(20, 46),
            .Size = New Size(320, 34)
        }

        Dim lblU As New Label With {
            .Text = "Usuario",
            .ForeColor = _azul,
            .Font = New Font("Segoe UI Semibold", 9.5F),
            .Location = New Point(24, 130),
            .Size = New Size(312, 18)
        }
        txtUser = New TextBox With {
            .Location = New Point(24, 150),
            .Size = New Size(312, 26),
            .Font = New Font("Segoe UI", 11),
            .BorderStyle = BorderStyle.FixedSingle
        }

        Dim lblP As New Label With {
            .Text = "Contraseña",
            .ForeColor = _azul,
            .Font = New Font("Segoe UI Semibold", 9.5F),
            .Location = New Point(24, 186),
            .Size = New Size(312, 18)
        }
        txtPass = New TextBox With {
            .Location = New Point(24, 206),
            .Size = New Size(312, 26),
            .Font = New Font("Segoe UI", 11),
            .BorderStyle = BorderStyle.FixedSingle,
            .UseSystemPasswordChar = True
        }

        Dim btnIngresar As New Button With {
            .Text = "Ingresar",
            .Location = New Point(24, 254),
            .Size = New Size(312, 42),
            .FlatStyle = FlatStyle.Flat,
            .BackColor = _azul,
            .ForeColor = Color.White,
            .Font = New Font("Segoe UI Semibold", 10.5F),
            .DialogResult = DialogResult.OK
        }
        btnIngresar.FlatAppearance.BorderSize = 0

        Dim lnkPin As New LinkLabel With {
            .Text = "Ingresar con PIN",
            .Location = New Point(24, 306),
            .Size = New Size(312, 24),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Segoe UI", 9.5F),
            .LinkColor = _azul,
            .ActiveLinkColor = _azul
        }
        ' Retry is a distinct result, so the caller can switch to PIN entry instead of treating
        ' this as a cancel.
        AddHandler lnkPin.LinkClicked, Sub(s, ev)
                                           Me.DialogResult = DialogResult.Retry
                                           Me.Close()
                                       End Sub

        ' Link Salir del sistema
        Dim lnkSalir As New LinkLabel With {
            .Text = "Salir del sistema",
            .Location = New Point(24, 340),
            .Size = New Size(312, 22),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Segoe UI", 9.5F),
            .LinkColor = Color.FromArgb(150, 40, 40),
            .ActiveLinkColor = Color.FromArgb(150, 40, 40)
        }
        AddHandler lnkSalir.LinkClicked, Sub(s, ev)
                                             If MessageBox.Show("¿Cerrar Nano Invoice?", "Salir del sistema",
                                                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                                 ' Application.Exit is only reached after a Yes
                                                 ' answer; No leaves the dialog open.
                                                 Application.Exit()
                                             End If
                                         End Sub
        ' The logo sits at x = (360 - 300) \ 2 = 30, centred because the later resize kept the
        ' width at 360.
        Controls.AddRange(New Control() {picLogo, lblU, txtUser, lblP, txtPass, btnIngresar, lnkPin, lnkSalir})

        ' Fallback visible si no hay logo
        If picLogo.Image Is Nothing Then
            Me.Controls.Add(lblFallback)
            ' The label overlaps the empty PictureBox area (y 46 to 80 inside 16 to 112), so it is
            ' brought to the front to stay visible.
            lblFallback.BringToFront()
        End If

        ' Enter in either text box clicks Ingresar, which also closes the dialog with OK.
        AcceptButton = btnIngresar
        AddHandler btnIngresar.Click, Sub()
                                          ' The loading message only appears when the trimmed user
                                          ' and the raw password are both non-empty.
                                          If txtUser.Text.Trim().Length > 0 AndAlso txtPass.Text.Length > 0 Then
                                              LoginCentral.MostrarCargando("Ingresando…")
                                          End If
                                      End Sub

        ' Foco inicial en el usuario (visual)
        AddHandler Me.Shown, Sub() txtUser.Focus()
    End Sub
End Class
