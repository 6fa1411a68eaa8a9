' Stand-in for the VS2015 theme's drag outline (DockPanelSuite theme package, not served): while a pane is
' dragged, a translucent blue form marks where it will dock.
Imports System.Drawing
Imports System.Windows.Forms

Namespace WeifenLuo.WinFormsUI.Docking

    Friend Class VS2015BlueDockOutline
        Inherits DockOutlineBase

        Private ReadOnly _form As DragForm

        Public Sub New()
            _form = New DragForm()
            _form.BackColor = Color.FromArgb(0, 122, 204)
            _form.Opacity = 0.5
        End Sub

        Protected Overrides Sub OnShow()
            Dim r = Target()
            If r.IsEmpty Then
                _form.Visible = False
                Return
            End If
            _form.Bounds = r
            If Not _form.Visible Then _form.Show(False)
        End Sub

        Protected Overrides Sub OnClose()
            _form.Visible = False
        End Sub

        ' Screen rectangle the dragged content would take.
        Private Function Target() As Rectangle
            If DockTo Is Nothing Then Return FloatWindowBounds
            Dim whole = DockTo.RectangleToScreen(DockTo.ClientRectangle)
            If TypeOf DockTo Is DockPanel AndAlso Dock = DockStyle.Fill Then
                whole = DockTo.RectangleToScreen(DirectCast(DockTo, DockPanel).DocumentWindowBounds)
            End If
            Dim part = If(TypeOf DockTo Is DockPanel, 4, 2)
            Select Case Dock
                Case DockStyle.Left : Return New Rectangle(whole.X, whole.Y, whole.Width \ part, whole.Height)
                Case DockStyle.Right : Return New Rectangle(whole.Right - whole.Width \ part, whole.Y, whole.Width \ part, whole.Height)
                Case DockStyle.Top : Return New Rectangle(whole.X, whole.Y, whole.Width, whole.Height \ part)
                Case DockStyle.Bottom : Return New Rectangle(whole.X, whole.Bottom - whole.Height \ part, whole.Width, whole.Height \ part)
                Case DockStyle.Fill : Return whole
                Case Else : Return Rectangle.Empty
            End Select
        End Function

    End Class

End Namespace
