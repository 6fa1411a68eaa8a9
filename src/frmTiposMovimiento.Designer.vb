Partial Class frmTiposMovimiento

    Private _lv As ListView
    Private _txtFiltro As TextBox
    Private _chkSoloActivos As CheckBox
    Private _ts As ToolStrip
    Private _lblTotal As ToolStripStatusLabel

End Class
