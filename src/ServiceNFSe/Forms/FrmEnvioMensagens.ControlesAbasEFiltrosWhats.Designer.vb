Namespace Forms
Partial Class FrmEnvioMensagens
    Inherits System.Windows.Forms.Form

    Friend WithEvents lbListados As Label
    Friend WithEvents TabControl As TabControl
    Friend WithEvents TabPageEmail As TabPage
    Friend WithEvents TabPageWhats As TabPage
    Friend WithEvents ChkUsaContatoDadosGerais As CheckBox
    Friend WithEvents GbxFiltros As GroupBox
    Friend WithEvents GbxFiltros2 As GroupBox
    Friend WithEvents rdbNumero As RadioButton
    Friend WithEvents rdbData As RadioButton
    Friend WithEvents flpFiltrarPor As FlowLayoutPanel
    Friend WithEvents GbxUtilizarData As GroupBox
    Friend WithEvents GbxUtilizarNumero As GroupBox
    Friend WithEvents lblFiltrarPor As Label
    Friend WithEvents btnCadastrarModelo As Button
    Friend WithEvents btnEditarModelo As Button
    Friend WithEvents GbxFiltrosWhats As GroupBox
    Friend WithEvents btnCadastrarModeloWhats As Button
    Friend WithEvents btnEditarModeloWhats As Button
    Friend WithEvents CboBoletoWhats As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CboModeloWhats As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents CboProcessoWhats As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents GbxFiltros2Whats As GroupBox
    Friend WithEvents Label9 As Label
    Friend WithEvents rdbNumeroWhats As RadioButton
    Friend WithEvents ChkListarDocumentosCanceladosWhats As CheckBox
    Friend WithEvents ChkListarDocumentosEnviadosWhats As CheckBox
    Friend WithEvents rdbDataWhats As RadioButton
    Friend WithEvents TxtCodClienteWhats As TextBox
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents GbxUtilizarDataWhats As GroupBox
    Friend WithEvents TxtDataFinalWhats As BetterEditBox.BetterDateTimePicker
    Friend WithEvents CboOpcaoFiltroDataWhats As ComboBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents TxtDataInicialWhats As BetterEditBox.BetterDateTimePicker
    Friend WithEvents GbxUtilizarNumeroWhats As GroupBox
    Friend WithEvents Label12 As Label
    Friend WithEvents CboOpcaoFiltroNumeracaoWhats As ComboBox
    Friend WithEvents Label13 As Label
    Friend WithEvents TxtNumeroInicialWhats As TextBoxNumeros
    Friend WithEvents TxtNumeroFinalWhats As TextBoxNumeros
    Friend WithEvents Label14 As Label
    Friend WithEvents TxtSerieWhats As TextBox
    Friend WithEvents LblSerieWhats As Label
    Friend WithEvents GbxFiltros3Whats As GroupBox
    Friend WithEvents ChkManterArquivosWhats As CheckBox
    Friend WithEvents ChkEnviarArquivoXmlWhats As CheckBox
    Friend WithEvents ChkEnviarReciboLocacaoWhats As CheckBox
    Friend WithEvents BtnAtribuirWhatsEnviado As Button
    Friend WithEvents lbSelecionadosWhats As System.Windows.Forms.Label
    Friend WithEvents BtnInverterSelecaoWhats As System.Windows.Forms.Button
    Friend WithEvents BtnDeselecionarTodosWhats As System.Windows.Forms.Button
    Friend WithEvents BtnSelecionarTodosWhats As System.Windows.Forms.Button
    Friend WithEvents lbListadosWhats As System.Windows.Forms.Label
    Friend WithEvents PnlDadosWhats As Panel
End Class
End Namespace
