' Holds the plain data types a bank parser fills from a file, plus the shared CSV helpers it reads
' with. A parser splits each line with SplitCsv, fetches fields through Col, and converts text
' with ParseMonto, ParseFecha and IdMonedaDe. The account and its movements then travel together
' in one ResultadoImport, whose Nuevos and Duplicados stay zero until the importer stores the
' movements.
Imports System.Globalization
Imports System.Text

''' <summary>Datos de cuenta bancaria extraídos de un archivo.</summary>
Public Class CuentaBancariaImport
    Public Property IdBanco As String = "02"
    Public Property Numero As String = ""
    Public Property Titular As String = ""
    ''' <summary>
    ''' Defaults to 1 (Soles) and Estado to Activa; the statement parser never sets Estado, so those
    ''' accounts keep Activa.
    ''' </summary>
    Public Property IdMoneda As Integer = 1
    Public Property MonedaTexto As String = ""   ' "NUEVOS SOLES" / "DOLARES AMERICANOS"
    Public Property Tipo As String = ""          ' Corriente / Ahorro
    Public Property Estado As String = "Activa"
    Public Property SaldoLiquido As Decimal = 0
    Public Property SaldoNoDisp As Decimal = 0
    Public Property SaldoContable As Decimal = 0
End Class

''' <summary>Un movimiento leído del archivo, aún sin guardar en BD.</summary>
Public Class MovimientoBancarioImport
    Public Property Fecha As Date
    Public Property FechaValuta As Date?
    Public Property Descripcion As String = ""
    Public Property Monto As Decimal = 0          ' + depósito, - cargo
    Public Property Agencia As String = ""
    Public Property NroOperacion As String = ""
    Public Property UsuarioBanco As String = ""
    Public Property Saldo As Decimal?             ' saldo del archivo, si trae
End Class

''' <summary>Resultado de procesar un archivo.</summary>
Public Class ResultadoImport
    ''' <summary>
    ''' Stays False on every early exit of the importer, so callers can check it alone.
    ''' </summary>
    Public Property Exitoso As Boolean = False
    Public Property Mensaje As String = ""
    Public Property Formato As String = ""
    Public Property IdBanco As String = ""
    Public Property Cuenta As CuentaBancariaImport = Nothing
    Public Property Movimientos As New List(Of MovimientoBancarioImport)
    Public Property Nuevos As Integer = 0
    Public Property Duplicados As Integer = 0
End Class

''' <summary>Utilidades de lectura CSV (separa por comas respetando comillas).</summary>
Public NotInheritable Class TesoreriaCsv

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reads the line one character at a time: a quote starts quoted mode, a comma outside quotes
    ''' ends a field, and a doubled quote inside quotes gives one literal quote. The last field is
    ''' always added, so an empty line gives one empty field and Nothing gives an empty list; for
    ''' example a,"1,5" gives a and 1,5.
    ''' </summary>
    Public Shared Function SplitCsv(ByVal linea As String) As List(Of String)
        Dim resultado As New List(Of String)
        If linea Is Nothing Then Return resultado

        Dim actual As New StringBuilder()
        Dim enComillas As Boolean = False
        For i = 0 To linea.Length - 1
            Dim c = linea(i)
            If enComillas Then
                If c = """"c Then
                    If i + 1 < linea.Length AndAlso linea(i + 1) = """"c Then
                        actual.Append(""""c) : i += 1
                    Else
                        enComillas = False
                    End If
                Else
                    actual.Append(c)
                End If
            Else
                If c = """"c Then
                    enComillas = True
                ElseIf c = ","c Then
                    resultado.Add(actual.ToString()) : actual.Clear()
                Else
                    actual.Append(c)
                End If
            End If
        Next
        resultado.Add(actual.ToString())
        Return resultado
    End Function

    ''' <summary>
    ''' Returns an empty string for any index outside the list, including -1, which BcpParser passes
    ''' for header columns it did not find.
    ''' </summary>
    Public Shared Function Col(ByVal campos As List(Of String), ByVal i As Integer) As String
        If campos Is Nothing OrElse i < 0 OrElse i >= campos.Count Then Return ""
        Return campos(i).Trim()
    End Function

    ''' <summary>12,400.28 → 12400.28.</summary>
    Public Shared Function ParseMonto(ByVal s As String) As Decimal
        If String.IsNullOrWhiteSpace(s) Then Return 0
        ' Strips thousands commas and currency markers before parsing: "S/ 12,400.28" becomes
        ' "12400.28" and then 12400.28. Text that still fails to parse yields 0, the same as a
        ' blank cell.
        Dim t = s.Trim().Replace(",", "").Replace("S/", "").Replace("$", "").Trim()
        Dim d As Decimal
        If Decimal.TryParse(t, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then Return d
        Return 0
    End Function

    ''' <summary>Convierte dd/MM/yyyy (o variantes) a Date.</summary>
    Public Shared Function ParseFecha(ByVal s As String) As Date?
        If String.IsNullOrWhiteSpace(s) Then Return Nothing
        Dim d As Date
        ' Only these exact patterns match; a value with a time part gives Nothing, and BcpParser
        ' then skips that row.
        Dim formatos = {"dd/MM/yyyy", "d/M/yyyy", "dd-MM-yyyy", "yyyy-MM-dd"}
        If Date.TryParseExact(s.Trim(), formatos, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Return Nothing
    End Function

    ''' <summary>Mapea el texto de moneda del archivo al Id de la tabla Moneda.</summary>
    Public Shared Function IdMonedaDe(ByVal texto As String) As Integer
        ' Nothing becomes an empty string and falls through to 1; "DOLARES AMERICANOS" contains
        ' DOLAR and gives 2, while "NUEVOS SOLES" matches no test and gives 1.
        Dim t = (If(texto, "")).Trim().ToUpperInvariant()
        ' 1 = Soles · 2 = Dólares americanos · 3 = Euros
        If t.Contains("US") OrElse t.Contains("$") OrElse t.Contains("DOLAR") OrElse t.Contains("DÓLAR") Then Return 2
        If t.Contains("EUR") Then Return 3
        Return 1
    End Function

End Class
