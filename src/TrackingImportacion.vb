''' <summary>
''' Property-only record of one import-tracking event for a purchase order. FechaRegistro is a plain
''' Date, while FechaEvento, FechaEstimada and FechaReal are nullable and may be Nothing.
''' </summary>
Public Class TrackingImportacion
    Public Property IdTracking As Integer
    Public Property IdOC As Integer
    Public Property NumeroOC As String
    Public Property Evento As String
    Public Property FechaEvento As Date?
    Public Property FechaEstimada As Date?
    Public Property FechaReal As Date?
    Public Property Ubicacion As String
    Public Property Observaciones As String
    Public Property DocumentoReferencia As String
    Public Property EstadoEvento As String
    Public Property UsuarioRegistro As String
    Public Property FechaRegistro As Date
End Class
