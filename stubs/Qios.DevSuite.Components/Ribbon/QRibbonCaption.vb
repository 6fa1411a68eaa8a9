' Stands in for the commercial Qios DevSuite components: QRibbonCaption, the caption bar at the top of a ribbon form.
' It shows its text and drags the form it sits on.
Namespace Qios.DevSuite.Components.Ribbon

    Public Class QRibbonCaption
        Inherits Label
        Implements ISupportInitialize

        Private _dragFrom As Point
        Private _dragging As Boolean

        Public Sub New()
            AutoSize = False
            BackColor = Color.FromArgb(43, 87, 154)
            ForeColor = Color.White
            Font = New Font(SystemFonts.CaptionFont, FontStyle.Bold)
            TextAlign = ContentAlignment.MiddleLeft
            Padding = New Padding(6, 0, 0, 0)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left Then
                _dragging = True
                _dragFrom = e.Location
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim form As Form = FindForm()
            If _dragging AndAlso form IsNot Nothing Then
                form.Location = New Point(form.Left + e.X - _dragFrom.X, form.Top + e.Y - _dragFrom.Y)
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            _dragging = False
        End Sub
    End Class

End Namespace
