Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TIPLAN_RioDasOstras_P

    ''' <summary>
    ''' SOAP client of the Rio das Ostras service (ABRASF 1.0 layout). Each operation sends the
    ''' signed request as inputXML inside <Op>Request, with the same element names and actions the
    ''' hand-built requests of the other Tiplan cities use, and returns the text of outputXML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NfseSoapBinding", [Namespace]:="http://www.nfe.com.br/")>  _
    Partial Public Class Nfse
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            ' The base constructor applies the SOAP client's defaults, including the Timeout each
            ' synchronous call below uses. Nothing is sent at construction.
            MyBase.New
            ' The setting's string is copied into Url once, here. Changing the setting later
            ' leaves this instance alone; only assigning Url on it moves its calls elsewhere.
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_TIPLAN_RioDasOstras_P_Nfse
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.nfe.com.br/RecepcionarLoteRps", RequestElementName:="RecepcionarLoteRpsRequest", RequestNamespace:="http://www.nfe.com.br/", ResponseNamespace:="http://www.nfe.com.br/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecepcionarLoteRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal inputXML As String) As <System.Xml.Serialization.XmlElementAttribute("outputXML", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' Unlike the two-part clients, there is no header argument. The one inputXML string is
            ' the whole message, sent escaped as text inside RecepcionarLoteRpsRequest.
            Dim results() As Object = Me.Invoke("RecepcionarLoteRps", New Object() {inputXML})
            ' Index 0 is the single outputXML value, the full reply as XML text. A SOAP fault
            ' comes out of Invoke as a SoapException and a transport failure as a WebException, so
            ' this return is reached only on a normal reply.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.nfe.com.br/ConsultarSituacaoLoteRps", RequestElementName:="ConsultarSituacaoLoteRpsRequest", RequestNamespace:="http://www.nfe.com.br/", ResponseNamespace:="http://www.nfe.com.br/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarSituacaoLoteRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal inputXML As String) As <System.Xml.Serialization.XmlElementAttribute("outputXML", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' ConsultarSituacaoLoteRps and ConsultarLoteRps are separate actions. Invoke picks the
            ' attribute by this exact method name, so the string must match it character for
            ' character.
            Dim results() As Object = Me.Invoke("ConsultarSituacaoLoteRps", New Object() {inputXML})
            ' Whatever status the service reports is carried only inside this text. The method
            ' returns it without examining it.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.nfe.com.br/ConsultarLoteRps", RequestElementName:="ConsultarLoteRpsRequest", RequestNamespace:="http://www.nfe.com.br/", ResponseNamespace:="http://www.nfe.com.br/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarLoteRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal inputXML As String) As <System.Xml.Serialization.XmlElementAttribute("outputXML", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' The call has the same one-argument shape under ConsultarLoteRpsRequest. Invoke
            ' blocks until the reply arrives or the Timeout runs out.
            Dim results() As Object = Me.Invoke("ConsultarLoteRps", New Object() {inputXML})
            ' A reply without outputXML leaves the value as Nothing, which CType passes on to the
            ' caller rather than failing.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.nfe.com.br/ConsultarNfsePorRps", RequestElementName:="ConsultarNfsePorRpsRequest", RequestNamespace:="http://www.nfe.com.br/", ResponseNamespace:="http://www.nfe.com.br/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarNfsePorRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal inputXML As String) As <System.Xml.Serialization.XmlElementAttribute("outputXML", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' The action comes from the attribute on ConsultarNfsePorRps. If inputXML is Nothing,
            ' the serializer omits the element instead of sending it empty.
            Dim results() As Object = Me.Invoke("ConsultarNfsePorRps", New Object() {inputXML})
            ' The return element is typed as a string, so this conversion yields a string or
            ' Nothing.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.nfe.com.br/ConsultarNfse", RequestElementName:="ConsultarNfseRequest", RequestNamespace:="http://www.nfe.com.br/", ResponseNamespace:="http://www.nfe.com.br/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarNfse(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal inputXML As String) As <System.Xml.Serialization.XmlElementAttribute("outputXML", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' ConsultarNfse is the one operation here with no counterpart in the two-part clients.
            ' Its request is still a single text argument under ConsultarNfseRequest.
            Dim results() As Object = Me.Invoke("ConsultarNfse", New Object() {inputXML})
            ' The answer is returned exactly as the service sent it, as text for the caller to
            ' parse.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.nfe.com.br/CancelarNfse", RequestElementName:="CancelarNfseRequest", RequestNamespace:="http://www.nfe.com.br/", ResponseNamespace:="http://www.nfe.com.br/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CancelarNfse(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal inputXML As String) As <System.Xml.Serialization.XmlElementAttribute("outputXML", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' Cancelling uses the same single-string request. Only the action and the
            ' CancelarNfseRequest wrapper from the attribute tell the service which operation is
            ' meant.
            Dim results() As Object = Me.Invoke("CancelarNfse", New Object() {inputXML})
            ' The method keeps no state between calls, so one instance can carry out further
            ' operations in turn against its current Url.
            Return CType(results(0),String)
        End Function

    End Class

End Namespace
