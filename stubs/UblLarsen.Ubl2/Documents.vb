' Replaces UblLarsen.Ubl2: the UBL 2.1 document roots Invoice, CreditNote, DebitNote and DespatchAdvice.
' Members are declared in the order UBL 2.1 sets the elements; XmlSerializer writes them in that order.
Imports System.Xml.Serialization
Imports UblLarsen.Ubl2.Cac
Imports UblLarsen.Ubl2.Udt

Namespace UblLarsen.Ubl2

    ''' <summary>
    ''' Declares a subset of the UBL 2.1 Invoice elements. The public class also has, for example,
    ''' DueDate, InvoicePeriod, Delivery, PaymentMeans and AllowanceCharge. XmlSerializer skips such
    ''' elements when reading, so they vanish from an invoice read into this stub.
    ''' </summary>
    <XmlType(Namespace:=UblNs.Invoice)>
    <XmlRoot("Invoice", Namespace:=UblNs.Invoice, IsNullable:=False)>
    Public Class InvoiceType
        <XmlNamespaceDeclarations, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Xmlns As XmlSerializerNamespaces = UblNs.Prefijos(UblNs.Invoice)

        <XmlArray("UBLExtensions", Namespace:=UblNs.Ext), XmlArrayItem("UBLExtension", Namespace:=UblNs.Ext)>
        Public Property UBLExtensions As Ext.UBLExtensionType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property UBLVersionID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property CustomizationID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ProfileID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property IssueDate As DateType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property IssueTime As TimeType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property InvoiceTypeCode As CodeType
        <XmlElement("Note", Namespace:=UblNs.Cbc)> Public Property Note As TextType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property DocumentCurrencyCode As CodeType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property LineCountNumeric As NumericType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property OrderReference As OrderReferenceType
        <XmlElement("DespatchDocumentReference", Namespace:=UblNs.Cac)> Public Property DespatchDocumentReference As DocumentReferenceType()
        <XmlElement("AdditionalDocumentReference", Namespace:=UblNs.Cac)> Public Property AdditionalDocumentReference As DocumentReferenceType()
        <XmlElement("Signature", Namespace:=UblNs.Cac)> Public Property Signature As SignatureType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property AccountingSupplierParty As SupplierPartyType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property AccountingCustomerParty As CustomerPartyType
        <XmlElement("PaymentTerms", Namespace:=UblNs.Cac)> Public Property PaymentTerms As PaymentTermsType()
        <XmlElement("PrepaidPayment", Namespace:=UblNs.Cac)> Public Property PrepaidPayment As PaymentType()
        <XmlElement("TaxTotal", Namespace:=UblNs.Cac)> Public Property TaxTotal As TaxTotalType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property LegalMonetaryTotal As MonetaryTotalType
        <XmlElement("InvoiceLine", Namespace:=UblNs.Cac)> Public Property InvoiceLine As InvoiceLineType()
    End Class

    ''' <summary>
    ''' Like the invoice root, this is a subset. The UBL 2.1 CreditNote's InvoicePeriod, Delivery,
    ''' PaymentMeans and AllowanceCharge, among others, have no member here.
    ''' </summary>
    <XmlType(Namespace:=UblNs.CreditNote)>
    <XmlRoot("CreditNote", Namespace:=UblNs.CreditNote, IsNullable:=False)>
    Public Class CreditNoteType
        <XmlNamespaceDeclarations, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Xmlns As XmlSerializerNamespaces = UblNs.Prefijos(UblNs.CreditNote)

        <XmlArray("UBLExtensions", Namespace:=UblNs.Ext), XmlArrayItem("UBLExtension", Namespace:=UblNs.Ext)>
        Public Property UBLExtensions As Ext.UBLExtensionType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property UBLVersionID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property CustomizationID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property IssueDate As DateType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property IssueTime As TimeType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property CreditNoteTypeCode As CodeType
        <XmlElement("Note", Namespace:=UblNs.Cbc)> Public Property Note As TextType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property DocumentCurrencyCode As CodeType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property LineCountNumeric As NumericType
        <XmlElement("DiscrepancyResponse", Namespace:=UblNs.Cac)> Public Property DiscrepancyResponse As ResponseType()
        <XmlElement("BillingReference", Namespace:=UblNs.Cac)> Public Property BillingReference As BillingReferenceType()
        <XmlElement("Signature", Namespace:=UblNs.Cac)> Public Property Signature As SignatureType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property AccountingSupplierParty As SupplierPartyType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property AccountingCustomerParty As CustomerPartyType
        <XmlElement("PaymentTerms", Namespace:=UblNs.Cac)> Public Property PaymentTerms As PaymentTermsType()
        <XmlElement("TaxTotal", Namespace:=UblNs.Cac)> Public Property TaxTotal As TaxTotalType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property LegalMonetaryTotal As MonetaryTotalType
        <XmlElement("CreditNoteLine", Namespace:=UblNs.Cac)> Public Property CreditNoteLine As CreditNoteLineType()
    End Class

    <XmlType(Namespace:=UblNs.DebitNote)>
    <XmlRoot("DebitNote", Namespace:=UblNs.DebitNote, IsNullable:=False)>
    Public Class DebitNoteType
        <XmlNamespaceDeclarations, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Xmlns As XmlSerializerNamespaces = UblNs.Prefijos(UblNs.DebitNote)

        <XmlArray("UBLExtensions", Namespace:=UblNs.Ext), XmlArrayItem("UBLExtension", Namespace:=UblNs.Ext)>
        Public Property UBLExtensions As Ext.UBLExtensionType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property UBLVersionID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property CustomizationID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property IssueDate As DateType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property IssueTime As TimeType
        <XmlElement("Note", Namespace:=UblNs.Cbc)> Public Property Note As TextType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property DocumentCurrencyCode As CodeType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property LineCountNumeric As NumericType
        <XmlElement("DiscrepancyResponse", Namespace:=UblNs.Cac)> Public Property DiscrepancyResponse As ResponseType()
        <XmlElement("BillingReference", Namespace:=UblNs.Cac)> Public Property BillingReference As BillingReferenceType()
        <XmlElement("Signature", Namespace:=UblNs.Cac)> Public Property Signature As SignatureType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property AccountingSupplierParty As SupplierPartyType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property AccountingCustomerParty As CustomerPartyType
        <XmlElement("PaymentTerms", Namespace:=UblNs.Cac)> Public Property PaymentTerms As PaymentTermsType()
        <XmlElement("TaxTotal", Namespace:=UblNs.Cac)> Public Property TaxTotal As TaxTotalType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property RequestedMonetaryTotal As MonetaryTotalType
        <XmlElement("DebitNoteLine", Namespace:=UblNs.Cac)> Public Property DebitNoteLine As DebitNoteLineType()
    End Class

    ''' <summary>
    ''' The UBL 2.1 DespatchAdvice also has OrderReference, AdditionalDocumentReference and
    ''' SellerSupplierParty, which the public class maps and this stub does not.
    ''' </summary>
    <XmlType(Namespace:=UblNs.DespatchAdvice)>
    <XmlRoot("DespatchAdvice", Namespace:=UblNs.DespatchAdvice, IsNullable:=False)>
    Public Class DespatchAdviceType
        <XmlNamespaceDeclarations, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Xmlns As XmlSerializerNamespaces = UblNs.Prefijos(UblNs.DespatchAdvice)

        <XmlArray("UBLExtensions", Namespace:=UblNs.Ext), XmlArrayItem("UBLExtension", Namespace:=UblNs.Ext)>
        Public Property UBLExtensions As Ext.UBLExtensionType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property UBLVersionID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property CustomizationID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property IssueDate As DateType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property IssueTime As TimeType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property DespatchAdviceTypeCode As CodeType
        <XmlElement("Note", Namespace:=UblNs.Cbc)> Public Property Note As TextType()
        <XmlElement("Signature", Namespace:=UblNs.Cac)> Public Property Signature As SignatureType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property DespatchSupplierParty As SupplierPartyType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property DeliveryCustomerParty As CustomerPartyType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Shipment As ShipmentType
        <XmlElement("DespatchLine", Namespace:=UblNs.Cac)> Public Property DespatchLine As DespatchLineType()
    End Class

End Namespace
