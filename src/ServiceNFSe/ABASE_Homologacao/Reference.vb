Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ABASE_Homologacao

    ''' <summary>
    ''' SOAP client of the ABASE service. The sending, query and cancel operations take the header
    ''' (cabec) and the signed request (msg); all but ConsultaNfseRps return the reply as an XML
    ''' node.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NFSeWSSoap", [Namespace]:="http://nfse.abase.com.br/NFSeWS")>  _
    Partial Public Class NFSeWS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            ' MyBase.New must be the first statement of a VB constructor, so the SOAP client state
            ' of SoapHttpClientProtocol is in place before the endpoint below is assigned.
            MyBase.New
            ' The address is read from the application settings once, while the object is built.
            ' Changing that setting afterwards does not reach an instance that already exists.
            ' Assigning Url on the instance overrides it for every later call made through that
            ' instance.
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_ABASE_Homologacao_NFSeWS
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://nfse.abase.com.br/NFSeWS/RecepcionarLoteRps", RequestNamespace:="http://nfse.abase.com.br/NFSeWS", ResponseNamespace:="http://nfse.abase.com.br/NFSeWS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecepcionarLoteRps(ByVal cabec As String, ByVal msg As String) As System.Xml.XmlNode
            ' Invoke looks up the SOAP method by this name string, so the string must match the
            ' name of the enclosing function. The object array is bound to the parameters by
            ' position, so cabec has to stay before msg. Both values travel as string elements
            ' inside the wrapper, so any XML they hold is escaped as text rather than embedded as
            ' markup.
            Dim results() As Object = Me.Invoke("RecepcionarLoteRps", New Object() {cabec, msg})
            ' Invoke returns one slot for the return value and one for each out parameter. Slot 0
            ' is the reply element, returned as an XmlNode for the caller to navigate. A SOAP
            ' fault or HTTP error is raised by Invoke as an exception, so this line only runs on a
            ' normal reply.
            Return CType(results(0),System.Xml.XmlNode)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://nfse.abase.com.br/NFSeWS/CancelaNfse", RequestNamespace:="http://nfse.abase.com.br/NFSeWS", ResponseNamespace:="http://nfse.abase.com.br/NFSeWS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CancelaNfse(ByVal cabec As String, ByVal msg As String) As System.Xml.XmlNode
            ' The call shape is the same as RecepcionarLoteRps. Here the action URI and the name
            ' string are both CancelaNfse, and a name string that no longer matches the function
            ' name makes Invoke fail.
            Dim results() As Object = Me.Invoke("CancelaNfse", New Object() {cabec, msg})
            ' The cast goes to XmlNode, as in the other node-returning operations. If the reply
            ' carries no result element, Nothing comes back and CType passes it through.
            Return CType(results(0),System.Xml.XmlNode)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://nfse.abase.com.br/NFSeWS/ConsultaLoteRps", RequestNamespace:="http://nfse.abase.com.br/NFSeWS", ResponseNamespace:="http://nfse.abase.com.br/NFSeWS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaLoteRps(ByVal cabec As String, ByVal msg As String) As System.Xml.XmlNode
            ' The lot query sends the same header and message pair, in the same positional order,
            ' as the sending and cancel operations.
            Dim results() As Object = Me.Invoke("ConsultaLoteRps", New Object() {cabec, msg})
            ' The caller reads the lot situation out of this node itself, since no typed result
            ' class exists for it.
            Return CType(results(0),System.Xml.XmlNode)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://nfse.abase.com.br/NFSeWS/ConsultaNfseRps", RequestNamespace:="http://nfse.abase.com.br/NFSeWS", ResponseNamespace:="http://nfse.abase.com.br/NFSeWS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaNfseRps(ByVal cabec As String, ByVal msg As String) As String
            ' The arguments are the same pair as the other operations, but the declared return
            ' type differs, so the serializer reads the result element as text.
            Dim results() As Object = Me.Invoke("ConsultaNfseRps", New Object() {cabec, msg})
            ' The reply comes back as a String, not a node. Any XML it carries arrives escaped
            ' inside that text and has to be parsed by the caller.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://nfse.abase.com.br/NFSeWS/BuscaDadosContribuinte", RequestNamespace:="http://nfse.abase.com.br/NFSeWS", ResponseNamespace:="http://nfse.abase.com.br/NFSeWS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BuscaDadosContribuinte(ByVal usuario As String, ByVal senha As String, ByVal cidade As String, ByVal serie As String) As System.Xml.XmlNode
            ' The four strings go out in the order usuario, senha, cidade, serie. Reordering this
            ' array would send each value under the wrong element name.
            Dim results() As Object = Me.Invoke("BuscaDadosContribuinte", New Object() {usuario, senha, cidade, serie})
            ' The contributor data comes back as a raw node, like the lot operations.
            Return CType(results(0),System.Xml.XmlNode)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://nfse.abase.com.br/NFSeWS/retornaProtocoloco", RequestNamespace:="http://nfse.abase.com.br/NFSeWS", ResponseNamespace:="http://nfse.abase.com.br/NFSeWS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function retornaProtocoloco(ByVal cnpj As String, ByVal protocolo As String, ByVal lote As Integer) As String
            ' lote is an Integer, so it is written as a numeric element, while cnpj and protocolo
            ' go out as text.
            Dim results() As Object = Me.Invoke("retornaProtocoloco", New Object() {cnpj, protocolo, lote})
            ' The answer is plain text, cast from slot 0.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://nfse.abase.com.br/NFSeWS/TestSignature", RequestNamespace:="http://nfse.abase.com.br/NFSeWS", ResponseNamespace:="http://nfse.abase.com.br/NFSeWS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestSignature() As System.Xml.XmlNode
            ' The operation takes no parameters, so an empty array is passed. Invoke still needs
            ' the array, because a non-empty one would not match the method signature.
            Dim results() As Object = Me.Invoke("TestSignature", New Object() {})
            ' The reply node is returned as the service sent it.
            Return CType(results(0),System.Xml.XmlNode)
        End Function

    End Class

End Namespace
