' Replaces UblLarsen.Ubl2: the UBL 2.1 common aggregate components (cac) the e-documents build.
' Members are declared in the order UBL 2.1 sets the elements; XmlSerializer writes them in that order;
' basic members go to the cbc namespace, aggregate members to the cac namespace.
Imports System.Xml.Serialization
Imports UblLarsen.Ubl2.Udt

Namespace UblLarsen.Ubl2.Cac

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class AddressLineType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property Line As TextType
    End Class

    ''' <summary>
    ''' Holds only ID, AddressTypeCode and AddressLine. The UBL 2.1 Address aggregate, and so the
    ''' public class, also has elements such as StreetName, CityName, CountrySubentity and Country.
    ''' This stub can neither write those nor read them back, since XmlSerializer skips elements it
    ''' has no member for.
    ''' </summary>
    <XmlType(Namespace:=UblNs.Cac)>
    Public Class AddressType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property AddressTypeCode As CodeType
        <XmlElement("AddressLine", Namespace:=UblNs.Cac)> Public Property AddressLine As AddressLineType()
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class AttachmentType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property ExternalReference As ExternalReferenceType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class BillingReferenceType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property InvoiceDocumentReference As DocumentReferenceType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class CreditNoteLineType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement("Note", Namespace:=UblNs.Cbc)> Public Property Note As TextType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property CreditedQuantity As QuantityType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property LineExtensionAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property PricingReference As PricingReferenceType
        <XmlElement("TaxTotal", Namespace:=UblNs.Cac)> Public Property TaxTotal As TaxTotalType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Item As ItemType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Price As PriceType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class CustomerPartyType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property CustomerAssignedAccountID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Party As PartyType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class DebitNoteLineType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property DebitedQuantity As QuantityType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property LineExtensionAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property PricingReference As PricingReferenceType
        <XmlElement("TaxTotal", Namespace:=UblNs.Cac)> Public Property TaxTotal As TaxTotalType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Item As ItemType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Price As PriceType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class DeliveryType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property DeliveryAddress As AddressType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Despatch As DespatchType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class DespatchLineType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property DeliveredQuantity As QuantityType
        <XmlElement("OrderLineReference", Namespace:=UblNs.Cac)> Public Property OrderLineReference As OrderLineReferenceType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Item As ItemType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class DespatchType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property DespatchAddress As AddressType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class DocumentReferenceType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property DocumentTypeCode As CodeType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property DocumentStatusCode As CodeType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property IssuerParty As PartyType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class ExternalReferenceType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property URI As IdentifierType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class InvoiceLineType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property InvoicedQuantity As QuantityType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property LineExtensionAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property PricingReference As PricingReferenceType
        <XmlElement("TaxTotal", Namespace:=UblNs.Cac)> Public Property TaxTotal As TaxTotalType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Item As ItemType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Price As PriceType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class ItemIdentificationType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
    End Class

    ''' <summary>
    ''' Has only Description and SellersItemIdentification. The UBL 2.1 Item in the public class
    ''' also carries Name, CommodityClassification, ClassifiedTaxCategory and
    ''' AdditionalItemProperty, among others, and these are dropped when a document is read into
    ''' this stub.
    ''' </summary>
    <XmlType(Namespace:=UblNs.Cac)>
    Public Class ItemType
        <XmlElement("Description", Namespace:=UblNs.Cbc)> Public Property Description As TextType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property SellersItemIdentification As ItemIdentificationType
    End Class

    ''' <summary>
    ''' Lacks ChargeTotalAmount, which UBL 2.1 places before PrepaidAmount, and
    ''' PayableRoundingAmount, which comes after it. A total read from a full document loses both
    ''' here, unlike in the public class.
    ''' </summary>
    <XmlType(Namespace:=UblNs.Cac)>
    Public Class MonetaryTotalType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property LineExtensionAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property TaxExclusiveAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property TaxInclusiveAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property AllowanceTotalAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property PrepaidAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property PayableAmount As AmountType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class OrderLineReferenceType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property LineID As IdentifierType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class OrderReferenceType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PartyIdentificationType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PartyLegalEntityType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property RegistrationName As NameType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property RegistrationAddress As AddressType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PartyNameType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property Name As NameType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PartyTaxSchemeType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property RegistrationName As NameType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property CompanyID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property RegistrationAddress As AddressType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property TaxScheme As TaxSchemeType
    End Class

    ''' <summary>
    ''' Keeps four of the UBL 2.1 Party elements. PostalAddress, Contact and Person, which the
    ''' public class has, are absent, so a party read here has no postal address or contact even
    ''' when the XML carries them.
    ''' </summary>
    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PartyType
        <XmlElement("PartyIdentification", Namespace:=UblNs.Cac)> Public Property PartyIdentification As PartyIdentificationType()
        <XmlElement("PartyName", Namespace:=UblNs.Cac)> Public Property PartyName As PartyNameType()
        <XmlElement("PartyTaxScheme", Namespace:=UblNs.Cac)> Public Property PartyTaxScheme As PartyTaxSchemeType()
        <XmlElement("PartyLegalEntity", Namespace:=UblNs.Cac)> Public Property PartyLegalEntity As PartyLegalEntityType()
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PaymentTermsType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement("PaymentMeansID", Namespace:=UblNs.Cbc)> Public Property PaymentMeansID As IdentifierType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property Amount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property PaymentDueDate As DateType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PaymentType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property PaidAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property InstructionID As IdentifierType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PeriodType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property StartDate As DateType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PersonType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property FirstName As NameType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property FamilyName As NameType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property JobTitle As TextType
        <XmlElement("IdentityDocumentReference", Namespace:=UblNs.Cac)> Public Property IdentityDocumentReference As DocumentReferenceType()
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PriceType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property PriceAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property PriceTypeCode As CodeType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class PricingReferenceType
        <XmlElement("AlternativeConditionPrice", Namespace:=UblNs.Cac)> Public Property AlternativeConditionPrice As PriceType()
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class ResponseType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ReferenceID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ResponseCode As CodeType
        <XmlElement("Description", Namespace:=UblNs.Cbc)> Public Property Description As TextType()
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class RoadTransportType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property LicensePlateID As IdentifierType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class ShipmentStageType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property TransportModeCode As CodeType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property TransitPeriod As PeriodType
        <XmlElement("CarrierParty", Namespace:=UblNs.Cac)> Public Property CarrierParty As PartyType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property TransportMeans As TransportMeansType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property LoadingTransportEvent As TransportEventType
        <XmlElement("DriverPerson", Namespace:=UblNs.Cac)> Public Property DriverPerson As PersonType()
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class ShipmentType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property HandlingCode As CodeType
        <XmlElement("HandlingInstructions", Namespace:=UblNs.Cbc)> Public Property HandlingInstructions As TextType()
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property GrossWeightMeasure As MeasureType
        <XmlElement("ShipmentStage", Namespace:=UblNs.Cac)> Public Property ShipmentStage As ShipmentStageType()
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Delivery As DeliveryType
        <XmlElement("TransportHandlingUnit", Namespace:=UblNs.Cac)> Public Property TransportHandlingUnit As TransportHandlingUnitType()
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class SignatureType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property SignatoryParty As PartyType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property DigitalSignatureAttachment As AttachmentType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class SupplierPartyType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property CustomerAssignedAccountID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property Party As PartyType
    End Class

    ''' <summary>
    ''' UBL 2.1 also puts Name and TaxExemptionReason in this aggregate, and the public class maps
    ''' them; this stub has neither.
    ''' </summary>
    <XmlType(Namespace:=UblNs.Cac)>
    Public Class TaxCategoryType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property Percent As NumericType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property TaxExemptionReasonCode As CodeType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property TaxScheme As TaxSchemeType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class TaxSchemeType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property Name As NameType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property TaxTypeCode As CodeType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class TaxSubtotalType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property TaxableAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property TaxAmount As AmountType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property Percent As NumericType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property TaxCategory As TaxCategoryType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class TaxTotalType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property TaxAmount As AmountType
        <XmlElement("TaxSubtotal", Namespace:=UblNs.Cac)> Public Property TaxSubtotal As TaxSubtotalType()
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class TransportEquipmentType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property ID As IdentifierType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class TransportEventType
        <XmlElement(Namespace:=UblNs.Cbc)> Public Property OccurrenceDate As DateType
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class TransportHandlingUnitType
        <XmlElement("TransportEquipment", Namespace:=UblNs.Cac)> Public Property TransportEquipment As TransportEquipmentType()
    End Class

    <XmlType(Namespace:=UblNs.Cac)>
    Public Class TransportMeansType
        <XmlElement(Namespace:=UblNs.Cac)> Public Property RoadTransport As RoadTransportType
    End Class

End Namespace
