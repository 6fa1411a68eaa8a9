Partial Class frmSimuladorAccesos
    Inherits Form

    Private WithEvents cboUsuario As ComboBox
    Private WithEvents btnSimular As Button
    Private WithEvents txtFiltro As TextBox
    Private WithEvents chkSoloConcedidos As CheckBox
    Private lblResumen As Label
    Private lvw As ListView
End Class
