' Shows a modal dialog announcing an available update and returns the user's choice as a Boolean.
' Preguntar creates the dialog, shows it and disposes of it, and only "Aplicar ahora"
' (DialogResult.Yes) counts as acceptance. The constructor builds the whole layout in code. It
' uses a running vertical offset, so the label and buttons shift down when release notes are
' present.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Aviso cuando hay una versión nueva de la app instalable. No bloquea: el
''' usuario elige actualizar ahora o más tarde. Pinta sus propios botones
''' (no usa MessageBox de Windows) para un look consistente con la app.
''' </summary>
Public Class frmAvisoActualizacion
    Inherits Form

    ''' <summary>
    ''' Escape triggers "Más tarde" (DialogResult.No) and closing the window gives Cancel, so both
    ''' return False.
    ''' </summary>
    Public Shared Function Preguntar(info As ActualizadorApp.InfoActualizacion) As Boolean
        Using f As New frmAvisoActualizacion(info)
            Return f.ShowDialog() = DialogResult.Yes
        End Using
    End Function

    Public Sub New(info As ActualizadorApp.InfoActualizacion)
        Dim actual As String
        Try
            actual = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Catch
            actual = "0.0.0.0"
        End Try

        ' info may be Nothing, so this flag guards both the notes box and the later access to
        ' info.Notas.
        Dim conNotas As Boolean = info IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(info.Notas)

        Text = "Actualización disponible"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        TopMost = True : BackColor = Color.White
        Font = New Font("Segoe UI", 9.0F)
        ' The height must match the offsets added below. Without notes, lblInfo sits at 100 and
        ' the buttons at 152, ending at 186 of 200. With notes, they sit at 204 and 256, ending at
        ' 290 of 300.
        ClientSize = New Size(460, If(conNotas, 300, 200))

        ' Franja de título
        Dim header As New Panel With {.Dock = DockStyle.Top, .Height = 56,
                                      .BackColor = Color.FromArgb(16, 42, 67)}
        Dim lblTitulo As New Label With {.Text = "Hay una actualización de Nano Invoice",
                                      .ForeColor = Color.White, .Font = New Font("Segoe UI Semibold", 12.0F, FontStyle.Bold),
                                      .AutoSize = False, .Dock = DockStyle.Fill,
                                      .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(16, 0, 0, 0)}
        header.Controls.Add(lblTitulo)

        Dim lblVersiones As New Label With {
            .Text = "Nueva versión: " & If(info IsNot Nothing, info.Version, "?") & "        (tiene: " & actual & ")",
            .Location = New Point(16, 72), .AutoSize = True,
            .Font = New Font("Segoe UI Semibold", 10.0F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(16, 42, 67)}

        ' Cuerpo: si la información trae "Notas" (texto corto con lo nuevo), se muestra
        ' en un cuadro con scroll; si no, el aviso es solo informativo.
        Dim top As Integer = 100
        If conNotas Then
            Dim notas As New TextBox With {
                .Text = info.Notas, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical,
                .BorderStyle = BorderStyle.FixedSingle, .BackColor = Color.FromArgb(247, 249, 251),
                .Location = New Point(16, top), .Size = New Size(428, 92)}
            Controls.Add(notas)
            ' 92 for the box plus 12 of spacing, so lblInfo starts below the notes.
            top += 104
        End If

        Dim lblInfo As New Label With {
            .Text = "Puede aplicarla ahora (la app se cerrará unos segundos y volverá a abrir) " &
                    "o más tarde. Si elige más tarde, se aplicará sola la próxima vez que reinicie.",
            .Location = New Point(16, top), .Size = New Size(428, 44), .AutoSize = False}
        top += 52

        ' At x 304 with width 140, it ends at 444, leaving the same 16-pixel margin as the left
        ' edge of the 460-wide client area.
        Dim btnAhora As New Button With {
            .Text = "Aplicar ahora", .DialogResult = DialogResult.Yes, .Size = New Size(140, 34),
            .Location = New Point(304, top), .BackColor = Color.FromArgb(16, 42, 67),
            .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI Semibold", 9.5F, FontStyle.Bold)}
        btnAhora.FlatAppearance.BorderSize = 0
        Dim btnMasTarde As New Button With {
            .Text = "Más tarde", .DialogResult = DialogResult.No, .Size = New Size(130, 34),
            .Location = New Point(166, top), .FlatStyle = FlatStyle.System}

        Controls.Add(header)
        Controls.Add(lblVersiones)
        Controls.Add(lblInfo)
        Controls.Add(btnAhora)
        Controls.Add(btnMasTarde)
        ' Enter applies the update and Escape postpones it.
        AcceptButton = btnAhora
        CancelButton = btnMasTarde
    End Sub
End Class
