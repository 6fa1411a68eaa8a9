' Stand-in for the VS2015 theme's pane tab strip (DockPanelSuite theme package, not served): draws one tab
' per content of a pane, activates the tab clicked and closes a document from the cross on its tab.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace WeifenLuo.WinFormsUI.Docking

    Friend Class VS2015BluePaneStrip
        Inherits DockPaneStripBase

        Private Const CloseSize As Integer = 14
        Private ReadOnly _rects As New List(Of Rectangle)

        Public Sub New(pane As DockPane)
            MyBase.New(pane)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Font = SystemFonts.MenuFont
        End Sub

        Private ReadOnly Property IsDocument As Boolean
            Get
                Return Appearance = DockPane.AppearanceStyle.Document
            End Get
        End Property

        Protected Overrides Function MeasureHeight() As Integer
            If Not IsDocument AndAlso Tabs.Count <= 1 Then Return 0
            Return Math.Max(Font.Height + 10, 24)
        End Function

        Private Function TabText(i As Integer) As String
            Dim c = Tabs(i).Content
            Return If(c.DockHandler.TabText, "")
        End Function

        ' Lays the tabs out from the left; when they do not fit, every tab is narrowed alike.
        Private Sub CalcTabs()
            _rects.Clear()
            Dim widths As New List(Of Integer)
            Dim total As Integer = 0
            For i = 0 To Tabs.Count - 1
                Dim w = TextRenderer.MeasureText(TabText(i), Font).Width + 16 + If(IsDocument, CloseSize + 4, 0)
                widths.Add(w)
                total += w
            Next
            ' When the tabs do not fit, this stub narrows every tab by the same ratio (never below
            ' 20 pixels), whereas the theme's document strip keeps tab widths and lists the hidden
            ' documents in a drop-down from a button at the right.
            Dim room = Math.Max(ClientSize.Width - 4, 1)
            Dim ratio As Double = If(total > room, room / total, 1.0)
            Dim x As Integer = 2
            Dim h As Integer = If(IsDocument, ClientSize.Height - 2, ClientSize.Height - 1)
            For i = 0 To Tabs.Count - 1
                Dim w = Math.Max(CInt(widths(i) * ratio), 20)
                _rects.Add(New Rectangle(x, 0, w, h))
                x += w
            Next
        End Sub

        Private Function CloseRect(r As Rectangle) As Rectangle
            Return New Rectangle(r.Right - CloseSize - 4, r.Top + (r.Height - CloseSize) \ 2, CloseSize, CloseSize)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            CalcTabs()
            Dim pal = VS2015BluePalette.Current(DockPane.DockPanel)
            Dim g = e.Graphics
            Dim back = If(IsDocument, pal.MainWindowActive.Background, pal.ToolWindowTabUnselected.Background)
            Using b As New SolidBrush(back)
                g.FillRectangle(b, ClientRectangle)
            End Using
            For i = 0 To Tabs.Count - 1
                Dim r = _rects(i)
                Dim active = Tabs(i).Content Is DockPane.ActiveContent
                Dim fill As Color, fore As Color
                If IsDocument Then
                    If active Then
                        fill = If(DockPane.IsActivated, pal.TabSelectedActive.Background, pal.TabSelectedInactive.Background)
                        fore = If(DockPane.IsActivated, pal.TabSelectedActive.Text, pal.TabSelectedInactive.Text)
                    Else
                        fill = pal.TabUnselected.Background
                        fore = pal.TabUnselected.Text
                    End If
                Else
                    fill = If(active, pal.ToolWindowTabSelectedActive.Background, pal.ToolWindowTabUnselected.Background)
                    fore = If(active, pal.ToolWindowTabSelectedActive.Text, pal.ToolWindowTabUnselected.Text)
                End If
                Using b As New SolidBrush(fill)
                    g.FillRectangle(b, r)
                End Using
                Dim textRect = New Rectangle(r.X + 6, r.Y, r.Width - 12 - If(IsDocument, CloseSize + 2, 0), r.Height)
                TextRenderer.DrawText(g, TabText(i), Font, textRect, fore,
                    TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine)
                If IsDocument AndAlso active AndAlso Tabs(i).Content.DockHandler.CloseButton Then
                    Dim cr = CloseRect(r)
                    Using p As New Pen(fore, 2)
                        g.DrawLine(p, cr.Left + 3, cr.Top + 3, cr.Right - 3, cr.Bottom - 3)
                        g.DrawLine(p, cr.Right - 3, cr.Top + 3, cr.Left + 3, cr.Bottom - 3)
                    End Using
                End If
            Next
            If IsDocument Then
                ' The band under the tabs, in the colour of the selected tab.
                Dim band = If(DockPane.IsActivated, pal.TabSelectedActive.Background, pal.TabSelectedInactive.Background)
                Using b As New SolidBrush(band)
                    g.FillRectangle(b, 0, ClientSize.Height - 2, ClientSize.Width, 2)
                End Using
            End If
        End Sub

        Protected Overrides Function HitTest(point As Point) As Integer
            CalcTabs()
            For i = 0 To _rects.Count - 1
                If _rects(i).Contains(point) Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Left OrElse Not IsDocument Then Return
            Dim i = HitTest(e.Location)
            If i < 0 OrElse Tabs(i).Content IsNot DockPane.ActiveContent Then Return
            If Tabs(i).Content.DockHandler.CloseButton AndAlso CloseRect(_rects(i)).Contains(e.Location) Then TryCloseTab(i)
        End Sub

        Protected Overrides Function GetTabBounds(tab As Tab) As Rectangle
            CalcTabs()
            Dim i = Tabs.IndexOf(tab)
            If i < 0 OrElse i >= _rects.Count Then Return Rectangle.Empty
            Return _rects(i)
        End Function

        ' The outline of a tab with its pane below it, in screen coordinates.
        Public Overrides Function GetOutline(index As Integer) As GraphicsPath
            CalcTabs()
            Dim path As New GraphicsPath()
            If index >= 0 AndAlso index < _rects.Count Then path.AddRectangle(RectangleToScreen(_rects(index)))
            path.AddRectangle(DockPane.RectangleToScreen(DockPane.DisplayingRectangle))
            Return path
        End Function

        Protected Overrides Sub EnsureTabVisible(content As IDockContent)
            Invalidate()
        End Sub

        Protected Overrides Sub OnRefreshChanges()
            MyBase.OnRefreshChanges()
            Invalidate()
        End Sub

    End Class

End Namespace
