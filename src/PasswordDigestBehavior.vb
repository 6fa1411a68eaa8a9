Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher
Imports System.Xml

''' <summary>
''' Endpoint behaviour of the SUNAT clients: every request leaves with a WS-Security header
''' holding the SOL user (company RUC followed by the user) and its password.
''' </summary>
Public Class PasswordDigestBehavior
    Implements IEndpointBehavior

    ''' <summary>
    ''' The SOL user name that goes into the Username element of every request.
    ''' </summary>
    Public Property Usuario As String
    Public Property Password As String

    Public Sub New(usuario As String, password As String)
        Me.Usuario = usuario
        Me.Password = password
    End Sub

    Public Sub AddBindingParameters(endpoint As ServiceEndpoint, bindingParameters As BindingParameterCollection) Implements IEndpointBehavior.AddBindingParameters
    End Sub

    ''' <summary>
    ''' Each client runtime gets its own inspector, which copies Usuario and Password when this
    ''' runs. Changes made to the properties after that do not reach requests already set up.
    ''' </summary>
    Public Sub ApplyClientBehavior(endpoint As ServiceEndpoint, clientRuntime As ClientRuntime) Implements IEndpointBehavior.ApplyClientBehavior
        clientRuntime.MessageInspectors.Add(New Inspector(Usuario, Password))
    End Sub

    ''' <summary>
    ''' This is empty on purpose: the behaviour only acts on the client side, so the dispatch,
    ''' binding and validation hooks do nothing.
    ''' </summary>
    Public Sub ApplyDispatchBehavior(endpoint As ServiceEndpoint, endpointDispatcher As EndpointDispatcher) Implements IEndpointBehavior.ApplyDispatchBehavior
    End Sub

    Public Sub Validate(endpoint As ServiceEndpoint) Implements IEndpointBehavior.Validate
    End Sub

    Private Class Inspector
        Implements IClientMessageInspector
        Private ReadOnly _usuario, _password As String

        Public Sub New(usuario As String, password As String)
            _usuario = usuario
            _password = password
        End Sub

        ''' <summary>
        ''' Adds a new Security header to every outgoing message. It returns Nothing as correlation
        ''' state, so AfterReceiveReply has nothing to match and is left empty.
        ''' </summary>
        Public Function BeforeSendRequest(ByRef request As Message, channel As IClientChannel) As Object Implements IClientMessageInspector.BeforeSendRequest
            request.Headers.Add(New SecurityHeader(_usuario, _password))
            Return Nothing
        End Function

        Public Sub AfterReceiveReply(ByRef reply As Message, correlationState As Object) Implements IClientMessageInspector.AfterReceiveReply
        End Sub
    End Class

    ''' <summary>wsse:Security / UsernameToken with the password as text.</summary>
    Private Class SecurityHeader
        Inherits MessageHeader
        ''' <summary>
        ''' The WS-Security extension namespace. It is used for the header element and for all of
        ''' its child elements.
        ''' </summary>
        Private Const WSSE As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"
        Private ReadOnly _usuario, _password As String

        Public Sub New(usuario As String, password As String)
            _usuario = usuario
            _password = password
        End Sub

        ''' <summary>
        ''' Name and Namespace are the element name and namespace that the base MessageHeader uses
        ''' to identify this header in the SOAP envelope.
        ''' </summary>
        Public Overrides ReadOnly Property Name As String
            Get
                Return "Security"
            End Get
        End Property

        Public Overrides ReadOnly Property [Namespace] As String
            Get
                Return WSSE
            End Get
        End Property

        Protected Overrides Sub OnWriteStartHeader(writer As XmlDictionaryWriter, messageVersion As MessageVersion)
            ' Writes the start element with the "wsse" prefix, instead of the prefix the base
            ' class would choose.
            writer.WriteStartElement("wsse", Name, [Namespace])
        End Sub

        ''' <summary>
        ''' Writes UsernameToken with the Username and the Password elements. The password is
        ''' written as plain text and marked with the PasswordText type; no digest is computed.
        ''' </summary>
        Protected Overrides Sub OnWriteHeaderContents(writer As XmlDictionaryWriter, messageVersion As MessageVersion)
            writer.WriteStartElement("wsse", "UsernameToken", WSSE)
            writer.WriteElementString("wsse", "Username", WSSE, _usuario)
            writer.WriteStartElement("wsse", "Password", WSSE)
            writer.WriteAttributeString("Type", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText")
            writer.WriteString(_password)
            writer.WriteEndElement()
            ' This closes only UsernameToken. The base class closes the Security element after the
            ' contents are written.
            writer.WriteEndElement()
        End Sub
    End Class
End Class
