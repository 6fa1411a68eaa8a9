' Parses an error text of the form "code - message - Detalle: detail" into a cls_cdr_Error_cpe,
' then pulls the optional ticket, error, node and value fields out of the detail part. FromString
' is the only entry point. Input that doesn't fit the main pattern returns an object whose
' properties are all left Nothing.
Imports System.Text.RegularExpressions

Public Class cls_cdr_Error_cpe

    Public Property Codigo As String
    Public Property Mensaje As String
    Public Property Detalle As String

    ' Campos adicionales extraídos desde Detalle (opcionales)
    Public Property Ticket As String
    Public Property ErrorInfo As String
    Public Property Nodo As String
    Public Property Valor As String

    Public Shared Function FromString(input As String) As cls_cdr_Error_cpe
        Dim obj As New cls_cdr_Error_cpe()

        ' The message group is lazy, so it ends at the first "-" followed by "Detalle:". For
        ' example, "2033 - Error XML - Detalle: ticket: 12-A, error: x" gives Codigo "2033",
        ' Mensaje "Error XML" and Detalle "ticket: 12-A, error: x".
        Dim patternMain As String = "^(?<codigo>\d+)\s*-\s*(?<mensaje>.+?)\s*-\s*Detalle:\s*(?<detalle>.+)$"
        Dim match As Match = Regex.Match(input, patternMain)

        If match.Success Then
            obj.Codigo = match.Groups("codigo").Value.Trim()
            obj.Mensaje = match.Groups("mensaje").Value.Trim()
            obj.Detalle = match.Groups("detalle").Value.Trim()

            ' Detalle tipo: ticket: xxxx, error: yyyy, nodo: "...", valor: "..."
            Dim patternTicket = "ticket:\s*(?<ticket>[a-zA-Z0-9\-]+)"
            ' The error text runs up to the next comma. In the example above it is "x".
            Dim patternError = "error:\s*(?<error>[^,]+)"
            ' Node and value are captured only when they are in double quotes; unquoted values
            ' leave Nodo and Valor as Nothing.
            Dim patternNodo = "nodo:\s*""(?<nodo>[^""]+)"""
            Dim patternValor = "valor:\s*""(?<valor>[^""]+)"""

            Dim mTicket = Regex.Match(obj.Detalle, patternTicket)
            If mTicket.Success Then obj.Ticket = mTicket.Groups("ticket").Value

            Dim mError = Regex.Match(obj.Detalle, patternError)
            If mError.Success Then obj.ErrorInfo = mError.Groups("error").Value

            Dim mNodo = Regex.Match(obj.Detalle, patternNodo)
            If mNodo.Success Then obj.Nodo = mNodo.Groups("nodo").Value

            Dim mValor = Regex.Match(obj.Detalle, patternValor)
            If mValor.Success Then obj.Valor = mValor.Groups("valor").Value
        End If

        Return obj
    End Function

End Class
