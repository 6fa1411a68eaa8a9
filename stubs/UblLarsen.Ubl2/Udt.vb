' Replaces UblLarsen.Ubl2: the unqualified data types (Udt) that carry a value and its UBL 2.1 attributes.
Imports System.Globalization
Imports System.Xml.Serialization

Namespace UblLarsen.Ubl2.Udt

    <XmlType(Namespace:=UblNs.Udt)>
    Public Class IdentifierType
        <XmlAttribute> Public Property schemeID As String
        <XmlAttribute> Public Property schemeName As String
        <XmlAttribute> Public Property schemeAgencyID As String
        <XmlAttribute> Public Property schemeAgencyName As String
        <XmlAttribute> Public Property schemeDataURI As String
        <XmlAttribute> Public Property schemeURI As String
        <XmlText> Public Property Value As String

        Public Shared Widening Operator CType(ByVal value As String) As IdentifierType
            If value Is Nothing Then Return Nothing
            Return New IdentifierType With {.Value = value}
        End Operator
    End Class

    <XmlType(Namespace:=UblNs.Udt)>
    Public Class CodeType
        <XmlAttribute> Public Property listID As String
        <XmlAttribute> Public Property listAgencyName As String
        <XmlAttribute> Public Property listName As String
        <XmlAttribute> Public Property listURI As String
        <XmlText> Public Property Value As String

        Public Shared Widening Operator CType(ByVal value As String) As CodeType
            If value Is Nothing Then Return Nothing
            Return New CodeType With {.Value = value}
        End Operator
    End Class

    <XmlType(Namespace:=UblNs.Udt)>
    Public Class TextType
        <XmlAttribute> Public Property languageLocaleID As String
        <XmlText> Public Property Value As String

        Public Shared Widening Operator CType(ByVal value As String) As TextType
            If value Is Nothing Then Return Nothing
            Return New TextType With {.Value = value}
        End Operator
    End Class

    <XmlType(Namespace:=UblNs.Udt)>
    Public Class NameType
        <XmlAttribute> Public Property languageLocaleID As String
        <XmlText> Public Property Value As String

        Public Shared Widening Operator CType(ByVal value As String) As NameType
            If value Is Nothing Then Return Nothing
            Return New NameType With {.Value = value}
        End Operator
    End Class

    <XmlType(Namespace:=UblNs.Udt)>
    Public Class AmountType
        <XmlAttribute> Public Property currencyID As String
        <XmlText> Public Property Value As Decimal

        Public Shared Widening Operator CType(ByVal value As Decimal) As AmountType
            Return New AmountType With {.Value = value}
        End Operator
    End Class

    <XmlType(Namespace:=UblNs.Udt)>
    Public Class QuantityType
        <XmlAttribute> Public Property unitCode As String
        <XmlAttribute> Public Property unitCodeListID As String
        <XmlAttribute> Public Property unitCodeListAgencyName As String
        <XmlText> Public Property Value As Decimal

        Public Shared Widening Operator CType(ByVal value As Decimal) As QuantityType
            Return New QuantityType With {.Value = value}
        End Operator
    End Class

    <XmlType(Namespace:=UblNs.Udt)>
    Public Class MeasureType
        <XmlAttribute> Public Property unitCode As String
        <XmlText> Public Property Value As Decimal

        Public Shared Widening Operator CType(ByVal value As Decimal) As MeasureType
            Return New MeasureType With {.Value = value}
        End Operator
    End Class

    <XmlType(Namespace:=UblNs.Udt)>
    Public Class NumericType
        <XmlText> Public Property Value As Decimal

        Public Shared Widening Operator CType(ByVal value As Decimal) As NumericType
            Return New NumericType With {.Value = value}
        End Operator
    End Class

    ''' <summary>xs:date: written as yyyy-MM-dd.</summary>
    <XmlType(Namespace:=UblNs.Udt)>
    Public Class DateType
        <XmlText(DataType:="date")> Public Property Value As Date

        Public Shared Widening Operator CType(ByVal value As Date) As DateType
            Return New DateType With {.Value = value}
        End Operator

        Public Shared Widening Operator CType(ByVal value As String) As DateType
            If value Is Nothing Then Return Nothing
            Return New DateType With {.Value = Date.Parse(value)}
        End Operator
    End Class

    ''' <summary>xs:time: only the time of day of Value is written, as HH:mm:ss.</summary>
    <XmlType(Namespace:=UblNs.Udt)>
    Public Class TimeType
        <XmlIgnore> Public Property Value As Date

        <XmlText, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Property XmlValue As String
            Get
                Return Value.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
            End Get
            Set(ByVal v As String)
                Value = Date.Parse(v, CultureInfo.InvariantCulture)
            End Set
        End Property

        Public Shared Widening Operator CType(ByVal value As Date) As TimeType
            Return New TimeType With {.Value = value}
        End Operator

        Public Shared Widening Operator CType(ByVal value As String) As TimeType
            If value Is Nothing Then Return Nothing
            Return New TimeType With {.Value = Date.Parse(value)}
        End Operator
    End Class

End Namespace
