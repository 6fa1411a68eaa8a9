' Stands in for the commercial Qios DevSuite components: QButton, a push button with text and image.
Namespace Qios.DevSuite.Components

    Public Class QButton
        Inherits Button
    End Class

End Namespace
