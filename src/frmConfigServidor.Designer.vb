Partial Class frmConfigServidor
    Inherits System.Windows.Forms.Form

    Private txtServidor As TextBox
    Private txtPuerto As TextBox
    Private cboBD As ComboBox
    Private lblEstado As Label
    Private btnGuardar As Button
End Class
