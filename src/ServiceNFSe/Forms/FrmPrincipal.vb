' Declares the designer-managed part of the main window: the controls for the last imported lot,
' the option checkboxes, a date range, the certificate status labels and a status bar, plus the
' constructor. Controls are held in Friend WithEvents fields so that handlers declared with
' Handles clauses elsewhere in the partial class attach when each field is assigned. The
' constructor calls InitializeComponent before anything else, so any startup code added after it
' runs once that setup is done.
Imports System.ComponentModel
Imports System.ServiceModel
Imports BetterEditBox
Imports Ionic.Zip
Imports Inside.Core.Services
Imports Inside.Service.IntegradocsService
Imports Inside.Service.RestAPI
Imports NFe_Util_2G.XML
Imports RestSharp
Imports ServiceTomador.Forms.CustomListView
Imports ServiceNFSe.Forms
Imports DevExpress.Spreadsheet

Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

    'Requerido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each WithEvents field stays Nothing until it is assigned. Assigning a control attaches every
    ''' handler that names this field in a Handles clause, and assigning a different control moves
    ''' those handlers to the new one.
    ''' </summary>
    Friend WithEvents gbxUltimoLoteImportado As System.Windows.Forms.GroupBox
    Friend WithEvents txtUltimoLote As TextBoxNumeros
    Friend WithEvents btnGravarUltimoLote As System.Windows.Forms.Button
    Friend WithEvents chkAtualizarXML As System.Windows.Forms.CheckBox
    Friend WithEvents chkInformarAliquotaISS As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnviarIE As System.Windows.Forms.CheckBox
    Friend WithEvents chkSepararServicos As System.Windows.Forms.CheckBox
    Friend WithEvents chkVencimentoNota As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextoPersonalizado As System.Windows.Forms.CheckBox
    Friend WithEvents chkDadosBoleto As System.Windows.Forms.CheckBox
    Friend WithEvents cbListarRpsCancelado As System.Windows.Forms.CheckBox
    Friend WithEvents cbIncluirObservacoes As System.Windows.Forms.CheckBox
    Friend WithEvents cbCertificado As System.Windows.Forms.CheckBox
    Friend WithEvents DataInicialDateTimePicker As BetterEditBox.BetterDateTimePicker
    Friend WithEvents DataFinalDateTimePicker As BetterEditBox.BetterDateTimePicker
    Friend WithEvents BtnAbrirDiretorioXML As System.Windows.Forms.Button
    Friend WithEvents StsBarraStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents TsLblInformacoes As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ChkMonitoramentoPrestadoNoEnderecoPrestador As System.Windows.Forms.CheckBox
    Friend WithEvents ChkInformarValorISS As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents FlpConfiguracoes As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ChkInformarInscricaoMunicipal As System.Windows.Forms.CheckBox
    Friend WithEvents ExcluirLotesComErroToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblCertificadoVencido As System.Windows.Forms.Label
    Friend WithEvents LblCertificadoValido As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents LblDataVencimento As System.Windows.Forms.Label
    Friend WithEvents LblCertificadoProximoVencimento As System.Windows.Forms.Label
    Friend WithEvents btnExportarXML As System.Windows.Forms.Button
    Friend WithEvents ChkExibirNfseComDuplicataLiquidada As System.Windows.Forms.CheckBox
    Friend WithEvents ChkListOperacoes As System.Windows.Forms.CheckedListBox
    Friend WithEvents rdbPorNFSE As System.Windows.Forms.RadioButton
    Friend WithEvents ChkNaoUtilizarValidacaoOptanteSimples As System.Windows.Forms.CheckBox

#Region "Atributos e construtor"
    ''' <summary>
    ''' Declared As Object, so the date is stored boxed and must be cast back to DateTime before
    ''' comparing or doing date arithmetic. The value matches the default MinDate of the Windows
    ''' Forms DateTimePicker.
    ''' </summary>
    Dim DataMinimaDatePicker As Object = New DateTime(1753, 1, 1)
    ''' <summary>
    ''' A class-level Dim makes this field Private. It has no initializer, so it holds Nothing until
    ''' code assigns it.
    ''' </summary>
    Dim _DiretorioEnvioXML As String

    ''' <summary>
    ''' Keep InitializeComponent as the first call. Until it runs, this constructor has assigned
    ''' none of the control fields, so they are still Nothing.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region
End Class
End Namespace
