Partial Class frmEditarTipoMovimiento

    Private _txtId As TextBox
    Private _txtDescripcion As TextBox
    Private _txtSunat As TextBox
    Private _cboClase As ComboBox
    Private _chkTransferencia As CheckBox
    Private _chkReservado As CheckBox
    Private _chkGuia As CheckBox
    Private _chkExigeCosto As CheckBox
    Private _chkAfectaPromedio As CheckBox
    Private _chkActivo As CheckBox

End Class
