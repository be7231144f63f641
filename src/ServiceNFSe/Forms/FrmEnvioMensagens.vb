' Holds only the form's private state fields, typed by the email sending interface, a list of send
' entries and two enumerations, with no behaviour of its own.
Imports System.ComponentModel
Imports System.Net.Mail
Imports BetterEditBox
Imports EASendMail
Imports Garvovan.Localizacao
Imports Ionic.Zip
Imports Newtonsoft.Json.Linq
Imports ServiceNFSe.Controladores.Emails
Imports ServiceNFSe.Controladores.Integracoes.SigmaSistema
Imports ServiceNFSe.Controladores.ServicosWs
Imports ServiceNFSe.Rotinas.Versao1
Imports ServiceNFSe.Utils

Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmEnvioMensagens
    Inherits System.Windows.Forms.Form

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'ToolTips

    Private _envioEmail As IEnvioEmail
    Private _CodCliente As Integer
    Private _formEspera As FrmEspera
    ''' <summary>
    ''' Starts as Nothing, so the list must be created before any entries are added.
    ''' </summary>
    Private _listaEmails As List(Of InfoEnvioEmail)
    Private _nomeUltimaColuna As String
    ''' <summary>
    ''' Visual Basic initialises this to False until it is assigned.
    ''' </summary>
    Private _sentidoCrescente As Boolean
    Private _ProcessoAtual As Enumeradores.ProcessoEmailWhatsapp
    Private _AcaoAtual As Enumeradores.AcaoTelaEmail
    Private _whatsapp As Boolean
End Class
End Namespace
