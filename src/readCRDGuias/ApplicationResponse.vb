Imports System.Xml.Serialization

Namespace readCRDGuias

    ''' <summary>
    ''' The CDR (UBL ApplicationResponse) that SUNAT returns for a document: its notes and the
    ''' response to the document.
    ''' </summary>
    <XmlRoot("ApplicationResponse", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:ApplicationResponse-2")>
    Public Class ApplicationResponse
        ''' <summary>
        ''' Note elements sit directly under the root with no wrapper element. XmlElement on a list
        ''' makes each one an item of Notes, in document order.
        ''' </summary>
        <XmlElement("Note", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")>
        Public Property Notes As List(Of String)

        ''' <summary>
        ''' Read from the aggregate-components (cac) namespace, unlike Note, which is a basic
        ''' component.
        ''' </summary>
        <XmlElement("DocumentResponse", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")>
        Public Property DocumentResponse As DocumentResponse
    End Class

    Public Class Response
        ''' <summary>
        ''' ResponseCode and Description are read from the basic-components (cbc) namespace.
        ''' </summary>
        <XmlElement("ResponseCode", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")>
        Public Property ResponseCode As String

        <XmlElement("Description", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")>
        Public Property Description As String
    End Class

    Public Class DocumentReference
        <XmlElement("ID", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")>
        Public Property ID As String

        <XmlElement("DocumentDescription", Namespace:="urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")>
        Public Property DocumentDescription As String
    End Class

    Public Class Party
    End Class
End Namespace
