Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Clase para extraer CDRs desde archivos ZIP, almacenarlos en un diccionario, 
''' y procesar los XML para guardarlos en la tabla tbl_logsunverificador.
''' </summary>
Public Class SunatCdrExtractor

    ' Diccionario que contendrá las respuestas extraídas.
    ' Llave: nombre sin extensión (ej. "RUC-03-B001-00000001")
    ' Valor: XML embebido
    Private _cdrData As New Dictionary(Of String, String)

    ''' <summary>
    ''' Doubles backslashes and single quotes for single-quoted SQL literals; Nothing becomes "".
    ''' </summary>
    Private Shared Function SqlTexto(ByVal valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Método principal que se encarga de extraer todos los archivos
    ''' terminados en "_resp.zip" en la ruta base y subcarpetas.
    ''' </summary>
    ''' <returns>
    ''' Devuelve el diccionario _cdrData (nombre del documento -> XML) 
    ''' por si se necesita manipular.
    ''' </returns>
    Public Function ExtraerCDRs(Optional basePath As String = "") As Dictionary(Of String, String)

        ' Limpia el diccionario previo
        _cdrData.Clear()

        ' Si no se indica una ruta base, se usa la carpeta de la aplicación.
        If String.IsNullOrEmpty(basePath) Then basePath = Application.StartupPath

        ' A missing base folder throws, while errors in individual files are only shown and
        ' skipped.
        If Not Directory.Exists(basePath) Then
            Throw New DirectoryNotFoundException($"No se encuentra la carpeta base: {basePath}")
        End If

        ' Busca recursivamente desde la ruta base los archivos .zip que terminan en "_resp"
        For Each rutaZip As String In Directory.EnumerateFiles(basePath, "*_resp.zip", SearchOption.AllDirectories)
            ' Each zip is handled on its own, and a failure shows a message and continues. Equal
            ' base names in different subfolders overwrite each other's entry and row.
            ProcesarArchivoZip(rutaZip)
        Next

        ' This is the internal dictionary itself, and the next call clears it.
        Return _cdrData

    End Function

    ''' <summary>
    ''' Extrae el contenido de R-{archivo}.xml de la carpeta ZIP y lo agrega al diccionario.
    ''' Luego lo procesa para obtener los campos principales y guardarlos en tbl_logsunverificador.
    ''' </summary>
    ''' <param name="rutaZip">Ruta del archivo .zip</param>
    Private Sub ProcesarArchivoZip(rutaZip As String)

        Try
            ' Extrae el nombre sin extensión. Por ejemplo: 
            ' "RUC-03-B001-00000001_resp.zip" --> "RUC-03-B001-00000001"
            Dim nombreArchivo As String = Path.GetFileName(rutaZip)
            ' 9 is the length of "_resp.zip"; "X_resp.zip" (10 chars) gives "X".
            Dim nombreBase As String = nombreArchivo.Substring(0, nombreArchivo.Length - 9) ' remueve "_resp.zip"

            ' Se asume que el XML en el zip se llama "R-{nombreBase}.xml"
            Dim nombreXml As String = $"R-{nombreBase}.xml"

            Using fs As New FileStream(rutaZip, FileMode.Open, FileAccess.Read)
                Using archiveZip As New ZipArchive(fs, ZipArchiveMode.Read)

                    ' Intenta obtener la entrada que buscamos
                    Dim entry As ZipArchiveEntry = archiveZip.GetEntry(nombreXml)
                    ' The file is skipped, so neither the dictionary nor the table gets an entry
                    ' for it.
                    If entry Is Nothing Then
                        MessageBox.Show($"No se encontró {nombreXml} en {rutaZip}")
                        Exit Sub
                    End If

                    ' Lee el contenido del archivo XML
                    Using reader As New StreamReader(entry.Open())
                        Dim contXml As String = reader.ReadToEnd()

                        ' Agrega al diccionario la respuesta CDR (XML) 
                        _cdrData(nombreBase) = contXml

                        ' Procesa el CDR para almacenarlo en tbl_logsunverificador
                        ProcesarXml(nombreBase, contXml)
                    End Using
                End Using
            End Using

        Catch ex As Exception
            MessageBox.Show($"Error procesando archivo ZIP {rutaZip}: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Procesa el XML del CDR para extraer ciertos campos (ID, IssueDate, ReferenceID, ResponseCode, Description)
    ''' y los almacena/actualiza en tbl_logsunverificador.
    ''' </summary>
    ''' <param name="nombreBase">El nombre sin extensión, ej: "RUC-03-B001-00000001"</param>
    ''' <param name="contenidoXml">El contenido XML del CDR</param>
    Private Sub ProcesarXml(nombreBase As String, contenidoXml As String)

        Try
            Dim xdoc As XDocument = XDocument.Parse(contenidoXml)

            Dim vId As String = GetXmlValue(xdoc, "ID")           ' Ej: "B001-00000001" o "20-123456"
            Dim vIssueDate As String = GetXmlValue(xdoc, "IssueDate") ' Ej: "2024-01-15"
            Dim vReferenceID As String = GetXmlValue(xdoc, "ReferenceID") ' Ej: "RUC-03-B001-00000001"
            Dim vResponseCode As String = GetXmlValue(xdoc, "ResponseCode") ' Ej: "0", "4005", "2800", etc.
            Dim vDescription As String = GetXmlValue(xdoc, "Description")   ' Mensaje de respuesta

            ' Se deriva la información de "tip", "serie" y "documento"
            Dim partes() As String = Split(nombreBase, "-")   ' e.g. {"RUC", "03", "B001", "00000001"}
            ' Takes positional segments: "RUC-03-B001-00000001" gives tip "03", serie "001" (last
            ' three characters) and documento "00000001". Missing segments fall back to "" or "0".
            Dim vTip As String = If(partes.Length > 1, partes(1), "")
            Dim vSerie As String = If(partes.Length > 2, Right(partes(2), 3), "0")
            Dim vDoc As String = If(partes.Length > 3, partes(3), "0")

            Dim vCodigo As Integer
            ' A missing ResponseCode (Nothing) also fails here, so no row is written. Reformatting
            ' the parsed integer keeps only digits and sign in the unquoted SQL value.
            If Not Integer.TryParse(vResponseCode, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, vCodigo) Then
                Throw New FormatException($"ResponseCode no numérico: {vResponseCode}")
            End If
            Dim vCodigoSql As String = vCodigo.ToString(System.Globalization.CultureInfo.InvariantCulture)

            ' Aquí insertamos/actualizamos la tabla:
            UpdateRegistrosS($"INSERT INTO tbl_logsunverificador (origen, tip, serie, documento, doc_envio, codigo, envio) 
                VALUES ('OK', '{SqlTexto(vTip)}', '{SqlTexto(vSerie)}', '{SqlTexto(vDoc)}', '{SqlTexto(nombreBase)}', {vCodigoSql}, '{SqlTexto(vDescription)}')
                ON DUPLICATE KEY UPDATE doc_envio='{SqlTexto(nombreBase)}', codigo={vCodigoSql}, envio='{SqlTexto(vDescription)}'")

        Catch ex As Exception
            MessageBox.Show($"Error procesando XML {nombreBase}: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve el .Value de la primera etiqueta con el nombre local indicado.
    ''' Se ignoran los espacios de nombres.
    ''' </summary>
    Private Function GetXmlValue(xdoc As XDocument, localName As String) As String
        ' Returns Nothing when no element matches; Value joins all text inside the element.
        Return xdoc.Descendants().
            Where(Function(e) e.Name.LocalName = localName).
            Select(Function(el) el.Value).
            FirstOrDefault()
    End Function

End Class
