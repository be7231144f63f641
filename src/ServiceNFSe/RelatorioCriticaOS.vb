' Declares the controls of a DevExpress report and lets the report replace its designed layout
' with an XML layout held as bytes in the shared configurator data, when that data exists.
Imports System.IO
Imports System.Text
Imports DevExpress.XtraReports.UI

Partial Public Class RelatorioCriticaOS
    Inherits DevExpress.XtraReports.UI.XtraReport

    ''' <summary>
    ''' Declared WithEvents so event handlers in the class can bind to these report elements through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents TotalLiquidoServico As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents DescreveCodProdutoRetirar As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents XrLabel104 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DescreveCodProdutoEvento As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents XrLabel105 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel106 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabel107 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel109 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel108 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPageInfo2 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents DescreveNotaFiscalServico As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents DescreveNotaFiscal As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents XrLabel110 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ExibeAssinaturaOs As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents ExibeValoresProdutos As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine3 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine4 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine5 As DevExpress.XtraReports.UI.XRLine

    Public Sub CarregarLayout()
        ' When no stored layout is present, nothing is loaded and the report keeps the layout it
        ' already has.
        If (Not Util.Funcoes.dadosConfigurador.RelatorioCriticaOS Is Nothing) Then
            ' The stored bytes are decoded and re-encoded as UTF-8 before being wrapped in a
            ' stream, and Using disposes that stream once the load returns.
            Using localstream = New MemoryStream(Encoding.UTF8.GetBytes(Encoding.UTF8.GetString(Util.Funcoes.dadosConfigurador.RelatorioCriticaOS)))
                ' Registration must come before the load: DevExpress deserialization rejects types
                ' it does not trust, and the layout may name this view model type.
                DevExpress.Utils.DeserializationSettings.RegisterTrustedClass(GetType(Models.RelatorioCriticaOSView))
                MyBase.LoadLayoutFromXml(localstream, False)
            End Using
        End If
    End Sub
End Class
