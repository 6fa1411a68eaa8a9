' Stands in for the commercial Qios DevSuite components: draws the grey cue text its input controls show while empty.
Namespace Qios.DevSuite.Components

    Friend Module QCueText
        Private Const WM_PAINT As Integer = &HF

        Friend Sub PaintAfter(control As Control, ByRef m As Message, cue As String, isEmpty As Boolean)
            If m.Msg <> WM_PAINT OrElse String.IsNullOrEmpty(cue) OrElse Not isEmpty OrElse control.Focused Then Return
            Using g As Graphics = control.CreateGraphics()
                TextRenderer.DrawText(g, cue, control.Font, control.ClientRectangle, SystemColors.GrayText,
                                      TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.TextBoxControl)
            End Using
        End Sub
    End Module

End Namespace
