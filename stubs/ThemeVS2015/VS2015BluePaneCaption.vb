' Stand-in for the VS2015 theme's tool-window caption (DockPanelSuite theme package, not served): draws the
' caption of a docked pane and closes its active content from the cross at the right.
Imports System.Drawing
Imports System.Windows.Forms

Namespace WeifenLuo.WinFormsUI.Docking

    Friend Class VS2015BluePaneCaption
        Inherits DockPaneCaptionBase

        Private Const CloseSize As Integer = 14

        Public Sub New(pane As DockPane)
            MyBase.New(pane)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Font = SystemFonts.MenuFont
        End Sub

        Protected Overrides Function MeasureHeight() As Integer
            Return Math.Max(Font.Height + 8, 22)
        End Function

        Private ReadOnly Property CloseRect As Rectangle
            Get
                Return New Rectangle(ClientSize.Width - CloseSize - 4, (ClientSize.Height - CloseSize) \ 2, CloseSize, CloseSize)
            End Get
        End Property

        Private ReadOnly Property CanClose As Boolean
            Get
                Return DockPane.ActiveContent IsNot Nothing AndAlso DockPane.ActiveContent.DockHandler.CloseButton
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim pal = VS2015BluePalette.Current(DockPane.DockPanel)
            Dim cap = If(DockPane.IsActivated, pal.ToolWindowCaptionActive, pal.ToolWindowCaptionInactive)
            Using b As New SolidBrush(cap.Background)
                e.Graphics.FillRectangle(b, ClientRectangle)
            End Using
            Dim textRect = New Rectangle(4, 0, ClientSize.Width - CloseSize - 12, ClientSize.Height)
            TextRenderer.DrawText(e.Graphics, If(DockPane.CaptionText, ""), Font, textRect, cap.Text,
                TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine)
            ' This stub draws and handles only a close cross, whereas the VS2015 theme's caption
            ' also offers auto-hide (pin) and options buttons.
            If CanClose Then
                Dim cr = CloseRect
                Using p As New Pen(cap.Button, 2)
                    e.Graphics.DrawLine(p, cr.Left + 3, cr.Top + 3, cr.Right - 3, cr.Bottom - 3)
                    e.Graphics.DrawLine(p, cr.Right - 3, cr.Top + 3, cr.Left + 3, cr.Bottom - 3)
                End Using
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If e.Button = MouseButtons.Left AndAlso CanClose AndAlso CloseRect.Contains(e.Location) Then
                DockPane.CloseActiveContent()
                Return
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnRefreshChanges()
            MyBase.OnRefreshChanges()
            Invalidate()
        End Sub

    End Class

End Namespace
