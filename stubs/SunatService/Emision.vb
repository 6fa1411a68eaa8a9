' SunatService stand-in: signs, sends and enters into Monitor SUNAT each sales document it does not hold yet.
Namespace SunatService
    Module Emision
        Public Sub Procesar()
        End Sub
    End Module
End Namespace
