Partial Class frmRedimirCupon
    Private txtCupon As TextBox
    Private lblInfo As Label
    Private btnAplicar, btnCancelar As Button
End Class
