Imports System.Globalization

''' <summary>
''' Contenido leído de UNA hoja de un libro .xlsx: un mapa de celdas listo para consultas
''' tipo ADO (“dame el valor de la fila X columna Y”) o para recorrido por filas.
''' Lo produce <see cref="XlsxLibro"/>; no se construye directamente.
''' </summary>
Public Class XlsxHojaLeida

    ''' <summary>
    ''' Key is row*100000 + column. Columns never exceed 16384, so keys cannot collide. For example,
    ''' B7 gives 7*100000 + 2 = 700002. Long is used because 1048576*100000 overflows Integer.
    ''' </summary>
    Private ReadOnly _celdas As New Dictionary(Of Long, Object)
    Private _ultimaFila As Integer
    Private _ultimaColumna As Integer

    Friend Sub New(nombre As String)
        Me.Nombre = nombre
    End Sub

    ''' <summary>Nombre de la hoja (pestaña).</summary>
    Public ReadOnly Property Nombre As String

    ''' <summary>Número de fila más alto con algún dato (0 si está vacía).</summary>
    Public ReadOnly Property UltimaFila As Integer
        Get
            Return Me._ultimaFila
        End Get
    End Property

    ''' <summary>Número de columna más a la derecha con algún dato (0 si está vacía).</summary>
    Public ReadOnly Property UltimaColumna As Integer
        Get
            Return Me._ultimaColumna
        End Get
    End Property

    ''' <summary>
    ''' Valor crudo de la celda (fila y columna, ambas base 1), con su tipo natural:
    ''' Double (números), String, DateTime (fechas), Boolean, o Nothing si está vacía.
    ''' </summary>
    Public Function Valor(fila As Integer, columna As Integer) As Object
        Dim v As Object = Nothing
        ' A missing key leaves v as Nothing, so empty cells and out-of-range coordinates return
        ' Nothing rather than throwing.
        Me._celdas.TryGetValue(CLng(fila) * 100000 + columna, v)
        Return v
    End Function

    ''' <summary>Valor de la celda indicada por su referencia A1 ("B7", "AA3"…).</summary>
    Public Function Valor(referencia As String) As Object
        Dim f As Integer, c As Integer
        If Not XlsxHojaLeida.ParsearReferencia(referencia, f, c) Then
            Throw New ArgumentException("Referencia de celda inválida: " & referencia)
        End If
        Return Me.Valor(f, c)
    End Function

    ''' <summary>
    ''' Valor de la celda convertido a texto con criterio "tipo Excel": una celda que el
    ''' archivo guarda como Double entero se devuelve sin decimales; las fechas con la hora
    ''' completa (yyyy-MM-dd HH:mm:ss); las vacías con cadena vacía; el resto con la cultura
    ''' actual del sistema. Quien quiera el tipo original usa <see cref="Valor(Integer, Integer)"/>.
    ''' </summary>
    Public Function Texto(fila As Integer, columna As Integer) As String
        Dim v As Object = Me.Valor(fila, columna)
        If v Is Nothing Then Return ""

        If TypeOf v Is Double Then
            Dim d As Double = CDbl(v)
            ' The 1E15 limit keeps the value inside the range where a Double holds every integer
            ' exactly, so CLng loses nothing. For example, 3.0 gives "3" and 2.5 gives "2.5" ("R"
            ' round-trips).
            If d = Math.Floor(d) AndAlso Math.Abs(d) < 1.0E+15 Then
                Return CLng(d).ToString(CultureInfo.InvariantCulture)
            End If
            Return d.ToString("R", CultureInfo.InvariantCulture)
        End If

        If TypeOf v Is Date Then
            Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End If

        If TypeOf v Is Boolean Then
            Return If(CBool(v), "VERDADERO", "FALSO")
        End If

        Return Convert.ToString(v, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>Texto de la celda indicada por su referencia A1 (ver sobrecarga homónima).</summary>
    Public Function Texto(referencia As String) As String
        Dim f As Integer, c As Integer
        If Not XlsxHojaLeida.ParsearReferencia(referencia, f, c) Then
            Throw New ArgumentException("Referencia de celda inválida: " & referencia)
        End If
        Return Me.Texto(f, c)
    End Function

    ''' <summary>
    ''' Only non-empty values arrive here. UltimaFila and UltimaColumna only grow and track the
    ''' highest filled cell, even when earlier rows are blank.
    ''' </summary>
    Friend Sub Poner(fila As Integer, columna As Integer, valor As Object)
        Me._celdas(CLng(fila) * 100000 + columna) = valor
        If fila > Me._ultimaFila Then Me._ultimaFila = fila
        If columna > Me._ultimaColumna Then Me._ultimaColumna = columna
    End Sub

    ''' <summary>
    ''' Convierte una referencia A1 ("B7", "AA3") en fila/columna base 1. Devuelve False si el
    ''' texto no es una referencia válida (o queda fuera del tamaño máximo de Excel 2007+).
    ''' </summary>
    Friend Shared Function ParsearReferencia(referencia As String, ByRef fila As Integer, ByRef columna As Integer) As Boolean
        fila = 0
        columna = 0
        If String.IsNullOrEmpty(referencia) Then Return False

        Dim i As Integer = 0
        Dim col As Long = 0
        While i < referencia.Length AndAlso Char.IsLetter(referencia(i))
            col = col * 26 + (AscW(Char.ToUpperInvariant(referencia(i))) - AscW("A"c) + 1)
            ' Checked inside the loop so a long run of letters stops before overflowing. For
            ' example, "AA" gives 1*26 + 1 = 27. XFD (16384) is the last column allowed.
            If col > 16384 Then Return False
            i += 1
        End While

        ' Rejects references with no letters, and references that are letters only with no row
        ' number.
        If i = 0 OrElse i = referencia.Length Then Return False

        Dim f As Integer
        ' NumberStyles.None rejects signs, spaces and separators, so "B-1" and "B 7" are invalid.
        If Not Integer.TryParse(referencia.Substring(i), NumberStyles.None, CultureInfo.InvariantCulture, f) Then Return False
        If f < 1 OrElse f > 1048576 Then Return False

        fila = f
        columna = CInt(col)
        Return True
    End Function

End Class
