Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Contiene métodos para mostrar alertas en controladores de campos
''' </summary>
Public NotInheritable Class MessageBoxEffects

    Private Const FONT_FAMILY As String = "Segoe UI"
    Private Const FONT_SIZE As Single = 9.0F
    Private Const HOLD_MS As Integer = 6000
    Private Const FADE_STEPS As Integer = 30
    Private Const FADE_TICK_MS As Integer = 40

    ''' <summary>
    ''' Mapea cada tipo a (Fondo, Texto y Prefijo).
    ''' </summary>
    Private Shared ReadOnly _palette As New Dictionary(Of MessageType, (Background As Color, Foreground As Color, Prefix As String)) From {
            {
                MessageType.Success,
                (Color.FromArgb(39, 174, 96),
                 Color.White, "✔ ")
            },
            {
                MessageType.ErrorType,
                (Color.FromArgb(192, 57, 43),
                 Color.White, "✖ ")
            },
            {
                MessageType.Warning,
                (Color.FromArgb(243, 156, 18),
                 Color.White, "⚠ ")
            },
            {
                MessageType.Hability,
                (Color.FromArgb(41, 128, 185),
                 Color.White, "ℹ ")
            },
            {
                MessageType.None, (SystemColors.Control,
                SystemColors.ControlText, "")
            }
        }

    ''' <summary>
    ''' These timers are shared by every label, so a new message on any label stops whatever fade is
    ''' running, even on a different label.
    ''' </summary>
    Private Shared _hold As Timer = Nothing
    Private Shared _fade As Timer = Nothing
    Private Shared _step As Integer = 0

    Public Shared Sub ShowMessageToolsTrip(target As ToolStripStatusLabel, message As String,
                                Optional type As MessageType = MessageType.None)

        If target Is Nothing OrElse String.IsNullOrWhiteSpace(message) Then Exit Sub

        ' Stopping and disposing the previous timers first keeps their Tick handlers from
        ' continuing to recolour the label they captured.
        CancelTimers()

        ' The indexer throws KeyNotFoundException for a type with no entry, so any new MessageType
        ' value needs a palette entry.
        Dim style = _palette(type)

        target.AutoSize = True
        target.Font = New Font(FONT_FAMILY, FONT_SIZE, FontStyle.Bold)
        target.BackColor = style.Background
        target.ForeColor = style.Foreground
        ' ToUpper uses the current culture.
        target.Text = (style.Prefix & message).ToUpper()
        target.Image = Nothing

        ' A None message stays on screen in the system colours, with no hold and no fade.
        If type = MessageType.None Then Exit Sub

        Dim c1 As Color = style.Background
        Dim c2 As Color = SystemColors.Control
        Dim f1 As Color = style.Foreground
        Dim f2 As Color = SystemColors.ControlText

        _step = 0
        ' The hold Tick uses _fade, which is assigned a few lines below. A Tick can only run after
        ' this method returns, so _fade is set by then.
        _hold = New Timer With {.Interval = HOLD_MS}
        AddHandler _hold.Tick, Sub(s, ev)
                                   _hold.Stop()
                                   _fade.Start()
                               End Sub
        _hold.Start()

        _fade = New Timer With {.Interval = FADE_TICK_MS}
        AddHandler _fade.Tick, Sub(s, ev)
                                   If _step >= FADE_STEPS Then
                                       _fade.Stop()
                                       ResetLabel(target)
                                       Exit Sub
                                   End If
                                   ' f runs 0, 1/30 … 29/30, and the 31st tick resets the label.
                                   ' With a 40 ms tick the fade lasts about 1.2 s, after the 6 s
                                   ' hold.
                                   Dim f = _step / CDbl(FADE_STEPS)
                                   target.BackColor = Lerp(c1, c2, f)
                                   target.ForeColor = Lerp(f1, f2, f)
                                   _step += 1
                               End Sub

    End Sub


    ''' <summary>
    ''' Same flow as ShowMessageToolsTrip, but the text keeps its case. When the fade ends only the
    ''' colours and text are reset, so the bold font stays.
    ''' </summary>
    Public Shared Sub ShowMessage(target As Label, message As String,
                                  Optional type As MessageType = MessageType.None)
        If target Is Nothing OrElse String.IsNullOrWhiteSpace(message) Then Exit Sub

        CancelTimers()

        Dim style = _palette(type)
        target.Text = (style.Prefix & message)
        target.Font = New Font(FONT_FAMILY, FONT_SIZE, FontStyle.Bold)
        target.BackColor = style.Background
        target.ForeColor = style.Foreground
        target.TextAlign = ContentAlignment.MiddleLeft


        If type = MessageType.None Then Exit Sub

        Dim c1 As Color = style.Background
        Dim c2 As Color = SystemColors.Control
        Dim f1 As Color = style.Foreground
        Dim f2 As Color = SystemColors.ControlText

        _step = 0
        _hold = New Timer With {.Interval = HOLD_MS}
        AddHandler _hold.Tick, Sub(s, ev)
                                   _hold.Stop()
                                   _fade.Start()
                               End Sub
        _hold.Start()


        _fade = New Timer With {.Interval = FADE_TICK_MS}
        AddHandler _fade.Tick, Sub(s, ev)
                                   If _step >= FADE_STEPS Then
                                       _fade.Stop()
                                       target.BackColor = SystemColors.Control
                                       target.ForeColor = SystemColors.ControlText
                                       target.Text = String.Empty
                                       Exit Sub
                                   End If
                                   Dim f = _step / CDbl(FADE_STEPS)
                                   target.BackColor = Lerp(c1, c2, f)
                                   target.ForeColor = Lerp(f1, f2, f)
                                   _step += 1
                               End Sub
    End Sub

    Private Shared Sub CancelTimers()
        If _hold IsNot Nothing Then
            _hold.Stop() : _hold.Dispose() : _hold = Nothing
        End If
        If _fade IsNot Nothing Then
            _fade.Stop() : _fade.Dispose() : _fade = Nothing
        End If
        _step = 0
    End Sub

    Private Shared Sub ResetLabel(target As ToolStripStatusLabel)
        target.BackColor = SystemColors.Control
        target.ForeColor = SystemColors.ControlText
        target.Font = New Font(FONT_FAMILY, FONT_SIZE, FontStyle.Regular)
        target.Text = String.Empty
        target.Image = Nothing
    End Sub

    ''' <summary>
    ''' t is clamped to 0..1. Alpha is not interpolated, so the result is always opaque. Example: R
    ''' going from 39 to 240 at t = 0.5 gives Math.Round(139.5) = 140.
    ''' </summary>
    Private Shared Function Lerp(from As Color, [to] As Color, t As Double) As Color
        t = Math.Max(0.0, Math.Min(1.0, t))
        Return Color.FromArgb(
            CInt(Math.Max(0, Math.Min(255, Math.Round(from.R + (CInt([to].R) - from.R) * t)))),
            CInt(Math.Max(0, Math.Min(255, Math.Round(from.G + (CInt([to].G) - from.G) * t)))),
            CInt(Math.Max(0, Math.Min(255, Math.Round(from.B + (CInt([to].B) - from.B) * t)))))
    End Function

    ''' <summary>
    ''' None is declared last and is the default for both Show methods.
    ''' </summary>
    Public Enum MessageType
        Success
        ErrorType
        Warning
        Hability
        None
        [Error] = ErrorType
        Info = Hability
        SuccessType = Success
        WarningType = Warning
    End Enum

    ''' <summary>Muestra el mensaje en la barra y lo pregunta (Sí/No); devuelve la respuesta.</summary>
    Public Shared Function ShowMessageToolsTripWithResponse(target As ToolStripStatusLabel, message As String,
                                Optional type As MessageType = MessageType.None) As DialogResult
        ShowMessageToolsTrip(target, message, type)
        Dim icono As MessageBoxIcon = If(type = MessageType.ErrorType, MessageBoxIcon.Error, If(type = MessageType.Warning, MessageBoxIcon.Warning, MessageBoxIcon.Question))
        Return MessageBox.Show(message, "Confirmar", MessageBoxButtons.YesNo, icono, MessageBoxDefaultButton.Button2)
    End Function

End Class
