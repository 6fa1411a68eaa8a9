Option Strict On
Option Explicit On

Imports System


Namespace SunatStateInvoice
    
    ''' <summary>
    ''' Query contract for the CDR of a document already sent (company RUC, type, series, number).
    ''' Its endpoint is the one named SunatStateInvoice.billService in the application configuration.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://service.sunat.gob.pe", ConfigurationName:="SunatStateInvoice.billService")>  _
    Public Interface billService
        
        ''' <summary>
        ''' Requests carry the SOAP action urn:getStatusCdr, and ReplyAction "*" accepts a reply
        ''' with any action. With SupportFaults, SOAP faults from the service come back as
        ''' FaultException instead of bad response objects.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatusCdr", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getStatusCdr(ByVal request As getStatusCdrRequest) As getStatusCdrResponse
    End Interface
    
    ''' <summary>
    ''' This combines the contract with IClientChannel, so a channel built for it can both make the
    ''' call and be opened, closed or aborted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface billServiceChannel
        Inherits SunatStateInvoice.billService, System.ServiceModel.IClientChannel
    End Interface
    
    ''' <summary>
    ''' statusCode and statusMessage of the query, and the CDR zip in content (Nothing when the
    ''' service holds no CDR for the document).
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://service.sunat.gob.pe")>  _
    Partial Public Class statusResponse
        ''' <summary>
        ''' The serializer decodes the base64 text of this element into bytes. Order 0 to 2 fixes
        ''' the element order that reading expects.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", Order:=0)>  _
        Public Property content As Byte()
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property statusCode As String
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property statusMessage As String
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="getStatusCdr", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class getStatusCdrRequest
        ''' <summary>
        ''' An empty namespace writes the four fields as unqualified children of the getStatusCdr
        ''' wrapper, which itself uses the service namespace. Their order on the wire follows Order
        ''' 0 to 3.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public rucComprobante As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1)>  _
        Public tipoComprobante As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public serieComprobante As String
        ''' <summary>
        ''' This is an Integer, so the number is written as plain digits. For example, 123 is sent
        ''' as "123".
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=3)>  _
        Public numeroComprobante As Integer
        ''' <summary>
        ''' The message serializer needs this empty constructor to build the request.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The arguments come in the same order as the body members.
        ''' </summary>
        Public Sub New(ByVal rucComprobante As String, ByVal tipoComprobante As String, ByVal serieComprobante As String, ByVal numeroComprobante As Integer)
            Me.rucComprobante = rucComprobante
            Me.tipoComprobante = tipoComprobante
            Me.serieComprobante = serieComprobante
            Me.numeroComprobante = numeroComprobante
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="getStatusCdrResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class getStatusCdrResponse
        ''' <summary>
        ''' If the reply has no statusCdr element, this field stays Nothing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public statusCdr As SunatStateInvoice.statusResponse
        Public Sub New()
        End Sub
        Public Sub New(ByVal statusCdr As SunatStateInvoice.statusResponse)
            Me.statusCdr = statusCdr
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class billServiceClient
        Inherits System.ServiceModel.ClientBase(Of SunatStateInvoice.billService)
        Implements SunatStateInvoice.billService
        
        ''' <summary>
        ''' This reads the client endpoint for this contract from the application configuration.
        ''' ClientBase fails if no endpoint matches, or if more than one matches.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        ''' <summary>
        ''' This picks one configured endpoint by its name.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        ''' <summary>
        ''' Binding and address come from code here, and no configuration is read.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' This explicit implementation forwards to the channel, which ClientBase opens on the
        ''' first call.
        ''' </summary>
        Function SunatStateInvoice_billService_getStatusCdr(ByVal request As SunatStateInvoice.getStatusCdrRequest) As SunatStateInvoice.getStatusCdrResponse Implements SunatStateInvoice.billService.getStatusCdr
            Return MyBase.Channel.getStatusCdr(request)
        End Function
        ''' <summary>
        ''' This packs the four values into a request and returns only statusCdr, so the result is
        ''' Nothing when the reply has no statusCdr element.
        ''' </summary>
        Public Function getStatusCdr(ByVal rucComprobante As String, ByVal tipoComprobante As String, ByVal serieComprobante As String, ByVal numeroComprobante As Integer) As SunatStateInvoice.statusResponse
            Return CType(Me, SunatStateInvoice.billService).getStatusCdr(New SunatStateInvoice.getStatusCdrRequest(rucComprobante, tipoComprobante, serieComprobante, numeroComprobante)).statusCdr
        End Function
    End Class
End Namespace
