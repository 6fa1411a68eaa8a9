Partial Class frmEditarCentroCosto
    Inherits Form

    Private _txtId As TextBox
    Private _txtDesc As TextBox
    Private _chkActivo As CheckBox

End Class
