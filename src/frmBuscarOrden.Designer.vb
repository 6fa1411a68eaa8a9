Partial Class frmBuscarOrden
    Inherits System.Windows.Forms.Form

    Private _txtBuscar As System.Windows.Forms.TextBox
    Private _cboEstado As System.Windows.Forms.ComboBox
    Private _lista As System.Windows.Forms.ListView
    Private _lblResumen As System.Windows.Forms.Label
    Private WithEvents _reloj As System.Windows.Forms.Timer

End Class
