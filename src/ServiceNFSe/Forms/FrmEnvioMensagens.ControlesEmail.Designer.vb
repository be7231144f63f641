Namespace Forms
    Partial Class FrmEnvioMensagens
        Inherits System.Windows.Forms.Form

        Friend WithEvents StsBarraStatus As StatusStrip
        Friend WithEvents gbxEmpresa As GroupBox
        Friend WithEvents CboEmpresas As ComboBox
        Friend WithEvents Label4 As Label
        Friend WithEvents GbxFiltros3 As GroupBox
        Friend WithEvents ChkUsaEmailDadosGerais As CheckBox
        Friend WithEvents ChkUsaEmailEnderecoNota As CheckBox
        Friend WithEvents ChkUsaEmailCobrancaCliente As CheckBox
        Friend WithEvents ChkEnviarArquivoXml As CheckBox
        Friend WithEvents ChkManterArquivos As CheckBox
        Friend WithEvents ChkEnviarReciboLocacao As CheckBox
        Friend WithEvents BtnFiltrar As Button
        Friend WithEvents ChkListarDocumentosEnviados As CheckBox
        Friend WithEvents TxtCodCliente As TextBox
        Friend WithEvents Cliente As Label
        Friend WithEvents LblSerie As Label
        Friend WithEvents TxtSerie As TextBox
        Friend WithEvents TxtNumeroFinal As TextBoxNumeros
        Friend WithEvents lbNotaFinal As Label
        Friend WithEvents TxtNumeroInicial As TextBoxNumeros
        Friend WithEvents lbNotaInicial As Label
        Friend WithEvents CboOpcaoFiltroNumeracao As ComboBox
        Friend WithEvents TxtDataFinal As BetterEditBox.BetterDateTimePicker
        Friend WithEvents lbDataFinal As Label
        Friend WithEvents TxtDataInicial As BetterEditBox.BetterDateTimePicker
        Friend WithEvents lbDataInicial As Label
        Friend WithEvents CboOpcaoFiltroData As ComboBox
        Friend WithEvents PnlDados As Panel
        Friend WithEvents DgvDados As DataGridView
        Friend WithEvents BtnInverterSelecao As Button
        Friend WithEvents BtnDeselecionarTodos As Button
        Friend WithEvents BtnSelecionarTodos As Button
        Friend WithEvents PnlBotoes As Panel
        Friend WithEvents gbMensagem As GroupBox
        Friend WithEvents rtMensagem As RichTextBox
        Friend WithEvents BtnExecutar As Button
        Friend WithEvents BwkFiltrarDocumentos As System.ComponentModel.BackgroundWorker
        Friend WithEvents BwkEnviarEmails As System.ComponentModel.BackgroundWorker
        Friend WithEvents CboBoleto As ComboBox
        Friend WithEvents Label2 As Label
        Friend WithEvents CboModelo As ComboBox
        Friend WithEvents Ação As Label
        Friend WithEvents Label1 As Label
        Friend WithEvents CboAcao As ComboBox
        Friend WithEvents CboProcesso As ComboBox
        Friend WithEvents Label5 As Label
        Friend WithEvents ToolTip1 As ToolTip
        Friend WithEvents BtnAbrirDiretorioXML As Button
        Friend WithEvents BtnAbrirDiretorioPDF As Button
        Friend WithEvents TxtEnderecoEmail As DataGridViewTextBoxColumn
        Friend WithEvents TsLblInformacoes As ToolStripStatusLabel
        Friend WithEvents ChkListarDocumentosCancelados As CheckBox
        Friend WithEvents BtnAtribuirEmailEnviado As Button
        Friend WithEvents lbSelecionados As Label
    End Class
End Namespace
