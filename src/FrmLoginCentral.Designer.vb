Partial Class FrmLoginCentral
    Inherits System.Windows.Forms.Form

    Private ReadOnly txtUser As TextBox
    Private ReadOnly txtPass As TextBox
End Class
