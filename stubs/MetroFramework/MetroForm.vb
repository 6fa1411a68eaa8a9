' Stand-in for MetroFramework.Forms.MetroForm: a form whose Style paints an accent stripe along its top edge.
Imports System.Drawing
Imports System.Windows.Forms

Namespace MetroFramework.Forms

    ''' <summary>
    ''' Keeps the system window frame, where the library's form is borderless.
    ''' </summary>
    Public Class MetroForm
        Inherits Form

        Private _style As MetroColorStyle = MetroColorStyle.Blue

        Public Property Style As MetroColorStyle
            Get
                Return _style
            End Get
            Set(value As MetroColorStyle)
                _style = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using b As New SolidBrush(StyleColor(_style))
                e.Graphics.FillRectangle(b, 0, 0, ClientSize.Width, 5)
            End Using
        End Sub

    End Class

End Namespace
