Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml

''' <summary>
''' Escritura manual de libros OOXML (.xlsx).
'''
''' Se genera el XML a mano y se compacta con System.IO.Compression. El contenido es
''' el subconjunto habitual de un libro plano (cadenas, numeros y fechas) con estilos
''' basicos, encabezado en negrita con color e impresion A4.
''' </summary>
Public Partial Module XlsxWriter

    Private Const NsMain As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
    Private Const NsRel As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
    Private Const NsPkgRel As String = "http://schemas.openxmlformats.org/package/2006/relationships"
    Private Const NsTipos As String = "http://schemas.openxmlformats.org/package/2006/content-types"

    ' Un libro compartido admite 1 048 576 filas y 16 384 columnas por hoja.
    Private Const MaxFilas As Integer = 1048576
    Private Const MaxColumnas As Integer = 16384
    ' Longitud maxima de una celda de texto en Excel.
    Private Const MaxTexto As Integer = 32767

    ' Formatos de visualizacion de fechas cuando la celda o la columna no indica otro.
    ' Se aplican solo a la visualizacion, sin alterar el valor almacenado.
    Private Const FormatoFecha As String = "yyyy\-mm\-dd"
    Private Const FormatoFechaHora As String = "yyyy\-mm\-dd\ hh:mm:ss"

    ''' <summary>
    ''' Devuelve la ruta con la extension ".xlsx".
    ''' </summary>
    ''' <param name="ruta">Ruta a examinar.</param>
    Public Function ConExtensionXlsx(ruta As String) As String
        ' Null or blank paths are returned unchanged.
        If String.IsNullOrWhiteSpace(ruta) Then Return ruta
        Dim extAntes As String = Path.GetExtension(ruta)
        If String.Equals(extAntes, ".xlsx", StringComparison.OrdinalIgnoreCase) Then Return ruta
        ' Las extensiones habituales de hoja de calculo o de texto se sustituyen
        ' por .xlsx en vez de anadir un sufijo.
        Dim sustituir As Boolean
        ' A known spreadsheet or text extension is replaced, so "a.csv" becomes "a.xlsx". Any
        ' other extension is kept and ".xlsx" is appended, so "a.pdf" becomes "a.pdf.xlsx".
        Select Case extAntes.ToLowerInvariant()
            Case ".xls", ".xlsm", ".xlsb", ".csv", ".xml", ".txt", ".tmp"
                sustituir = True
            Case Else
                sustituir = False
        End Select
        If sustituir Then Return Path.ChangeExtension(ruta, ".xlsx")
        ' Caso residual (sin extension o con otra): se anade el sufijo para no
        ' perder el nombre original.
        Return ruta & ".xlsx"
    End Function

    ''' <summary>
    ''' Guarda un DataTable como un libro .xlsx de una sola hoja.
    ''' </summary>
    ''' <param name="ruta">Ruta de destino.</param>
    ''' <param name="dt">Datos a volcar.</param>
    ''' <param name="nombreHoja">Nombre de la hoja; si se omite, "Hoja1".</param>
    ''' <returns>Ruta efectivamente escrita.</returns>
    Public Function GuardarTablaXlsx(ruta As String, dt As DataTable,
                                     Optional nombreHoja As String = Nothing) As String

        Return GuardarXlsx(ruta, New List(Of XlsxHoja) From {XlsxHoja.DesdeDataTable(dt, nombreHoja)})

    End Function

    ''' <summary>
    ''' Guarda las hojas como un libro .xlsx.
    ''' </summary>
    ''' <param name="ruta">Ruta de destino; se le pone la extension ".xlsx".</param>
    ''' <param name="hojas">Hojas en el orden del libro; sin hojas se escribe una vacia.</param>
    ''' <returns>Ruta efectivamente escrita.</returns>
    Public Function GuardarXlsx(ruta As String, hojas As IList(Of XlsxHoja)) As String
        If String.IsNullOrWhiteSpace(ruta) Then Throw New ArgumentException("Ruta de destino vacia.", NameOf(ruta))
        Dim destino As String = ConExtensionXlsx(ruta)
        Dim lista As New List(Of XlsxHoja)()
        If hojas IsNot Nothing Then
            For Each h As XlsxHoja In hojas
                If h IsNot Nothing Then lista.Add(h)
            Next
        End If
        If lista.Count = 0 Then lista.Add(New XlsxHoja())
        Dim nombres As List(Of String) = NombresDeHoja(lista)
        Dim carpeta As String = Path.GetDirectoryName(Path.GetFullPath(destino))
        If Not String.IsNullOrEmpty(carpeta) Then Directory.CreateDirectory(carpeta)

        Using fs As New FileStream(destino, FileMode.Create, FileAccess.Write)
            Using zip As New ZipArchive(fs, ZipArchiveMode.Create)
                Escribir(zip, "[Content_Types].xml", Sub(w As XmlWriter) EscribirTipos(w, lista.Count))
                Escribir(zip, "_rels/.rels", Sub(w As XmlWriter) EscribirRelsPaquete(w))
                Escribir(zip, "xl/workbook.xml", Sub(w As XmlWriter) EscribirLibro(w, nombres))
                Escribir(zip, "xl/_rels/workbook.xml.rels", Sub(w As XmlWriter) EscribirRelsLibro(w, lista.Count))
                ' The sheets register their styles while written, so styles.xml goes last.
                Dim reg As New RegistroEstilos()
                For i As Integer = 0 To lista.Count - 1
                    Dim h As XlsxHoja = lista(i)
                    Dim esPrimera As Boolean = (i = 0)
                    Escribir(zip, String.Format("xl/worksheets/sheet{0}.xml", i + 1), Sub(w As XmlWriter) EscribirHoja(w, h, esPrimera, reg))
                Next
                Escribir(zip, "xl/styles.xml", Sub(w As XmlWriter) reg.Escribir(w))
            End Using
        End Using
        Return destino
    End Function

    Private Function Ajustes() As XmlWriterSettings
        Dim s As New XmlWriterSettings()
        ' The output is UTF-8 without a byte order mark.
        s.Encoding = New UTF8Encoding(False)
        s.Indent = False
        ' Line breaks are turned into character references so that CR/LF inside cell text survives
        ' XML line-end normalization.
        s.NewLineHandling = NewLineHandling.Entitize
        ' The zip entry stream is closed by the outer Using in Escribir, not by the XmlWriter.
        s.CloseOutput = False
        Return s
    End Function

    Private Sub Escribir(zip As ZipArchive, nombre As String, cuerpo As Action(Of XmlWriter))
        ' Each call adds a new zip entry, so each part name must be written only once per archive.
        Dim entrada As ZipArchiveEntry = zip.CreateEntry(nombre, CompressionLevel.Optimal)
        Using flujo As Stream = entrada.Open()
            Using w As XmlWriter = XmlWriter.Create(flujo, Ajustes())
                w.WriteStartDocument(True)
                cuerpo(w)
                w.WriteEndDocument()
            End Using
        End Using
    End Sub

    Private Sub EscribirTipos(w As XmlWriter, nHojas As Integer)
        w.WriteStartElement("Types", NsTipos)
        w.WriteStartElement("Default")
        w.WriteAttributeString("Extension", "rels")
        w.WriteAttributeString("ContentType", "application/vnd.openxmlformats-package.relationships+xml")
        w.WriteEndElement()
        w.WriteStartElement("Default")
        w.WriteAttributeString("Extension", "xml")
        w.WriteAttributeString("ContentType", "application/xml")
        w.WriteEndElement()
        Superponer(w, "/xl/workbook.xml",
                   "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml")
        ' The sheet part numbers here, the relationship ids in EscribirRelsLibro and the r:id
        ' values in EscribirLibro must all use the same 1-based numbering, or the workbook will
        ' not resolve its sheets.
        For i As Integer = 1 To nHojas
            Superponer(w, String.Format("/xl/worksheets/sheet{0}.xml", i),
                       "application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml")
        Next
        Superponer(w, "/xl/styles.xml",
                   "application/vnd.openxmlformats-officedocument.spreadsheetml.styles+xml")
        w.WriteEndElement()
    End Sub

    Private Sub Superponer(w As XmlWriter, parte As String, tipo As String)
        w.WriteStartElement("Override")
        w.WriteAttributeString("PartName", parte)
        w.WriteAttributeString("ContentType", tipo)
        w.WriteEndElement()
    End Sub

    Private Sub EscribirRelsPaquete(w As XmlWriter)
        w.WriteStartElement("Relationships", NsPkgRel)
        Relacion(w, "rId1", NsRel & "/officeDocument", "xl/workbook.xml")
        w.WriteEndElement()
    End Sub

    Private Sub EscribirRelsLibro(w As XmlWriter, nHojas As Integer)
        w.WriteStartElement("Relationships", NsPkgRel)
        For i As Integer = 1 To nHojas
            Relacion(w, "rId" & i, NsRel & "/worksheet", String.Format("worksheets/sheet{0}.xml", i))
        Next
        ' Sheets use rId1 to rIdN, so styles takes the next id, N+1, to avoid a clash.
        Relacion(w, "rId" & (nHojas + 1), NsRel & "/styles", "styles.xml")
        w.WriteEndElement()
    End Sub

    Private Sub Relacion(w As XmlWriter, id As String, tipo As String, destino As String)
        w.WriteStartElement("Relationship")
        w.WriteAttributeString("Id", id)
        w.WriteAttributeString("Type", tipo)
        w.WriteAttributeString("Target", destino)
        w.WriteEndElement()
    End Sub

    Private Sub EscribirLibro(w As XmlWriter, nombres As List(Of String))
        w.WriteStartElement("workbook", NsMain)
        w.WriteAttributeString("xmlns", "r", Nothing, NsRel)
        w.WriteStartElement("sheets")
        For i As Integer = 0 To nombres.Count - 1
            w.WriteStartElement("sheet")
            w.WriteAttributeString("name", nombres(i))
            w.WriteAttributeString("sheetId", (i + 1).ToString(CultureInfo.InvariantCulture))
            ' This must match the relationship id written for worksheet i+1 in EscribirRelsLibro.
            w.WriteAttributeString("r", "id", NsRel, "rId" & (i + 1))
            w.WriteEndElement()
        Next
        w.WriteEndElement()
        w.WriteEndElement()
    End Sub

    Private Function EncabezadoPredeterminado() As XlsxEstilo
        ' A new instance is built on each call, but the registry reuses the same xf for identical
        ' properties.
        Return New XlsxEstilo With {
            .Negrita = True,
            .ColorTexto = Color.FromArgb(70, 28, 122),
            .ColorFondo = Color.FromArgb(242, 242, 242)}
    End Function

    Private Sub EscribirHoja(w As XmlWriter, h As XlsxHoja, esPrimera As Boolean, reg As RegistroEstilos)
        ' Free-cell mode is chosen only when at least one cell was placed; a sheet that also has
        ' headers or rows is rejected, because the two layouts would overwrite each other's
        ' coordinates.
        Dim libre As Boolean = h.Celdas.Count > 0
        If libre AndAlso (h.Encabezados.Count > 0 OrElse h.Filas.Count > 0) Then
            Throw New InvalidOperationException(String.Format("La hoja '{0}' mezcla modo tabla (encabezados/filas) y modo libre (celdas).", h.Nombre))
        End If

        Dim nCols As Integer = h.Encabezados.Count
        Dim nFilas As Integer
        If libre Then
            nCols = 0
            nFilas = 0
            Dim filaCelda As Integer
            Dim colCelda As Integer
            For Each kv As KeyValuePair(Of Long, XlsxCelda) In h.Celdas
                XlsxHoja.SepararClave(kv.Key, filaCelda, colCelda)
                If filaCelda > nFilas Then nFilas = filaCelda
                If colCelda > nCols Then nCols = colCelda
            Next
        Else
            For Each datos As Object() In h.Filas
                If datos IsNot Nothing AndAlso datos.Length > nCols Then nCols = datos.Length
            Next
            ' In table mode the header counts as row 1, so 10 data rows with headers give 11 rows.
            nFilas = h.Filas.Count + If(h.Encabezados.Count > 0, 1, 0)
        End If

        If nFilas > MaxFilas Then
            Throw New InvalidOperationException(String.Format("La hoja '{0}' tiene {1:N0} filas y Excel admite hasta {2:N0}. Acote el rango y exporte de nuevo.", h.Nombre, nFilas, MaxFilas - 1))
        End If
        If nCols > MaxColumnas Then
            Throw New InvalidOperationException(String.Format("La hoja '{0}' tiene {1:N0} columnas y Excel admite hasta {2:N0}.", h.Nombre, nCols, MaxColumnas))
        End If

        ' SpreadsheetML requires a fixed child order inside worksheet: sheetPr, dimension,
        ' sheetViews, sheetFormatPr, cols, sheetData, autoFilter, mergeCells, pageMargins,
        ' pageSetup. New elements must be inserted at their place in that sequence.
        w.WriteStartElement("worksheet", NsMain)

        ' fitToPage in sheetPr is what makes the fitToWidth and fitToHeight values in pageSetup
        ' take effect.
        If h.ImpresionA4 Then
            w.WriteStartElement("sheetPr")
            w.WriteStartElement("pageSetUpPr")
            w.WriteAttributeString("fitToPage", "1")
            w.WriteEndElement()
            w.WriteEndElement()
        End If

        w.WriteStartElement("dimension")
        ' An empty sheet still gets the one-cell range "A1". Otherwise the range runs from A1 to
        ' the last row and column, for example 11 rows by 3 columns gives "A1:C11".
        w.WriteAttributeString("ref", If(nCols <> 0 AndAlso nFilas <> 0, "A1:" & Referencia(nFilas, nCols), "A1"))
        w.WriteEndElement()

        w.WriteStartElement("sheetViews")
        w.WriteStartElement("sheetView")
        If esPrimera Then w.WriteAttributeString("tabSelected", "1")
        If Not h.MostrarCuadricula Then w.WriteAttributeString("showGridLines", "0")
        w.WriteAttributeString("workbookViewId", "0")
        ' Freezing the first row and selecting A2 keeps the header visible while the data scrolls.
        If Not libre AndAlso h.Encabezados.Count > 0 Then
            w.WriteStartElement("pane")
            w.WriteAttributeString("ySplit", "1")
            w.WriteAttributeString("topLeftCell", "A2")
            w.WriteAttributeString("activePane", "bottomLeft")
            w.WriteAttributeString("state", "frozen")
            w.WriteEndElement()
            w.WriteStartElement("selection")
            w.WriteAttributeString("pane", "bottomLeft")
            w.WriteAttributeString("activeCell", "A2")
            w.WriteAttributeString("sqref", "A2")
            w.WriteEndElement()
        End If
        w.WriteEndElement()
        w.WriteEndElement()

        w.WriteStartElement("sheetFormatPr")
        w.WriteAttributeString("defaultRowHeight", "15")
        w.WriteEndElement()

        If nCols > 0 Then
            Dim anchos As Double() = If(libre, AnchosLibres(h, nCols), AnchosDeColumna(h, nCols))
            Dim hayAnchos As Boolean = False
            For Each ancho As Double In anchos
                If ancho > 0 Then hayAnchos = True
            Next
            If hayAnchos Then
                w.WriteStartElement("cols")
                For i As Integer = 0 To nCols - 1
                    If anchos(i) <= 0 Then Continue For
                    w.WriteStartElement("col")
                    w.WriteAttributeString("min", (i + 1).ToString(CultureInfo.InvariantCulture))
                    w.WriteAttributeString("max", (i + 1).ToString(CultureInfo.InvariantCulture))
                    w.WriteAttributeString("width", anchos(i).ToString("0.##", CultureInfo.InvariantCulture))
                    w.WriteAttributeString("customWidth", "1")
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End If
        End If

        w.WriteStartElement("sheetData")
        If libre Then
            EscribirDatosLibres(w, h, reg)
        Else
            EscribirDatosTabla(w, h, reg)
        End If
        w.WriteEndElement()

        If Not libre AndAlso h.Encabezados.Count > 0 AndAlso nCols > 0 Then
            w.WriteStartElement("autoFilter")
            ' The filter covers the header and every data row.
            w.WriteAttributeString("ref", "A1:" & Referencia(Math.Max(nFilas, 1), nCols))
            w.WriteEndElement()
        End If

        If h.Combinadas.Count > 0 Then
            w.WriteStartElement("mergeCells")
            w.WriteAttributeString("count", h.Combinadas.Count.ToString(CultureInfo.InvariantCulture))
            For Each rango As Integer() In h.Combinadas
                w.WriteStartElement("mergeCell")
                ' Each range is first row, first column, last row, last column.
                w.WriteAttributeString("ref", Referencia(rango(0), rango(1)) & ":" & Referencia(rango(2), rango(3)))
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End If

        If h.ImpresionA4 Then
            w.WriteStartElement("pageMargins")
            w.WriteAttributeString("left", "0.5")
            w.WriteAttributeString("right", "0.5")
            w.WriteAttributeString("top", "0.6")
            w.WriteAttributeString("bottom", "0.6")
            w.WriteAttributeString("header", "0.3")
            w.WriteAttributeString("footer", "0.3")
            w.WriteEndElement()
            w.WriteStartElement("pageSetup")
            ' In SpreadsheetML, paper size 9 is A4. A fitToHeight of 0 means the sheet may span
            ' any number of pages vertically while staying one page wide.
            w.WriteAttributeString("paperSize", "9")
            w.WriteAttributeString("orientation", If(h.ImpresionHorizontal, "landscape", "portrait"))
            w.WriteAttributeString("fitToWidth", "1")
            w.WriteAttributeString("fitToHeight", "0")
            w.WriteEndElement()
        End If

        w.WriteEndElement()
    End Sub

    Private Sub EscribirDatosTabla(w As XmlWriter, h As XlsxHoja, reg As RegistroEstilos)
        Dim estilosCache As New Dictionary(Of Integer, Integer)()
        Dim numFila As Integer = 0

        If h.Encabezados.Count > 0 Then
            numFila = 1
            ' The header uses the sheet's own style if one is set, and otherwise the bold colored
            ' default.
            Dim idEncabezado As Integer = reg.Id(If(h.EstiloEncabezado, EncabezadoPredeterminado()))
            w.WriteStartElement("row")
            w.WriteAttributeString("r", "1")
            For i As Integer = 0 To h.Encabezados.Count - 1
                EscribirTexto(w, Referencia(1, i + 1), h.Encabezados(i), idEncabezado)
            Next
            w.WriteEndElement()
        End If

        For Each datos As Object() In h.Filas
            numFila += 1
            w.WriteStartElement("row")
            w.WriteAttributeString("r", numFila.ToString(CultureInfo.InvariantCulture))
            ' A null row still produces an empty row element, so later row numbers do not shift.
            If datos IsNot Nothing Then
                For c As Integer = 0 To datos.Length - 1
                    Dim valor As Object = datos(c)
                    Dim tipoFecha As Integer = 0
                    If TypeOf valor Is DateTime Then tipoFecha = If(CDate(valor).TimeOfDay.Ticks = 0L, 1, 2)
                    ' Each column gets a slot of four keys and tipoFecha is 0 to 2, so keys never
                    ' collide. For example, column 3 holding a date with a time gives key 14.
                    Dim clave As Integer = c * 4 + tipoFecha
                    Dim idEstilo As Integer
                    ' The style is resolved once per column and value kind rather than once per
                    ' cell. This keeps the registry lookups independent of the row count.
                    If Not estilosCache.TryGetValue(clave, idEstilo) Then
                        Dim formato As String = Nothing
                        h.FormatosColumna.TryGetValue(c, formato)
                        ' A format set for the column takes precedence; the date formats are only
                        ' defaults.
                        If tipoFecha = 1 AndAlso String.IsNullOrEmpty(formato) Then formato = FormatoFecha
                        If tipoFecha = 2 AndAlso String.IsNullOrEmpty(formato) Then formato = FormatoFechaHora
                        idEstilo = If(String.IsNullOrEmpty(formato), 0, reg.Id(New XlsxEstilo With {.FormatoNumero = formato}))
                        estilosCache(clave) = idEstilo
                    End If
                    EscribirCelda(w, Referencia(numFila, c + 1), valor, idEstilo)
                Next
            End If
            w.WriteEndElement()
        Next
    End Sub

    Private Sub EscribirDatosLibres(w As XmlWriter, h As XlsxHoja, reg As RegistroEstilos)
        ' Sorted dictionaries make rows and the cells inside each row come out in ascending order,
        ' which sheetData requires whatever order the cells were added in.
        Dim porFila As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, XlsxCelda))()
        Dim filaCelda As Integer
        Dim colCelda As Integer

        For Each kv As KeyValuePair(Of Long, XlsxCelda) In h.Celdas
            XlsxHoja.SepararClave(kv.Key, filaCelda, colCelda)
            If Not porFila.ContainsKey(filaCelda) Then porFila(filaCelda) = New SortedDictionary(Of Integer, XlsxCelda)()
            porFila(filaCelda)(colCelda) = kv.Value
        Next

        ' A row that has a custom height but no cells still needs a row element to carry that
        ' height.
        For Each filaAlto As Integer In h.AltosFila.Keys
            If Not porFila.ContainsKey(filaAlto) Then porFila(filaAlto) = New SortedDictionary(Of Integer, XlsxCelda)()
        Next

        Dim alto As Double
        For Each kvFila As KeyValuePair(Of Integer, SortedDictionary(Of Integer, XlsxCelda)) In porFila
            w.WriteStartElement("row")
            w.WriteAttributeString("r", kvFila.Key.ToString(CultureInfo.InvariantCulture))
            If h.AltosFila.TryGetValue(kvFila.Key, alto) Then
                w.WriteAttributeString("ht", alto.ToString("0.##", CultureInfo.InvariantCulture))
                w.WriteAttributeString("customHeight", "1")
            End If
            For Each kvCelda As KeyValuePair(Of Integer, XlsxCelda) In kvFila.Value
                Dim celda As XlsxCelda = kvCelda.Value
                Dim estilo As XlsxEstilo = celda.Estilo
                If TypeOf celda.Valor Is DateTime AndAlso (estilo Is Nothing OrElse String.IsNullOrEmpty(estilo.FormatoNumero)) Then
                    ' When a date has no number format, the date format goes on a fresh style or
                    ' on Clon() of the cell's style, not on the object the cell holds.
                    estilo = If(estilo Is Nothing, New XlsxEstilo(), estilo.Clon())
                    estilo.FormatoNumero = If(CDate(celda.Valor).TimeOfDay.Ticks = 0L, FormatoFecha, FormatoFechaHora)
                End If
                EscribirCelda(w, Referencia(kvFila.Key, kvCelda.Key), celda.Valor, reg.Id(estilo))
            Next
            w.WriteEndElement()
        Next
    End Sub

    Private Sub EscribirCelda(w As XmlWriter, refCelda As String, valor As Object, idEstilo As Integer)
        ' Null, DBNull and empty strings produce no cell unless a style must be shown, in which
        ' case only the styled empty cell is written.
        If valor Is Nothing OrElse valor Is DBNull.Value Then
            If idEstilo <> 0 Then
                w.WriteStartElement("c")
                w.WriteAttributeString("r", refCelda)
                w.WriteAttributeString("s", idEstilo.ToString(CultureInfo.InvariantCulture))
                w.WriteEndElement()
            End If
        ElseIf TypeOf valor Is String Then
            If CStr(valor).Length > 0 OrElse idEstilo <> 0 Then
                If CStr(valor).Length > 0 Then
                    EscribirTexto(w, refCelda, CStr(valor), idEstilo)
                Else
                    w.WriteStartElement("c")
                    w.WriteAttributeString("r", refCelda)
                    w.WriteAttributeString("s", idEstilo.ToString(CultureInfo.InvariantCulture))
                    w.WriteEndElement()
                End If
            End If
        ElseIf TypeOf valor Is Boolean Then
            w.WriteStartElement("c")
            w.WriteAttributeString("r", refCelda)
            If idEstilo <> 0 Then w.WriteAttributeString("s", idEstilo.ToString(CultureInfo.InvariantCulture))
            w.WriteAttributeString("t", "b")
            w.WriteElementString("v", If(CBool(valor), "1", "0"))
            w.WriteEndElement()
        ElseIf TypeOf valor Is DateTime Then
            Dim fecha As DateTime = CDate(valor)
            ' Dates before 1900 are written as an empty cell, because the spreadsheet date serial
            ' starts in 1900.
            If fecha.Year < 1900 Then
                EscribirCelda(w, refCelda, Nothing, idEstilo)
            Else
                w.WriteStartElement("c")
                w.WriteAttributeString("r", refCelda)
                If idEstilo <> 0 Then w.WriteAttributeString("s", idEstilo.ToString(CultureInfo.InvariantCulture))
                ' Dates are stored as the OLE Automation serial number and only look like dates
                ' through the cell's number format. "R" keeps the fraction that holds the time.
                w.WriteElementString("v", fecha.ToOADate().ToString("R", CultureInfo.InvariantCulture))
                w.WriteEndElement()
            End If
        Else
            Dim numero As String = TextoNumerico(valor)
            If numero IsNot Nothing Then
                w.WriteStartElement("c")
                w.WriteAttributeString("r", refCelda)
                If idEstilo <> 0 Then w.WriteAttributeString("s", idEstilo.ToString(CultureInfo.InvariantCulture))
                w.WriteElementString("v", numero)
                w.WriteEndElement()
            Else
                EscribirTexto(w, refCelda, Convert.ToString(valor, CultureInfo.CurrentCulture), idEstilo)
            End If
        End If
    End Sub

    Private Function TextoNumerico(valor As Object) As String
        If TypeOf valor Is Decimal Then
            Return CDec(valor).ToString(CultureInfo.InvariantCulture)
        ElseIf TypeOf valor Is Double OrElse TypeOf valor Is Single Then
            Dim d As Double = Convert.ToDouble(valor, CultureInfo.InvariantCulture)
            ' NaN and infinity have no numeric form in a cell, so they fall through to the text
            ' branch and are written with the current culture.
            If Double.IsNaN(d) OrElse Double.IsInfinity(d) Then Return Nothing
            Return d.ToString("R", CultureInfo.InvariantCulture)
        ElseIf TypeOf valor Is Byte OrElse TypeOf valor Is SByte OrElse TypeOf valor Is Short OrElse
               TypeOf valor Is UShort OrElse TypeOf valor Is Integer OrElse TypeOf valor Is UInteger OrElse
               TypeOf valor Is Long OrElse TypeOf valor Is ULong Then
            ' Integers are written with the invariant culture so there is no group separator or
            ' culture-specific sign.
            Return Convert.ToString(valor, CultureInfo.InvariantCulture)
        Else
            Return Nothing
        End If
    End Function

    Private Sub EscribirTexto(w As XmlWriter, refCelda As String, texto As String, idEstilo As Integer)
        Dim limpio As String = LimpiarTexto(texto)
        w.WriteStartElement("c")
        w.WriteAttributeString("r", refCelda)
        If idEstilo <> 0 Then w.WriteAttributeString("s", idEstilo.ToString(CultureInfo.InvariantCulture))
        ' Text is written inline in each cell, so the package has no shared-strings part and the
        ' content types do not list one.
        w.WriteAttributeString("t", "inlineStr")
        w.WriteStartElement("is")
        w.WriteStartElement("t")
        ' Without xml:space="preserve", readers may drop leading or trailing spaces, line feeds
        ' and tabs.
        If limpio.Length > 0 AndAlso (limpio <> limpio.Trim() OrElse limpio.Contains(vbLf) OrElse limpio.Contains(vbTab)) Then
            w.WriteAttributeString("xml", "space", Nothing, "preserve")
        End If
        w.WriteString(limpio)
        w.WriteEndElement()
        w.WriteEndElement()
        w.WriteEndElement()
    End Sub

    Private Function LimpiarTexto(texto As String) As String
        If String.IsNullOrEmpty(texto) Then Return ""
        ' Characters that are not allowed in XML are dropped, and the result is cut at MaxTexto,
        ' the cell text limit.
        Dim sb As New StringBuilder(Math.Min(texto.Length, MaxTexto))
        Dim i As Integer = 0
        While i < texto.Length AndAlso sb.Length < MaxTexto
            Dim ch As Char = texto(i)
            If XmlConvert.IsXmlChar(ch) Then
                sb.Append(ch)
            ElseIf i + 1 < texto.Length AndAlso XmlConvert.IsXmlSurrogatePair(texto(i + 1), ch) Then
                If Not (sb.Length + 2 > MaxTexto) Then sb.Append(ch).Append(texto(i + 1))
                i += 1
            End If
            i += 1
        End While
        Return sb.ToString()
    End Function

    Private Function AnchosDeColumna(h As XlsxHoja, nCols As Integer) As Double()
        Dim largos(nCols - 1) As Integer
        For i As Integer = 0 To h.Encabezados.Count - 1
            largos(i) = Math.Max(largos(i), LargoVisible(h.Encabezados(i)) + 2)
        Next
        ' Only the first 300 data rows are measured, so the cost of width estimation stays bounded
        ' on large tables.
        Dim ultima As Integer = Math.Min(h.Filas.Count, 300) - 1
        For f As Integer = 0 To ultima
            Dim datos As Object() = h.Filas(f)
            If datos Is Nothing Then Continue For
            For c As Integer = 0 To datos.Length - 1
                Dim valor As Object = datos(c)
                If valor Is Nothing OrElse valor Is DBNull.Value Then Continue For
                Dim largo As Integer
                If TypeOf valor Is DateTime Then
                    ' Dates are measured at 19 characters, the length of the default date-and-time
                    ' format.
                    largo = 19
                ElseIf TypeOf valor Is Boolean Then
                    largo = 9
                ElseIf TypeOf valor Is String Then
                    largo = LargoVisible(CStr(valor))
                Else
                    largo = LargoVisible(Convert.ToString(valor, CultureInfo.InvariantCulture))
                End If
                If largo > largos(c) Then largos(c) = largo
            Next
        Next
        Dim anchos(nCols - 1) As Double
        For c As Integer = 0 To nCols - 1
            ' Width is 1.1 units per character plus 1, kept between 8 and 60. For example, 20
            ' characters give 23 and 3 characters give the minimum of 8.
            anchos(c) = Math.Min(60.0, Math.Max(8.0, largos(c) * 1.1 + 1.0))
        Next
        Return anchos
    End Function

    Private Function AnchosLibres(h As XlsxHoja, nCols As Integer) As Double()
        Dim anchos(nCols - 1) As Double
        For Each kv As KeyValuePair(Of Integer, Double) In h.AnchosCol
            ' Widths for columns beyond the last used column, or below 1, are ignored. A width of
            ' 0 means no col element is written.
            If kv.Key >= 1 AndAlso kv.Key <= nCols Then anchos(kv.Key - 1) = kv.Value
        Next
        Return anchos
    End Function

    Private Function LargoVisible(texto As String) As Integer
        If String.IsNullOrEmpty(texto) Then Return 0
        Dim maximo As Integer = 0
        ' Only the longest line counts, because wrapped text with line feeds is as wide as its
        ' widest line.
        For Each linea As String In texto.Split(New String() {vbLf}, StringSplitOptions.None)
            If linea.Length > maximo Then maximo = linea.Length
        Next
        Return maximo
    End Function

    Private Function Referencia(fila As Integer, columna As Integer) As String
        Return NombreColumna(columna) & fila.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Function NombreColumna(n As Integer) As String
        Dim nombre As String = ""
        Do While n > 0
            ' This is bijective base-26 with no zero digit: 1 gives "A", 26 gives "Z", 27 gives
            ' "AA" and 28 gives "AB". Values of 0 or less give an empty string.
            Dim resto As Integer = (n - 1) Mod 26
            nombre = CStr(Chr(65 + resto)) & nombre
            n = (n - 1) \ 26
        Loop
        Return nombre
    End Function

    Private Function NombresDeHoja(hojas As IList(Of XlsxHoja)) As List(Of String)
        Dim usados As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim nombres As New List(Of String)()
        For i As Integer = 0 To hojas.Count - 1
            Dim nombre As String = If(hojas(i).Nombre, "")
            ' Excel does not allow these characters in sheet names, so they are replaced with "_".
            Dim prohibidos As Char() = New Char() {"["c, "]"c, ":"c, "*"c, "?"c, "/"c, "\"c}
            For Each prohibido As Char In prohibidos
                nombre = nombre.Replace(prohibido, "_"c)
            Next
            ' Leading and trailing apostrophes are removed, because Excel rejects sheet names that
            ' begin or end with one.
            nombre = LimpiarTexto(nombre).Trim().Trim("'"c)
            If nombre.Length = 0 Then nombre = "Hoja" & (i + 1)
            ' 31 characters is Excel's sheet-name limit.
            If nombre.Length > 31 Then nombre = nombre.Substring(0, 31).TrimEnd()
            Dim candidato As String = nombre
            Dim n As Integer = 2
            ' Uniqueness is case-insensitive, as in Excel. A repeated "Datos" becomes "Datos (2)"
            ' and then "Datos (3)"; the base is shortened so that name plus suffix stays within 31
            ' characters.
            While usados.Contains(candidato)
                Dim sufijo As String = " (" & n & ")"
                candidato = nombre.Substring(0, Math.Min(nombre.Length, 31 - sufijo.Length)) & sufijo
                n += 1
            End While
            usados.Add(candidato)
            nombres.Add(candidato)
        Next
        Return nombres
    End Function

    ' ---------------------------------------------------------------------------
    ' Estilos
    ' ---------------------------------------------------------------------------

    ''' <summary>
    ''' Parte "xl/styles.xml" del libro. Registra sin duplicados las fuentes, rellenos,
    ''' bordes, formatos y combinaciones (xf) que usan las celdas.
    ''' </summary>
    Friend Class RegistroEstilos

        Private Class Fuente
            Public Negrita As Boolean
            Public Tamano As String
            Public Argb As String
        End Class

        Private Class Borde
            Public Estilo(3) As String
            Public Argb(3) As String
        End Class

        Private Class Xf
            Public NumFmt As Integer
            Public IdFuente As Integer
            Public IdRelleno As Integer
            Public IdBorde As Integer
            Public AlinH As Integer
            Public AlinV As Integer
            Public Ajustar As Boolean
        End Class

        Private ReadOnly _fuentes As New List(Of Fuente)()
        Private ReadOnly _fuentesIdx As New Dictionary(Of String, Integer)()

        ' Las dos primeras posiciones ("none" y "gray125") son obligatorias en
        ' SpreadsheetML; los rellenos propios empiezan en el indice 2.
        Private ReadOnly _rellenos As New List(Of String)()
        Private ReadOnly _rellenosIdx As New Dictionary(Of String, Integer)()

        Private ReadOnly _bordes As New List(Of Borde)()
        Private ReadOnly _bordesIdx As New Dictionary(Of String, Integer)()

        Private ReadOnly _formatos As New List(Of String)()
        Private ReadOnly _formatosIdx As New Dictionary(Of String, Integer)()

        ' Formatos integrados de uso comun. Un formato personalizado se numera a
        ' partir del 164.
        Private Shared ReadOnly _integrados As New Dictionary(Of String, Integer)(StringComparer.Ordinal) From {
                {"General", 0}, {"0", 1}, {"0.00", 2}, {"#,##0", 3}, {"#,##0.00", 4},
                {"0%", 9}, {"0.00%", 10}, {"@", 49}}

        Private ReadOnly _xfs As New List(Of Xf)()
        Private ReadOnly _xfsIdx As New Dictionary(Of String, Integer)()

        ''' <summary>
        ''' Index 0 of each collection must be the plain default, because cells without an "s"
        ''' attribute, and every style id 0, point to it.
        ''' </summary>
        Public Sub New()
            ' Indice 0: fuente Calibri 11 regular.
            AgregarFuente(False, "11", "")
            ' Rellenos reservados obligatoriamente por el estandar.
            _rellenos.Add("")
            ' Fills 0 and 1 are reserved by the standard as "none" and "gray125", so custom fills
            ' start at index 2.
            _rellenos.Add("")
            ' Borde vacio. Indice 0.
            Dim b0 As New Borde()
            For l As Integer = 0 To 3
                b0.Estilo(l) = ""
                b0.Argb(l) = ""
            Next
            _bordes.Add(b0)
            ' The key is eight empty fields joined by "|". It matches what IdDeBorde builds for a
            ' style with no borders, so such styles map back to border 0.
            _bordesIdx(New String("|"c, 7)) = 0
            ' El primer xf es el estilo defecto (fuente, relleno, borde y formato cero).
            _xfs.Add(New Xf())
            ' This matches the key that Id builds for a style with every part at 0 and no
            ' wrapping.
            _xfsIdx("0|0|0|0|0|0|0") = 0
        End Sub

        Public Function Id(e As XlsxEstilo) As Integer
            ' A missing style maps to the default xf 0.
            If e Is Nothing Then Return 0

            Dim idFu As Integer = IdDeFuente(e.Negrita, e.Tamano.ToString("0.##", CultureInfo.InvariantCulture), Argb(e.ColorTexto))
            Dim idRe As Integer = If(e.ColorFondo.HasValue, IdDeRelleno(Argb(e.ColorFondo)), 0)
            Dim idBo As Integer = IdDeBorde(e)
            Dim idFm As Integer = IdDeFormato(e.FormatoNumero)

            ' The xf is found by its component ids, so two styles with equal properties share one
            ' cellXfs entry.
            Dim clave As String = idFm & "|" & idFu & "|" & idRe & "|" & idBo & "|" &
                                  CInt(e.AlinH) & "|" & CInt(e.AlinV) & "|" &
                                  If(e.Ajustar, "1", "0")
            Dim existente As Integer
            If _xfsIdx.TryGetValue(clave, existente) Then Return existente
            _xfs.Add(New Xf With {.NumFmt = idFm, .IdFuente = idFu, .IdRelleno = idRe,
                                  .IdBorde = idBo, .AlinH = CInt(e.AlinH), .AlinV = CInt(e.AlinV),
                                  .Ajustar = e.Ajustar})
            Dim nuevo As Integer = _xfs.Count - 1
            _xfsIdx(clave) = nuevo
            Return nuevo
        End Function

        Private Shared Function Argb(c As Color?) As String
            If Not c.HasValue Then Return ""
            ' Alpha is always written as FF; only the RGB of the color is kept.
            Return String.Format(CultureInfo.InvariantCulture, "FF{0:X2}{1:X2}{2:X2}",
                                 c.Value.R, c.Value.G, c.Value.B)
        End Function

        Private Function IdDeFuente(negrita As Boolean, tamano As String, colorArgb As String) As Integer
            Dim clave As String = If(negrita, "1", "0") & "|" & tamano & "|" & colorArgb
            Dim existente As Integer
            If _fuentesIdx.TryGetValue(clave, existente) Then Return existente
            Return AgregarFuente(negrita, tamano, colorArgb)
        End Function

        Private Function AgregarFuente(negrita As Boolean, tamano As String, colorArgb As String) As Integer
            _fuentes.Add(New Fuente With {.Negrita = negrita, .Tamano = tamano, .Argb = colorArgb})
            Dim nuevo As Integer = _fuentes.Count - 1
            _fuentesIdx((If(negrita, "1", "0")) & "|" & tamano & "|" & colorArgb) = nuevo
            Return nuevo
        End Function

        Private Function IdDeRelleno(colorArgb As String) As Integer
            Dim existente As Integer
            If _rellenosIdx.TryGetValue(colorArgb, existente) Then Return existente
            _rellenos.Add(colorArgb)
            Dim nuevo As Integer = _rellenos.Count - 1
            _rellenosIdx(colorArgb) = nuevo
            Return nuevo
        End Function

        Private Function IdDeBorde(e As XlsxEstilo) As Integer
            Dim bd As New Borde()
            Dim texto(7) As String

            For l As Integer = 0 To 3
                Select Case e.BordeDe(CType(l, XlsxLado))
                    Case XlsxBorde.Fino : bd.Estilo(l) = "thin"
                    Case XlsxBorde.Medio : bd.Estilo(l) = "medium"
                    Case Else : bd.Estilo(l) = ""
                End Select
                bd.Argb(l) = If(bd.Estilo(l) = "", "", Argb(e.ColorBordeDe(CType(l, XlsxLado))))
                texto(l * 2) = bd.Estilo(l)
                texto(l * 2 + 1) = bd.Argb(l)
            Next

            Dim clave As String = String.Join("|", texto)
            Dim existente As Integer
            If _bordesIdx.TryGetValue(clave, existente) Then Return existente
            _bordes.Add(bd)
            Dim nuevo As Integer = _bordes.Count - 1
            _bordesIdx(clave) = nuevo
            Return nuevo
        End Function

        Private Function IdDeFormato(codigo As String) As Integer
            If String.IsNullOrEmpty(codigo) Then Return 0
            Dim integrado As Integer
            ' Known built-in codes reuse their fixed id and are not written to numFmts.
            If _integrados.TryGetValue(codigo, integrado) Then Return integrado
            Dim existente As Integer
            If _formatosIdx.TryGetValue(codigo, existente) Then Return existente
            _formatos.Add(codigo)
            ' Custom format ids start at 164, after the built-in range. The first custom format
            ' gets 164, the second 165, matching the 164+i written by Escribir.
            Dim nuevo As Integer = 163 + _formatos.Count
            _formatosIdx(codigo) = nuevo
            Return nuevo
        End Function

        Public Sub Escribir(w As XmlWriter)
            w.WriteStartElement("styleSheet", NsMain)

            ' numFmts is only written when there is a custom format, and the order of the list
            ' fixes each format's id.
            If _formatos.Count > 0 Then
                w.WriteStartElement("numFmts")
                w.WriteAttributeString("count", _formatos.Count.ToString(CultureInfo.InvariantCulture))
                For i As Integer = 0 To _formatos.Count - 1
                    w.WriteStartElement("numFmt")
                    w.WriteAttributeString("numFmtId", (164 + i).ToString(CultureInfo.InvariantCulture))
                    w.WriteAttributeString("formatCode", _formatos(i))
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End If

            w.WriteStartElement("fonts")
            w.WriteAttributeString("count", _fuentes.Count.ToString(CultureInfo.InvariantCulture))
            For Each f As Fuente In _fuentes
                w.WriteStartElement("font")
                If f.Negrita Then
                    w.WriteStartElement("b")
                    w.WriteEndElement()
                End If
                Valor(w, "sz", f.Tamano)
                If f.Argb <> "" Then
                    w.WriteStartElement("color")
                    w.WriteAttributeString("rgb", f.Argb)
                    w.WriteEndElement()
                End If
                Valor(w, "name", "Calibri")
                Valor(w, "family", "2")
                w.WriteEndElement()
            Next
            w.WriteEndElement()

            w.WriteStartElement("fills")
            w.WriteAttributeString("count", _rellenos.Count.ToString(CultureInfo.InvariantCulture))
            For i As Integer = 0 To _rellenos.Count - 1
                w.WriteStartElement("fill")
                w.WriteStartElement("patternFill")
                w.WriteAttributeString("patternType",
                                       If(i = 0, "none", If(i = 1, "gray125", "solid")))
                ' Only custom fills carry a color. The two reserved fills are written as bare
                ' patterns.
                If i >= 2 Then
                    w.WriteStartElement("fgColor")
                    w.WriteAttributeString("rgb", _rellenos(i))
                    w.WriteEndElement()
                    w.WriteStartElement("bgColor")
                    w.WriteAttributeString("indexed", "64")
                    w.WriteEndElement()
                End If
                w.WriteEndElement()
                w.WriteEndElement()
            Next
            w.WriteEndElement()

            w.WriteStartElement("borders")
            w.WriteAttributeString("count", _bordes.Count.ToString(CultureInfo.InvariantCulture))
            For Each bd As Borde In _bordes
                w.WriteStartElement("border")
                EscribirLado(w, "left", bd.Estilo(CInt(XlsxLado.Izquierdo)), bd.Argb(CInt(XlsxLado.Izquierdo)))
                EscribirLado(w, "right", bd.Estilo(CInt(XlsxLado.Derecho)), bd.Argb(CInt(XlsxLado.Derecho)))
                EscribirLado(w, "top", bd.Estilo(CInt(XlsxLado.Superior)), bd.Argb(CInt(XlsxLado.Superior)))
                EscribirLado(w, "bottom", bd.Estilo(CInt(XlsxLado.Inferior)), bd.Argb(CInt(XlsxLado.Inferior)))
                w.WriteStartElement("diagonal")
                w.WriteEndElement()
                w.WriteEndElement()
            Next
            w.WriteEndElement()

            w.WriteStartElement("cellStyleXfs")
            w.WriteAttributeString("count", "1")
            w.WriteStartElement("xf")
            w.WriteAttributeString("numFmtId", "0")
            w.WriteAttributeString("fontId", "0")
            w.WriteAttributeString("fillId", "0")
            w.WriteAttributeString("borderId", "0")
            w.WriteEndElement()
            w.WriteEndElement()

            w.WriteStartElement("cellXfs")
            w.WriteAttributeString("count", _xfs.Count.ToString(CultureInfo.InvariantCulture))
            For Each x As Xf In _xfs
                w.WriteStartElement("xf")
                w.WriteAttributeString("numFmtId", x.NumFmt.ToString(CultureInfo.InvariantCulture))
                w.WriteAttributeString("fontId", x.IdFuente.ToString(CultureInfo.InvariantCulture))
                w.WriteAttributeString("fillId", x.IdRelleno.ToString(CultureInfo.InvariantCulture))
                w.WriteAttributeString("borderId", x.IdBorde.ToString(CultureInfo.InvariantCulture))
                w.WriteAttributeString("xfId", "0")
                ' The apply flags are set only for parts that differ from the default.
                If x.NumFmt <> 0 Then w.WriteAttributeString("applyNumberFormat", "1")
                If x.IdFuente <> 0 Then w.WriteAttributeString("applyFont", "1")
                If x.IdRelleno <> 0 Then w.WriteAttributeString("applyFill", "1")
                If x.IdBorde <> 0 Then w.WriteAttributeString("applyBorder", "1")
                If x.AlinH <> 0 OrElse x.AlinV <> 0 OrElse x.Ajustar Then
                    w.WriteAttributeString("applyAlignment", "1")
                    w.WriteStartElement("alignment")
                    If x.AlinH <> 0 Then w.WriteAttributeString("horizontal", NombreAlinH(x.AlinH))
                    If x.AlinV <> 0 Then w.WriteAttributeString("vertical", NombreAlinV(x.AlinV))
                    If x.Ajustar Then w.WriteAttributeString("wrapText", "1")
                    w.WriteEndElement()
                End If
                w.WriteEndElement()
            Next
            w.WriteEndElement()

            w.WriteStartElement("cellStyles")
            w.WriteAttributeString("count", "1")
            w.WriteStartElement("cellStyle")
            w.WriteAttributeString("name", "Normal")
            w.WriteAttributeString("xfId", "0")
            w.WriteAttributeString("builtinId", "0")
            w.WriteEndElement()
            w.WriteEndElement()

            w.WriteEndElement()
        End Sub

        Private Shared Sub Valor(w As XmlWriter, elemento As String, val As String)
            w.WriteStartElement(elemento)
            w.WriteAttributeString("val", val)
            w.WriteEndElement()
        End Sub

        Private Shared Sub EscribirLado(w As XmlWriter, nombre As String, estilo As String, colorArgb As String)
            w.WriteStartElement(nombre)
            ' A side with no style is still written, as an empty element. A styled side with no
            ' color uses the automatic color.
            If estilo <> "" Then
                w.WriteAttributeString("style", estilo)
                w.WriteStartElement("color")
                If colorArgb <> "" Then
                    w.WriteAttributeString("rgb", colorArgb)
                Else
                    w.WriteAttributeString("auto", "1")
                End If
                w.WriteEndElement()
            End If
            w.WriteEndElement()
        End Sub

        Private Shared Function NombreAlinH(n As Integer) As String
            ' 1 is left and 2 is center. Any other value is right; it is only called for nonzero
            ' values.
            Select Case n
                Case XlsxAlinH.Izquierda : Return "left"
                Case XlsxAlinH.Centro : Return "center"
            End Select
            Return "right"
        End Function

        Private Shared Function NombreAlinV(n As Integer) As String
            ' 1 is center and any other value is top. It is only called for nonzero values.
            Return If(n = XlsxAlinV.Centro, "center", "top")
        End Function

    End Class

End Module
