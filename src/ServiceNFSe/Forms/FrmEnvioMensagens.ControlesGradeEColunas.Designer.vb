Namespace Forms
Partial Class FrmEnvioMensagens
    Inherits System.Windows.Forms.Form

    Friend WithEvents DgvDadosWhats As DataGridView
    Friend WithEvents Panel2 As Panel
    Friend WithEvents BtnAbrirDiretorioXMLWhats As Button
    Friend WithEvents BtnAbrirDiretorioPDFWhats As Button
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents rtMensagemWhats As RichTextBox
    Friend WithEvents BtnExecutarWhats As Button
    Friend WithEvents BtnFiltrarWhats As Button
    Friend WithEvents btnAtivarModelo As Button
    Friend WithEvents btnAtivarModeloWhats As Button
    Friend WithEvents ChkSelecionadoWhats As DataGridViewCheckBoxColumn
    Friend WithEvents ImgSituacaoWhats As DataGridViewImageColumn
    Friend WithEvents DataHoraProcessoWhats As DataGridViewTextBoxColumn
    Friend WithEvents TxtCodigoClienteWhats As DataGridViewTextBoxColumn
    Friend WithEvents TxtNomeClienteWhats As DataGridViewTextBoxColumn
    Friend WithEvents TxtParaWhats As DataGridViewTextBoxColumn
    Friend WithEvents TxtNumeroLoteWhats As DataGridViewTextBoxColumn
    Friend WithEvents TxtNumeroRPSWhats As DataGridViewTextBoxColumn
    Friend WithEvents TxtNumeroNFSeWhats As DataGridViewTextBoxColumn
    Friend WithEvents TxtNumeroReciboLocacaoWhats As DataGridViewTextBoxColumn
    Friend WithEvents ImgXMLEnviadoWhats As DataGridViewImageColumn
    Friend WithEvents ImgNFSeEnviadaWhats As DataGridViewImageColumn
    Friend WithEvents ImgBoletoEnviadoWhats As DataGridViewImageColumn
    Friend WithEvents ImgReciboLocacaoEnviadoWhats As DataGridViewImageColumn
    Friend WithEvents ImgDanfeEnviadaWhats As DataGridViewImageColumn
    Friend WithEvents ImgDanfceEnviadaWhats As DataGridViewImageColumn
    Friend WithEvents TxtCCWhats As DataGridViewTextBoxColumn
    Friend WithEvents TxtCCOWhats As DataGridViewTextBoxColumn
    Friend WithEvents txtDataEmissaoDuplicataWhats As DataGridViewTextBoxColumn
    Friend WithEvents txtChaveSigmaWhats As DataGridViewTextBoxColumn
    Friend WithEvents ChkListarSomenteComEntradaConfirmada As CheckBox
    Friend WithEvents ChkListarSomenteComEntradaConfirmadaWhats As CheckBox
    Friend WithEvents ChkUsaContatoDadosCobranca As CheckBox
    Friend WithEvents CboTipoEnvioBoleto As ComboBox
    Friend WithEvents lblTipoEnvioBoleto As Label
    Friend WithEvents CboTipoEnvioBoletoWhats As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents ChkSelecionado As DataGridViewCheckBoxColumn
    Friend WithEvents ImgSituacao As DataGridViewImageColumn
    Friend WithEvents DataHoraProcesso As DataGridViewTextBoxColumn
    Friend WithEvents TxtCodigoCliente As DataGridViewTextBoxColumn
    Friend WithEvents TxtNomeCliente As DataGridViewTextBoxColumn
    Friend WithEvents TxtPara As DataGridViewTextBoxColumn
    Friend WithEvents TxtNumeroLote As DataGridViewTextBoxColumn
    Friend WithEvents TxtNumeroRPS As DataGridViewTextBoxColumn
    Friend WithEvents TxtNumeroNFSe As DataGridViewTextBoxColumn
    Friend WithEvents TxtNumeroReciboLocacao As DataGridViewTextBoxColumn
    Friend WithEvents ImgXMLEnviado As DataGridViewImageColumn
    Friend WithEvents ImgNFSeEnviada As DataGridViewImageColumn
    Friend WithEvents ImgBoletoEnviado As DataGridViewImageColumn
    Friend WithEvents ImgReciboLocacaoEnviado As DataGridViewImageColumn
    Friend WithEvents ImgDanfeEnviada As DataGridViewImageColumn
    Friend WithEvents ImgDanfceEnviada As DataGridViewImageColumn
    Friend WithEvents TxtCC As DataGridViewTextBoxColumn
    Friend WithEvents TxtCCO As DataGridViewTextBoxColumn
    Friend WithEvents txtDataEmissaoDuplicata As DataGridViewTextBoxColumn
    Friend WithEvents txtChaveSigma As DataGridViewTextBoxColumn
End Class
End Namespace
