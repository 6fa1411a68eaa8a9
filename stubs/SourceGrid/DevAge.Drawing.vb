' Stand-in for the DevAge drawing types that SourceGrid's views use: content alignment, border lines,
' rectangle borders and the visual elements (image, themed button) a cell view draws.

Namespace DevAge.Drawing

    ''' <summary>Where a cell view puts its text or image inside the cell.</summary>
    Public Enum ContentAlignment
        MiddleLeft
        MiddleCenter
        MiddleRight
    End Enum

    ''' <summary>The look a themed button is drawn with.</summary>
    Public Enum ButtonStyle
        Normal
        Hot
        Pressed
    End Enum

    ''' <summary>One side of a border: its colour and its width in pixels.</summary>
    Public Structure BorderLine
        Public Color As Color
        Public Width As Single

        Public Sub New(color As Color)
            Me.New(color, 1.0F)
        End Sub

        Public Sub New(color As Color, width As Single)
            Me.Color = color
            Me.Width = width
        End Sub

        Friend ReadOnly Property IsVisible As Boolean
            Get
                Return Width > 0 AndAlso Not Color.IsEmpty AndAlso Color.A > 0
            End Get
        End Property
    End Structure

    ''' <summary>The four lines drawn around a cell.</summary>
    Public Structure RectangleBorder
        Public Left As BorderLine
        Public Top As BorderLine
        Public Right As BorderLine
        Public Bottom As BorderLine

        ''' <summary>The same line on all four sides.</summary>
        Public Sub New(all As BorderLine)
            Me.New(all, all, all, all)
        End Sub

        ''' <summary>One line for the top and bottom sides, another for the left and right sides.</summary>
        Public Sub New(horizontal As BorderLine, vertical As BorderLine)
            Me.New(vertical, horizontal, vertical, horizontal)
        End Sub

        Public Sub New(left As BorderLine, top As BorderLine, right As BorderLine, bottom As BorderLine)
            Me.Left = left
            Me.Top = top
            Me.Right = right
            Me.Bottom = bottom
        End Sub

        ''' <summary>Draws the visible lines just inside the rectangle.</summary>
        Friend Sub Draw(g As Graphics, r As Rectangle)
            DrawLine(g, Left, r.Left, r.Top, r.Left, r.Bottom - 1, True, False)
            DrawLine(g, Top, r.Left, r.Top, r.Right - 1, r.Top, False, False)
            DrawLine(g, Right, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1, True, True)
            DrawLine(g, Bottom, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1, False, True)
        End Sub

        Private Shared Sub DrawLine(g As Graphics, line As BorderLine, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, vertical As Boolean, farSide As Boolean)
            If Not line.IsVisible Then Return
            Dim w As Integer = Math.Max(1, CInt(Math.Round(line.Width)))
            Using b As New SolidBrush(line.Color)
                If vertical Then
                    Dim x As Integer = If(farSide, x1 - w + 1, x1)
                    g.FillRectangle(b, x, y1, w, y2 - y1 + 1)
                Else
                    Dim y As Integer = If(farSide, y1 - w + 1, y1)
                    g.FillRectangle(b, x1, y, x2 - x1 + 1, w)
                End If
            End Using
        End Sub
    End Structure

End Namespace

Namespace DevAge.Drawing.VisualElements

    ''' <summary>An image drawn inside a cell.</summary>
    Public Class Image
        Public Property Value As System.Drawing.Image

        ''' <summary>Draws the image in the rectangle, at its own size or stretched to fit.</summary>
        Friend Sub Draw(g As Graphics, r As Rectangle, alignment As ContentAlignment, stretch As Boolean)
            If Value Is Nothing OrElse r.Width <= 0 OrElse r.Height <= 0 Then Return
            If stretch Then
                g.DrawImage(Value, r)
                Return
            End If
            Dim w As Integer = Math.Min(Value.Width, r.Width)
            Dim h As Integer = Math.Min(Value.Height, r.Height)
            Dim x As Integer
            Select Case alignment
                Case ContentAlignment.MiddleLeft : x = r.Left
                Case ContentAlignment.MiddleRight : x = r.Right - w
                Case Else : x = r.Left + (r.Width - w) \ 2
            End Select
            Dim y As Integer = r.Top + (r.Height - h) \ 2
            g.DrawImage(Value, New Rectangle(x, y, w, h))
        End Sub
    End Class

    ''' <summary>A button face drawn with the system theme.</summary>
    Public Class ButtonThemed
        Public Property Style As ButtonStyle = ButtonStyle.Normal

        ''' <summary>Draws the button face over the rectangle in the given back colour.</summary>
        Friend Sub Draw(g As Graphics, r As Rectangle, backColor As Color, borderColor As Color)
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Dim face As Color = If(backColor.IsEmpty, SystemColors.Control, backColor)
            Select Case Style
                Case ButtonStyle.Hot : face = ControlPaint.Light(face, 0.5F)
                Case ButtonStyle.Pressed : face = ControlPaint.Dark(face, 0.05F)
            End Select
            Using b As New SolidBrush(face)
                g.FillRectangle(b, r)
            End Using
            Using p As New Pen(If(borderColor.IsEmpty, SystemColors.ControlDark, borderColor))
                g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
            End Using
        End Sub
    End Class

End Namespace
