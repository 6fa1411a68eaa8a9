' Stand-in for the DockPanelSuite theme VS2015BlueTheme (package not served): a plain blue/grey renderer.
' It gives the DockPanel every factory the core asks for when a theme is applied: tab strips, captions,
' auto-hide strip, dock windows, splitters, drag outline and dock indicators.
Imports System.Drawing
Imports System.Windows.Forms

Namespace WeifenLuo.WinFormsUI.Docking

    Public Class VS2015BlueTheme
        Inherits ThemeBase

        Public Sub New()
            ' The colours here are fixed in VS2015BluePalette.Initialize, whereas the theme
            ' package reads its palette from a Visual Studio theme file embedded in it.
            ColorPalette = New DockPanelColorPalette(New VS2015BluePalette())
            Skin = New DockPanelSkin()
            ShowAutoHideContentOnHover = False
            With Extender
                .DockPaneStripFactory = New VS2015BlueFactories()
                .DockPaneCaptionFactory = New VS2015BlueFactories()
                .AutoHideStripFactory = New VS2015BlueFactories()
                .AutoHideWindowFactory = New VS2015BlueFactories()
                .DockWindowFactory = New VS2015BlueFactories()
                .DockPaneSplitterControlFactory = New VS2015BlueFactories()
                .WindowSplitterControlFactory = New VS2015BlueFactories()
                .DockOutlineFactory = New VS2015BlueFactories()
                .DockIndicatorFactory = New VS2015BlueFactories()
                .PaneIndicatorFactory = New VS2015BlueFactories()
                .PanelIndicatorFactory = New VS2015BlueFactories()
            End With
        End Sub

    End Class

    ' The blue/grey colours, read back by the renderers through DockPanel.Theme.ColorPalette.
    Friend Class VS2015BluePalette
        Implements IPaletteFactory

        Friend Shared ReadOnly Frame As Color = Color.FromArgb(41, 57, 85)
        Friend Shared ReadOnly Accent As Color = Color.FromArgb(255, 242, 157)
        Friend Shared ReadOnly Blue As Color = Color.FromArgb(77, 96, 130)
        Friend Shared ReadOnly Grey As Color = Color.FromArgb(204, 213, 240)

        Public Sub Initialize(palette As DockPanelColorPalette) Implements IPaletteFactory.Initialize
            palette.MainWindowActive.Background = Frame
            palette.TabSelectedActive.Background = Accent
            palette.TabSelectedActive.Text = Color.Black
            palette.TabSelectedActive.Button = Color.Black
            palette.TabSelectedInactive.Background = Color.White
            palette.TabSelectedInactive.Text = Color.Black
            palette.TabSelectedInactive.Button = Color.Black
            palette.TabUnselected.Background = Blue
            palette.TabUnselected.Text = Color.White
            palette.TabUnselectedHovered.Background = Color.FromArgb(91, 113, 153)
            palette.TabUnselectedHovered.Text = Color.White
            palette.ToolWindowCaptionActive.Background = Accent
            palette.ToolWindowCaptionActive.Text = Color.Black
            palette.ToolWindowCaptionActive.Button = Color.Black
            palette.ToolWindowCaptionInactive.Background = Grey
            palette.ToolWindowCaptionInactive.Text = Color.Black
            palette.ToolWindowCaptionInactive.Button = Color.Black
            palette.ToolWindowTabSelectedActive.Background = Color.White
            palette.ToolWindowTabSelectedActive.Text = Color.Black
            palette.ToolWindowTabSelectedInactive.Background = Color.White
            palette.ToolWindowTabSelectedInactive.Text = Color.Black
            palette.ToolWindowTabUnselected.Background = Grey
            palette.ToolWindowTabUnselected.Text = Color.Black
            palette.ToolWindowBorder = Grey
            palette.ToolWindowSeparator = Blue
            palette.AutoHideStripDefault.Background = Frame
            palette.AutoHideStripDefault.Border = Grey
            palette.AutoHideStripDefault.Text = Color.White
            palette.AutoHideStripHovered.Background = Frame
            palette.AutoHideStripHovered.Border = Accent
            palette.AutoHideStripHovered.Text = Accent
            palette.DockTarget.Background = Color.White
            palette.DockTarget.Border = Blue
            palette.DockTarget.ButtonBackground = Grey
            palette.DockTarget.ButtonBorder = Blue
            palette.DockTarget.GlyphBackground = Color.FromArgb(0, 122, 204)
            palette.DockTarget.GlyphBorder = Frame
        End Sub

        ' The palette of the panel a control lives in, or a fresh one while the panel has none.
        Friend Shared Function Current(panel As DockPanel) As DockPanelColorPalette
            If panel IsNot Nothing AndAlso panel.Theme IsNot Nothing AndAlso panel.Theme.ColorPalette IsNot Nothing Then
                Return panel.Theme.ColorPalette
            End If
            Return New DockPanelColorPalette(New VS2015BluePalette())
        End Function

    End Class

    ' One factory object answers every factory interface of DockPanelExtender.
    Friend Class VS2015BlueFactories
        Implements DockPanelExtender.IDockPaneStripFactory, DockPanelExtender.IDockPaneCaptionFactory,
            DockPanelExtender.IAutoHideStripFactory, DockPanelExtender.IAutoHideWindowFactory,
            DockPanelExtender.IDockWindowFactory, DockPanelExtender.IDockPaneSplitterControlFactory,
            DockPanelExtender.IWindowSplitterControlFactory, DockPanelExtender.IDockOutlineFactory,
            DockPanelExtender.IDockIndicatorFactory, DockPanelExtender.IPaneIndicatorFactory,
            DockPanelExtender.IPanelIndicatorFactory

        Public Function CreateDockPaneStrip(pane As DockPane) As DockPaneStripBase Implements DockPanelExtender.IDockPaneStripFactory.CreateDockPaneStrip
            Return New VS2015BluePaneStrip(pane)
        End Function

        Public Function CreateDockPaneCaption(pane As DockPane) As DockPaneCaptionBase Implements DockPanelExtender.IDockPaneCaptionFactory.CreateDockPaneCaption
            Return New VS2015BluePaneCaption(pane)
        End Function

        Public Function CreateAutoHideStrip(panel As DockPanel) As AutoHideStripBase Implements DockPanelExtender.IAutoHideStripFactory.CreateAutoHideStrip
            Return New VS2015BlueAutoHideStrip(panel)
        End Function

        Public Function CreateAutoHideWindow(panel As DockPanel) As DockPanel.AutoHideWindowControl Implements DockPanelExtender.IAutoHideWindowFactory.CreateAutoHideWindow
            Return New VS2015BlueAutoHideWindow(panel)
        End Function

        Public Function CreateDockWindow(panel As DockPanel, state As DockState) As DockWindow Implements DockPanelExtender.IDockWindowFactory.CreateDockWindow
            Return New VS2015BlueDockWindow(panel, state)
        End Function

        Public Function CreatePaneSplitter(pane As DockPane) As DockPane.SplitterControlBase Implements DockPanelExtender.IDockPaneSplitterControlFactory.CreateSplitterControl
            Return New VS2015BluePaneSplitter(pane)
        End Function

        Public Function CreateWindowSplitter(host As ISplitterHost) As SplitterBase Implements DockPanelExtender.IWindowSplitterControlFactory.CreateSplitterControl
            If TypeOf host Is DockPanel.AutoHideWindowControl Then Return VS2015BlueAutoHideWindow.NewSplitter(host)
            Return New VS2015BlueWindowSplitter()
        End Function

        Public Function CreateDockOutline() As DockOutlineBase Implements DockPanelExtender.IDockOutlineFactory.CreateDockOutline
            Return New VS2015BlueDockOutline()
        End Function

        Public Function CreateDockIndicator(handler As DockPanel.DockDragHandler) As DockPanel.DockDragHandler.DockIndicator Implements DockPanelExtender.IDockIndicatorFactory.CreateDockIndicator
            Return New DockPanel.DockDragHandler.DockIndicator(handler)
        End Function

        Public Function CreatePaneIndicator(theme As ThemeBase) As DockPanel.IPaneIndicator Implements DockPanelExtender.IPaneIndicatorFactory.CreatePaneIndicator
            Return New VS2015BluePaneIndicator(theme)
        End Function

        Public Function CreatePanelIndicator(style As DockStyle, theme As ThemeBase) As DockPanel.IPanelIndicator Implements DockPanelExtender.IPanelIndicatorFactory.CreatePanelIndicator
            Return New VS2015BluePanelIndicator(style, theme)
        End Function

    End Class

    ' The windows that hold the panes of one dock state; the document window takes the frame colour.
    Friend Class VS2015BlueDockWindow
        Inherits DockWindow

        Public Sub New(panel As DockPanel, state As DockState)
            MyBase.New(panel, state)
            BackColor = VS2015BluePalette.Current(panel).MainWindowActive.Background
        End Sub

    End Class

    ' The window an auto-hidden pane slides out in: its splitter on the inner edge, the pane in the rest.
    Friend Class VS2015BlueAutoHideWindow
        Inherits DockPanel.AutoHideWindowControl

        Public Sub New(panel As DockPanel)
            MyBase.New(panel)
        End Sub

        ' The core's own draggable splitter for this window (its type is visible to subclasses only).
        Friend Shared Function NewSplitter(host As DockPanel.AutoHideWindowControl) As SplitterBase
            Dim s As New SplitterControl(host)
            s.BackColor = VS2015BluePalette.Frame
            Return s
        End Function

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            Dim size = DockPanel.Theme.Measures.AutoHideSplitterSize
            Dim r = ClientRectangle
            If m_splitter IsNot Nothing Then
                Select Case DockState
                    Case DockState.DockLeftAutoHide : m_splitter.Bounds = New Rectangle(r.Right - size, r.Top, size, r.Height)
                    Case DockState.DockRightAutoHide : m_splitter.Bounds = New Rectangle(r.Left, r.Top, size, r.Height)
                    Case DockState.DockTopAutoHide : m_splitter.Bounds = New Rectangle(r.Left, r.Bottom - size, r.Width, size)
                    Case DockState.DockBottomAutoHide : m_splitter.Bounds = New Rectangle(r.Left, r.Top, r.Width, size)
                End Select
            End If
            If ActivePane IsNot Nothing Then ActivePane.Bounds = DisplayingRectangle
            MyBase.OnLayout(e)
        End Sub

    End Class

    ' The bar between two panes of one dock window.
    Friend Class VS2015BluePaneSplitter
        Inherits DockPane.SplitterControlBase

        Public Sub New(pane As DockPane)
            MyBase.New(pane)
            BackColor = VS2015BluePalette.Current(pane.DockPanel).MainWindowActive.Background
        End Sub

    End Class

    ' The bar between a dock window and the document area.
    Friend Class VS2015BlueWindowSplitter
        Inherits SplitterBase

        Public Sub New()
            BackColor = VS2015BluePalette.Frame
        End Sub

    End Class

End Namespace
