Partial Public Class frmEditarTabla10

    Private _txtCodigo As TextBox
    Private _txtDescCorta As TextBox
    Private _txtDescripcion As TextBox
    Private _chkVigente As CheckBox

End Class
