' Stands in for the commercial Qios DevSuite components: QTextBox, a text box with a cue text.
Namespace Qios.DevSuite.Components

    Public Class QTextBox
        Inherits TextBox

        Private _cueText As String = ""

        Public Property CueText As String
            Get
                Return _cueText
            End Get
            Set(value As String)
                _cueText = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub WndProc(ByRef m As Message)
            MyBase.WndProc(m)
            QCueText.PaintAfter(Me, m, _cueText, TextLength = 0)
        End Sub
    End Class

End Namespace
