Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CURITIBA_P

    ''' <summary>
    ''' SOAP client of the Curitiba service. Every ABRASF operation goes through RecepcionarXml,
    ''' chosen by its name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WS_x0020_-_x0020_NFS-e_x0020_V1.0.0.1Soap", [Namespace]:="http://www.e-governeapps2.com.br/")>  _
    Partial Public Class WSNFSeV1001
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_CURITIBA_P_WS_x0020___x0020_NFS_e_x0020_V1_0_0_1
        End Sub

        ''' <summary>
        ''' metodo names the ABRASF 1.0 operation (RecepcionarLoteRps, ConsultarLoteRps, ...); xml
        ''' is the signed request. Returns the reply text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.e-governeapps2.com.br/RecepcionarXml", RequestNamespace:="http://www.e-governeapps2.com.br/", ResponseNamespace:="http://www.e-governeapps2.com.br/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecepcionarXml(ByVal metodo As String, ByVal xml As String) As String
            Dim results() As Object = Me.Invoke("RecepcionarXml", New Object() {metodo, xml})
            Return CType(results(0),String)
        End Function

    End Class

End Namespace
