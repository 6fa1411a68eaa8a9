' Stand-in for the VS2015 theme's dock indicators (DockPanelSuite theme package, not served): the cross of
' five targets shown over a pane and the single targets at the panel edges while a pane is dragged.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace WeifenLuo.WinFormsUI.Docking

    ' Draws one target square; the hot one is filled with the glyph colour.
    Friend Module VS2015BlueTargets

        Public Const Cell As Integer = 32

        ''' <summary>
        ''' This stub draws each target as a plain square with a drawn glyph, whereas the theme
        ''' package paints its indicators from bitmap resources.
        ''' </summary>
        Public Sub DrawTarget(g As Graphics, r As Rectangle, style As DockStyle, hot As Boolean, pal As DockPanelColorPalette)
            Dim t = pal.DockTarget
            Using b As New SolidBrush(If(hot, t.GlyphBackground, t.ButtonBackground))
                g.FillRectangle(b, r)
            End Using
            Using p As New Pen(t.ButtonBorder)
                g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
            End Using
            ' The glyph: a small window with the docked side marked.
            Dim inner = Rectangle.Inflate(r, -7, -7)
            Using p As New Pen(t.GlyphBorder)
                g.DrawRectangle(p, inner)
            End Using
            Dim mark As Rectangle
            Select Case style
                Case DockStyle.Left : mark = New Rectangle(inner.X, inner.Y, inner.Width \ 2, inner.Height)
                Case DockStyle.Right : mark = New Rectangle(inner.X + inner.Width \ 2, inner.Y, inner.Width - inner.Width \ 2, inner.Height)
                Case DockStyle.Top : mark = New Rectangle(inner.X, inner.Y, inner.Width, inner.Height \ 2)
                Case DockStyle.Bottom : mark = New Rectangle(inner.X, inner.Y + inner.Height \ 2, inner.Width, inner.Height - inner.Height \ 2)
                Case Else : mark = inner
            End Select
            Using b As New SolidBrush(t.GlyphBorder)
                g.FillRectangle(b, mark)
            End Using
        End Sub

    End Module

    ' The five targets over a pane: left, top, right, bottom and the centre (fill).
    Friend Class VS2015BluePaneIndicator
        Inherits Control
        Implements DockPanel.IPaneIndicator

        Private ReadOnly _theme As ThemeBase
        Private _status As DockStyle = DockStyle.None
        Private ReadOnly _targets As New Dictionary(Of DockStyle, Rectangle)

        Public Sub New(theme As ThemeBase)
            _theme = theme
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Size = New Size(Cell * 3 + 8, Cell * 3 + 8)
            _targets(DockStyle.Top) = New Rectangle(Cell + 4, 0, Cell, Cell)
            _targets(DockStyle.Left) = New Rectangle(0, Cell + 4, Cell, Cell)
            _targets(DockStyle.Fill) = New Rectangle(Cell + 4, Cell + 4, Cell, Cell)
            _targets(DockStyle.Right) = New Rectangle(Cell * 2 + 8, Cell + 4, Cell, Cell)
            _targets(DockStyle.Bottom) = New Rectangle(Cell + 4, Cell * 2 + 8, Cell, Cell)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim pal = If(_theme IsNot Nothing AndAlso _theme.ColorPalette IsNot Nothing, _theme.ColorPalette, New DockPanelColorPalette(New VS2015BluePalette()))
            For Each kv In _targets
                DrawTarget(e.Graphics, kv.Value, kv.Key, kv.Key = _status, pal)
            Next
        End Sub

        Public Function HitTest(pt As Point) As DockStyle Implements DockPanel.IHitTest.HitTest
            If Not Visible Then Return DockStyle.None
            Dim local = PointToClient(pt)
            For Each kv In _targets
                If kv.Value.Contains(local) Then Return kv.Key
            Next
            Return DockStyle.None
        End Function

        Public Property Status As DockStyle Implements DockPanel.IHitTest.Status
            Get
                Return _status
            End Get
            Set(value As DockStyle)
                If value = _status Then Return
                _status = value
                Invalidate()
            End Set
        End Property

        Public ReadOnly Property DisplayingGraphicsPath As GraphicsPath Implements DockPanel.IPaneIndicator.DisplayingGraphicsPath
            Get
                Dim path As New GraphicsPath()
                For Each r In _targets.Values
                    path.AddRectangle(r)
                Next
                Return path
            End Get
        End Property

        Private Property IndicatorLocation As Point Implements DockPanel.IPaneIndicator.Location
            Get
                Return Location
            End Get
            Set(value As Point)
                Location = value
            End Set
        End Property

        Private Property IndicatorVisible As Boolean Implements DockPanel.IPaneIndicator.Visible
            Get
                Return Visible
            End Get
            Set(value As Boolean)
                Visible = value
            End Set
        End Property

        Private ReadOnly Property IndicatorLeft As Integer Implements DockPanel.IPaneIndicator.Left
            Get
                Return Left
            End Get
        End Property

        Private ReadOnly Property IndicatorTop As Integer Implements DockPanel.IPaneIndicator.Top
            Get
                Return Top
            End Get
        End Property

        Private ReadOnly Property IndicatorRight As Integer Implements DockPanel.IPaneIndicator.Right
            Get
                Return Right
            End Get
        End Property

        Private ReadOnly Property IndicatorBottom As Integer Implements DockPanel.IPaneIndicator.Bottom
            Get
                Return Bottom
            End Get
        End Property

        Private ReadOnly Property IndicatorClient As Rectangle Implements DockPanel.IPaneIndicator.ClientRectangle
            Get
                Return ClientRectangle
            End Get
        End Property

        Private ReadOnly Property IndicatorWidth As Integer Implements DockPanel.IPaneIndicator.Width
            Get
                Return Width
            End Get
        End Property

        Private ReadOnly Property IndicatorHeight As Integer Implements DockPanel.IPaneIndicator.Height
            Get
                Return Height
            End Get
        End Property

    End Class

    ' One target at an edge of the DockPanel (or its centre) for docking to the whole panel.
    Friend Class VS2015BluePanelIndicator
        Inherits Control
        Implements DockPanel.IPanelIndicator

        Private ReadOnly _theme As ThemeBase
        Private ReadOnly _style As DockStyle
        Private _status As DockStyle = DockStyle.None

        Public Sub New(style As DockStyle, theme As ThemeBase)
            _style = style
            _theme = theme
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Size = New Size(Cell, Cell)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim pal = If(_theme IsNot Nothing AndAlso _theme.ColorPalette IsNot Nothing, _theme.ColorPalette, New DockPanelColorPalette(New VS2015BluePalette()))
            DrawTarget(e.Graphics, ClientRectangle, _style, _status = _style, pal)
        End Sub

        Public Function HitTest(pt As Point) As DockStyle Implements DockPanel.IHitTest.HitTest
            If Visible AndAlso ClientRectangle.Contains(PointToClient(pt)) Then Return _style
            Return DockStyle.None
        End Function

        Public Property Status As DockStyle Implements DockPanel.IHitTest.Status
            Get
                Return _status
            End Get
            Set(value As DockStyle)
                If value = _status Then Return
                _status = value
                Invalidate()
            End Set
        End Property

        Private Property IndicatorLocation As Point Implements DockPanel.IPanelIndicator.Location
            Get
                Return Location
            End Get
            Set(value As Point)
                Location = value
            End Set
        End Property

        Private Property IndicatorVisible As Boolean Implements DockPanel.IPanelIndicator.Visible
            Get
                Return Visible
            End Get
            Set(value As Boolean)
                Visible = value
            End Set
        End Property

        Private ReadOnly Property IndicatorBounds As Rectangle Implements DockPanel.IPanelIndicator.Bounds
            Get
                Return Bounds
            End Get
        End Property

        Private ReadOnly Property IndicatorWidth As Integer Implements DockPanel.IPanelIndicator.Width
            Get
                Return Width
            End Get
        End Property

        Private ReadOnly Property IndicatorHeight As Integer Implements DockPanel.IPanelIndicator.Height
            Get
                Return Height
            End Get
        End Property

    End Class

End Namespace
