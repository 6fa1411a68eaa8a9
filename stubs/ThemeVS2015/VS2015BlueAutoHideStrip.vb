' Stand-in for the VS2015 theme's auto-hide strip (DockPanelSuite theme package, not served): draws a tab for
' each auto-hidden content along the four edges of the DockPanel and tells the core which tab is under a point.
Imports System.Drawing
Imports System.Windows.Forms

Namespace WeifenLuo.WinFormsUI.Docking

    Friend Class VS2015BlueAutoHideStrip
        Inherits AutoHideStripBase

        Private Shared ReadOnly States() As DockState = {DockState.DockTopAutoHide, DockState.DockBottomAutoHide, DockState.DockLeftAutoHide, DockState.DockRightAutoHide}
        Private ReadOnly _rects As New Dictionary(Of IDockContent, Rectangle)

        Public Sub New(panel As DockPanel)
            MyBase.New(panel)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Font = SystemFonts.MenuFont
        End Sub

        Protected Overrides Function MeasureHeight() As Integer
            Return Math.Max(Font.Height + 8, 22)
        End Function

        ' Tabs follow one another along each strip: across for top/bottom, downwards for left/right.
        Private Sub CalcTabs()
            _rects.Clear()
            For Each st In States
                Dim strip = GetTabStripRectangle(st)
                If strip.IsEmpty Then Continue For
                Dim vertical = (st = DockState.DockLeftAutoHide OrElse st = DockState.DockRightAutoHide)
                Dim pos As Integer = If(vertical, strip.Top, strip.Left)
                Dim panes = GetPanes(st)
                For p = 0 To panes.Count - 1
                    Dim tabs = panes(p).AutoHideTabs
                    For t = 0 To tabs.Count - 1
                        Dim c = tabs(t).Content
                        Dim len = TextRenderer.MeasureText(If(c.DockHandler.TabText, ""), Font).Width + 16
                        If vertical Then
                            _rects(c) = New Rectangle(strip.Left, pos, strip.Width, len)
                        Else
                            _rects(c) = New Rectangle(pos, strip.Top, len, strip.Height)
                        End If
                        pos += len + 4
                    Next
                    pos += 8
                Next
            Next
        End Sub

        ' The strip control spans the whole DockPanel: only its four edge strips may cover what lies below.
        Private Sub SetStripRegion()
            Dim rgn As New Region(Rectangle.Empty)
            For Each st In States
                Dim strip = GetTabStripRectangle(st)
                If Not strip.IsEmpty Then rgn.Union(strip)
            Next
            Dim old = Region
            Region = rgn
            If old IsNot Nothing Then old.Dispose()
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            SetStripRegion()
        End Sub

        ' Mono does not cut child windows to their Region: after each layout of the DockPanel the strip goes
        ' behind the dock windows, which never overlap the edge strips.
        Private _host As Control

        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            If _host IsNot Nothing Then RemoveHandler _host.Layout, AddressOf HostLayout
            _host = Parent
            If _host IsNot Nothing Then AddHandler _host.Layout, AddressOf HostLayout
        End Sub

        Private Sub HostLayout(sender As Object, e As LayoutEventArgs)
            If _host IsNot Nothing AndAlso _host.Controls.GetChildIndex(Me) < _host.Controls.Count - 1 Then SendToBack()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            CalcTabs()
            Dim pal = VS2015BluePalette.Current(DockPanel).AutoHideStripDefault
            Using b As New SolidBrush(pal.Background)
                For Each st In States
                    Dim strip = GetTabStripRectangle(st)
                    If Not strip.IsEmpty Then e.Graphics.FillRectangle(b, strip)
                Next
            End Using
            For Each kv In _rects
                Dim r = kv.Value
                Dim vertical = r.Height > r.Width
                Using p As New Pen(pal.Border, 3)
                    If vertical Then
                        e.Graphics.DrawLine(p, r.Left + 1, r.Top, r.Left + 1, r.Bottom)
                    Else
                        e.Graphics.DrawLine(p, r.Left, r.Bottom - 2, r.Right, r.Bottom - 2)
                    End If
                End Using
                Dim text = If(kv.Key.DockHandler.TabText, "")
                If vertical Then
                    ' Text running downwards: turn the drawing a quarter about the tab's corner.
                    Dim state = e.Graphics.Save()
                    e.Graphics.TranslateTransform(r.Right, r.Top)
                    e.Graphics.RotateTransform(90)
                    TextRenderer.DrawText(e.Graphics, text, Font, New Rectangle(0, 0, r.Height, r.Width), pal.Text,
                        TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
                    e.Graphics.Restore(state)
                Else
                    TextRenderer.DrawText(e.Graphics, text, Font, r, pal.Text,
                        TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
                End If
            Next
        End Sub

        Protected Overrides Function HitTest(point As Point) As IDockContent
            CalcTabs()
            For Each kv In _rects
                If kv.Value.Contains(point) Then Return kv.Key
            Next
            Return Nothing
        End Function

        Protected Overrides Function GetTabBounds(tab As Tab) As Rectangle
            CalcTabs()
            Dim r As Rectangle
            If tab IsNot Nothing AndAlso _rects.TryGetValue(tab.Content, r) Then Return r
            Return Rectangle.Empty
        End Function

        Protected Overrides Sub OnRefreshChanges()
            MyBase.OnRefreshChanges()
            SetStripRegion()
            Invalidate()
        End Sub

    End Class

End Namespace
