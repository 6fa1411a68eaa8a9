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
        Function verificaCPEarchivo(ByVal request As verificaCPEarchivoRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="archivoverificado")> verificaCPEarchivoResponse

        <System.ServiceModel.OperationContractAttribute(Action:="urn:verificaCPEarchivo", ReplyAction:="http://service.sunat.gob.pe/billValidService/verificaCPEarchivoResponse")> _
        Function verificaCPEarchivoAsync(ByVal request As verificaCPEarchivoRequest) As System.Threading.Tasks.Task(Of verificaCPEarchivoResponse)

        ''' <summary>
        ''' The reply part is cdpvalidado, not archivoverificado as in verificaCPEarchivo.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:validaCDPcriterios", ReplyAction:="http://service.sunat.gob.pe/billValidService/validaCDPcriteriosResponse"), _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)> _
        Function validaCDPcriterios(ByVal request As validaCDPcriteriosRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="cdpvalidado")> validaCDPcriteriosResponse

        <System.ServiceModel.OperationContractAttribute(Action:="urn:validaCDPcriterios", ReplyAction:="http://service.sunat.gob.pe/billValidService/validaCDPcriteriosResponse")> _
        Function validaCDPcriteriosAsync(ByVal request As validaCDPcriteriosRequest) As System.Threading.Tasks.Task(Of validaCDPcriteriosResponse)

    End Interface

End Namespace
