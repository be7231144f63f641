Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace BHISSDIGITAL_BeloHorizonte_H

    ''' <summary>
    ''' SOAP client of the BH-ISS homologation service. The report designer only creates it and sets
    ''' its address; no operation of it is called, so none is declared.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="nfseSOAP", [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class NfseWSService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_BHISSDIGITAL_BeloHorizonte_H_NfseWSService
        End Sub

    End Class

End Namespace
