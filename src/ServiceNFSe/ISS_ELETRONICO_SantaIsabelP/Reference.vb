Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ISS_ELETRONICO_SantaIsabelP

    ''' <summary>
    ''' SOAP client of the ISS Eletrônico service of Santa Isabel. The caller never sets Url, so the
    ''' address is the application setting. Each operation takes the company's CNPJ, the request XML
    ''' and the service code (002 send, 004 cancel) and returns the reply text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsISSEletronicoSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class wsISSEletronico
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_ISS_ELETRONICO_SantaIsabelP_wsISSEletronico
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EnviarLoteNotaFiscal", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EnviarLoteNotaFiscal(ByVal CNPJ As String, ByVal XML As String, ByVal CodigoServico As String) As String
            Dim results() As Object = Me.Invoke("EnviarLoteNotaFiscal", New Object() {CNPJ, XML, CodigoServico})
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EnviarLoteNotaFiscalDeTeste", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EnviarLoteNotaFiscalDeTeste(ByVal CNPJ As String, ByVal XML As String, ByVal CodigoServico As String) As String
            Dim results() As Object = Me.Invoke("EnviarLoteNotaFiscalDeTeste", New Object() {CNPJ, XML, CodigoServico})
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CancelarNotaFiscalEletronica", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CancelarNotaFiscalEletronica(ByVal CNPJ As String, ByVal XML As String, ByVal CodigoServico As String) As String
            Dim results() As Object = Me.Invoke("CancelarNotaFiscalEletronica", New Object() {CNPJ, XML, CodigoServico})
            Return CType(results(0),String)
        End Function

    End Class

End Namespace
