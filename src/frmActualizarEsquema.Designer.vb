Partial Public Class frmActualizarEsquema

    Private ReadOnly lst, lstRec As ListView
    Private ReadOnly tabs As TabControl
    Private ReadOnly tpPend, tpRec As TabPage

    Private ReadOnly lblEstado As Label
    Private ReadOnly btnBuscar As Button
    Private ReadOnly btnAplicar As Button

End Class
