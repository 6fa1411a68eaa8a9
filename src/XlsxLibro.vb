Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml

''' <summary>
''' Lector de libros Excel .xlsx (Office 2007 o posteriores) con contenido de celdas
''' (valores, no fórmulas) y con acceso tipo ADO: por nombre de hoja o por número, y por
''' fila/columna o por referencia A1.
''' 
''' Es código gestionado puro: formato .xlsx = ZIP de XML, leído con System.IO.Compression y
''' System.Xml. No necesita COM, Excel ni dependencias nativas, ni es sensible a la
''' arquitectura x86/x64. Los .xls antiguos se rechazan con una excepción clara al abrirlos.
''' Las fórmulas se leen por su último valor calculado. Las fechas se devuelven como DateTime;
''' los números como Double; las vacías como Nothing.
''' 
''' Uso típico:
'''     Using libro As XlsxLibro = XlsxLibro.Abrir(ruta)
'''         Dim hoja As XlsxHojaLeida = libro.Hoja("Clientes")
'''         Dim nif As String = hoja.Texto(fila, 1)
''' Cerrar siempre el libro (Using): libera el archivo abierto.
''' </summary>
Public Class XlsxLibro
    Implements IDisposable

    Private _zip As ZipArchive
    Private _compartidos As List(Of String)
    Private ReadOnly _hojas As New List(Of String)
    Private ReadOnly _rutasHoja As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _cache As New Dictionary(Of String, XlsxHojaLeida)(StringComparer.OrdinalIgnoreCase)
    Private _esFecha As HashSet(Of Integer)

    Private Sub New()
        ' NOP, instancia a través de XlsxLibro.Abrir
    End Sub

    ''' <summary>
    ''' Abre un archivo .xlsx y lee su lista de hojas (el contenido de cada hoja se lee
    ''' bajo demanda, por <see cref="Hoja"/>). El archivo queda bloqueado hasta
    ''' <see cref="Dispose"/> (libérelo con un bloque Using).
    ''' </summary>
    ''' <param name="ruta">Ruta del archivo .xlsx existente en disco.</param>
    ''' <returns>El libro listo para leer.</returns>
    Public Shared Function Abrir(ruta As String) As XlsxLibro
        If String.IsNullOrWhiteSpace(ruta) OrElse Not File.Exists(ruta) Then
            Throw New FileNotFoundException("No se encontró el archivo de Excel: " & ruta)
        End If

        Dim libro As New XlsxLibro()
        Try
            ' Sharing ReadWrite and Delete lets a workbook still open in Excel be read.
            Dim flujo As New FileStream(ruta, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
            Try
                libro._zip = New ZipArchive(flujo, ZipArchiveMode.Read)
            Catch ex As InvalidDataException
                flujo.Dispose()
                Throw New InvalidDataException("El archivo '" & Path.GetFileName(ruta) & "' no es un libro de Excel .xlsx válido (puede ser un .xls antiguo o estar dañado).", ex)
            End Try
            libro.Cargar()
        Catch
            libro.Dispose()
            Throw
        End Try
        Return libro
    End Function

    ''' <summary>Nombres de las hojas del libro, en el orden en que las define el archivo.</summary>
    Public ReadOnly Property Hojas As IReadOnlyList(Of String)
        Get
            Return Me._hojas
        End Get
    End Property

    ''' <summary>
    ''' Hoja por su nombre (el de la pestaña). Devuelve Nothing si no existe. La primera
    ''' lectura de cada hoja decodifica el XML de SU misma parte, bajo demanda.
    ''' </summary>
    Public Function Hoja(nombre As String) As XlsxHojaLeida
        If nombre Is Nothing Then Return Nothing
        Dim parte As String = Nothing
        If Not Me._rutasHoja.TryGetValue(nombre, parte) Then Return Nothing
        Return Me.Leer(nombre, parte)
    End Function

    ''' <summary>Hoja por su número (base 1), en el orden del libro. Devuelve Nothing si no existe.</summary>
    Public Function Hoja(indice As Integer) As XlsxHojaLeida
        If indice < 1 OrElse indice > Me._hojas.Count Then Return Nothing
        Return Me.Hoja(Me._hojas(indice - 1))
    End Function

    ' Decodifica (y cachea) el contenido de una parte de hoja concreta
    Private Function Leer(nombre As String, parte As String) As XlsxHojaLeida
        Dim existente As XlsxHojaLeida = Nothing
        ' The cache uses the sheet name without regard to case, like _rutasHoja. Cached sheets
        ' stay readable after Dispose. An uncached sheet then hits the missing-entry exception,
        ' because Entrada returns Nothing once _zip is cleared.
        If Me._cache.TryGetValue(nombre, existente) Then Return existente

        Dim hojaLeida As New XlsxHojaLeida(nombre)
        Dim entrada As ZipArchiveEntry = Me.Entrada(parte)
        If entrada Is Nothing Then
            Throw New InvalidDataException("El libro no contiene la hoja '" & nombre & "'.")
        End If
        Using flujo As Stream = entrada.Open(), r As XmlReader = XmlReader.Create(flujo, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
            Me.LeerCeldas(r, hojaLeida)
        End Using
        Me._cache(nombre) = hojaLeida
        Return hojaLeida
    End Function

    ' Resuelve, a partir del libro principal, el nombre y la ruta interna de cada hoja
    Private Sub Cargar()
        ' Libro principal: en la inmensa mayoría de casos xl/workbook.xml, pero se averigua
        ' leyendo su ruta en el rels general, por si un generador no usara el nombre habitual.
        Dim principal As String = "xl/workbook.xml"
        Dim entradaRels As ZipArchiveEntry = Me.Entrada("_rels/.rels")
        If entradaRels IsNot Nothing Then
            Using flujoRels As Stream = entradaRels.Open()
                Dim rels As New XmlDocument With {.XmlResolver = Nothing}
                rels.Load(flujoRels)
                For Each rel As XmlNode In rels.GetElementsByTagName("Relationship")
                    Dim tipo As String = Atributo(rel, "Type")
                    If tipo IsNot Nothing AndAlso tipo.EndsWith("/officeDocument", StringComparison.OrdinalIgnoreCase) Then
                        ' Targets in the root rels resolve from the package root. For example,
                        ' "xl/workbook.xml" stays as it is.
                        principal = Resolver("", Atributo(rel, "Target"))
                        Exit For
                    End If
                Next
            End Using
        End If
        If Me.Entrada(principal) Is Nothing Then
            Throw New InvalidDataException("El archivo no es un libro de Excel .xlsx válido (falta el libro principal).")
        End If

        Dim carpeta As String = CarpetaDe(principal)

        ' Id de relación -> ruta interna de la parte (hojas, estilos, textos compartidos…)
        Dim idARuta As New Dictionary(Of String, String)(StringComparer.Ordinal)
        ' The workbook's own rels live beside it. For example, xl/workbook.xml gives
        ' xl/_rels/workbook.xml.rels.
        Dim entradaRelsLibro As ZipArchiveEntry = Me.Entrada(carpeta & "_rels/" & NombreDe(principal) & ".rels")
        If entradaRelsLibro IsNot Nothing Then
            Using flujoRels As Stream = entradaRelsLibro.Open()
                Dim rels As New XmlDocument With {.XmlResolver = Nothing}
                rels.Load(flujoRels)
                For Each rel As XmlNode In rels.GetElementsByTagName("Relationship")
                    ' A duplicate Id keeps the last Target.
                    idARuta(Atributo(rel, "Id")) = Resolver(carpeta, Atributo(rel, "Target"))
                Next
            End Using
        End If

        ' Hojas, en el orden del libro. Solo se anota su nombre y ruta: el contenido se lee bajo demanda.
        Using flujoLibro As Stream = Me.Entrada(principal).Open()
            Dim libro As New XmlDocument With {.XmlResolver = Nothing}
            libro.Load(flujoLibro)

            For Each hoja As XmlNode In libro.GetElementsByTagName("sheet")
                Dim nombre As String = Atributo(hoja, "name")
                Dim idRel As String = Nothing
                For Each a As XmlAttribute In hoja.Attributes
                    ' The relationship id is matched by local name and namespace suffix, so the
                    ' prefix the file uses does not matter.
                    If a.LocalName = "id" AndAlso a.NamespaceURI.EndsWith("/relationships", StringComparison.OrdinalIgnoreCase) Then
                        idRel = a.Value
                    End If
                Next
                Dim parte As String = Nothing
                ' Sheets lacking a name, an id or a known relationship are skipped. With a
                ' repeated name the first one wins, so Hojas can list fewer sheets than the file
                ' declares.
                If nombre IsNot Nothing AndAlso idRel IsNot Nothing AndAlso
                   idARuta.TryGetValue(idRel, parte) AndAlso Not Me._rutasHoja.ContainsKey(nombre) Then
                    Me._hojas.Add(nombre)
                    Me._rutasHoja(nombre) = parte
                End If
            Next
        End Using

        ' Both run after the sheet list. Cell conversion in Leer depends on _compartidos and
        ' _esFecha, which are never Nothing once Cargar finishes.
        Me.CargarTextosCompartidos(carpeta)
        Me.CargarFormatosDeFecha(carpeta)
    End Sub

    ' Carga el conjunto de textos compartidos (sharedStrings.xml). No es obligatorio: un libro
    ' sin textos puede prescindir de esta parte.
    Private Sub CargarTextosCompartidos(carpeta As String)
        Me._compartidos = New List(Of String)
        Dim entrada As ZipArchiveEntry = Me.Entrada(carpeta & "sharedStrings.xml")
        If entrada Is Nothing Then Return

        Using flujo As Stream = entrada.Open(), r As XmlReader = XmlReader.Create(flujo, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
            While r.Read()
                If r.NodeType = XmlNodeType.Element AndAlso r.LocalName = "si" Then
                    ' Indices of "s" cells point into this list by position. Every si is added,
                    ' empty ones as "", to keep positions aligned.
                    Me._compartidos.Add(XlsxLibro.LeerTextoRico(r))
                End If
            End While
        End Using
    End Sub

    ' Lee el texto de un elemento «si» ("string item"): es t, o la suma de los t de sus
    ' carreras de formato (r); nunca el de las ayudas fonéticas (rPh) de Asia.
    Private Shared Function LeerTextoRico(r As XmlReader) As String
        Dim sb As New StringBuilder
        If r.IsEmptyElement Then Return ""

        Dim padre As Integer = r.Depth
        Dim profundidadRph As Integer = -1
        Dim saltarLectura As Boolean = False
        While saltarLectura OrElse r.Read()
            saltarLectura = False
            ' Depth marks the end of this element, so reading never runs into the next sibling.
            If r.NodeType = XmlNodeType.EndElement AndAlso r.Depth = padre Then Exit While
            If r.NodeType = XmlNodeType.Element AndAlso r.LocalName = "rPh" Then profundidadRph = r.Depth
            If r.NodeType = XmlNodeType.EndElement AndAlso r.LocalName = "rPh" AndAlso r.Depth = profundidadRph Then
                profundidadRph = -1
            End If
            If profundidadRph < 0 AndAlso r.NodeType = XmlNodeType.Element AndAlso
               r.LocalName = "t" AndAlso Not r.IsEmptyElement Then
                sb.Append(r.ReadElementContentAsString())
                ' ReadElementContentAsString moves past the end tag of t. The reader may already
                ' be on the parent's end tag, and another Read would consume the element after it.
                If r.NodeType = XmlNodeType.EndElement AndAlso r.Depth = padre Then Exit While
                saltarLectura = True
            End If
        End While
        Return sb.ToString()
    End Function

    ' Identifica, en styles.xml, qué formatos de celda (estilos) son de FECHA: así, una celda
    ' que el archivo guarda como número pero que el usuario formateó como fecha se devuelve
    ' como DateTime.
    Private Sub CargarFormatosDeFecha(carpeta As String)
        Me._esFecha = New HashSet(Of Integer)
        Dim entrada As ZipArchiveEntry = Me.Entrada(carpeta & "styles.xml")
        If entrada Is Nothing Then Return

        Dim styles As New XmlDocument With {.XmlResolver = Nothing}
        Using flujo As Stream = entrada.Open()
            styles.Load(flujo)
        End Using

        ' 1) Formatos personalizados (numFmts): empiezan en 164.
        Dim formatos As New Dictionary(Of Integer, String)
        Dim n As XmlNode
        For Each n In styles.GetElementsByTagName("numFmt")
            Dim id As Integer
            If Integer.TryParse(Atributo(n, "numFmtId"), id) Then formatos(id) = Atributo(n, "formatCode")
        Next

        ' 2) Tabla de estilos de CELDA (cellXfs); el índice del registro es el valor del atributo s="..".
        Dim cellXfs As XmlNode = Nothing
        For Each n In styles.GetElementsByTagName("cellXfs")
            cellXfs = n
            Exit For
        Next
        If cellXfs Is Nothing Then Return

        Dim i As Integer = 0
        Dim e As XmlNode
        For Each e In cellXfs.ChildNodes
            ' Only element children count. The position must match the s="…" index even for
            ' entries without numFmtId, so i advances for every element.
            If e.NodeType <> XmlNodeType.Element Then Continue For
            Dim numFmt As Integer
            If Integer.TryParse(Atributo(e, "numFmtId"), numFmt) Then
                Dim codigo As String = Nothing
                ' 14-22 y 45-47: formatos de fecha/hora predefinidos.
                If (numFmt >= 14 AndAlso numFmt <= 22) OrElse (numFmt >= 45 AndAlso numFmt <= 47) Then
                    Me._esFecha.Add(i)
                ElseIf formatos.TryGetValue(numFmt, codigo) AndAlso XlsxLibro.CodigoEsFecha(codigo) Then
                    Me._esFecha.Add(i)
                End If
            End If
            i += 1
        Next
    End Sub

    ' ¿Contiene el formato de número “numFmt” literales de fecha/hora (y no es puro numérico)?
    Private Shared Function CodigoEsFecha(codigo As String) As Boolean
        If String.IsNullOrEmpty(codigo) Then Return False
        Dim entresComillas As Boolean = False
        Dim dentroDeCorchetes As Boolean = False
        Dim n As Integer = 0
        While n < codigo.Length
            Dim ch As Char = codigo(n)
            ' A backslash makes the next character a literal. For example, "0\d" is not a date.
            If ch = "\"c Then
                n += 2 ' escapa el carácter siguiente
                Continue While
            End If
            If ch = """"c Then
                entresComillas = Not entresComillas
            ElseIf Not entresComillas Then
                ' Bracketed sections such as colours or locales are ignored. For example,
                ' "[Red]0.00" is false, while "[h]:mm" is true because of the m after the bracket.
                If ch = "["c Then
                    dentroDeCorchetes = True
                ElseIf ch = "]"c Then
                    dentroDeCorchetes = False
                ElseIf Not dentroDeCorchetes Then
                    ' Any d, h, m, s or y outside quotes and brackets counts. For example,
                    ' "dd/mm/yyyy" is true and "0.00" is false.
                    Select Case Char.ToLowerInvariant(ch)
                        Case "d"c, "h"c, "m"c, "s"c, "y"c
                            Return True
                    End Select
                End If
            End If
            n += 1
        End While
        Return False
    End Function

    ' Recorre el XML de la hoja y vuelca sus celdas a la hoja leída
    Private Sub LeerCeldas(r As XmlReader, h As XlsxHojaLeida)
        While r.Read()
            If r.NodeType <> XmlNodeType.Element OrElse r.LocalName <> "c" Then Continue While
            Dim referencia As String = r.GetAttribute("r")
            Dim tipo As String = r.GetAttribute("t")
            Dim estilo As Integer = 0
            Integer.TryParse(r.GetAttribute("s"), estilo)

            Dim v As String = Nothing
            Dim enLinea As String = Nothing
            ' The whole c element is consumed before its reference is checked. A skipped cell
            ' therefore still leaves the reader past its content.
            If Not r.IsEmptyElement Then
                Dim padre As Integer = r.Depth
                While r.Read()
                    If r.NodeType = XmlNodeType.EndElement AndAlso r.Depth = padre Then Exit While
                    If r.NodeType = XmlNodeType.Element Then
                        If r.LocalName = "v" Then
                            v = r.ReadElementContentAsString()
                            If r.NodeType = XmlNodeType.EndElement AndAlso r.Depth = padre Then Exit While
                        ElseIf r.LocalName = "is" Then
                            enLinea = XlsxLibro.LeerTextoRico(r)
                        End If
                    End If
                End While
            End If

            Dim fila As Integer, columna As Integer
            If referencia Is Nothing OrElse Not XlsxHojaLeida.ParsearReferencia(referencia, fila, columna) Then
                Continue While
            End If

            Dim valor As Object = Me.Convertir(tipo, v, enLinea, estilo)
            ' Empty results are not stored, so they neither occupy the map nor raise UltimaFila or
            ' UltimaColumna.
            If valor IsNot Nothing Then h.Poner(fila, columna, valor)
        End While
    End Sub

    ' Convierte el valor textual de una celda a un valor .NET de tipo natural (o Nothing si vacía)
    Private Function Convertir(tipo As String, valor As String, enLinea As String, estilo As Integer) As Object
        Select Case tipo
            Case "inlineStr"
                ' An empty inline string is treated as an empty cell.
                Return If(String.IsNullOrEmpty(enLinea), Nothing, enLinea)

            Case "s"
                Dim indice As Integer
                If valor IsNot Nothing AndAlso
                   Integer.TryParse(valor, NumberStyles.Integer, CultureInfo.InvariantCulture, indice) AndAlso
                   indice >= 0 AndAlso indice < Me._compartidos.Count Then
                    Return If(Me._compartidos(indice).Length = 0, Nothing, Me._compartidos(indice))
                End If
                Return Nothing

            Case "str"
                Return If(String.IsNullOrEmpty(valor), Nothing, valor)

            Case "b"
                ' Any value other than "1", including a missing one, gives False.
                Return (valor = "1")

            Case "e"
                Return Nothing

            Case "d"
                Dim fec As DateTime
                If valor IsNot Nothing AndAlso DateTime.TryParse(valor, CultureInfo.InvariantCulture, DateTimeStyles.None, fec) Then
                    Return fec
                End If
                ' An unparseable date keeps its raw text instead of being dropped.
                Return valor

            Case Else ' "n" o ausente: número
                If valor Is Nothing OrElse valor.Length = 0 Then Return Nothing
                Dim num As Double
                If Not Double.TryParse(valor, NumberStyles.Float, CultureInfo.InvariantCulture, num) Then
                    ' A non-numeric value in a numeric cell is returned as its text.
                    Return valor
                End If
                ' 2958466 is the first serial past DateTime.MaxValue for FromOADate. Serials below
                ' 1 (pure times) stay Double. For example, 45000 with a date style becomes a
                ' DateTime, and without one it stays 45000.0.
                If Me._esFecha.Contains(estilo) AndAlso num >= 1.0 AndAlso num < 2958466.0 Then
                    Try
                        Return DateTime.FromOADate(num)
                    Catch
                        Return num
                    End Try
                End If
                Return num
        End Select
    End Function

    ' Localiza una entrada del zip ignorando distinciones de mayúsculas y barra inicial
    Private Function Entrada(nombre As String) As ZipArchiveEntry
        If Me._zip Is Nothing OrElse String.IsNullOrEmpty(nombre) Then Return Nothing
        ' Paths are compared with forward slashes and no leading slash, so "/xl/workbook.xml" and
        ' "xl\workbook.xml" find the same entry. Each call scans every entry.
        Dim buscado As String = nombre.Replace("\"c, "/"c).TrimStart("/"c)
        For Each e As ZipArchiveEntry In Me._zip.Entries
            If String.Equals(e.FullName.Replace("\"c, "/"c), buscado, StringComparison.OrdinalIgnoreCase) Then Return e
        Next
        Return Nothing
    End Function

    Private Shared Function Atributo(n As XmlNode, nombre As String) As String
        If n.Attributes Is Nothing Then Return Nothing
        Dim a As XmlAttribute = n.Attributes(nombre)
        Return If(a Is Nothing, Nothing, a.Value)
    End Function

    ' Destino de un Target respecto a la carpeta de la parte que lo contiene (soporta '..' y '/')
    Private Shared Function Resolver(carpeta As String, destino As String) As String
        If String.IsNullOrEmpty(destino) Then Return ""
        ' A leading slash means the path is relative to the package root, not to carpeta.
        If destino.StartsWith("/") Then Return destino.TrimStart("/"c)

        Dim partes As New List(Of String)((carpeta & destino).Split("/"c))
        Dim pila As New List(Of String)
        For Each p As String In partes
            If p = "" OrElse p = "." Then Continue For
            If p = ".." Then
                ' A ".." at the root is dropped, so the result never leaves the package. For
                ' example, "xl/" + "../docProps/app.xml" gives "docProps/app.xml".
                If pila.Count > 0 Then pila.RemoveAt(pila.Count - 1)
            Else
                pila.Add(p)
            End If
        Next
        Return String.Join("/", pila)
    End Function

    Private Shared Function CarpetaDe(parte As String) As String
        Dim pos As Integer = parte.LastIndexOf("/"c)
        ' The result keeps its trailing slash, or is "" at the root, so callers can concatenate it
        ' directly.
        Return If(pos < 0, "", parte.Substring(0, pos + 1))
    End Function

    Private Shared Function NombreDe(parte As String) As String
        Dim pos As Integer = parte.LastIndexOf("/"c)
        Return If(pos < 0, parte, parte.Substring(pos + 1))
    End Function

    ' Cierra el libro y libera el archivo abierto
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Safe to call more than once. Disposing the zip also closes the FileStream it owns.
        If Me._zip IsNot Nothing Then
            Me._zip.Dispose()
            Me._zip = Nothing
        End If
    End Sub

End Class
