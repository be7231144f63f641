Namespace Forms
Partial Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    Friend WithEvents cbxRegimeTributacao As System.Windows.Forms.ComboBox
    Friend WithEvents chkProducao As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncentivoCultural As System.Windows.Forms.CheckBox
    Friend WithEvents cbxTipoRPS As System.Windows.Forms.ComboBox
    Friend WithEvents cbxCodItemListaServico As System.Windows.Forms.ComboBox
    Friend WithEvents lbSerieRps As Label
    Friend WithEvents tabControl As TabControl
    Friend WithEvents pnlChave As Panel
    Friend WithEvents txtChave As TextBox
    Friend WithEvents lbChave As Label
    Friend WithEvents cbxPrestadora As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents lbEmpresa As Label
    Friend WithEvents pnlBotoesAcoes As Panel
    Friend WithEvents BtnEliminar As Button
    Friend WithEvents BtnCancelar As Button
    Friend WithEvents BtnGravar As Button
    Friend WithEvents lbOperacao As Label
    Friend WithEvents btnNovoCodigoTributacao As Button
    Friend WithEvents btnExcluirCodigoTributacao As Button
    Friend WithEvents GridCodigosTributacao As DataGridView
    Friend WithEvents btnEditarCodigoTributacao As Button
    Friend WithEvents btnSincronizaTipoIssService As Button
    Friend WithEvents cbxCampoIdentificadorSimplesNacional As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents StsBarraStatus As StatusStrip
    Friend WithEvents TsLblInformacoes As ToolStripStatusLabel
    Friend WithEvents btnAtualizarURLWebService As Button
    Friend WithEvents chkPrestadoraEnviaLoteContinuamente As CheckBox
    Friend WithEvents CbxModeloRelatorio As ComboBox
    Friend WithEvents btnExcluirRelatorioDevExpress As Button
    Friend WithEvents BtnCadastroCodServico As Button
    Friend WithEvents BtnExibirSenhaCertificadoShow As Button
    Friend WithEvents BtnExibirSenhaCertificadoHide As Button
    Friend WithEvents BtnExibirSenhaHide As Button
    Friend WithEvents BtnExibirSenhaShow As Button
    Friend WithEvents BtnExibirSenhaProxyShow As Button
    Friend WithEvents BtnExibirSenhaProxyHide As Button
    Friend WithEvents BtnOlhoMagicoUsuario As Button
    Friend WithEvents ImgsOlhoMagico As ImageList
    Friend WithEvents BtnEditarCodServico As Button
    Friend WithEvents btnLocalizaPrestadora As Button
    Friend WithEvents btnVerificaLayout As Button
    Friend WithEvents LogoPrefeituraGroupBox As GroupBox
    Friend WithEvents PictureBoxLogoPrefeitura As PictureBox
    Friend WithEvents btnAdicionarLogoPrefeitura As Button
    Friend WithEvents btnLimparLogoPrefeitura As Button
End Class
End Namespace
