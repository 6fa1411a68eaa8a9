''' <summary>
''' Carries the type, series, correlative number, file name and path, and ticket of one document.
''' </summary>
Public Class DocumentoResumen
    Public Property TipoDocumento As String
    Public Property Serie As String
    Public Property Correlativo As String
    Public Property FileName As String
    Public Property FilePath As String
    Public Property Ticket As String
End Class
