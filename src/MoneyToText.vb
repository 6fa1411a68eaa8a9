Imports System.Globalization

''' <summary>An amount in Spanish words, as SUNAT's legend and the tickets print it:
''' "CIENTO VEINTITRES CON 45/100" (the callers add the currency).</summary>
Public Module MoneyToText

    ''' <summary>
    ''' Indexes 0–29 each name a whole word, so Cientos reads any remainder below 30 straight from
    ''' this table; index 0 is empty so a zero remainder adds nothing.
    ''' </summary>
    Private ReadOnly Unidades As String() = {"", "UNO", "DOS", "TRES", "CUATRO", "CINCO", "SEIS", "SIETE", "OCHO", "NUEVE",
        "DIEZ", "ONCE", "DOCE", "TRECE", "CATORCE", "QUINCE", "DIECISEIS", "DIECISIETE", "DIECIOCHO", "DIECINUEVE",
        "VEINTE", "VEINTIUNO", "VEINTIDOS", "VEINTITRES", "VEINTICUATRO", "VEINTICINCO", "VEINTISEIS", "VEINTISIETE",
        "VEINTIOCHO", "VEINTINUEVE"}
    ''' <summary>
    ''' Only indexes 3–9 are read, because remainders below 30 come from Unidades instead.
    ''' </summary>
    Private ReadOnly Decenas As String() = {"", "", "", "TREINTA", "CUARENTA", "CINCUENTA", "SESENTA", "SETENTA", "OCHENTA", "NOVENTA"}
    ''' <summary>
    ''' Index 0 is empty so amounts below one hundred get no hundreds word; exactly 100 never
    ''' reaches this table because Cientos returns "CIEN" first.
    ''' </summary>
    Private ReadOnly Centenas As String() = {"", "CIENTO", "DOSCIENTOS", "TRESCIENTOS", "CUATROCIENTOS", "QUINIENTOS",
        "SEISCIENTOS", "SETECIENTOS", "OCHOCIENTOS", "NOVECIENTOS"}

    ''' <summary>
    ''' Example: "1,234.5" loses its comma, parses as 1234.5 and gives "MIL DOSCIENTOS TREINTA Y
    ''' CUATRO CON 50/100". Nothing, or text that does not parse, gives "CERO CON 00/100".
    ''' </summary>
    Public Function Enletras(ByVal monto As String) As String
        Dim valor As Decimal
        ' Commas are taken as thousands separators and dropped, so the decimal mark must be a dot
        ' to match the invariant culture used below.
        Dim s = If(monto, "0").Trim().Replace(",", "")
        If Not Decimal.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, valor) Then valor = 0D
        ' Negative amounts are written as positive. Math.Round on a Decimal rounds to even by
        ' default, so 0.125 becomes 0.12.
        valor = Math.Round(Math.Abs(valor), 2)
        Dim entero = CLng(Math.Truncate(valor))
        ' The value is already rounded to two places, so this difference times 100 is a whole
        ' number from 0 to 99.
        Dim centimos = CInt((valor - entero) * 100D)
        Return Numero(entero) & " CON " & centimos.ToString("00") & "/100"
    End Function

    ''' <summary>
    ''' Splits the number into millions, thousands and a remainder below one thousand. Each non-zero
    ''' group adds a part, and the parts are joined with spaces. Millions may go above 999 and are
    ''' then spelled by calling this function again.
    ''' </summary>
    Private Function Numero(n As Long) As String
        If n = 0 Then Return "CERO"
        Dim partes As New List(Of String)
        Dim millones = n \ 1000000L, miles = (n \ 1000L) Mod 1000L, resto = n Mod 1000L
        ' 21 millions gives "VEINTIUNO", which becomes "VEINTIUN MILLONES"; exactly one million is
        ' "UN MILLON".
        If millones > 0 Then partes.Add(If(millones = 1, "UN MILLON", Numero(millones).Replace("UNO", "UN") & " MILLONES"))
        ' One thousand is "MIL", not "UN MIL". Other groups shorten a final UNO, so 31 thousand
        ' becomes "TREINTA Y UN MIL".
        If miles > 0 Then partes.Add(If(miles = 1, "MIL", Cientos(CInt(miles), True) & " MIL"))
        If resto > 0 Then partes.Add(Cientos(CInt(resto), False))
        Return String.Join(" ", partes)
    End Function

    ''' <summary>
    ''' apocope drops the final O of a trailing UNO, for counts in front of MIL. Example:
    ''' Cientos(121, True) gives "CIENTO VEINTIUN".
    ''' </summary>
    Private Function Cientos(n As Integer, apocope As Boolean) As String
        If n = 100 Then Return "CIEN"
        Dim c = n \ 100, r = n Mod 100
        Dim txt = Centenas(c)
        Dim dec As String
        If r < 30 Then
            dec = Unidades(r)
        Else
            ' 34 gives "TREINTA Y CUATRO" and 40 gives "CUARENTA". The "Y" part is added only when
            ' the units digit is not zero.
            dec = Decenas(r \ 10) & If(r Mod 10 > 0, " Y " & Unidades(r Mod 10), "")
        End If
        If apocope AndAlso dec.EndsWith("UNO") Then dec = dec.Substring(0, dec.Length - 1)
        ' Trim removes the space left by an empty hundreds or tens part, so 200 gives "DOSCIENTOS"
        ' and 5 gives "CINCO".
        Return (txt & " " & dec).Trim()
    End Function

End Module
