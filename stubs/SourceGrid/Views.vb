' Stand-in for SourceGrid's cell views: they carry the colours, font, alignment and border of a cell
' and draw it (plain cell, column header, button).
Imports DevAge.Drawing

Namespace SourceGrid.Cells.Views

    ''' <summary>What a cell view carries.</summary>
    Public Interface IView
        Property BackColor As Color
        Property ForeColor As Color
        Property Font As Font
        Property TextAlignment As DevAge.Drawing.ContentAlignment
        Property Border As RectangleBorder
    End Interface

    ''' <summary>The view of a plain cell. An empty colour or a missing font takes the grid's own.</summary>
    Public Class Cell
        Implements IView

        Friend Shared ReadOnly DefaultView As New Cell()

        Protected Const TextPadding As Integer = 3

        Public Sub New()
            Dim gridLine As New BorderLine(Color.FromArgb(224, 224, 224))
            Dim none As New BorderLine(Color.Empty, 0)
            Border = New RectangleBorder(none, none, gridLine, gridLine)
        End Sub

        Public Property BackColor As Color Implements IView.BackColor
        Public Property ForeColor As Color Implements IView.ForeColor
        Public Property Font As Font Implements IView.Font
        Public Property TextAlignment As DevAge.Drawing.ContentAlignment = DevAge.Drawing.ContentAlignment.MiddleLeft Implements IView.TextAlignment
        Public Property Border As RectangleBorder Implements IView.Border

        Friend Function EffectiveFont(grid As Grid) As Font
            Return If(Font, grid.Font)
        End Function

        Friend Function EffectiveForeColor(grid As Grid) As Color
            Return If(ForeColor.IsEmpty, grid.ForeColor, ForeColor)
        End Function

        Friend Overridable Function EffectiveBackColor(grid As Grid) As Color
            Return If(BackColor.IsEmpty, grid.BackColor, BackColor)
        End Function

        ''' <summary>Draws background, selection tint, border and content of one cell.</summary>
        Friend Sub DrawCell(g As Graphics, r As Rectangle, cell As ICell, grid As Grid, pos As Position, selected As Boolean, focused As Boolean)
            Using b As New SolidBrush(EffectiveBackColor(grid))
                g.FillRectangle(b, r)
            End Using
            DrawContent(g, r, cell, grid, pos)
            If selected Then
                Using b As New SolidBrush(Color.FromArgb(70, SystemColors.Highlight))
                    g.FillRectangle(b, r)
                End Using
            End If
            Border.Draw(g, r)
            If focused Then
                Using p As New Pen(SystemColors.Highlight, 1)
                    g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
                End Using
            End If
        End Sub

        Protected Friend Overridable Sub DrawContent(g As Graphics, r As Rectangle, cell As ICell, grid As Grid, pos As Position)
            Dim textRect As Rectangle = Rectangle.Inflate(r, -TextPadding, 0)
            ' This plain Cell view finds a CheckBox cell by type test and paints its box itself.
            ' SourceGrid instead gives CheckBox cells their own CheckBox view, which has its own
            ' alignment settings.
            Dim chk = TryCast(cell, Cells.CheckBox)
            If chk IsNot Nothing Then
                Dim side As Integer = Math.Min(13, Math.Max(0, r.Height - 4))
                Dim x As Integer
                If String.IsNullOrEmpty(chk.DisplayText) Then
                    x = r.Left + (r.Width - side) \ 2
                Else
                    x = r.Left + TextPadding
                End If
                Dim box As New Rectangle(x, r.Top + (r.Height - side) \ 2, side, side)
                If side > 0 Then ControlPaint.DrawCheckBox(g, box, If(chk.IsChecked, ButtonState.Checked Or ButtonState.Flat, ButtonState.Flat))
                textRect = Rectangle.FromLTRB(box.Right + TextPadding, r.Top, r.Right - TextPadding, r.Bottom)
            End If
            DrawText(g, textRect, cell.DisplayText, grid)
        End Sub

        Protected Sub DrawText(g As Graphics, r As Rectangle, text As String, grid As Grid)
            If String.IsNullOrEmpty(text) OrElse r.Width <= 0 OrElse r.Height <= 0 Then Return
            TextRenderer.DrawText(g, text, EffectiveFont(grid), r, EffectiveForeColor(grid), TextFlags(TextAlignment, text))
        End Sub

        Friend Shared Function TextFlags(alignment As DevAge.Drawing.ContentAlignment, text As String) As TextFormatFlags
            Dim f As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis Or TextFormatFlags.VerticalCenter
            If text IsNot Nothing AndAlso text.Contains(vbLf) Then
                f = f Or TextFormatFlags.WordBreak
            Else
                f = f Or TextFormatFlags.SingleLine
            End If
            Select Case alignment
                Case DevAge.Drawing.ContentAlignment.MiddleCenter : f = f Or TextFormatFlags.HorizontalCenter
                Case DevAge.Drawing.ContentAlignment.MiddleRight : f = f Or TextFormatFlags.Right
                Case Else : f = f Or TextFormatFlags.Left
            End Select
            Return f
        End Function

        ''' <summary>The size the cell's content needs, padding included.</summary>
        Friend Overridable Function Measure(cell As ICell, grid As Grid, cache As Dictionary(Of String, Size)) As Size
            Dim text As String = cell.DisplayText
            Dim sz As Size = MeasureText(text, EffectiveFont(grid), cache)
            Dim w As Integer = sz.Width + 2 * TextPadding + 2
            If TypeOf cell Is Cells.CheckBox Then w += 13 + TextPadding
            Return New Size(w, sz.Height + 6)
        End Function

        Protected Shared Function MeasureText(text As String, font As Font, cache As Dictionary(Of String, Size)) As Size
            If String.IsNullOrEmpty(text) Then Return New Size(0, font.Height)
            Dim key As String = font.GetHashCode().ToString() & ChrW(1) & text
            Dim sz As Size
            If cache IsNot Nothing AndAlso cache.TryGetValue(key, sz) Then Return sz
            sz = TextRenderer.MeasureText(text, font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.NoPadding)
            If cache IsNot Nothing Then cache(key) = sz
            Return sz
        End Function
    End Class

    ''' <summary>The view of a column header; it shows the sort direction of the sorted column.</summary>
    Public Class ColumnHeader
        Inherits Cell

        Public Sub New()
            BackColor = SystemColors.Control
            Dim line As New BorderLine(SystemColors.ControlDark)
            Dim none As New BorderLine(Color.Empty, 0)
            Border = New RectangleBorder(none, none, line, line)
        End Sub

        Protected Friend Overrides Sub DrawContent(g As Graphics, r As Rectangle, cell As ICell, grid As Grid, pos As Position)
            Dim textRect As Rectangle = Rectangle.Inflate(r, -TextPadding, 0)
            If grid.SortColumn = pos.Column AndAlso pos.Row < grid.FixedRows AndAlso r.Width > 16 Then
                textRect.Width -= 10
                Dim cx As Integer = r.Right - 10
                Dim cy As Integer = r.Top + r.Height \ 2
                Dim pts As Point() = If(grid.SortAscending,
                    New Point() {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 3)},
                    New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)})
                Using b As New SolidBrush(EffectiveForeColor(grid))
                    g.FillPolygon(b, pts)
                End Using
            End If
            DrawText(g, textRect, cell.DisplayText, grid)
        End Sub

        Friend Overrides Function Measure(cell As ICell, grid As Grid, cache As Dictionary(Of String, Size)) As Size
            Dim sz As Size = MyBase.Measure(cell, grid, cache)
            Return New Size(sz.Width + 12, sz.Height)
        End Function
    End Class

    ''' <summary>The view of a button cell: a themed button face with an optional image and caption.</summary>
    Public Class Button
        Inherits Cell

        Private ReadOnly _face As New DevAge.Drawing.VisualElements.ButtonThemed()

        Public Sub New()
            TextAlignment = DevAge.Drawing.ContentAlignment.MiddleCenter
        End Sub

        Public Property ElementImage As DevAge.Drawing.VisualElements.Image
        Public Property ImageAlignment As DevAge.Drawing.ContentAlignment = DevAge.Drawing.ContentAlignment.MiddleCenter
        Public Property ImageStretch As Boolean

        Friend Overrides Function EffectiveBackColor(grid As Grid) As Color
            Return grid.BackColor
        End Function

        Protected Friend Overrides Sub DrawContent(g As Graphics, r As Rectangle, cell As ICell, grid As Grid, pos As Position)
            Dim face As Rectangle = Rectangle.Inflate(r, -2, -2)
            If grid.PressedPosition = pos Then
                _face.Style = ButtonStyle.Pressed
            ElseIf grid.HotPosition = pos Then
                _face.Style = ButtonStyle.Hot
            Else
                _face.Style = ButtonStyle.Normal
            End If
            _face.Draw(g, face, BackColor, Border.Left.Color)
            Dim inner As Rectangle = Rectangle.Inflate(face, -2, -1)
            If ElementImage IsNot Nothing AndAlso ElementImage.Value IsNot Nothing Then
                ElementImage.Draw(g, inner, ImageAlignment, ImageStretch)
            End If
            DrawText(g, inner, cell.DisplayText, grid)
        End Sub

        Friend Overrides Function Measure(cell As ICell, grid As Grid, cache As Dictionary(Of String, Size)) As Size
            Dim sz As Size = MyBase.Measure(cell, grid, cache)
            Dim w As Integer = sz.Width + 8
            Dim h As Integer = sz.Height + 4
            If ElementImage IsNot Nothing AndAlso ElementImage.Value IsNot Nothing Then
                w = Math.Max(w, ElementImage.Value.Width + 12)
                h = Math.Max(h, ElementImage.Value.Height + 6)
            End If
            Return New Size(w, h)
        End Function
    End Class

End Namespace
