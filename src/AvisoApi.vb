''' <summary>
''' Parámetros de notificación por API.
''' </summary>
Public Class OpcionesAvisoApi
    ''' <summary>
    ''' Url, Clave and Plantilla start as empty strings rather than Nothing, so they can be read
    ''' without null checks.
    ''' </summary>
    Public Property Url As String = ""
    Public Property Clave As String = ""
    Public Property Cabecera As String = "X-Api-Key"
    Public Property Plantilla As String = ""
    Public Property TimeoutSegundos As Integer = 30
End Class

Public Class ResultadoAvisoApi
    ''' <summary>
    ''' Ok, Duplicado and Incierto are separate flags; nothing here stops several being set
    ''' together.
    ''' </summary>
    Public Property Ok As Boolean
    Public Property CodigoHttp As Integer
    Public Property Mensaje As String = ""
    Public Property Duplicado As Boolean
    Public Property Incierto As Boolean
    Public Property Detalle As String = ""
End Class
