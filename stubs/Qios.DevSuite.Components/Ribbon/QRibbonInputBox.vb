' Stands in for the commercial Qios DevSuite components: QRibbonInputBox, the ribbon's text input with a cue text.
Namespace Qios.DevSuite.Components.Ribbon

    Public Class QRibbonInputBox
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
