Partial Class CertificadosDigitales
    Inherits System.Windows.Forms.Form

    Private ReadOnly lv As New System.Windows.Forms.ListView()
    Private ReadOnly btnSubir As New System.Windows.Forms.Button()
    Private ReadOnly btnActivar As New System.Windows.Forms.Button()
    Private ReadOnly btnEliminar As New System.Windows.Forms.Button()
    Private ReadOnly btnCerrar As New System.Windows.Forms.Button()
    Private ReadOnly lblInfo As New System.Windows.Forms.Label()
End Class
