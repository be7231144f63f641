Namespace Forms
Partial Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    Friend WithEvents LogoEmpresaGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents pictureBoxLogo As System.Windows.Forms.PictureBox
    Friend WithEvents btnAdicionarLogo As System.Windows.Forms.Button
    Friend WithEvents btnLimparLogo As System.Windows.Forms.Button
    Friend WithEvents GbLogoDanfe As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBoxLogoDanfe As System.Windows.Forms.PictureBox
    Friend WithEvents BtnAdicionarLogoDanfe As System.Windows.Forms.Button
    Friend WithEvents BtnLimparLogoDanfe As System.Windows.Forms.Button
    Friend WithEvents GroupConfiguracoes As System.Windows.Forms.GroupBox
    Friend WithEvents GroupConfiguracoes2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAssinarXmlConsulta As System.Windows.Forms.CheckBox
    Friend WithEvents chkUtilizaCertificadoDataValidade As System.Windows.Forms.CheckBox
    Friend WithEvents chkAssinarXmlCancelamento As System.Windows.Forms.CheckBox
    Friend WithEvents cbxSelecionarEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBoxLogoEmpresa As System.Windows.Forms.PictureBox
    Friend WithEvents btnCadastrarEmpresa As System.Windows.Forms.Button
    Friend WithEvents btnCancelarCadastro As System.Windows.Forms.Button
    Friend WithEvents gbxEmpresa As System.Windows.Forms.GroupBox
    Friend WithEvents txtDadosEmpresa As System.Windows.Forms.TextBox
    Friend WithEvents ChkValidaCertificadoVencido As System.Windows.Forms.CheckBox
    Friend WithEvents txtPastaXmls As System.Windows.Forms.TextBox
    Friend WithEvents btnProcuraPastaXml As System.Windows.Forms.Button
    Friend WithEvents lbPastaXml As System.Windows.Forms.Label
    Friend WithEvents BtnProcurarPastaPdf As System.Windows.Forms.Button
    Friend WithEvents TxtPastaPdfs As System.Windows.Forms.TextBox
    Friend WithEvents LbPastaPdfs As System.Windows.Forms.Label
    Friend WithEvents TabConfiguracoesEmail As System.Windows.Forms.TabPage
    Friend WithEvents btnTestarEnvioEmail As System.Windows.Forms.Button
    Friend WithEvents btnVisualizarConfiguracoesEmail As System.Windows.Forms.Button
    Friend WithEvents grbAcoesEnvioEmail As System.Windows.Forms.GroupBox
    Friend WithEvents cbxAcaoEnvioEmailPdfNfseNaoGerado As System.Windows.Forms.ComboBox
    Friend WithEvents lblAcaoEnvioEmailPdfNfseNaoGerado As System.Windows.Forms.Label
    Friend WithEvents cbxAcaoEnvioEmailBoletoNaoGerado As System.Windows.Forms.ComboBox
    Friend WithEvents lblAcaoEnvioEmailBoletoNaoGerado As System.Windows.Forms.Label
    Friend WithEvents cbxAcaoEnvioEmailEnderecoInvalido As System.Windows.Forms.ComboBox
    Friend WithEvents lblAcaoEnvioEmailEnderecoInvalido As System.Windows.Forms.Label
    Friend WithEvents GroupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkEnviarDocumentoFormatoDigital As System.Windows.Forms.CheckBox
    Friend WithEvents ChkMarcarImpressoEmailsEnviados As System.Windows.Forms.CheckBox
    Friend WithEvents chkNaoEnviarBoletoQuandoAgrupamentoFaturas As System.Windows.Forms.CheckBox
    Friend WithEvents chkConsideraEnvioBoletoCadClientes As System.Windows.Forms.CheckBox
    Friend WithEvents chkNaoEnviarEmailEmissaoNota As System.Windows.Forms.CheckBox
    Friend WithEvents cbxRpsNota As System.Windows.Forms.CheckBox
    Friend WithEvents chkUsaServidorEmail As System.Windows.Forms.CheckBox
    Friend WithEvents chkNaoExibirMensagemEspelhoNfse As System.Windows.Forms.CheckBox
    Friend WithEvents chkNaoEnviarCopiaEmail As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkNaoUtilizaMensagemLivrePadrao As System.Windows.Forms.CheckBox
    Friend WithEvents chkUtilizarRotinaEmailService As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnviarSomenteLinkNfse As System.Windows.Forms.CheckBox
    Friend WithEvents chkFiltrarPorRpsEmail As System.Windows.Forms.CheckBox
    Friend WithEvents TabEspecificoPrestadora As System.Windows.Forms.TabPage
    Friend WithEvents TabGerais As System.Windows.Forms.TabPage
    Friend WithEvents ChkListOperacoes As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChkExibirNfseComDuplicataLiquidada As System.Windows.Forms.CheckBox
    Friend WithEvents CbxFormaEnvioRelatorioGR As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents chkUtilizaLayoutEspelhoPadraoDevExpress As Windows.Forms.CheckBox
End Class
End Namespace
