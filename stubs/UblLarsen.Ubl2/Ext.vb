' Replaces UblLarsen.Ubl2: the UBL 2.1 extension slot (ext:UBLExtension/ext:ExtensionContent) where the signature goes.
Imports System.Xml
Imports System.Xml.Serialization

Namespace UblLarsen.Ubl2.Ext

    <XmlType(Namespace:=UblNs.Ext)>
    Public Class UBLExtensionType
        ''' <summary>The element placed inside ext:ExtensionContent (e.g. the ds:Signature to fill).</summary>
        <XmlElement("ExtensionContent", Namespace:=UblNs.Ext)>
        Public Property ExtensionContent As XmlElement
    End Class

End Namespace
