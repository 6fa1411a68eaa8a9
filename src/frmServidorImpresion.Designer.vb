Partial Class frmServidorImpresion
    Inherits System.Windows.Forms.Form

    Private chkActivo As System.Windows.Forms.CheckBox
    Private txtPuerto As System.Windows.Forms.TextBox
    Private lblIp As System.Windows.Forms.Label
    Private txtUrlExterna As System.Windows.Forms.TextBox
    Private lblEstado As System.Windows.Forms.Label
    Private lblOtro As System.Windows.Forms.Label
    Private btnGuardar As System.Windows.Forms.Button
    Private btnTomar As System.Windows.Forms.Button
End Class
