Partial Class frmTesoreria
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private _lvCuentas As ListView
    Private _lvMovs As ListView
    Private _lblTotal As ToolStripStatusLabel
    Private _lblSaldo As ToolStripStatusLabel

End Class
