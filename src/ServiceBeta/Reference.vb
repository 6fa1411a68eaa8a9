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
        Function getStatus(ByVal request As getStatusRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="status")> getStatusResponse
        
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
        Function sendBill(ByVal request As sendBillRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="applicationResponse")> sendBillResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*")>  _
        Function sendBillAsync(ByVal request As sendBillRequest) As System.Threading.Tasks.Task(Of sendBillResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendPack(ByVal request As sendPackRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="ticket")> sendPackResponse
        
        ''' <summary>
        ''' Keep the same Action as sendPack, as with every Async pair here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*")>  _
        Function sendPackAsync(ByVal request As sendPackRequest) As System.Threading.Tasks.Task(Of sendPackResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendSummary(ByVal request As sendSummaryRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="ticket")> sendSummaryResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*")>  _
        Function sendSummaryAsync(ByVal request As sendSummaryRequest) As System.Threading.Tasks.Task(Of sendSummaryResponse)
    End Interface
End Namespace
Namespace SunatGuias
    
    ''' <summary>
    ''' Same operations as ServiceBeta.billService, but a separate type, so any change to one
    ''' contract must be repeated in each namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://service.sunat.gob.pe", ConfigurationName:="SunatGuias.billService")>  _
    Public Interface billService
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getStatus(ByVal request As getStatusRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="status")> getStatusResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*")>  _
        Function getStatusAsync(ByVal request As getStatusRequest) As System.Threading.Tasks.Task(Of getStatusResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendBill(ByVal request As sendBillRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="applicationResponse")> sendBillResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*")>  _
        Function sendBillAsync(ByVal request As sendBillRequest) As System.Threading.Tasks.Task(Of sendBillResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendPack(ByVal request As sendPackRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="ticket")> sendPackResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*")>  _
        Function sendPackAsync(ByVal request As sendPackRequest) As System.Threading.Tasks.Task(Of sendPackResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendSummary(ByVal request As sendSummaryRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="ticket")> sendSummaryResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*")>  _
        Function sendSummaryAsync(ByVal request As sendSummaryRequest) As System.Threading.Tasks.Task(Of sendSummaryResponse)
    End Interface
End Namespace
Namespace SunatProduccion
    
    ''' <summary>
    ''' The endpoint address comes from the configuration entry that this ConfigurationName points
    ''' to, never from this interface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://service.sunat.gob.pe", ConfigurationName:="SunatProduccion.billService")>  _
    Public Interface billService
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getStatus(ByVal request As getStatusRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="status")> getStatusResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getStatus", ReplyAction:="*")>  _
        Function getStatusAsync(ByVal request As getStatusRequest) As System.Threading.Tasks.Task(Of getStatusResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendBill(ByVal request As sendBillRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="applicationResponse")> sendBillResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendBill", ReplyAction:="*")>  _
        Function sendBillAsync(ByVal request As sendBillRequest) As System.Threading.Tasks.Task(Of sendBillResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendPack(ByVal request As sendPackRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="ticket")> sendPackResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendPack", ReplyAction:="*")>  _
        Function sendPackAsync(ByVal request As sendPackRequest) As System.Threading.Tasks.Task(Of sendPackResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function sendSummary(ByVal request As sendSummaryRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="ticket")> sendSummaryResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sendSummary", ReplyAction:="*")>  _
        Function sendSummaryAsync(ByVal request As sendSummaryRequest) As System.Threading.Tasks.Task(Of sendSummaryResponse)
    End Interface
End Namespace
