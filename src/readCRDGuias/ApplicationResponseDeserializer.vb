' Turns a UBL application-response XML string into an ApplicationResponse object using
' XmlSerializer. DocumentResponse maps three common aggregate elements to properties. Deserialize
' reads through an XmlReader that skips whitespace-only nodes.
Imports System.Xml.Serialization

Namespace readCRDGuias


    Public Class DocumentResponse
        ''' <summary>
        ''' An element binds only when both its local name and this namespace match; otherwise the
        ''' property stays Nothing.
        ''' </summary>
        <XmlElement("Response", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")>
        Public Property Response As Response

        <XmlElement("DocumentReference", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")>
        Public Property DocumentReference As DocumentReference

        <XmlElement("RecipientParty", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")>
        Public Property RecipientParty As Party
    End Class

    Public Class ApplicationResponseDeserializer
        Public Shared Function Deserialize(xmlString As String) As ApplicationResponse
            Dim serializer As New XmlSerializer(GetType(ApplicationResponse))

            Dim settings As New System.Xml.XmlReaderSettings With {.IgnoreWhitespace = True}

            Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(xmlString), settings)
                ' Malformed XML makes Deserialize throw InvalidOperationException, and the reader
                ' is disposed even then.
                Return DirectCast(serializer.Deserialize(reader), ApplicationResponse)
            End Using
        End Function
    End Class
End Namespace
