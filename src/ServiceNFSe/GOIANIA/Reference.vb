Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GOIANIA

    ''' <summary>
    ''' SOAP client of the Goiânia service. The caller sets Url from the company's parameters.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NfseSoap", [Namespace]:="http://nfse.goiania.go.gov.br/ws/")>  _
    Partial Public Class NFSe
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The service description gave no fixed address; every caller sets Url before calling.
        ''' </summary>
        Public Sub New()
            ' Only the base constructor runs, so every SoapHttpClientProtocol setting keeps its
            ' default until the caller changes it.
            MyBase.New
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://nfse.goiania.go.gov.br/ws/GerarNfse", RequestNamespace:="http://nfse.goiania.go.gov.br/ws/", ResponseNamespace:="http://nfse.goiania.go.gov.br/ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GerarNfse(ByVal ArquivoXML As String) As String
            ' ArquivoXML is one string, so an XML document passed in is sent as escaped text
            ' inside the ArquivoXML element, with < written as &lt;, not as nested elements. Apart
            ' from that escaping, the string goes out unchanged.
            Dim results() As Object = Me.Invoke("GerarNfse", New Object() {ArquivoXML})
            ' The reply is a single string as well. Any XML it carries arrives as text that the
            ' caller must parse itself.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://nfse.goiania.go.gov.br/ws/ConsultarNfseRps", RequestNamespace:="http://nfse.goiania.go.gov.br/ws/", ResponseNamespace:="http://nfse.goiania.go.gov.br/ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarNfseRps(ByVal ArquivoXML As String) As String
            ' The call is built just like GerarNfse, only the SOAP action and wrapper name differ.
            Dim results() As Object = Me.Invoke("ConsultarNfseRps", New Object() {ArquivoXML})
            Return CType(results(0),String)
        End Function

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarNfseRpsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' If the call failed or was cancelled, this throws before the string is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

End Namespace
