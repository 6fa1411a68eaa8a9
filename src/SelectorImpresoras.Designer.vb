Partial Friend Class SelectorImpresoras
    Inherits Form

    Private ReadOnly _lst As New ListView
    Private ReadOnly _chk As New ListView
    Private ReadOnly _btnOk As New Button
    Private ReadOnly _btnCancel As New Button

End Class
