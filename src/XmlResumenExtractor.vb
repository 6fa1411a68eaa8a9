' Turns the document lines of RC and RA summary XML files into DocumentoResumen records.
' BuscarResúmenes searches a base folder recursively for those files and reads a ticket from a
' response text file in the same folder. It then passes each XML with its ticket to
' ExtraerDocumentos, which emits one record per SummaryDocumentsLine. Elements are matched by
' local name, so namespace prefixes do not matter.
Imports System.IO
Imports System.Linq
Imports System.Xml
Imports System.Xml.Linq

Public Class XmlResumenExtractor

    Public Function ExtraerDocumentos(xmlPath As String, Optional ticket As String = Nothing) As List(Of DocumentoResumen)
        Dim resultado As New List(Of DocumentoResumen)

        ' A missing file gives an empty list, but a malformed file still throws from
        ' XDocument.Load.
        If Not File.Exists(xmlPath) Then
            Return resultado
        End If

        Dim xmlDoc As XDocument = XDocument.Load(xmlPath)

        ' Buscar cada elemento SummaryDocumentsLine
        For Each lineElem As XElement In xmlDoc.Descendants().Where(Function(x) x.Name.LocalName = "SummaryDocumentsLine")
            ' Both values come from the first matching descendant inside this line, whatever its
            ' namespace.
            Dim tipo = lineElem.Descendants().FirstOrDefault(Function(x) x.Name.LocalName = "DocumentTypeCode")?.Value
            Dim cbcID = lineElem.Descendants().FirstOrDefault(Function(x) x.Name.LocalName = "ID")?.Value

            ' A line lacking either value produces no record.
            If Not String.IsNullOrEmpty(tipo) AndAlso Not String.IsNullOrEmpty(cbcID) Then
                Dim serie = ""
                Dim correlativo = ""

                ' "B001-45" gives serie B001 and correlativo 45, and any fields after the second
                ' are ignored. An ID with no hyphen still adds a record, with both fields empty.
                If cbcID.Contains("-") Then
                    Dim partes = cbcID.Split("-"c)
                    serie = partes(0)
                    correlativo = partes(1)
                End If

                resultado.Add(New DocumentoResumen With {
                .TipoDocumento = tipo,
                .Serie = serie,
                .Correlativo = correlativo,
                .FileName = Path.GetFileName(xmlPath),
                .FilePath = xmlPath,
                .Ticket = ticket
            })
            End If
        Next

        Return resultado
    End Function

    Public Function BuscarResúmenes(Optional basePath As String = Nothing) As List(Of DocumentoResumen)
        Dim resumenes As New List(Of DocumentoResumen)

        If String.IsNullOrEmpty(basePath) Then
            ' With no path given, the default is the EnCliente folder beside the executable.
            basePath = Application.StartupPath & "\EnCliente"
        End If

        ' Unlike ExtraerDocumentos, a missing folder throws instead of returning an empty list.
        If Not Directory.Exists(basePath) Then
            Throw New DirectoryNotFoundException($"No existe el directorio: {basePath}")
        End If

        ' The check is on the full path, so "RC" or "RA" in any folder name also selects the file.
        Dim archivos = Directory.GetFiles(basePath, "*.xml", SearchOption.AllDirectories).Where(Function(f) f.Contains("RC") OrElse f.Contains("RA"))

        For Each archivo In archivos
            Dim carpeta = Path.GetDirectoryName(archivo)
            Dim ticket As String = Nothing
            ' Only the first matching response file is read; its trimmed text becomes the ticket,
            ' which stays Nothing when there is none.
            Dim archivoResp = Directory.GetFiles(carpeta, "*_resp*.txt").FirstOrDefault()

            If Not String.IsNullOrEmpty(archivoResp) AndAlso File.Exists(archivoResp) Then
                ticket = File.ReadAllText(archivoResp).Trim()
            End If

            Dim documentosEncontrados = ExtraerDocumentos(archivo, ticket)
            resumenes.AddRange(documentosEncontrados)
        Next

        Return resumenes
    End Function


End Class
