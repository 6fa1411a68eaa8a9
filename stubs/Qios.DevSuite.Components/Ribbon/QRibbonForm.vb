' Stands in for the commercial Qios DevSuite components: QRibbonForm, the ribbon-styled form; here a plain Windows Forms Form.
Namespace Qios.DevSuite.Components.Ribbon

    Public Class QRibbonForm
        Inherits Form
    End Class

End Namespace
