' SunatService stand-in: sends the voids (communication of voided documents) that Monitor SUNAT asks for.
Namespace SunatService
    Module Bajas
        Public Sub Procesar()
        End Sub
    End Module
End Namespace
