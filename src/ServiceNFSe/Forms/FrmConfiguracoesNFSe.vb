' Declares the controls of a Windows Forms settings form and a few private state fields. The
' controls are combo boxes, group boxes, labels, buttons, check boxes and a picture box. Every
' control field is Friend WithEvents, so handlers can bind to them through Handles clauses.
Imports System.Data.SqlClient
Imports System.IO.File
Imports ADODB
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevExpress.Export.Xl
Imports DevExpress.Pdf.Native.BouncyCastle.Utilities
Imports DevExpress.PivotGrid.Data
Imports DevExpress.ReportServer.Printing
Imports DevExpress.Web.Internal
Imports DevExpress.XtraExport.Implementation
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting.Native
Imports Inside.Service
Imports Inside.Service.Helpers
Imports Inside.Service.Platform.Configuration
Imports ServiceNFSe.Business
Imports ServiceNFSe.Helpers
Imports ServiceNFSe.Helpers.Enumeradores
Imports ServiceNFSe.Helpers.Interfaces.Servicos.Nfse
Imports ServiceNFSe.Helpers.Objetos.Console.Core.Services

Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' If one of these WithEvents fields is given a new control, the Handles-bound handlers move to
    ''' the new instance.
    ''' </summary>
    Friend WithEvents LblTipoEnquadramento As Label
    Friend WithEvents CbxTipoEnquadramento As ComboBox
    Friend WithEvents GbxTipoRecolhimentoIss As GroupBox
    Friend WithEvents Label15 As Label
    Friend WithEvents CbxTipoRecolhimentoISS As ComboBox
    Friend WithEvents GbxCasasDecimaisAliquota As GroupBox
    Friend WithEvents Label18 As Label
    Friend WithEvents CbxAliquotaEtheriumtech As ComboBox
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents pictureBoxPublicidadeBoleto As PictureBox
    Friend WithEvents btnAddImagemPublicidade As Button
    Friend WithEvents btnLimparImagemPublicidade As Button
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents BtnFiltrosWhats As Button
    Friend WithEvents BtnFiltrosEmail As Button
    Friend WithEvents ChkNaoUtilizarValidacaoOptanteSimples As CheckBox
    Friend WithEvents ChkNaoInformarIMCancelamento As CheckBox

    Private _ocultaEspecificoPrestadora As Boolean

    ''' <summary>
    ''' Because this is declared As Object, member access on it is late-bound and resolved only at
    ''' run time.
    ''' </summary>
    Private objFocado As Object
    ''' <summary>
    ''' This starts at 0 until it is assigned.
    ''' </summary>
    Private vMaxQtdRPSLote As Integer
    ''' <summary>
    ''' This starts as Nothing and must be created with New before any Add or indexing, or a
    ''' NullReferenceException is thrown.
    ''' </summary>
    Private TamanhoColListaCodServicoTribMunicipal As List(Of Integer)

    ''' <summary>
    ''' This defaults to False until it is set.
    ''' </summary>
    Private informaAliquotaISSEmValorPercentual As Boolean

End Class
End Namespace
