Imports WeifenLuo.WinFormsUI.Docking

Partial Class frmResetUsuarios
    Inherits DockContent

    '================== Controles ==================
    Private WithEvents _tool As ToolStrip
    Private WithEvents _cboEmpresa As ToolStripComboBox
    Private WithEvents _txtFiltro As ToolStripTextBox
    Private WithEvents _chkSoloProblemas As ToolStripButton
    Private WithEvents _btnRefrescar As ToolStripButton
    Private WithEvents _btnCrearAcceso As ToolStripButton
    Private WithEvents _btnAgregarEmpresa As ToolStripButton
    Private WithEvents _btnQuitarAcceso As ToolStripButton
    Private WithEvents _btnReset As ToolStripButton
    Private WithEvents _btnDesbloquear As ToolStripButton
    Private WithEvents _btnExigirCambio As ToolStripButton
    Private WithEvents _btnActivar As ToolStripButton
    Private WithEvents _btnUnificar As ToolStripButton
    Private WithEvents _btnQuitarHuerfanos As ToolStripButton
    Private WithEvents _lista As ListView
    Private _lblPie As Label

End Class
