' Paints a WinForms button entirely by hand, in one of several colour schemes and three sizes. The
' mouse and enabled-state overrides only update the hover and pressed flags (or the cursor) and
' call Invalidate; OnPaint then reads those flags to choose one of the idle, hover, pressed or
' disabled colour sets. GetLookConfig rebuilds the colour and shape table for the current Look on
' every paint. OnPaint draws an optional shadow, then the rounded face, a focus outline and
' finally the image and text through DrawContent. SizeMode changes the font and, before the handle
' exists, the minimum size.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

<DesignerCategory("Component")>
Public Class StyledButton
    Inherits Button

    ''' <summary>
    ''' Each value has its own branch in GetLookConfig. The Touch values are the only ones with a
    ''' depth shadow, the Soft values use radius 10, and Ghost asks for radius 100, which
    ''' CreateRoundedPath clamps into a pill shape.
    ''' </summary>
    Public Enum ButtonLook
        Primary
        Secondary
        Danger
        Success
        SoftPrimary
        SoftSuccess
        SoftWarning
        SoftDanger
        Touch3D
        TouchCoral
        TouchSuccess
        Ghost
    End Enum

    ''' <summary>
    ''' ApplySize gives Small and Large their own settings; Medium and any undefined value fall
    ''' through to its Case Else.
    ''' </summary>
    Public Enum ButtonSize
        Small
        Medium
        Large
    End Enum

    Private _variant As ButtonLook = ButtonLook.Primary
    Private _sizeMode As ButtonSize = ButtonSize.Medium
    ''' <summary>
    ''' Set only by the mouse overrides below and read only by OnPaint to pick the colour state.
    ''' </summary>
    Private _isHovered As Boolean = False
    Private _isPressed As Boolean = False

    ''' <summary>
    ''' The flat style, zero border and transparent back colour keep the base Button from adding its
    ''' own chrome; all visible drawing comes from OnPaint.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 0
        BackColor = Color.Transparent
        UseVisualStyleBackColor = False

        ' UserPaint routes drawing to OnPaint, AllPaintingInWmPaint with OptimizedDoubleBuffer
        ' paints off-screen in one pass, and ResizeRedraw repaints the whole face whenever the
        ' size changes.
        SetStyle(ControlStyles.UserPaint Or
                 ControlStyles.ResizeRedraw Or
                 ControlStyles.SupportsTransparentBackColor Or
                 ControlStyles.AllPaintingInWmPaint Or
                 ControlStyles.OptimizedDoubleBuffer, True)
        Cursor = Cursors.Hand
        ' Runs before the handle exists, so the Medium minimum size of 80x36 is applied here.
        ApplySize()
    End Sub

    ''' <summary>
    ''' Changing the look only repaints, because colours, radius and depth are read from
    ''' GetLookConfig at paint time.
    ''' </summary>
    <Category("StyledButton")>
    <Description("Estilo visual del botón")>
    <DefaultValue(ButtonLook.Primary)>
    Public Property Look As ButtonLook
        Get
            Return _variant
        End Get
        Set(value As ButtonLook)
            _variant = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Unlike Look, this also changes the font and possibly MinimumSize through ApplySize before
    ''' repainting.
    ''' </summary>
    <Category("StyledButton")>
    <Description("Tamaño del botón")>
    <DefaultValue(ButtonSize.Medium)>
    Public Property SizeMode As ButtonSize
        Get
            Return _sizeMode
        End Get
        Set(value As ButtonSize)
            _sizeMode = value
            ApplySize()
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Creates a new bold font of 8.5, 9.5 or 11 points. MinimumSize is only assigned while no
    ''' window handle exists, so switching SizeMode after the control is shown changes the font but
    ''' keeps the earlier minimum size. For example, a Medium button set to Small at run time keeps
    ''' its 80x36 floor.
    ''' </summary>
    Private Sub ApplySize()
        Select Case _sizeMode
            Case ButtonSize.Small
                Font = New Font("Segoe UI Semibold", 8.5F, FontStyle.Bold)
                If Not IsHandleCreated Then MinimumSize = New Size(60, 28)
            Case ButtonSize.Large
                Font = New Font("Segoe UI Semibold", 11.0F, FontStyle.Bold)
                If Not IsHandleCreated Then MinimumSize = New Size(100, 44)
            Case Else
                Font = New Font("Segoe UI Semibold", 9.5F, FontStyle.Bold)
                If Not IsHandleCreated Then MinimumSize = New Size(80, 36)
        End Select
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        _isHovered = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    ''' <summary>
    ''' Pressed is cleared together with hover, so dragging out of the control with the button held
    ''' drops the sunken look at once.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        _isHovered = False
        _isPressed = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        _isPressed = True
        Invalidate()
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        _isPressed = False
        Invalidate()
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' Switches the cursor to the default arrow while disabled and repaints with the fixed grey
    ''' palette.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        Cursor = If(Enabled, Cursors.Hand, Cursors.Default)
        Invalidate()
        MyBase.OnEnabledChanged(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.PixelOffsetMode = PixelOffsetMode.HighQuality
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit

        Dim look = GetLookConfig()
        Dim state As ButtonState

        ' Priority is disabled, then pressed, then hovered, then idle. The disabled colours are
        ' the same for every Look.
        If Not Enabled Then
            state = New ButtonState With {
                .Fill = Color.FromArgb(243, 244, 246),
                .Text = Color.FromArgb(156, 163, 175),
                .Border = Color.FromArgb(229, 231, 235)
            }
        ElseIf _isPressed Then
            state = look.Pressed
        ElseIf _isHovered Then
            state = look.Hover
        Else
            state = look.Idle
        End If

        Dim outer = ClientRectangle
        Dim radius = look.Radius
        Dim face = outer

        ' For a 40 px tall Touch button at rest, d is 4, so the shadow spans y 4 to 40 and the
        ' face y 0 to 36, leaving a 4 px band below. When pressed, d is 1, so the shadow spans y 1
        ' to 40 and the face moves down 3 px to y 3 to 39. Only 1 px of shadow then shows, which
        ' is why the pressed fill can equal the idle fill.
        If look.HasDepth Then
            Dim d = If(_isPressed, 1, look.DepthSize)
            Dim shadow = New Rectangle(outer.X, outer.Y + d, outer.Width, outer.Height - d)
            ' The shadow gets a zero border width, so it is fill only.
            DrawRoundedRect(g, shadow, radius, look.Depth, Color.Empty, 0F)
            Dim faceOffset = If(_isPressed, look.DepthSize - d, 0)
            face = New Rectangle(outer.X, outer.Y + faceOffset, outer.Width, outer.Height - look.DepthSize)
        End If

        ' A 1.5 px border is drawn only when the state has a visible border colour. States built
        ' without one carry Color.Empty and get fill only.
        DrawRoundedRect(g, face, radius, state.Fill, state.Border, If(state.Border <> Color.Empty AndAlso state.Border.A <> 0, 1.5F, 0F))

        ' The outline is inset 2 px, and its radius is reduced by 2 but kept at least 1. It uses
        ' the look's idle fill at alpha 120, and is skipped while pressed or when inflating
        ' collapses the rectangle.
        If Focused AndAlso Enabled AndAlso Not _isPressed Then
            Dim focusRect = Rectangle.Inflate(face, -2, -2)
            If focusRect.Width > 0 AndAlso focusRect.Height > 0 Then
                Using pen As New Pen(Color.FromArgb(120, look.Idle.Fill), 1.5F)
                    pen.DashStyle = DashStyle.Solid
                    Using path = CreateRoundedPath(focusRect, Math.Max(1, radius - 2))
                        g.DrawPath(pen, path)
                    End Using
                End Using
            End If
        End If

        DrawContent(g, face, state.Text)
    End Sub

    ''' <summary>
    ''' Zero or negative rectangles are ignored. A fill that is empty or fully transparent, such as
    ''' Ghost's idle fill, is not painted, and the inset pen keeps the border inside the path, so it
    ''' is not clipped at the control edge.
    ''' </summary>
    Private Sub DrawRoundedRect(g As Graphics,
                                rect As Rectangle,
                                radius As Integer,
                                fill As Color,
                                border As Color,
                                borderWidth As Single)
        If rect.Width <= 0 OrElse rect.Height <= 0 Then Exit Sub

        Using path = CreateRoundedPath(rect, radius)
            If fill <> Color.Empty AndAlso fill.A > 0 Then
                Using brush As New SolidBrush(fill)
                    g.FillPath(brush, path)
                End Using
            End If

            If borderWidth > 0 AndAlso border <> Color.Empty Then
                Using pen As New Pen(border, borderWidth)
                    pen.Alignment = PenAlignment.Inset
                    g.DrawPath(pen, path)
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The radius is clamped to half the shorter side. For example, Ghost's 100 on a 120x36 face
    ''' gives r = 18 and d = 36, producing semicircular ends. A radius of 0, or a side shorter than
    ''' 2 px, gives d &lt;= 0 and falls back to a plain rectangle.
    ''' </summary>
    Private Function CreateRoundedPath(rect As Rectangle, radius As Integer) As GraphicsPath
        Dim path As New GraphicsPath()
        Dim r = Math.Min(radius, Math.Min(rect.Width, rect.Height) \ 2)
        Dim d = r * 2

        If d <= 0 Then
            path.AddRectangle(rect)
            Return path
        End If

        path.AddArc(rect.X, rect.Y, d, d, 180, 90)
        ' The arcs on the right and bottom are pulled in by 1 px because Rectangle.Right and
        ' Bottom are exclusive, so the curves stay on the last visible column and row.
        path.AddArc(rect.Right - d - 1, rect.Y, d, d, 270, 90)
        path.AddArc(rect.Right - d - 1, rect.Bottom - d - 1, d, d, 0, 90)
        path.AddArc(rect.X, rect.Bottom - d - 1, d, d, 90, 90)
        path.CloseFigure()

        Return path
    End Function

    ''' <summary>
    ''' Text and image are drawn inside the face rectangle, so they sink together with the face when
    ''' a depth look is pressed.
    ''' </summary>
    Private Sub DrawContent(g As Graphics, rect As Rectangle, textColor As Color)
        If String.IsNullOrEmpty(Text) AndAlso Image Is Nothing Then Exit Sub

        If Image IsNot Nothing AndAlso Not String.IsNullOrEmpty(Text) Then
            ' The icon is 20 px square, or 12 px less than the face height if that is smaller. A
            ' 36 px face gives 20 and a 28 px face gives 16.
            Dim iconSize = Math.Min(20, rect.Height - 12)
            Dim textSize As SizeF
            ' The text is measured without wrapping, so the icon and text can be centred as one
            ' block.
            Using sf = New StringFormat With {.FormatFlags = StringFormatFlags.NoWrap}
                textSize = g.MeasureString(Text, Font, Integer.MaxValue, sf)
            End Using
            Dim gap = 8
            Dim totalW = iconSize + gap + textSize.Width
            ' Example: a 120 px face with 50 px of text gives a total width of 20 + 8 + 50 = 78
            ' and a start at x 21, leaving 21 px on each side.
            Dim startX = rect.X + (rect.Width - totalW) / 2.0F
            Dim iconX = startX
            Dim iconY As Single = CSng(rect.Y + (rect.Height - iconSize) / 2)

            Using attr = New Imaging.ImageAttributes()
                If Not Enabled Then
                    ' Matrix33 scales the image's alpha channel, so a disabled icon is drawn half
                    ' transparent.
                    Dim cm = New Imaging.ColorMatrix() With {.Matrix33 = 0.5F}
                    attr.SetColorMatrix(cm)
                End If
                g.DrawImage(Image, New Rectangle(CInt(iconX), CInt(iconY), iconSize, iconSize),
                            0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel, attr)
            End Using

            Using brush As New SolidBrush(textColor), fmt As New StringFormat With {
                                 .Alignment = StringAlignment.Near,
                                 .LineAlignment = StringAlignment.Center}
                ' The text box starts one gap after the icon and is only 2 px wider than the
                ' measured text, so left, near alignment keeps the pair centred.
                Dim textRect As New RectangleF(
                    iconX + iconSize + gap, rect.Y, textSize.Width + 2, rect.Height)
                g.DrawString(Text, Font, brush, textRect, fmt)
            End Using
        Else
            ' Reached when there is text only, or an image only. In the image-only case, Text is
            ' empty and the DrawString below draws nothing.
            If Image IsNot Nothing Then
                ' An image without text is centred, using the same icon size rule as above.
                Dim iconSize = Math.Min(20, rect.Height - 12)
                Using attr = New Imaging.ImageAttributes()
                    If Not Enabled Then attr.SetColorMatrix(New Imaging.ColorMatrix() With {.Matrix33 = 0.5F})
                    g.DrawImage(Image, New Rectangle(rect.X + (rect.Width - iconSize) \ 2, rect.Y + (rect.Height - iconSize) \ 2, iconSize, iconSize),
                                0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel, attr)
                End Using
            End If
            Using brush As New SolidBrush(textColor), fmt As New StringFormat With {
                                 .Alignment = StringAlignment.Center,
                                 .LineAlignment = StringAlignment.Center,
                                 .FormatFlags = StringFormatFlags.NoWrap
                             }
                ' Text without an image is centred in both directions across the whole face on a
                ' single line.
                Dim rectf = RectangleF.FromLTRB(rect.X, rect.Y, rect.Right, rect.Bottom)
                g.DrawString(Text, Font, brush, rectf, fmt)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' A new table is built on every paint. Radius defaults to 6, and the structure starts zeroed,
    ''' so HasDepth is False and DepthSize is 0 unless a Touch branch sets them. An undefined Look
    ''' leaves every colour empty, so no face, border or visible text is drawn.
    ''' </summary>
    Private Function GetLookConfig() As LookConfig
        Dim cfg As LookConfig
        cfg.Radius = 6

        Select Case _variant
            Case ButtonLook.Primary
                cfg.Idle = MakeState(Color.FromArgb(33, 73, 117), Color.White)
                cfg.Hover = MakeState(Color.FromArgb(27, 61, 99), Color.White)
                cfg.Pressed = MakeState(Color.FromArgb(22, 51, 81), Color.White)
            Case ButtonLook.Secondary
                cfg.Idle = MakeState(Color.White, Color.FromArgb(33, 73, 117), Color.FromArgb(207, 216, 227))
                cfg.Hover = MakeState(Color.FromArgb(241, 245, 250), Color.FromArgb(33, 73, 117), Color.FromArgb(168, 187, 210))
                cfg.Pressed = MakeState(Color.FromArgb(225, 232, 240), Color.FromArgb(33, 73, 117), Color.FromArgb(168, 187, 210))
            Case ButtonLook.Danger
                cfg.Idle = MakeState(Color.White, Color.FromArgb(163, 45, 45), Color.FromArgb(244, 192, 192))
                cfg.Hover = MakeState(Color.FromArgb(253, 235, 235), Color.FromArgb(163, 45, 45), Color.FromArgb(240, 149, 149))
                cfg.Pressed = MakeState(Color.FromArgb(248, 215, 215), Color.FromArgb(163, 45, 45), Color.FromArgb(240, 149, 149))
            Case ButtonLook.Success
                cfg.Idle = MakeState(Color.FromArgb(29, 158, 117), Color.White)
                cfg.Hover = MakeState(Color.FromArgb(22, 132, 96), Color.White)
                cfg.Pressed = MakeState(Color.FromArgb(15, 110, 86), Color.White)
            Case ButtonLook.SoftPrimary
                cfg.Radius = 10
                cfg.Idle = MakeState(Color.FromArgb(230, 241, 251), Color.FromArgb(12, 68, 124))
                cfg.Hover = MakeState(Color.FromArgb(181, 212, 244), Color.FromArgb(12, 68, 124))
                cfg.Pressed = MakeState(Color.FromArgb(133, 183, 235), Color.FromArgb(12, 68, 124))
            Case ButtonLook.SoftSuccess
                cfg.Radius = 10
                cfg.Idle = MakeState(Color.FromArgb(234, 243, 222), Color.FromArgb(39, 80, 10))
                cfg.Hover = MakeState(Color.FromArgb(192, 221, 151), Color.FromArgb(39, 80, 10))
                cfg.Pressed = MakeState(Color.FromArgb(151, 196, 89), Color.FromArgb(39, 80, 10))
            Case ButtonLook.SoftWarning
                cfg.Radius = 10
                cfg.Idle = MakeState(Color.FromArgb(250, 238, 218), Color.FromArgb(99, 56, 6))
                cfg.Hover = MakeState(Color.FromArgb(250, 199, 117), Color.FromArgb(99, 56, 6))
                cfg.Pressed = MakeState(Color.FromArgb(239, 159, 39), Color.FromArgb(99, 56, 6))
            Case ButtonLook.SoftDanger
                cfg.Radius = 10
                cfg.Idle = MakeState(Color.FromArgb(252, 235, 235), Color.FromArgb(121, 31, 31))
                cfg.Hover = MakeState(Color.FromArgb(247, 193, 193), Color.FromArgb(121, 31, 31))
                cfg.Pressed = MakeState(Color.FromArgb(240, 149, 149), Color.FromArgb(121, 31, 31))
            Case ButtonLook.Touch3D
                cfg.Radius = 8
                cfg.HasDepth = True
                cfg.DepthSize = 4
                cfg.Depth = Color.FromArgb(22, 51, 81)
                cfg.Idle = MakeState(Color.FromArgb(33, 73, 117), Color.White)
                cfg.Hover = MakeState(Color.FromArgb(39, 86, 138), Color.White)
                ' The pressed fill repeats the idle fill; the press shows only through the face
                ' sinking over the shadow in OnPaint.
                cfg.Pressed = MakeState(Color.FromArgb(33, 73, 117), Color.White)
            Case ButtonLook.TouchCoral
                cfg.Radius = 8
                cfg.HasDepth = True
                cfg.DepthSize = 4
                cfg.Depth = Color.FromArgb(153, 60, 29)
                cfg.Idle = MakeState(Color.FromArgb(216, 90, 48), Color.White)
                cfg.Hover = MakeState(Color.FromArgb(226, 106, 64), Color.White)
                cfg.Pressed = MakeState(Color.FromArgb(216, 90, 48), Color.White)
            Case ButtonLook.TouchSuccess
                cfg.Radius = 8
                cfg.HasDepth = True
                cfg.DepthSize = 4
                cfg.Depth = Color.FromArgb(15, 110, 86)
                cfg.Idle = MakeState(Color.FromArgb(29, 158, 117), Color.White)
                cfg.Hover = MakeState(Color.FromArgb(34, 180, 133), Color.White)
                cfg.Pressed = MakeState(Color.FromArgb(29, 158, 117), Color.White)
            Case ButtonLook.Ghost
                cfg.Radius = 100
                ' The idle fill is Color.Transparent, so DrawRoundedRect skips the fill and only
                ' the outline and text show until hover fills it.
                cfg.Idle = MakeState(Color.Transparent, Color.FromArgb(33, 73, 117), Color.FromArgb(33, 73, 117))
                cfg.Hover = MakeState(Color.FromArgb(33, 73, 117), Color.White, Color.FromArgb(33, 73, 117))
                cfg.Pressed = MakeState(Color.FromArgb(22, 51, 81), Color.White, Color.FromArgb(22, 51, 81))
        End Select

        Return cfg
    End Function

    ''' <summary>
    ''' A Border left as Color.Empty means no outline is drawn for that state.
    ''' </summary>
    Private Structure ButtonState
        Public Fill As Color
        Public Text As Color
        Public Border As Color
    End Structure

    ''' <summary>
    ''' Leaving out the border gives Nothing, which for Color is Color.Empty, so OnPaint draws that
    ''' state with zero border width.
    ''' </summary>
    Private Function MakeState(fill As Color, txt As Color, Optional border As Color = Nothing) As ButtonState
        Return New ButtonState With {.Fill = fill, .Text = txt, .Border = border}
    End Function

    ''' <summary>
    ''' DepthSize, in pixels, is used both as the shadow offset and as the amount the face is
    ''' shortened, and Depth is the shadow colour. Both are read only when HasDepth is True.
    ''' </summary>
    Private Structure LookConfig
        Public Idle As ButtonState
        Public Hover As ButtonState
        Public Pressed As ButtonState
        Public Radius As Integer
        Public HasDepth As Boolean
        Public DepthSize As Integer
        Public Depth As Color
    End Structure

End Class
