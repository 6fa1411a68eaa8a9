' Carry the outcome of an import and of a file download back to the caller: Exitoso marks success,
' and the Fallido factories set only Exitoso = False and MensajeError, leaving every other
' property at its default.
Namespace JalraLia

    Public Class SireImportResult
        Public Property Exitoso As Boolean
        Public Property MensajeError As String
        Public Property FilasImportadas As Integer
        Public Property Periodo As String

        ''' <summary>
        ''' A failed import therefore reports FilasImportadas as 0 and Periodo as Nothing.
        ''' </summary>
        Public Shared Function Fallido(msg As String) As SireImportResult
            Return New SireImportResult With {.Exitoso = False, .MensajeError = msg}
        End Function
    End Class


    Public Class SireDescargaResult
        Public Property Exitoso As Boolean
        Public Property MensajeError As String
        Public Property RutaArchivo As String
        Public Property NombreArchivo As String
        Public Property Periodo As String
        Public Property TamanioBytes As Long

        Public Shared Function Fallido(msg As String) As SireDescargaResult
            Return New SireDescargaResult With {.Exitoso = False, .MensajeError = msg}
        End Function
    End Class
End Namespace
