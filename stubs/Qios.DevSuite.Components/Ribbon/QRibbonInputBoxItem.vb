' Stands in for the commercial Qios DevSuite components: QRibbonInputBoxItem, a ribbon item that hosts an input box.
Namespace Qios.DevSuite.Components.Ribbon

    Public Class QRibbonInputBoxItem
        Inherits QCompositeMenuItem

        Public ReadOnly Property InputBox As New QInputBox

        Protected Overrides Sub OnControlSizeChanged()
            InputBox.Size = ControlSize
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then InputBox.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
