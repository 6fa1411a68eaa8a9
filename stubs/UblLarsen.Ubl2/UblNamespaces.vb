' Replaces UblLarsen.Ubl2: the OASIS UBL 2.1 namespace URIs the document classes serialize into.
Namespace UblLarsen.Ubl2
    Friend Module UblNs
        Public Const Invoice As String = "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"
        Public Const CreditNote As String = "urn:oasis:names:specification:ubl:schema:xsd:CreditNote-2"
        Public Const DebitNote As String = "urn:oasis:names:specification:ubl:schema:xsd:DebitNote-2"
        Public Const DespatchAdvice As String = "urn:oasis:names:specification:ubl:schema:xsd:DespatchAdvice-2"
        Public Const Cac As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
        Public Const Cbc As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
        Public Const Ext As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2"
        Public Const Udt As String = "urn:oasis:names:specification:ubl:schema:xsd:UnqualifiedDataTypes-2"
        Public Const Ds As String = "http://www.w3.org/2000/09/xmldsig#"

        ''' <summary>Prefixes written on a document root: default namespace for the document, cac/cbc/ext/ds.</summary>
        Public Function Prefijos(ByVal documentNs As String) As System.Xml.Serialization.XmlSerializerNamespaces
            Dim ns As New System.Xml.Serialization.XmlSerializerNamespaces()
            ns.Add("", documentNs)
            ns.Add("cac", Cac)
            ns.Add("cbc", Cbc)
            ns.Add("ext", Ext)
            ns.Add("ds", Ds)
            Return ns
        End Function
    End Module
End Namespace
