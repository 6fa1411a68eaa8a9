Partial Public Class frmTablaSunat10

    Private _lv As ListView
    Private _txtFiltro As TextBox
    Private _chkSoloVigentes As CheckBox
    Private _ts As ToolStrip
    Private _lblTotal As ToolStripStatusLabel

End Class
