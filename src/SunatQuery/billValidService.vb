Option Strict On
Option Explicit On

Imports System


Namespace SunatQuery

    ''' <summary>
    ''' This is a separate contract from billService, with its own ConfigurationName, so it needs
    ''' its own endpoint entry in configuration.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://service.sunat.gob.pe", ConfigurationName:="SunatQuery.billValidService")> _
    Public Interface billValidService

        ''' <summary>
        ''' Unlike billService, reply actions here are explicit URIs. The Async variant below
        ''' repeats both Action and ReplyAction and keeps them identical.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:verificaCPEarchivo", ReplyAction:="http://service.sunat.gob.pe/billValidService/verificaCPEarchivoResponse"), _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)> _
        Function verificaCPEarchivo(ByVal request As verificaCPEarchivoRequest) As verificaCPEarchivoResponse

        ''' <summary>
        ''' The async verificaCPEarchivo shares its Action, so WCF merges it with the synchronous
        ''' method into one operation. Awaiting it yields the full verificaCPEarchivoResponse
        ''' wrapper.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:verificaCPEarchivo", ReplyAction:="http://service.sunat.gob.pe/billValidService/verificaCPEarchivoResponse")> _
        Function verificaCPEarchivoAsync(ByVal request As verificaCPEarchivoRequest) As System.Threading.Tasks.Task(Of verificaCPEarchivoResponse)

        ''' <summary>
        ''' The reply part is cdpvalidado, not archivoverificado as in verificaCPEarchivo.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:validaCDPcriterios", ReplyAction:="http://service.sunat.gob.pe/billValidService/validaCDPcriteriosResponse"), _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)> _
        Function validaCDPcriterios(ByVal request As validaCDPcriteriosRequest) As validaCDPcriteriosResponse

        ''' <summary>
        ''' The async validaCDPcriterios keeps the same Action and ReplyAction as its synchronous
        ''' twin, which keeps the pair a single operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:validaCDPcriterios", ReplyAction:="http://service.sunat.gob.pe/billValidService/validaCDPcriteriosResponse")> _
        Function validaCDPcriteriosAsync(ByVal request As validaCDPcriteriosRequest) As System.Threading.Tasks.Task(Of validaCDPcriteriosResponse)

    End Interface

    ''' <summary>
    ''' This interface joins billValidService with IClientChannel, for callers that build channels
    ''' through a ChannelFactory instead of billValidServiceClient.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Public Interface billValidServiceChannel
        Inherits SunatQuery.billValidService, System.ServiceModel.IClientChannel
    End Interface

    ''' <summary>
    ''' Result of a validation: statusCode and statusMessage.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.0.0"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://service.sunat.gob.pe")> _
    Partial Public Class statusResponse
        ''' <summary>
        ''' statusCode is unqualified and first in order. It stays text and is not parsed.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)> _
        Public Property statusCode As String
        ''' <summary>
        ''' statusMessage is unqualified, comes after statusCode, and is Nothing when absent.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)> _
        Public Property statusMessage As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="verificaCPEarchivo", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=True)> _
    Partial Public Class verificaCPEarchivoRequest
        ''' <summary>
        ''' This request class declares no constructors, so the implicit parameterless one is the
        ''' only way in, and the caller sets nombre and archivo directly.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)> _
        Public nombre As String
        ''' <summary>
        ''' archivo travels as base64 text, so a 9-byte file becomes 12 characters.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1), _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> _
        Public archivo() As Byte
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="verificaCPEarchivoResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=True)> _
    Partial Public Class verificaCPEarchivoResponse
        ''' <summary>
        ''' archivoverificado is Nothing if the reply names its part differently, because
        ''' XmlSerializer skips unknown elements.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)> _
        Public archivoverificado As SunatQuery.statusResponse
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="validaCDPcriterios", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=True)> _
    Partial Public Class validaCDPcriteriosRequest
        ''' <summary>
        ''' All six criteria are strings and go out exactly as set. Formatting of values such as
        ''' fechaEmision and importeTotal is the caller's job.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)> _
        Public rucEmisor As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1)> _
        Public tipoCDP As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2)> _
        Public serieCDP As String
        ''' <summary>
        ''' The Order values 0 to 5 fix the element sequence, so numeroCDP is written fourth.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=3)> _
        Public numeroCDP As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=4)> _
        Public fechaEmision As String
        ''' <summary>
        ''' importeTotal is last in the body, and the serializer does no numeric formatting on it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=5)> _
        Public importeTotal As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="validaCDPcriteriosResponse", WrapperNamespace:="http://service.sunat.gob.pe", IsWrapped:=True)> _
    Partial Public Class validaCDPcriteriosResponse
        ''' <summary>
        ''' cdpvalidado holds the statusCode and statusMessage of the validation result.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0)> _
        Public cdpvalidado As SunatQuery.statusResponse
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Partial Public Class billValidServiceClient
        Inherits System.ServiceModel.ClientBase(Of SunatQuery.billValidService)
        Implements SunatQuery.billValidService

        ''' <summary>
        ''' The parameterless constructor reads the single configured endpoint whose contract is
        ''' SunatQuery.billValidService. No constructor here takes an endpoint name.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        ''' <summary>
        ''' This constructor takes binding and address in code and reads no configuration.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Unlike billServiceClient, this client has no unwrapping overloads, so the caller builds
        ''' the request object and reads archivoverificado from the response.
        ''' </summary>
        Public Function verificaCPEarchivo(ByVal request As SunatQuery.verificaCPEarchivoRequest) As SunatQuery.verificaCPEarchivoResponse Implements SunatQuery.billValidService.verificaCPEarchivo
            Return MyBase.Channel.verificaCPEarchivo(request)
        End Function
        ''' <summary>
        ''' The method returns the channel's task unchanged, and faults surface when it is awaited.
        ''' </summary>
        Public Function verificaCPEarchivoAsync(ByVal request As SunatQuery.verificaCPEarchivoRequest) As System.Threading.Tasks.Task(Of SunatQuery.verificaCPEarchivoResponse) Implements SunatQuery.billValidService.verificaCPEarchivoAsync
            Return MyBase.Channel.verificaCPEarchivoAsync(request)
        End Function
        ''' <summary>
        ''' The method forwards the full criteria request and returns the wrapper that holds
        ''' cdpvalidado.
        ''' </summary>
        Public Function validaCDPcriterios(ByVal request As SunatQuery.validaCDPcriteriosRequest) As SunatQuery.validaCDPcriteriosResponse Implements SunatQuery.billValidService.validaCDPcriterios
            Return MyBase.Channel.validaCDPcriterios(request)
        End Function
        ''' <summary>
        ''' The method returns the channel's validaCDPcriteriosAsync task unchanged.
        ''' </summary>
        Public Function validaCDPcriteriosAsync(ByVal request As SunatQuery.validaCDPcriteriosRequest) As System.Threading.Tasks.Task(Of SunatQuery.validaCDPcriteriosResponse) Implements SunatQuery.billValidService.validaCDPcriteriosAsync
            Return MyBase.Channel.validaCDPcriteriosAsync(request)
        End Function
    End Class

End Namespace
