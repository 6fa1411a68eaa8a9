Imports System.Windows.Forms

Partial Public Class frmQRAcceso

    ' Controles ya creados (se actualizan en PintarAmbos)
    Private ReadOnly _picInstalar As New PictureBox()
    Private ReadOnly _picAcoplar As New PictureBox()
    Private ReadOnly _lblInstalarUrl As New LinkLabel()
    Private ReadOnly _lblAcoplar As New Label()

End Class
