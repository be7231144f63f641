Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PUBLICA_Itajai

    ''' <summary>
    ''' SOAP client of the Publica service. Each operation sends the signed request as the text
    ''' element XML and returns the text of return.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServicesPortBinding", [Namespace]:="http://service.nfse.integracao.ws.publica/")>  _
    Partial Public Class ServicesService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            ' The base constructor initializes the client protocol. Url is set afterwards so that
            ' the value from the setting takes effect for this instance.
            MyBase.New
            ' Url is filled once from the setting when the object is made. A different address
            ' needs a new assignment to Url on the instance.
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_PUBLICA_Itajai_ServicesService
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://service.nfse.integracao.ws.publica/", ResponseNamespace:="http://service.nfse.integracao.ws.publica/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecepcionarLoteRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal XML As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' The name given to Invoke must equal this method's name, because Invoke reads the
            ' parameter and return attributes from that method to build the RecepcionarLoteRps
            ' wrapper.
            Dim results() As Object = Me.Invoke("RecepcionarLoteRps", New Object() {XML})
            ' results(0) carries the return element's text, which the caller gets unparsed as a
            ' String.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://service.nfse.integracao.ws.publica/", ResponseNamespace:="http://service.nfse.integracao.ws.publica/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarSituacaoLoteRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal XML As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' The serializer escapes the markup in XML, for example "<" to "&lt;", so the whole
            ' request document travels as the text of one element.
            Dim results() As Object = Me.Invoke("ConsultarSituacaoLoteRps", New Object() {XML})
            ' A response with no return element yields Nothing in results(0), and Nothing is
            ' returned to the caller.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://service.nfse.integracao.ws.publica/", ResponseNamespace:="http://service.nfse.integracao.ws.publica/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarLoteRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal XML As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' The request runs synchronously and is limited by the inherited Timeout. Exceeding it
            ' throws a WebException out of this method.
            Dim results() As Object = Me.Invoke("ConsultarLoteRps", New Object() {XML})
            ' CType narrows Object to String at run time, which Option Strict Off allows without a
            ' compile-time check.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://service.nfse.integracao.ws.publica/", ResponseNamespace:="http://service.nfse.integracao.ws.publica/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarNfsePorRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal XML As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' SoapException signals a fault returned by the service, and WebException signals a
            ' transport failure. Both propagate past this uncaught call.
            Dim results() As Object = Me.Invoke("ConsultarNfsePorRps", New Object() {XML})
            ' The operation declares no ByRef parameters, so results holds only the return value,
            ' read at index 0.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://service.nfse.integracao.ws.publica/", ResponseNamespace:="http://service.nfse.integracao.ws.publica/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CancelarNfse(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal XML As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' The Wrapped parameter style puts XML inside a CancelarNfse element in the service
            ' namespace, while the unqualified Form keeps XML and return without a namespace.
            Dim results() As Object = Me.Invoke("CancelarNfse", New Object() {XML})
            ' Nothing in the returned text is checked here, so errors reported by the service are
            ' found only by the code that reads the result.
            Return CType(results(0),String)
        End Function

    End Class

End Namespace
