Partial Public Class frmOrquestadorEsquema

    Private ReadOnly _log As New TextBox()
    Private ReadOnly _btnIniciar As New Button()
    Private ReadOnly _btnCerrar As New Button()
    Private ReadOnly _lblEstado As New Label()

End Class
