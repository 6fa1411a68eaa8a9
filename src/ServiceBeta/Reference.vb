Option Strict On
Option Explicit On

Imports System


Namespace ServiceBeta
    
    ''' <summary>
    ''' Same wire namespace and operations as the SunatGuias and SunatProduccion contracts. Only
    ''' ConfigurationName differs, and it must match the contract named on an endpoint in the
    ''' application configuration, because that is how this type finds its endpoint.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://service.sunat.gob.pe", ConfigurationName:="ServiceBeta.billService")>  _
    Public Interface billService
        
        ''' <summary>
        ''' XmlSerializerFormat serializes the request and response with XmlSerializer instead of
        ''' DataContractSerializer, and SupportFaults reads service faults through the same
        ''' serializer. ReplyAction "*" leaves the reply action unspecified.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getStatus(ByVal request As getStatusRequest) As getStatusResponse
        
        ''' <summary>
        ''' WCF pairs this with getStatus because of the Async suffix on the same name, and treats
        ''' the two as one operation. The Action strings must stay identical or the contract fails
        ''' to load.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*")>  _
        Function getStatusAsync(ByVal request As getStatusRequest) As System.Threading.Tasks.Task(Of getStatusResponse)
        
        ''' <summary>
        ''' The return part is named applicationResponse, while sendPack and sendSummary name theirs
        ''' ticket. These names must match the reply elements the service sends, since XmlSerializer
        ''' skips unknown elements and leaves the result empty.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendBill(ByVal request As sendBillRequest) As sendBillResponse
        
        ''' <summary>
        ''' sendBillAsync hands back the whole sendBillResponse, not the bare bytes, because
        ''' billServiceClient has unwrapping overloads only for the synchronous calls. A caller that
        ''' awaits it reads the applicationResponse field itself.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*")>  _
        Function sendBillAsync(ByVal request As sendBillRequest) As System.Threading.Tasks.Task(Of sendBillResponse)
        
        ''' <summary>
        ''' sendPack sends the same three body parts as sendBill (fileName, contentFile, partyType).
        ''' Its reply is a ticket string instead of bytes, and getStatus takes a ticket string as
        ''' its only input.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendPack(ByVal request As sendPackRequest) As sendPackResponse
        
        ''' <summary>
        ''' Keep the same Action as sendPack, as with every Async pair here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*")>  _
        Function sendPackAsync(ByVal request As sendPackRequest) As System.Threading.Tasks.Task(Of sendPackResponse)
        
        ''' <summary>
        ''' sendSummary has the same request shape and ticket reply as sendPack. Only the Action and
        ''' the wrapper element names sendSummary and sendSummaryResponse tell the two apart on the
        ''' wire.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendSummary(ByVal request As sendSummaryRequest) As sendSummaryResponse
        
        ''' <summary>
        ''' Awaiting this task yields the sendSummaryResponse wrapper. Its ticket field stays
        ''' Nothing when the reply holds no ticket element, because XmlSerializer leaves unmatched
        ''' members at their default.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*")>  _
        Function sendSummaryAsync(ByVal request As sendSummaryRequest) As System.Threading.Tasks.Task(Of sendSummaryResponse)
    End Interface
    
    ''' <summary>
    ''' Joining the contract with IClientChannel gives one type that has both the operations and the
    ''' channel lifecycle members, such as Open, Close, Abort and State. A ChannelFactory needs that
    ''' shape when it builds a channel without going through billServiceClient.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface billServiceChannel
        Inherits ServiceBeta.billService, System.ServiceModel.IClientChannel
    End Interface
    
    ''' <summary>
    ''' The CDR or ticket status that getStatus returns: statusCode, and the CDR zip in content.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://service.sunat.gob.pe")>  _
    Partial Public Class statusResponse
        ''' <summary>
        ''' Form Unqualified writes content with no namespace, even though statusResponse itself
        ''' sits in the service namespace. Order 0 puts it before statusCode, which is the sequence
        ''' XmlSerializer follows when it reads. DataType base64Binary turns the element's base64
        ''' text back into the byte array.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", Order:=0)>  _
        Public Property content As Byte()
        ''' <summary>
        ''' statusCode stays a string, so the serializer does no parsing. Any numeric meaning, and
        ''' any comparison, is left to the caller.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property statusCode As String
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="getStatus", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class getStatusRequest
        ''' <summary>
        ''' Namespace "" leaves the ticket element unqualified inside the getStatus wrapper, which
        ''' does carry the service namespace. The body is therefore a qualified getStatus element
        ''' holding a plain ticket child.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public ticket As String
        ''' <summary>
        ''' WCF creates the message through this parameterless constructor before it fills the
        ''' fields, so it has to stay next to the one-argument overload.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's getStatus(ticket) overload builds the request through this constructor. The
        ''' string is stored as given, with no check for Nothing or an empty value.
        ''' </summary>
        Public Sub New(ByVal ticket As String)
            ' Me is needed here because the parameter has the same name as the field and would
            ' otherwise shadow it.
            Me.ticket = ticket
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="getStatusResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class getStatusResponse
        ''' <summary>
        ''' status maps the single child of the getStatusResponse wrapper. Namespace "" makes that
        ''' child unqualified, while its own content and statusCode children follow the rules set on
        ''' statusResponse.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public status As ServiceBeta.statusResponse
        ''' <summary>
        ''' WCF builds the reply object through this parameterless constructor when it deserializes
        ''' the getStatus reply.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client never calls this constructor. It only lets code build a getStatusResponse by
        ''' hand around an existing statusResponse.
        ''' </summary>
        Public Sub New(ByVal status As ServiceBeta.statusResponse)
            Me.status = status
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendBill", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendBillRequest
        ''' <summary>
        ''' fileName is body part 0. The name goes out exactly as passed, and nothing here checks
        ''' its format or extension.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public fileName As String
        ''' <summary>
        ''' DataType base64Binary sends the array as base64 text, so every 3 bytes become 4
        ''' characters. A 3-byte array goes out as 4 characters, and a 1,000,000-byte file as
        ''' 1,333,336.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public contentFile() As Byte
        ''' <summary>
        ''' partyType is body part 2 and follows contentFile in the body. If the caller passes
        ''' Nothing, the field stays Nothing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public partyType As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's sendBill overload fills all three parts through this constructor, in the
        ''' same order as their Order values. The array is stored by reference, not copied.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String)
            Me.fileName = fileName
            Me.contentFile = contentFile
            Me.partyType = partyType
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendBillResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendBillResponse
        ''' <summary>
        ''' The base64 text of the applicationResponse element is decoded back into this array. It
        ''' stays Nothing when the reply has no element of that name.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public applicationResponse() As Byte
        ''' <summary>
        ''' WCF creates the reply object through this parameterless constructor before it fills
        ''' applicationResponse.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByVal applicationResponse() As Byte)
            Me.applicationResponse = applicationResponse
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendPack", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendPackRequest
        ''' <summary>
        ''' sendPackRequest matches sendBillRequest field by field. It is still a separate class,
        ''' because the wrapper element name on the wire comes from each class's own
        ''' MessageContract.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public fileName As String
        ''' <summary>
        ''' contentFile carries the same base64 encoding and the same 4/3 size growth as in
        ''' sendBillRequest.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public contentFile() As Byte
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public partyType As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's sendPack overload wraps its three arguments through this constructor. As in
        ''' the other requests, no argument is validated.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String)
            Me.fileName = fileName
            Me.contentFile = contentFile
            Me.partyType = partyType
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendPackResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendPackResponse
        ''' <summary>
        ''' ticket is the only body part of the sendPackResponse wrapper, and the client's sendPack
        ''' overload returns this field directly.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public ticket As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal ticket As String)
            Me.ticket = ticket
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendSummary", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendSummaryRequest
        ''' <summary>
        ''' sendSummaryRequest has the same three parts as sendPackRequest. Only its wrapper name,
        ''' sendSummary, differs.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public fileName As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public contentFile() As Byte
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public partyType As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's sendSummary overload builds the request through this constructor. The
        ''' parameter names match the field names, so each assignment needs Me.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String)
            Me.fileName = fileName
            Me.contentFile = contentFile
            Me.partyType = partyType
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendSummaryResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendSummaryResponse
        ''' <summary>
        ''' The client's sendSummary overload returns this field. It is Nothing if the reply lacked
        ''' a ticket element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public ticket As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal ticket As String)
            Me.ticket = ticket
        End Sub
    End Class
    
    ''' <summary>
    ''' The endpoint is the one named ServiceBeta.billService in the application configuration.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class billServiceClient
        Inherits System.ServiceModel.ClientBase(Of ServiceBeta.billService)
        Implements ServiceBeta.billService
        
        ''' <summary>
        ''' The parameterless constructor makes ClientBase look in configuration for the endpoint
        ''' whose contract is ServiceBeta.billService. It throws if there is no such endpoint or
        ''' more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        ''' <summary>
        ''' endpointConfigurationName is matched against an endpoint's name attribute, not its
        ''' contract. Use this constructor when configuration lists several endpoints for
        ''' ServiceBeta.billService.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        ''' <summary>
        ''' Binding and address come from the caller, so configuration is not read for this
        ''' endpoint. Transport and security settings must be set up on the binding in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' This method implements the interface member under a different name, so the class can
        ''' also offer getStatus(ticket As String) without a clash. It forwards to MyBase.Channel,
        ''' which ClientBase creates on first access.
        ''' </summary>
        Function ServiceBeta_billService_getStatus(ByVal request As ServiceBeta.getStatusRequest) As ServiceBeta.getStatusResponse Implements ServiceBeta.billService.getStatus
            Return MyBase.Channel.getStatus(request)
        End Function
        ''' <summary>
        ''' Casting Me to billService sends the call to ServiceBeta_billService_getStatus. The
        ''' method wraps the ticket in a getStatusRequest and unwraps status from the reply. A
        ''' service fault surfaces as an exception and nothing is returned.
        ''' </summary>
        Public Function getStatus(ByVal ticket As String) As ServiceBeta.statusResponse
            Return CType(Me, ServiceBeta.billService).getStatus(New ServiceBeta.getStatusRequest(ticket)).status
        End Function
        ''' <summary>
        ''' The async forwarder has no unwrapping overload, so the caller gets the getStatusResponse
        ''' wrapper when the task completes.
        ''' </summary>
        Function ServiceBeta_billService_getStatusAsync(ByVal request As ServiceBeta.getStatusRequest) As System.Threading.Tasks.Task(Of ServiceBeta.getStatusResponse) Implements ServiceBeta.billService.getStatusAsync
            Return MyBase.Channel.getStatusAsync(request)
        End Function
        
        ''' <summary>
        ''' This method forwards the wrapped sendBill request unchanged to the channel.
        ''' </summary>
        Function ServiceBeta_billService_sendBill(ByVal request As ServiceBeta.sendBillRequest) As ServiceBeta.sendBillResponse Implements ServiceBeta.billService.sendBill
            Return MyBase.Channel.sendBill(request)
        End Function
        ''' <summary>
        ''' The method works in three steps: it builds a sendBillRequest from the three arguments,
        ''' sends it through the interface cast, and returns only applicationResponse. It returns
        ''' Nothing if the reply had no such element.
        ''' </summary>
        Public Function sendBill(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String) As Byte()
            Return CType(Me, ServiceBeta.billService).sendBill(New ServiceBeta.sendBillRequest(fileName, contentFile, partyType)).applicationResponse
        End Function
        ''' <summary>
        ''' The method forwards to the channel's task, so any fault is raised only when the task is
        ''' awaited.
        ''' </summary>
        Function ServiceBeta_billService_sendBillAsync(ByVal request As ServiceBeta.sendBillRequest) As System.Threading.Tasks.Task(Of ServiceBeta.sendBillResponse) Implements ServiceBeta.billService.sendBillAsync
            Return MyBase.Channel.sendBillAsync(request)
        End Function
        
        ''' <summary>
        ''' This is the interface implementation for sendPack, and it passes the request straight to
        ''' the channel.
        ''' </summary>
        Function ServiceBeta_billService_sendPack(ByVal request As ServiceBeta.sendPackRequest) As ServiceBeta.sendPackResponse Implements ServiceBeta.billService.sendPack
            Return MyBase.Channel.sendPack(request)
        End Function
        ''' <summary>
        ''' The method wraps the three arguments, calls sendPack through the interface cast, and
        ''' returns the ticket string. That string is the kind of value getStatus(ticket) accepts.
        ''' </summary>
        Public Function sendPack(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String) As String
            Return CType(Me, ServiceBeta.billService).sendPack(New ServiceBeta.sendPackRequest(fileName, contentFile, partyType)).ticket
        End Function
        ''' <summary>
        ''' The method returns the channel's task unchanged, so awaiting it yields the
        ''' sendPackResponse wrapper.
        ''' </summary>
        Function ServiceBeta_billService_sendPackAsync(ByVal request As ServiceBeta.sendPackRequest) As System.Threading.Tasks.Task(Of ServiceBeta.sendPackResponse) Implements ServiceBeta.billService.sendPackAsync
            Return MyBase.Channel.sendPackAsync(request)
        End Function
        
        ''' <summary>
        ''' This is the interface implementation for sendSummary, forwarded to the channel.
        ''' </summary>
        Function ServiceBeta_billService_sendSummary(ByVal request As ServiceBeta.sendSummaryRequest) As ServiceBeta.sendSummaryResponse Implements ServiceBeta.billService.sendSummary
            Return MyBase.Channel.sendSummary(request)
        End Function
        ''' <summary>
        ''' The method follows the same pattern as sendPack: wrap the arguments, call through the
        ''' interface cast, and return the ticket field.
        ''' </summary>
        Public Function sendSummary(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String) As String
            Return CType(Me, ServiceBeta.billService).sendSummary(New ServiceBeta.sendSummaryRequest(fileName, contentFile, partyType)).ticket
        End Function
        ''' <summary>
        ''' The method returns the channel's task unchanged, and the result is the
        ''' sendSummaryResponse wrapper.
        ''' </summary>
        Function ServiceBeta_billService_sendSummaryAsync(ByVal request As ServiceBeta.sendSummaryRequest) As System.Threading.Tasks.Task(Of ServiceBeta.sendSummaryResponse) Implements ServiceBeta.billService.sendSummaryAsync
            Return MyBase.Channel.sendSummaryAsync(request)
        End Function
    End Class
End Namespace
Namespace SunatGuias
    
    ''' <summary>
    ''' Same operations as ServiceBeta.billService, but a separate type, so any change to one
    ''' contract must be repeated in each namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://service.sunat.gob.pe", ConfigurationName:="SunatGuias.billService")>  _
    Public Interface billService
        
        ''' <summary>
        ''' getStatus here has the same Action, wrapper names and body parts as in ServiceBeta, so
        ''' the same reply XML binds to either contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getStatus(ByVal request As getStatusRequest) As getStatusResponse
        
        ''' <summary>
        ''' The async twin shares getStatus's Action, so WCF treats both as one operation in this
        ''' contract too.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*")>  _
        Function getStatusAsync(ByVal request As getStatusRequest) As System.Threading.Tasks.Task(Of getStatusResponse)
        
        ''' <summary>
        ''' The sendBill reply is bytes in applicationResponse, unlike the ticket replies of
        ''' sendPack and sendSummary.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendBill(ByVal request As sendBillRequest) As sendBillResponse
        
        ''' <summary>
        ''' Awaiting this yields a SunatGuias.sendBillResponse. That type cannot be assigned to the
        ''' ServiceBeta or SunatProduccion type of the same name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*")>  _
        Function sendBillAsync(ByVal request As sendBillRequest) As System.Threading.Tasks.Task(Of sendBillResponse)
        
        ''' <summary>
        ''' sendPack takes the same three parts as sendBill and answers with a ticket.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendPack(ByVal request As sendPackRequest) As sendPackResponse
        
        ''' <summary>
        ''' The async sendPack keeps the Action urn:sendPack, matching its synchronous twin.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*")>  _
        Function sendPackAsync(ByVal request As sendPackRequest) As System.Threading.Tasks.Task(Of sendPackResponse)
        
        ''' <summary>
        ''' sendSummary has the same shape as sendPack, with different Action and wrapper names.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendSummary(ByVal request As sendSummaryRequest) As sendSummaryResponse
        
        ''' <summary>
        ''' The async twin of sendSummary has an identical Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*")>  _
        Function sendSummaryAsync(ByVal request As sendSummaryRequest) As System.Threading.Tasks.Task(Of sendSummaryResponse)
    End Interface
    
    ''' <summary>
    ''' This interface joins the SunatGuias contract with IClientChannel, for channels built
    ''' directly through a ChannelFactory.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface billServiceChannel
        Inherits SunatGuias.billService, System.ServiceModel.IClientChannel
    End Interface
    
    ''' <summary>
    ''' The CDR or ticket status that getStatus returns: statusCode, and the CDR zip in content.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://service.sunat.gob.pe")>  _
    Partial Public Class statusResponse
        ''' <summary>
        ''' content is unqualified, first in order and base64-encoded, the same mapping as the
        ''' ServiceBeta statusResponse.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", Order:=0)>  _
        Public Property content As Byte()
        ''' <summary>
        ''' statusCode is unqualified text that comes second and is not parsed.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property statusCode As String
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="getStatus", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class getStatusRequest
        ''' <summary>
        ''' ticket is the one unqualified part of the getStatus wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public ticket As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's getStatus overload uses this constructor, and the ticket is stored without
        ''' checks.
        ''' </summary>
        Public Sub New(ByVal ticket As String)
            Me.ticket = ticket
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="getStatusResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class getStatusResponse
        ''' <summary>
        ''' status is Nothing if the reply does not contain an unqualified status element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public status As SunatGuias.statusResponse
        Public Sub New()
        End Sub
        Public Sub New(ByVal status As SunatGuias.statusResponse)
            Me.status = status
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendBill", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendBillRequest
        ''' <summary>
        ''' fileName is body part 0, sent as given.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public fileName As String
        ''' <summary>
        ''' contentFile is sent as base64 text, so a 6-byte file becomes 8 characters.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public contentFile() As Byte
        ''' <summary>
        ''' partyType is body part 2 and is written after contentFile.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public partyType As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's sendBill overload uses this constructor, and the array is kept by
        ''' reference.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String)
            Me.fileName = fileName
            Me.contentFile = contentFile
            Me.partyType = partyType
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendBillResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendBillResponse
        ''' <summary>
        ''' applicationResponse is decoded from base64. It is Nothing when the element is absent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public applicationResponse() As Byte
        Public Sub New()
        End Sub
        Public Sub New(ByVal applicationResponse() As Byte)
            Me.applicationResponse = applicationResponse
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendPack", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendPackRequest
        ''' <summary>
        ''' sendPackRequest repeats the parts of sendBillRequest under the sendPack wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public fileName As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public contentFile() As Byte
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public partyType As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's sendPack overload builds the request here without validating anything.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String)
            Me.fileName = fileName
            Me.contentFile = contentFile
            Me.partyType = partyType
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendPackResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendPackResponse
        ''' <summary>
        ''' The ticket returned by sendPack is read from this field.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public ticket As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal ticket As String)
            Me.ticket = ticket
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendSummary", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendSummaryRequest
        ''' <summary>
        ''' sendSummaryRequest has the same three parts under the sendSummary wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public fileName As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public contentFile() As Byte
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public partyType As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's sendSummary overload fills the parts here, in Order sequence.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String)
            Me.fileName = fileName
            Me.contentFile = contentFile
            Me.partyType = partyType
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendSummaryResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendSummaryResponse
        ''' <summary>
        ''' The ticket from sendSummary is returned to the caller as is.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public ticket As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal ticket As String)
            Me.ticket = ticket
        End Sub
    End Class
    
    ''' <summary>
    ''' The endpoint is the one named SunatGuias.billService in the application configuration.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class billServiceClient
        Inherits System.ServiceModel.ClientBase(Of SunatGuias.billService)
        Implements SunatGuias.billService
        
        ''' <summary>
        ''' This constructor requires exactly one configured endpoint for the contract
        ''' SunatGuias.billService. Endpoints for the other two namespaces do not count.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        ''' <summary>
        ''' This constructor picks a configured endpoint by its name attribute.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        ''' <summary>
        ''' This constructor bypasses configuration, so binding and address must both be supplied.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' The implementation is named apart from the public getStatus(ticket) and forwards to the
        ''' shared channel.
        ''' </summary>
        Function SunatGuias_billService_getStatus(ByVal request As SunatGuias.getStatusRequest) As SunatGuias.getStatusResponse Implements SunatGuias.billService.getStatus
            Return MyBase.Channel.getStatus(request)
        End Function
        ''' <summary>
        ''' The method wraps the ticket, calls through the interface, and returns the statusResponse
        ''' or Nothing. Faults raise exceptions.
        ''' </summary>
        Public Function getStatus(ByVal ticket As String) As SunatGuias.statusResponse
            Return CType(Me, SunatGuias.billService).getStatus(New SunatGuias.getStatusRequest(ticket)).status
        End Function
        Function SunatGuias_billService_getStatusAsync(ByVal request As SunatGuias.getStatusRequest) As System.Threading.Tasks.Task(Of SunatGuias.getStatusResponse) Implements SunatGuias.billService.getStatusAsync
            ' The method hands back the channel's task without unwrapping it.
            Return MyBase.Channel.getStatusAsync(request)
        End Function
        
        Function SunatGuias_billService_sendBill(ByVal request As SunatGuias.sendBillRequest) As SunatGuias.sendBillResponse Implements SunatGuias.billService.sendBill
            ' This method forwards sendBill to the channel.
            Return MyBase.Channel.sendBill(request)
        End Function
        ''' <summary>
        ''' The method returns applicationResponse from the reply, and returns Nothing if the reply
        ''' lacked it.
        ''' </summary>
        Public Function sendBill(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String) As Byte()
            Return CType(Me, SunatGuias.billService).sendBill(New SunatGuias.sendBillRequest(fileName, contentFile, partyType)).applicationResponse
        End Function
        Function SunatGuias_billService_sendBillAsync(ByVal request As SunatGuias.sendBillRequest) As System.Threading.Tasks.Task(Of SunatGuias.sendBillResponse) Implements SunatGuias.billService.sendBillAsync
            ' Any fault surfaces when the returned task is awaited.
            Return MyBase.Channel.sendBillAsync(request)
        End Function
        
        Function SunatGuias_billService_sendPack(ByVal request As SunatGuias.sendPackRequest) As SunatGuias.sendPackResponse Implements SunatGuias.billService.sendPack
            ' This method forwards sendPack to the channel.
            Return MyBase.Channel.sendPack(request)
        End Function
        ''' <summary>
        ''' The method returns the ticket string, which getStatus can later take.
        ''' </summary>
        Public Function sendPack(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String) As String
            Return CType(Me, SunatGuias.billService).sendPack(New SunatGuias.sendPackRequest(fileName, contentFile, partyType)).ticket
        End Function
        Function SunatGuias_billService_sendPackAsync(ByVal request As SunatGuias.sendPackRequest) As System.Threading.Tasks.Task(Of SunatGuias.sendPackResponse) Implements SunatGuias.billService.sendPackAsync
            ' Awaiting this yields the sendPackResponse wrapper.
            Return MyBase.Channel.sendPackAsync(request)
        End Function
        
        Function SunatGuias_billService_sendSummary(ByVal request As SunatGuias.sendSummaryRequest) As SunatGuias.sendSummaryResponse Implements SunatGuias.billService.sendSummary
            ' This method forwards sendSummary to the channel.
            Return MyBase.Channel.sendSummary(request)
        End Function
        ''' <summary>
        ''' The method returns only the ticket field of the reply.
        ''' </summary>
        Public Function sendSummary(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String) As String
            Return CType(Me, SunatGuias.billService).sendSummary(New SunatGuias.sendSummaryRequest(fileName, contentFile, partyType)).ticket
        End Function
        Function SunatGuias_billService_sendSummaryAsync(ByVal request As SunatGuias.sendSummaryRequest) As System.Threading.Tasks.Task(Of SunatGuias.sendSummaryResponse) Implements SunatGuias.billService.sendSummaryAsync
            ' The method returns the channel's task unchanged.
            Return MyBase.Channel.sendSummaryAsync(request)
        End Function
    End Class
End Namespace
Namespace SunatProduccion
    
    ''' <summary>
    ''' The endpoint address comes from the configuration entry that this ConfigurationName points
    ''' to, never from this interface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://service.sunat.gob.pe", ConfigurationName:="SunatProduccion.billService")>  _
    Public Interface billService
        
        ''' <summary>
        ''' This getStatus matches the other two namespaces on the wire; only the .NET types and the
        ''' ConfigurationName differ.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getStatus(ByVal request As getStatusRequest) As getStatusResponse
        
        ''' <summary>
        ''' The async twin shares its Action with getStatus.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*")>  _
        Function getStatusAsync(ByVal request As getStatusRequest) As System.Threading.Tasks.Task(Of getStatusResponse)
        
        ''' <summary>
        ''' sendBill answers with applicationResponse bytes.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendBill(ByVal request As sendBillRequest) As sendBillResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*")>  _
        Function sendBillAsync(ByVal request As sendBillRequest) As System.Threading.Tasks.Task(Of sendBillResponse)
        
        ''' <summary>
        ''' sendPack answers with a ticket string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendPack(ByVal request As sendPackRequest) As sendPackResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*")>  _
        Function sendPackAsync(ByVal request As sendPackRequest) As System.Threading.Tasks.Task(Of sendPackResponse)
        
        ''' <summary>
        ''' sendSummary also answers with a ticket string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendSummary(ByVal request As sendSummaryRequest) As sendSummaryResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*")>  _
        Function sendSummaryAsync(ByVal request As sendSummaryRequest) As System.Threading.Tasks.Task(Of sendSummaryResponse)
    End Interface
    
    ''' <summary>
    ''' This interface pairs the SunatProduccion contract with the IClientChannel lifecycle members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface billServiceChannel
        Inherits SunatProduccion.billService, System.ServiceModel.IClientChannel
    End Interface
    
    ''' <summary>
    ''' The CDR or ticket status that getStatus returns: statusCode, and the CDR zip in content.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://service.sunat.gob.pe")>  _
    Partial Public Class statusResponse
        ''' <summary>
        ''' content is base64, unqualified, and first in order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", Order:=0)>  _
        Public Property content As Byte()
        ''' <summary>
        ''' statusCode is unqualified text that follows content.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property statusCode As String
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="getStatus", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class getStatusRequest
        ''' <summary>
        ''' ticket is the only body part of the getStatus request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public ticket As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal ticket As String)
            Me.ticket = ticket
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="getStatusResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class getStatusResponse
        ''' <summary>
        ''' status is filled from the reply. It is Nothing when the element is missing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public status As SunatProduccion.statusResponse
        Public Sub New()
        End Sub
        Public Sub New(ByVal status As SunatProduccion.statusResponse)
            Me.status = status
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendBill", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendBillRequest
        ''' <summary>
        ''' fileName is part 0 of the sendBill body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public fileName As String
        ''' <summary>
        ''' contentFile is sent as base64 text, so a 300-byte file becomes 400 characters.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public contentFile() As Byte
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public partyType As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The three values are stored as passed; none is checked or copied.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String)
            Me.fileName = fileName
            Me.contentFile = contentFile
            Me.partyType = partyType
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendBillResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendBillResponse
        ''' <summary>
        ''' applicationResponse holds the decoded bytes from the sendBill reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public applicationResponse() As Byte
        Public Sub New()
        End Sub
        Public Sub New(ByVal applicationResponse() As Byte)
            Me.applicationResponse = applicationResponse
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendPack", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendPackRequest
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public fileName As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public contentFile() As Byte
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public partyType As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's sendPack overload builds its request through this constructor.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String)
            Me.fileName = fileName
            Me.contentFile = contentFile
            Me.partyType = partyType
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendPackResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendPackResponse
        ''' <summary>
        ''' ticket is the single part of the sendPack reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public ticket As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal ticket As String)
            Me.ticket = ticket
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendSummary", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendSummaryRequest
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public fileName As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public contentFile() As Byte
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)>  _
        Public partyType As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The client's sendSummary overload builds its request through this constructor.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String)
            Me.fileName = fileName
            Me.contentFile = contentFile
            Me.partyType = partyType
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(WrapperName:="sendSummaryResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=true)>  _
    Partial Public Class sendSummaryResponse
        ''' <summary>
        ''' ticket is the single part of the sendSummary reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)>  _
        Public ticket As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal ticket As String)
            Me.ticket = ticket
        End Sub
    End Class
    
    ''' <summary>
    ''' The endpoint is the one named SunatProduccion.billService in the application configuration.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class billServiceClient
        Inherits System.ServiceModel.ClientBase(Of SunatProduccion.billService)
        Implements SunatProduccion.billService
        
        ''' <summary>
        ''' This constructor needs exactly one configured endpoint for SunatProduccion.billService.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        ''' <summary>
        ''' This constructor selects a configured endpoint by its name, not its contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        ''' <summary>
        ''' This constructor takes binding and address in code and reads no configuration.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Function SunatProduccion_billService_getStatus(ByVal request As SunatProduccion.getStatusRequest) As SunatProduccion.getStatusResponse Implements SunatProduccion.billService.getStatus
            ' This implementation forwards getStatus to the channel that ClientBase creates.
            Return MyBase.Channel.getStatus(request)
        End Function
        Public Function getStatus(ByVal ticket As String) As SunatProduccion.statusResponse
            ' The method wraps the ticket, calls through the interface cast, and returns status or
            ' Nothing.
            Return CType(Me, SunatProduccion.billService).getStatus(New SunatProduccion.getStatusRequest(ticket)).status
        End Function
        Function SunatProduccion_billService_getStatusAsync(ByVal request As SunatProduccion.getStatusRequest) As System.Threading.Tasks.Task(Of SunatProduccion.getStatusResponse) Implements SunatProduccion.billService.getStatusAsync
            ' The method returns the getStatusResponse task without unwrapping it.
            Return MyBase.Channel.getStatusAsync(request)
        End Function
        
        Function SunatProduccion_billService_sendBill(ByVal request As SunatProduccion.sendBillRequest) As SunatProduccion.sendBillResponse Implements SunatProduccion.billService.sendBill
            Return MyBase.Channel.sendBill(request)
        End Function
        Public Function sendBill(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String) As Byte()
            ' The method returns the applicationResponse bytes from sendBill.
            Return CType(Me, SunatProduccion.billService).sendBill(New SunatProduccion.sendBillRequest(fileName, contentFile, partyType)).applicationResponse
        End Function
        Function SunatProduccion_billService_sendBillAsync(ByVal request As SunatProduccion.sendBillRequest) As System.Threading.Tasks.Task(Of SunatProduccion.sendBillResponse) Implements SunatProduccion.billService.sendBillAsync
            ' Any fault is raised when the returned task is awaited.
            Return MyBase.Channel.sendBillAsync(request)
        End Function
        
        Function SunatProduccion_billService_sendPack(ByVal request As SunatProduccion.sendPackRequest) As SunatProduccion.sendPackResponse Implements SunatProduccion.billService.sendPack
            Return MyBase.Channel.sendPack(request)
        End Function
        Public Function sendPack(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String) As String
            ' The method returns the ticket produced by sendPack.
            Return CType(Me, SunatProduccion.billService).sendPack(New SunatProduccion.sendPackRequest(fileName, contentFile, partyType)).ticket
        End Function
        Function SunatProduccion_billService_sendPackAsync(ByVal request As SunatProduccion.sendPackRequest) As System.Threading.Tasks.Task(Of SunatProduccion.sendPackResponse) Implements SunatProduccion.billService.sendPackAsync
            ' The method returns the channel's sendPackAsync task unchanged.
            Return MyBase.Channel.sendPackAsync(request)
        End Function
        
        Function SunatProduccion_billService_sendSummary(ByVal request As SunatProduccion.sendSummaryRequest) As SunatProduccion.sendSummaryResponse Implements SunatProduccion.billService.sendSummary
            Return MyBase.Channel.sendSummary(request)
        End Function
        Public Function sendSummary(ByVal fileName As String, ByVal contentFile() As Byte, ByVal partyType As String) As String
            ' The method returns the ticket produced by sendSummary.
            Return CType(Me, SunatProduccion.billService).sendSummary(New SunatProduccion.sendSummaryRequest(fileName, contentFile, partyType)).ticket
        End Function
        Function SunatProduccion_billService_sendSummaryAsync(ByVal request As SunatProduccion.sendSummaryRequest) As System.Threading.Tasks.Task(Of SunatProduccion.sendSummaryResponse) Implements SunatProduccion.billService.sendSummaryAsync
            ' The method returns the channel's sendSummaryAsync task unchanged.
            Return MyBase.Channel.sendSummaryAsync(request)
        End Function
    End Class
End Namespace
