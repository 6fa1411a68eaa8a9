Imports System.Security.Cryptography.Xml
Imports System.Text.Json.Serialization
Imports System.Xml
Imports System.Xml.Serialization
Imports UblLarsen.Ubl2
Imports System.Reflection
Imports UblLarsen.Ubl2.Extensions
Imports UblLarsen.Ubl2.Udt

Module ToolsDE

    ''' <summary>
    ''' Clears only the first ExtensionContent in the UBL extension namespace and saves over the
    ''' same file. Every error is caught here, so a missing file or node leaves the file unchanged
    ''' and the caller sees nothing.
    ''' </summary>
    Public Sub LimpiaXMLFile(ByVal xmlFile As String)
        Try
            Dim xmlDoc As New XmlDocument()

            ' Cargar el archivo XML
            xmlDoc.Load(xmlFile)

            ' Obtener el nodo ExtensionContent
            Dim nodoEipSignature As XmlNode = xmlDoc.GetElementsByTagName("ExtensionContent", "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2")(0)

            ' Verificar si el nodo existe
            If nodoEipSignature Is Nothing Then
                ' This is caught by the Catch below, so the save is skipped.
                Throw New InvalidOperationException("No se pudo encontrar el nodo ExtensionContent en el XML")
            End If

            ' RemoveAll drops child nodes and attributes but keeps the empty element.
            nodoEipSignature.RemoveAll()

            ' Guardar el XML modificado
            xmlDoc.Save(xmlFile)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unlike LimpiaXMLFile, load errors and a missing node reach the caller.
    ''' </summary>
    Public Sub AddXMLFile(ByVal xmlFile As String)
        ' Cargar el XML del archivo especificado
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(xmlFile)

        ' Obtener el nodo DespatchAdvice
        Dim despatchAdvice As XmlNode = xmlDoc.GetElementsByTagName("DespatchAdvice", "urn:oasis:names:specification:ubl:schema:xsd:DespatchAdvice-2")(0)

        ' Verificar si el nodo existe
        If despatchAdvice Is Nothing Then
            Throw New InvalidOperationException("No se pudo encontrar el nodo ExtensionContent en el XML")
        End If

        ' Guardar el XML modificado
        xmlDoc.Save(xmlFile)
    End Sub
    ''' <summary>
    ''' Matches by local name within the extension namespace and reads only the first match.
    ''' </summary>
    Public Function ExtraeDatoNodo(ByVal xmlFile As String, ByVal TagName As String) As String
        'Cargar el XML del archivo especificado
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(xmlFile)

        Dim resultado As String = ""

        'Obtener el nodo y su contenido
        Dim AccountNode As XmlNode = xmlDoc.GetElementsByTagName(TagName, "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2")(0)
        ' InnerText joins all descendant text. A missing node and an empty one both give "".
        If AccountNode IsNot Nothing Then resultado = AccountNode.InnerText

        Return resultado
    End Function

    Public Function ExtraeSummary(ByVal xmlFile As String, ByVal TagName As String) As String
        ' Cargar el XML del archivo especificado
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(xmlFile)

        Dim resultado As String = ""

        ' Obtener el nodo y su contenido
        Dim Node As XmlNode = xmlDoc.GetElementsByTagName(TagName, "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")(0)
        If Node IsNot Nothing Then resultado = Node.InnerText

        Return resultado
    End Function

    Public Function ExtraeNodoCliente(ByVal xmlFile As String, ByVal TagName As String) As String
        ' Cargar el XML del archivo especificado
        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(xmlFile)

        Dim resultado As String = ""

        ' Obtener el nodo y su contenido
        Dim Node As XmlNode = xmlDoc.GetElementsByTagName(TagName, "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")(0)
        If Node IsNot Nothing Then resultado = Node.InnerText

        Return resultado
    End Function


    ''' <summary>
    ''' The element belongs to a new document, so another document needs ImportNode before inserting
    ''' it.
    ''' </summary>
    Public Function GetElement(ByVal xml As String) As XmlElement
        Dim aDocument As New XmlDocument
        aDocument.LoadXml(xml)
        Return aDocument.DocumentElement()

    End Function

End Module
