Option Strict On
Option Explicit On
Imports System.Collections.Generic

Namespace JalraLia
Public Class SirePeriodosResult
    Public Property Exitoso As Boolean
    Public Property MensajeError As String
    Public Property Periodos As List(Of String)

    ''' <summary>
    ''' A failure result leaves Periodos as Nothing, so callers must check Exitoso before iterating.
    ''' </summary>
    Public Shared Function Fallido(msg As String) As SirePeriodosResult
        Return New SirePeriodosResult() With {.Exitoso = False, .MensajeError = msg}
    End Function
End Class

Public Class SireTicketResult
    Public Property Exitoso             As Boolean
    Public Property MensajeError        As String
    ' La SUNAT retorna el ticket como número (ej: "5062826643")
    Public Property NumTicket           As String
    Public Property Periodo             As String

    ''' <summary>
    ''' A failure result leaves NumTicket and Periodo as Nothing.
    ''' </summary>
    Public Shared Function Fallido(msg As String) As SireTicketResult
        Return New SireTicketResult() With {.Exitoso = False, .MensajeError = msg}
    End Function
End Class

Public Class SireEstadoResult
    Public Property Exitoso                 As Boolean
    Public Property MensajeError            As String
    ' NumTicket y NombreArchivo son String (Newtonsoft los retorna como strings)
    Public Property NumTicket               As String
    Public Property CodEstado               As String   ' 00=listo, 98=en proceso, 99=con errores
    ''' <summary>
    ''' Listo and ConError are plain properties. Nothing here derives them from CodEstado, so
    ''' whoever sets CodEstado must set both to match.
    ''' </summary>
    Public Property Listo                   As Boolean  ' True cuando CodEstado = "00"
    Public Property ConError                As Boolean  ' True cuando CodEstado = "99"
    Public Property NombreArchivo           As String   ' Nombre del archivo ZIP comprimido
    Public Property NombreArchivoContenido  As String   ' Nombre del contenido (RES/REV/ERR)
    Public Property CodTipoArchivoReporte   As String   ' "01"=zip dentro de zip, "02"=zip simple
    Public Property MensajeEstado           As String
    Public Property JsonRaw                 As String   ' JSON original para diagnostico

    ''' <summary>
    ''' A failure result leaves every other field Nothing or False, including Listo; check Exitoso
    ''' first.
    ''' </summary>
    Public Shared Function Fallido(msg As String) As SireEstadoResult
        Return New SireEstadoResult() With {.Exitoso = False, .MensajeError = msg}
    End Function
End Class

End Namespace
