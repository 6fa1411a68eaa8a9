''' <summary>
''' Contract for parsers that check whether input lines fit them and turn them into a
''' ResultadoImport.
''' </summary>
Public Interface ITesoreriaParser
    ReadOnly Property Nombre As String
    ReadOnly Property IdBanco As String
    Function Detecta(lineas As String()) As Boolean
    Function Parsear(lineas As String()) As ResultadoImport
End Interface
