Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SIGEP_Jatai_P

    ''' <summary>
    ''' SOAP client of the SIGEP service of Jataí. Production calls reach it by operation name
    ''' through Funcoes.RequisicaoWebService.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="nfseWSPortBinding", [Namespace]:="http://ws.nfse.sigep/")>  _
    Partial Public Class nfseWS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first, so the protocol's defaults exist before the next
            ' line replaces Url.
            MyBase.New
            ' The address is read once, here, from the application settings; a later change to the
            ' settings reaches only clients built afterwards, while assigning Url changes this
            ' instance alone.
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_SIGEP_JATAI_P_nfseWS
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://ws.nfse.sigep/", ResponseNamespace:="http://ws.nfse.sigep/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function gerarNfse(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal xml As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' Invoke looks up the SOAP mapping by this name, so it must match the method; the
            ' one-element array becomes the unqualified xml element of the wrapped request.
            Dim results() As Object = Me.Invoke("gerarNfse", New Object() {xml})
            ' The single return element arrives at index 0 and is returned as unparsed text.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://ws.nfse.sigep/", ResponseNamespace:="http://ws.nfse.sigep/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function consultarNfseRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal xml As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' This is built like gerarNfse: the operation name matches this method, and the xml
            ' string is its only argument.
            Dim results() As Object = Me.Invoke("consultarNfseRps", New Object() {xml})
            ' A SOAP fault makes Invoke throw, so this line runs only when a reply arrived; index
            ' 0 is its return text.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://ws.nfse.sigep/", ResponseNamespace:="http://ws.nfse.sigep/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cancelarNfse(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal xml As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' The cancel call is sent synchronously and blocks until the service answers or the
            ' request times out.
            Dim results() As Object = Me.Invoke("cancelarNfse", New Object() {xml})
            ' The reply is passed back as received, so the caller must inspect it to learn whether
            ' the cancellation was accepted.
            Return CType(results(0),String)
        End Function

    End Class

End Namespace
