Partial Class frmTipoCambioEdicion
    Inherits Form

    Private _dtp As DateTimePicker
    Private _txtCompra As TextBox
    Private _txtVenta As TextBox
    Private _lblReferencia As Label

End Class
