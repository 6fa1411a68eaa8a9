Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Estructura de datos en memoria de una hoja del libro: encabezados, filas,
''' formatos de columna y la capa extendida (estilos, combinados, dimensiones
''' e impresión) con la que <see cref="XlsxWriter"/> compone la hoja.
''' </summary>
''' <remarks>
''' La capa extendida vive en coordenadas 1-based (fila, columna), que es como
''' las maneja el resto de la app. Las celdas se indexan con la clave compuesta
''' <c>fila * <see cref="FactorClave"/> + columna</c>, de modo que
''' <see cref="Celdas"/> es un <c>Dictionary(Of Long, XlsxCelda)</c> de acceso
''' directo.
''' </remarks>
Public Class XlsxHoja

    ''' <summary>
    ''' Separador de fila en la clave entera compuesta: las columnas llegan
    ''' hasta 16 384, menos de 100 000, de modo que
    ''' <c>fila * 100000 + columna</c> es única.
    ''' </summary>
    Private Const FactorClave As Long = 100000

    ' Formas que podría tener una fecha con hora como vienen en el texto de la
    ' app: fecha dd/mm/yyyy / yyyy-mm-dd / dd.mm.yyyy (separador -, / o .) con
    ' hora opcional 18:19:41 / 15:35 y sufijo AM/PM opcional —con espacio
    ' ("12:00 AM") o sin él ("12:00AM")—. Anclado (no es una búsqueda de
    ' subcadena) para que un código numérico largo no se tome por fecha.
    Private Shared ReadOnly _formaFecha As New Regex(
        "^\s*(\d{4}[-/.]\d{1,2}[-/.]\d{1,2}|\d{1,2}[-/.]\d{1,2}[-/.]\d{4})" &
        "(\s+\d{1,2}:\d{2}(:\d{2}([.,]\d+)?)?(\s*[AaPp]\.?\s?[Mm]\.?)?)?\s*$",
        RegexOptions.Compiled)

    ''' <summary>Flags con los que se resuelven números.</summary>
    Private Const EstilosNumero As NumberStyles = NumberStyles.Currency

    ''' <summary>Nombre de la hoja.</summary>
    Public Property Nombre As String

    Public ReadOnly Property Encabezados As New List(Of String)

    ''' <summary>Filas de valores, en bruto.</summary>
    Public ReadOnly Property Filas As New List(Of Object())

    ''' <summary>Estilo por defecto de la fila de encabezados.</summary>
    Public Property EstiloEncabezado As XlsxEstilo

    ''' <summary>Formato aplicado a todas las filas de una columna.</summary>
    Friend ReadOnly Property FormatosColumna As New Dictionary(Of Integer, String)

    ''' <summary>Estilo/valor puntual por celda, por clave compuesta.</summary>
    Friend ReadOnly Property Celdas As New Dictionary(Of Long, XlsxCelda)

    ''' <summary>Rangos combinados (fila1, col1, fila2, col2), 1-based inclusivos.</summary>
    Friend ReadOnly Property Combinadas As New List(Of Integer())

    ''' <summary>Ancho en caracteres de columnas concretas (clave = columna, 1-based).</summary>
    Friend ReadOnly Property AnchosCol As New Dictionary(Of Integer, Double)

    ''' <summary>Alto en puntos de filas concretas (clave = fila, 1-based).</summary>
    Friend ReadOnly Property AltosFila As New Dictionary(Of Integer, Double)

    ''' <summary>Mostrar las líneas de cuadrícula de la hoja.</summary>
    Public Property MostrarCuadricula As Boolean = True

    ''' <summary>
    ''' These two flags are set only together by ConfigurarImpresionA4; nothing in this class turns
    ''' A4 off again.
    ''' </summary>
    Friend Property ImpresionA4 As Boolean
    Friend Property ImpresionHorizontal As Boolean

    Public Sub New(Optional ByVal nombre As String = "Datos")
        Me.Nombre = nombre
    End Sub

    ''' <summary>
    ''' Crea una hoja a partir de un <see cref="DataTable"/>; los valores se
    ''' copian tal cual, con <c>DBNull</c> convertido en <c>Nothing</c>.
    ''' </summary>
    Public Shared Function DesdeDataTable(ByVal dt As DataTable, Optional ByVal nombre As String = Nothing) As XlsxHoja
        ' Name precedence: the explicit argument, then the table name, then "Datos".
        Dim h As New XlsxHoja(If(String.IsNullOrWhiteSpace(nombre),
                                 If(String.IsNullOrWhiteSpace(dt.TableName), "Datos", dt.TableName), nombre))
        For Each col As DataColumn In dt.Columns
            h.Encabezados.Add(col.ColumnName)
        Next
        For Each dr As DataRow In dt.Rows
            Dim fila(dt.Columns.Count - 1) As Object
            For i As Integer = 0 To dt.Columns.Count - 1
                Dim v As Object = dr(i)
                ' DBNull is turned into Nothing so an empty database value and an empty cell look
                ' the same.
                fila(i) = If(v Is Nothing OrElse v Is DBNull.Value, Nothing, v)
            Next
            h.Filas.Add(fila)
        Next
        Return h
    End Function

    ''' <summary>
    ''' Crea una hoja a partir de un <see cref="ListView"/>; el formato de cada
    ''' celda surge de interpretar el texto que muestra el listado
    ''' (ver <see cref="InterpretarTexto"/>).
    ''' </summary>
    Public Shared Function DesdeListView(ByVal lv As ListView, Optional ByVal nombre As String = "Datos") As XlsxHoja
        Dim h As New XlsxHoja(nombre)
        For Each col As ColumnHeader In lv.Columns
            h.Encabezados.Add(col.Text)
        Next
        For Each it As ListViewItem In lv.Items
            ' The row length follows the item's own subitem count, which need not match the number
            ' of columns.
            Dim fila(it.SubItems.Count - 1) As Object
            For i As Integer = 0 To it.SubItems.Count - 1
                fila(i) = InterpretarTexto(it.SubItems(i).Text)
            Next
            h.Filas.Add(fila)
        Next
        Return h
    End Function

    ''' <summary>
    ''' Formato de número aplicado a toda una columna.
    ''' </summary>
    Public Sub FormatoColumna(ByVal columna As Integer, ByVal formato As String)
        ' A later call for the same column replaces the earlier format.
        FormatosColumna(columna) = formato
    End Sub

    ''' <summary>
    ''' Pone un valor en una celda (coordenadas 1-based) fuera del reparto
    ''' automático de <see cref="Filas"/>.
    ''' </summary>
    Public Sub PonerValor(ByVal fila As Integer, ByVal columna As Integer, ByVal valor As Object)
        Obtener(fila, columna).Valor = valor
    End Sub

    ''' <summary>
    ''' Aplica un cambio de estilo sobre todas las celdas de un rango, sin
    ''' pisar el resto de propiedades ya definidas.
    ''' </summary>
    Public Sub Modificar(ByVal fila1 As Integer, ByVal col1 As Integer,
                         ByVal fila2 As Integer, ByVal col2 As Integer,
                         ByVal cambio As Action(Of XlsxEstilo))
        ValidarRango(fila1, col1, fila2, col2)
        ' Cell count in Long, so very wide ranges cannot overflow. For example, 13 full-width rows
        ' give 13 × 16 384 = 212 992 cells, which is over the limit and throws before any cell is
        ' created.
        If (CLng(fila2) - fila1 + 1) * (CLng(col2) - col1 + 1) > 200000 Then _
            Throw New InvalidOperationException("El rango a dar estilo es demasiado grande.")
        For i As Integer = fila1 To fila2
            For j As Integer = col1 To col2
                Dim c As XlsxCelda = Obtener(i, j)
                ' The style is created only when missing, so repeated calls accumulate on the same
                ' XlsxEstilo instead of replacing earlier changes.
                If c.Estilo Is Nothing Then c.Estilo = New XlsxEstilo
                cambio.Invoke(c.Estilo)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Combina un rango de celdas (coordenadas 1-based). El estilo que debe
    ''' prevalecer lo define quien lo fija vía <see cref="Modificar"/> sobre el
    ''' mismo rango; el anclaje es la celda superior-izquierda.
    ''' </summary>
    Public Sub Combinar(ByVal fila1 As Integer, ByVal col1 As Integer,
                        ByVal fila2 As Integer, ByVal col2 As Integer)
        ValidarRango(fila1, col1, fila2, col2)
        ' A single cell is not a merge, so it is silently left out of Combinadas.
        If fila1 = fila2 AndAlso col1 = col2 Then Exit Sub
        For Each r As Integer() In Combinadas
            ' Two rectangles overlap when each one starts no later than the other ends, on both
            ' axes. (1,1)-(2,2) and (2,2)-(3,3) share cell (2,2) and are rejected. (1,1)-(1,2) and
            ' (1,3)-(1,4) are accepted.
            If fila1 <= r(2) AndAlso fila2 >= r(0) AndAlso col1 <= r(3) AndAlso col2 >= r(1) Then _
                Throw New InvalidOperationException(
                    $"El rango combinado ({fila1},{col1})-({fila2},{col2}) se superpone con otro ya combinado; Excel declararía dañado el archivo.")
        Next
        Combinadas.Add(New Integer() {fila1, col1, fila2, col2})
    End Sub

    ''' <summary>Ancho, en caracteres, de una columna concreta (1-based).</summary>
    Public Sub AnchoColumna(ByVal columna As Integer, ByVal ancho As Double)
        If columna < 1 OrElse columna > 16384 Then Throw New ArgumentOutOfRangeException("columna")
        ' Setting the same column again replaces the earlier width.
        AnchosCol(columna) = ancho
    End Sub

    ''' <summary>Alto, en puntos, de una fila concreta (1-based).</summary>
    Public Sub AltoFila(ByVal fila As Integer, ByVal alto As Double)
        If fila < 1 OrElse fila > 1048576 Then Throw New ArgumentOutOfRangeException("fila")
        ' Setting the same row again replaces the earlier height.
        AltosFila(fila) = alto
    End Sub

    ''' <summary>Configura la hoja para una impresión en papel A4.</summary>
    Public Sub ConfigurarImpresionA4(ByVal horizontal As Boolean)
        ImpresionA4 = True
        ImpresionHorizontal = horizontal
    End Sub

    ''' <summary>
    ''' Asking for a cell creates its entry, so every cell touched here ends up in Celdas.
    ''' Out-of-range coordinates throw before anything is added.
    ''' </summary>
    Private Function Obtener(ByVal fila As Integer, ByVal columna As Integer) As XlsxCelda
        If fila < 1 OrElse fila > 1048576 Then Throw New ArgumentOutOfRangeException("fila", "Fila fuera del rango de Excel (1 a 1 048 576).")
        If columna < 1 OrElse columna > 16384 Then Throw New ArgumentOutOfRangeException("columna", "Columna fuera del rango de Excel (1 a 16 384).")
        ' Widening to Long before multiplying matters: row 1 048 576 times 100 000 does not fit in
        ' an Integer. Row 3, column 5 gives the key 300005.
        Dim clave As Long = CLng(fila) * FactorClave + columna
        Dim c As XlsxCelda = Nothing
        If Not Celdas.TryGetValue(clave, c) Then
            c = New XlsxCelda()
            Celdas(clave) = c
        End If
        Return c
    End Function

    Private Shared Sub ValidarRango(ByVal f1 As Integer, ByVal c1 As Integer,
                                    ByVal f2 As Integer, ByVal c2 As Integer)
        ' Only f2 and c2 are checked against the upper limits below; that is enough because f1 <=
        ' f2 and c1 <= c2 are checked here first.
        If f1 < 1 OrElse c1 < 1 OrElse f2 < f1 OrElse c2 < c1 Then Throw New ArgumentException("Rango inválido.")
        If f2 > 1048576 OrElse c2 > 16384 Then Throw New ArgumentOutOfRangeException("Rango fuera de los límites de Excel.")
    End Sub

    Friend Shared Sub SepararClave(ByVal clave As Long, ByRef fila As Integer, ByRef columna As Integer)
        ' This inverts the composite key: 300005 \ 100000 = 3 (row) and 300005 Mod 100000 = 5
        ' (column).
        fila = CInt(clave \ FactorClave)
        columna = CInt(clave Mod FactorClave)
    End Sub

    ''' <summary>
    ''' True si los separadores de miles están bien puestos según la cultura
    ''' actual: el primer grupo de la parte entera tiene de uno a tres dígitos
    ''' y cada grupo siguiente exactamente tres. Así un texto como "1,23" o
    ''' "1,2345", con el separador de miles mal colocado, no se toma por número
    ''' y se queda como texto.
    ''' </summary>
    Private Shared Function MilesBienPuestos(ByVal t As String) As Boolean
        Dim nfi As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
        Dim grupo As String = nfi.NumberGroupSeparator
        ' No group separator in the text means there is nothing to misplace.
        If String.IsNullOrEmpty(grupo) OrElse t.IndexOf(grupo, StringComparison.Ordinal) < 0 Then Return True

        ' Quita la parte decimal y se queda sólo con la parte entera.
        Dim parteEntera As String = t
        Dim indiceDecimal As Integer = If(String.IsNullOrEmpty(nfi.NumberDecimalSeparator),
                                          -1, t.IndexOf(nfi.NumberDecimalSeparator, StringComparison.Ordinal))
        ' The decimal part is dropped, so in es-ES "1.234,5" checks only "1.234".
        If indiceDecimal >= 0 Then parteEntera = t.Substring(0, indiceDecimal)

        ' El primer grupo (a la izquierda) tiene de uno a tres dígitos; el
        ' resto de grupos son miles completos, de tres dígitos.
        Dim partes() As String = parteEntera.Split(New String() {grupo}, StringSplitOptions.None)
        ' Only the trailing digits of the first group count, so a leading sign or currency symbol
        ' is ignored. In en-US, "$1,234" gives "1".
        Dim ultimos As Match = Regex.Match(partes(0), "\d+$")
        If Not ultimos.Success OrElse ultimos.Length > 3 Then Return False
        For i As Integer = 1 To partes.Length - 1
            ' Only the leading digits count, so a trailing symbol such as "1.234 €" still passes.
            ' In en-US, "1,23" fails because "23" has two digits.
            Dim grupoIntermedio As Match = Regex.Match(partes(i), "^\d+")
            If Not grupoIntermedio.Success OrElse grupoIntermedio.Length <> 3 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Interpreta un texto como lo haría Excel: fecha, número o texto. El
    ''' texto con apariencia de número que antepone ceros o un signo "+"
    ''' (códigos, cuentas bancarias, SKU, referencias) se devuelve tal cual,
    ''' sin tocarlo. Un texto de ocho o más dígitos seguidos (teléfonos,
    ''' documentos, códigos de barras) también se queda en texto.
    ''' </summary>
    Public Shared Function InterpretarTexto(ByVal texto As String) As Object
        If texto Is Nothing Then Return Nothing
        Dim t As String = texto.Trim()
        If t.Length = 0 Then Return Nothing
        ' Ocho o más dígitos seguidos y sin separador: se queda en texto antes
        ' de considerarlo número.
        If Regex.IsMatch(t, "^\d{8,}$") Then Return texto
        If _formaFecha.IsMatch(t) Then
            Dim f As DateTime
            ' A text that looks like a date but fails to parse, or is before 1900, falls through
            ' to the number checks.
            If DateTime.TryParse(t, CultureInfo.CurrentCulture, DateTimeStyles.None, f) AndAlso f.Year >= 1900 Then Return f
        End If
        ' Se queda en texto lo que empieza por cero seguido de dígito ("0477")
        ' o lleva el signo "+" de teléfono internacional ("+34 934521400").
        If t.Length > 1 AndAlso t(0) = "0"c AndAlso Char.IsDigit(t(1)) Then Return texto
        If t(0) = "+"c Then Return texto
        Dim d As Double
        ' Currency styles accept symbols, group separators, parentheses and signs. NaN and
        ' infinity are excluded so the culture's symbols for them stay text.
        If Double.TryParse(t, EstilosNumero, CultureInfo.CurrentCulture, d) AndAlso
           Not Double.IsNaN(d) AndAlso Not Double.IsInfinity(d) AndAlso MilesBienPuestos(t) Then Return d
        Return texto
    End Function

End Class
