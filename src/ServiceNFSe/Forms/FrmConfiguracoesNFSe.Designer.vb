Namespace Forms
Partial Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.AbreArquivoCertificado = New System.Windows.Forms.OpenFileDialog()
        Me.Legenda = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtNumeroLote = New TextBoxNumeros()
        Me.ChkUsaCodCompletoLc116 = New System.Windows.Forms.CheckBox()
        Me.chkEnviarInscricaoMunicipal = New System.Windows.Forms.CheckBox()
        Me.chkDadosGeraisLocalPrestacao = New System.Windows.Forms.CheckBox()
        Me.chkDadosGeraisTomador = New System.Windows.Forms.CheckBox()
        Me.chkPrefAcataEnderecoXml = New System.Windows.Forms.CheckBox()
        Me.ChkTributarNotaLocacaoMunicipioPrestador = New System.Windows.Forms.CheckBox()
        Me.TxtIdEntidade = New System.Windows.Forms.TextBox()
        Me.ChkSolicitarLiberacaoExclusaoLote = New System.Windows.Forms.CheckBox()
        Me.NumericIntervaloDataInicialFinal = New System.Windows.Forms.NumericUpDown()
        Me.NumericListaRpsGeradosMaisDeXDias = New System.Windows.Forms.NumericUpDown()
        Me.btnLocalizaPrestadora = New System.Windows.Forms.Button()
        Me.BtnEditarCodServico = New System.Windows.Forms.Button()
        Me.btnSincronizaTipoIssService = New System.Windows.Forms.Button()
        Me.BtnCadastroCodServico = New System.Windows.Forms.Button()
        Me.SelecionaDiretorio = New System.Windows.Forms.FolderBrowserDialog()
        Me.tabRelatorioNfse = New System.Windows.Forms.TabPage()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.pictureBoxPublicidadeBoleto = New System.Windows.Forms.PictureBox()
        Me.btnAddImagemPublicidade = New System.Windows.Forms.Button()
        Me.btnLimparImagemPublicidade = New System.Windows.Forms.Button()
        Me.GbLogoDanfe = New System.Windows.Forms.GroupBox()
        Me.PictureBoxLogoDanfe = New System.Windows.Forms.PictureBox()
        Me.BtnAdicionarLogoDanfe = New System.Windows.Forms.Button()
        Me.BtnLimparLogoDanfe = New System.Windows.Forms.Button()
        Me.LogoPrefeituraGroupBox = New System.Windows.Forms.GroupBox()
        Me.PictureBoxLogoPrefeitura = New System.Windows.Forms.PictureBox()
        Me.btnAdicionarLogoPrefeitura = New System.Windows.Forms.Button()
        Me.btnLimparLogoPrefeitura = New System.Windows.Forms.Button()
        Me.LogoEmpresaGroupBox = New System.Windows.Forms.GroupBox()
        Me.pictureBoxLogo = New System.Windows.Forms.PictureBox()
        Me.btnAdicionarLogo = New System.Windows.Forms.Button()
        Me.btnLimparLogo = New System.Windows.Forms.Button()
        Me.LayoutDevExpressGroupBox = New System.Windows.Forms.GroupBox()
        Me.btnVerificaLayout = New System.Windows.Forms.Button()
        Me.btnExcluirRelatorioDevExpress = New System.Windows.Forms.Button()
        Me.CbxModeloRelatorio = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btnExportarLayoutDevExpress = New System.Windows.Forms.Button()
        Me.btnImportarLayoutDevExpress = New System.Windows.Forms.Button()
        Me.btnNovoLayoutDevExpress = New System.Windows.Forms.Button()
        Me.btnVisualizarLayoutDevExpress = New System.Windows.Forms.Button()
        Me.btnEditarLayoutDevExpress = New System.Windows.Forms.Button()
        Me.chkUtilizarDevExpress = New System.Windows.Forms.CheckBox()
        Me.tabTributacao = New System.Windows.Forms.TabPage()
        Me.GroupConfiguracoes2 = New System.Windows.Forms.GroupBox()
        Me.ChkValidaCertificadoVencido = New System.Windows.Forms.CheckBox()
        Me.chkAssinarXmlConsulta = New System.Windows.Forms.CheckBox()
        Me.chkUtilizaCertificadoDataValidade = New System.Windows.Forms.CheckBox()
        Me.chkIncentivoCultural = New System.Windows.Forms.CheckBox()
        Me.chkAssinarXmlCancelamento = New System.Windows.Forms.CheckBox()
        Me.chkPrestadoraEnviaLoteContinuamente = New System.Windows.Forms.CheckBox()
        Me.chkUsaCertificado = New System.Windows.Forms.CheckBox()
        Me.BtnOlhoMagicoUsuario = New System.Windows.Forms.Button()
        Me.txtSenha = New System.Windows.Forms.TextBox()
        Me.lbUsuario = New System.Windows.Forms.Label()
        Me.txtUsuarioCnpj = New System.Windows.Forms.TextBox()
        Me.lbSenha = New System.Windows.Forms.Label()
        Me.GroupConfiguracoes = New System.Windows.Forms.GroupBox()
        Me.BtnProcurarPastaPdf = New System.Windows.Forms.Button()
        Me.TxtPastaPdfs = New System.Windows.Forms.TextBox()
        Me.LbPastaPdfs = New System.Windows.Forms.Label()
        Me.lbPastaXml = New System.Windows.Forms.Label()
        Me.txtPastaXmls = New System.Windows.Forms.TextBox()
        Me.btnProcuraPastaXml = New System.Windows.Forms.Button()
        Me.gbxEmpresa = New System.Windows.Forms.GroupBox()
        Me.txtDadosEmpresa = New System.Windows.Forms.TextBox()
        Me.PictureBoxLogoEmpresa = New System.Windows.Forms.PictureBox()
        Me.lbNaturezaOperacao = New System.Windows.Forms.Label()
        Me.cbxNaturezaOperacao = New System.Windows.Forms.ComboBox()
        Me.btnAtualizarURLWebService = New System.Windows.Forms.Button()
        Me.cbxPrestadora = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbxCampoIdentificadorSimplesNacional = New System.Windows.Forms.ComboBox()
        Me.txtUrlAutenticidade = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtUrlWebService = New System.Windows.Forms.TextBox()
        Me.lbRegimeTributarioEspecial = New System.Windows.Forms.Label()
        Me.lbSerieRps = New System.Windows.Forms.Label()
        Me.cbxTipoRPS = New System.Windows.Forms.ComboBox()
        Me.lbUltimoLote = New System.Windows.Forms.Label()
        Me.lbUrlAutenticidade = New System.Windows.Forms.Label()
        Me.lbCodServico = New System.Windows.Forms.Label()
        Me.lbUrlWebService = New System.Windows.Forms.Label()
        Me.cbxCodItemListaServico = New System.Windows.Forms.ComboBox()
        Me.chkProducao = New System.Windows.Forms.CheckBox()
        Me.LblQuantRps = New System.Windows.Forms.Label()
        Me.cbxRegimeTributacao = New System.Windows.Forms.ComboBox()
        Me.lbTipoRps = New System.Windows.Forms.Label()
        Me.lbVersaoLayout = New System.Windows.Forms.Label()
        Me.txtSerieRPS = New System.Windows.Forms.TextBox()
        Me.cbxVersaoLayout = New System.Windows.Forms.ComboBox()
        Me.txtQuantRps = New TextBoxNumeros()
        Me.gbxServicosAtividades = New System.Windows.Forms.GroupBox()
        Me.btnEditarCodigoTributacao = New System.Windows.Forms.Button()
        Me.GridCodigosTributacao = New System.Windows.Forms.DataGridView()
        Me.btnExcluirCodigoTributacao = New System.Windows.Forms.Button()
        Me.btnNovoCodigoTributacao = New System.Windows.Forms.Button()
        Me.lbChave = New System.Windows.Forms.Label()
        Me.txtChave = New System.Windows.Forms.TextBox()
        Me.tabControl = New System.Windows.Forms.TabControl()
        Me.TabGerais = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ChkExibirNfseComDuplicataLiquidada = New System.Windows.Forms.CheckBox()
        Me.ChkListOperacoes = New System.Windows.Forms.CheckedListBox()
        Me.gbxReciboLocacao = New System.Windows.Forms.GroupBox()
        Me.ChkAlterarNomenclaturaParaNotaCobranca = New System.Windows.Forms.CheckBox()
        Me.TxtDescricaoReciboLocacao = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cbxLayoutEnvio = New System.Windows.Forms.ComboBox()
        Me.lblLayoutEnvio = New System.Windows.Forms.Label()
        Me.chkImprimirNumeroRpsRecibo = New System.Windows.Forms.CheckBox()
        Me.chkUsaNumeroReciboService = New System.Windows.Forms.CheckBox()
        Me.Diversos = New System.Windows.Forms.GroupBox()
        Me.CbxFormaEnvioRelatorioGR = New System.Windows.Forms.ComboBox()
        Me.txtQtdeConsultas = New System.Windows.Forms.TextBox()
        Me.lbQtdeConsultas = New System.Windows.Forms.Label()
        Me.chkZerarBaseIss = New System.Windows.Forms.CheckBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.LblFormaEnvioTagEmail = New System.Windows.Forms.Label()
        Me.chkUtilizaLayoutEspelhoPadraoDevExpress = New System.Windows.Forms.CheckBox()
        Me.CbxFormaEnvioTagEmail = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LblFormaEnvioNumeroEndereco = New System.Windows.Forms.Label()
        Me.ChkUtilizarDataEmissaoRpsAtual = New System.Windows.Forms.CheckBox()
        Me.CbxFormaEnvioNumeroEndereco = New System.Windows.Forms.ComboBox()
        Me.ChkVisualizarNfseUrlAutenticidade = New System.Windows.Forms.CheckBox()
        Me.LblNomenclaturaDosArquivos = New System.Windows.Forms.Label()
        Me.CbxNomenclaturaDosArquivos = New System.Windows.Forms.ComboBox()
        Me.LblIntervaloDataInicialFinal = New System.Windows.Forms.Label()
        Me.ChkValidarArquivoXmlAntesTransmissao = New System.Windows.Forms.CheckBox()
        Me.chkConciliaLote = New System.Windows.Forms.CheckBox()
        Me.chkExibirNfseNavegador = New System.Windows.Forms.CheckBox()
        Me.chkUtilizaQuantidadeServicosAdicionaisCliente = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.BtnOlhoMagicoProxy = New System.Windows.Forms.Button()
        Me.txtProxy = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtSenhaProxy = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtDominio = New System.Windows.Forms.TextBox()
        Me.txtUsuarioProxy = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtPorta = New System.Windows.Forms.TextBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.chkNaoEnviarServicosZeradosXml = New System.Windows.Forms.CheckBox()
        Me.chkAliquotaISSZerada = New System.Windows.Forms.CheckBox()
        Me.chkPermiteBaseIssZerada = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.ChkNaoUtilizarApiDeOlhoNoImposto = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarFormaPagamento = New System.Windows.Forms.CheckBox()
        Me.ChkDetalharRetencaoISSTextoNota = New System.Windows.Forms.CheckBox()
        Me.chkUtilizaCampoTextoNotaFiscalServicosAdicionais = New System.Windows.Forms.CheckBox()
        Me.chkQuebrarLinhasDiscriminacaoServicos = New System.Windows.Forms.CheckBox()
        Me.chkExibeVencimentoNota = New System.Windows.Forms.CheckBox()
        Me.chkSepararServicos = New System.Windows.Forms.CheckBox()
        Me.chkTransparenciaDetalhada = New System.Windows.Forms.CheckBox()
        Me.chkDetalhaServicosAdicionais = New System.Windows.Forms.CheckBox()
        Me.TabConfiguracoesEmail = New System.Windows.Forms.TabPage()
        Me.BtnFiltrosWhats = New System.Windows.Forms.Button()
        Me.BtnFiltrosEmail = New System.Windows.Forms.Button()
        Me.btnTestarEnvioEmail = New System.Windows.Forms.Button()
        Me.btnVisualizarConfiguracoesEmail = New System.Windows.Forms.Button()
        Me.grbAcoesEnvioEmail = New System.Windows.Forms.GroupBox()
        Me.cbxAcaoEnvioEmailPdfNfseNaoGerado = New System.Windows.Forms.ComboBox()
        Me.lblAcaoEnvioEmailPdfNfseNaoGerado = New System.Windows.Forms.Label()
        Me.cbxAcaoEnvioEmailBoletoNaoGerado = New System.Windows.Forms.ComboBox()
        Me.lblAcaoEnvioEmailBoletoNaoGerado = New System.Windows.Forms.Label()
        Me.cbxAcaoEnvioEmailEnderecoInvalido = New System.Windows.Forms.ComboBox()
        Me.lblAcaoEnvioEmailEnderecoInvalido = New System.Windows.Forms.Label()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.ChkEnviarDocumentoFormatoDigital = New System.Windows.Forms.CheckBox()
        Me.ChkMarcarImpressoEmailsEnviados = New System.Windows.Forms.CheckBox()
        Me.chkNaoEnviarBoletoQuandoAgrupamentoFaturas = New System.Windows.Forms.CheckBox()
        Me.chkConsideraEnvioBoletoCadClientes = New System.Windows.Forms.CheckBox()
        Me.chkNaoEnviarEmailEmissaoNota = New System.Windows.Forms.CheckBox()
        Me.cbxRpsNota = New System.Windows.Forms.CheckBox()
        Me.chkUsaServidorEmail = New System.Windows.Forms.CheckBox()
        Me.chkNaoExibirMensagemEspelhoNfse = New System.Windows.Forms.CheckBox()
        Me.chkNaoEnviarCopiaEmail = New System.Windows.Forms.CheckBox()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.ChkNaoUtilizaMensagemLivrePadrao = New System.Windows.Forms.CheckBox()
        Me.chkUtilizarRotinaEmailService = New System.Windows.Forms.CheckBox()
        Me.chkEnviarSomenteLinkNfse = New System.Windows.Forms.CheckBox()
        Me.chkFiltrarPorRpsEmail = New System.Windows.Forms.CheckBox()
        Me.TabEspecificoPrestadora = New System.Windows.Forms.TabPage()
        Me.FlpEspecificoPrestadora = New System.Windows.Forms.FlowLayoutPanel()
        Me.ChkSempreEnviarValorIss = New System.Windows.Forms.CheckBox()
        Me.chkUtilizaDataMovimentoParaEmissao = New System.Windows.Forms.CheckBox()
        Me.chkVoltarNumeracaoLoteNaExclusao = New System.Windows.Forms.CheckBox()
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarAliquotaIssNoXml = New System.Windows.Forms.CheckBox()
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador = New System.Windows.Forms.CheckBox()
        Me.ChkExibeInstrucaoNormativaRFBInss = New System.Windows.Forms.CheckBox()
        Me.chkUtilizaLayoutBetha202 = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarValorLiquidoObservacaoNota = New System.Windows.Forms.CheckBox()
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada = New System.Windows.Forms.CheckBox()
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet = New System.Windows.Forms.CheckBox()
        Me.ChkNaoUtilizarValidacaoOptanteSimples = New System.Windows.Forms.CheckBox()
        Me.chkEnviarIdentificacaoRPSnoXML = New System.Windows.Forms.CheckBox()
        Me.ChkExibirDuplicatasDiscriminacaoServicos = New System.Windows.Forms.CheckBox()
        Me.chkExibirValoresDiscriminacaoServicos = New System.Windows.Forms.CheckBox()
        Me.chkUtilizaAliquotaQuatroCasas = New System.Windows.Forms.CheckBox()
        Me.chkInformaAliquotaISSEmValorPercentual = New System.Windows.Forms.CheckBox()
        Me.ChkEnviaInscricaoEstadual = New System.Windows.Forms.CheckBox()
        Me.chkInfiscEnviaTagCobranca = New System.Windows.Forms.CheckBox()
        Me.ChkSempreEnviarMensagemRetencaoISS = New System.Windows.Forms.CheckBox()
        Me.chkEnviaCSTConfigurada = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarValorNotaTagFatura = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarApenasServicosAdicionais = New System.Windows.Forms.CheckBox()
        Me.chkEnviarTagFatura = New System.Windows.Forms.CheckBox()
        Me.ChkSeparaServicosAgrupados = New System.Windows.Forms.CheckBox()
        Me.ChkExportaServicoPrestadoIssNet = New System.Windows.Forms.CheckBox()
        Me.ChkRegimeISSHomologado = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarTextoDadosRPS = New System.Windows.Forms.CheckBox()
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarAliquotaISSGeracaoLote = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarAliquotaIssComoPadrao = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarIE = New System.Windows.Forms.CheckBox()
        Me.ChkUtilizaRpsPrefeituraParaCancelamento = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarServicoDescricaoItemNota = New System.Windows.Forms.CheckBox()
        Me.ChkNaoInformarIMCancelamento = New System.Windows.Forms.CheckBox()
        Me.gbxSerieAutorizada = New System.Windows.Forms.GroupBox()
        Me.TxtSerieAutorizada = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.gbxIdEntidade = New System.Windows.Forms.GroupBox()
        Me.LblIdEntidade = New System.Windows.Forms.Label()
        Me.GbxRegApTribSN = New System.Windows.Forms.GroupBox()
        Me.lblRegApTribSN = New System.Windows.Forms.Label()
        Me.CbxRegApTribSN = New System.Windows.Forms.ComboBox()
        Me.GbxDataAdesaoSN = New System.Windows.Forms.GroupBox()
        Me.dtpDataAdesaoSimplesNacional = New System.Windows.Forms.DateTimePicker()
        Me.lblDataAdesaoSimplesNacional = New System.Windows.Forms.Label()
        Me.GbxAliquotaSN = New System.Windows.Forms.GroupBox()
        Me.txtAliquotaSimplesNacional = New System.Windows.Forms.NumericUpDown()
        Me.lblAliquotaSimplesNacional = New System.Windows.Forms.Label()
        Me.GbxReceitaBruta = New System.Windows.Forms.GroupBox()
        Me.txtReceitaBrutaPrefeitura = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GbxAnexo = New System.Windows.Forms.GroupBox()
        Me.txtAnexoPrefeitura = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GbxDataInicioAtividade = New System.Windows.Forms.GroupBox()
        Me.dtDataInicioAtividadesPrefeitura = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GbxTokenAcesso = New System.Windows.Forms.GroupBox()
        Me.TxtD2tiTokenEmissaoNFSe = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GbxChaveAutenticacao = New System.Windows.Forms.GroupBox()
        Me.txtChaveAutenticacao = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GbxCnpjRemetente = New System.Windows.Forms.GroupBox()
        Me.TxtCnpjRemetenteDsf = New System.Windows.Forms.MaskedTextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GbxModeloDoc = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.CbxModeloDocumentoExportaIssNet = New System.Windows.Forms.ComboBox()
        Me.GbxTipoEnquadramento = New System.Windows.Forms.GroupBox()
        Me.LblTipoEnquadramento = New System.Windows.Forms.Label()
        Me.CbxTipoEnquadramento = New System.Windows.Forms.ComboBox()
        Me.GbxTipoRecolhimentoIss = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.CbxTipoRecolhimentoISS = New System.Windows.Forms.ComboBox()
        Me.GbxCasasDecimaisAliquota = New System.Windows.Forms.GroupBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.CbxAliquotaEtheriumtech = New System.Windows.Forms.ComboBox()
        Me.pnlChave = New System.Windows.Forms.Panel()
        Me.btnCadastrarEmpresa = New System.Windows.Forms.Button()
        Me.btnCancelarCadastro = New System.Windows.Forms.Button()
        Me.cbxSelecionarEmpresa = New System.Windows.Forms.ComboBox()
        Me.lbEmpresa = New System.Windows.Forms.Label()
        Me.pnlBotoesAcoes = New System.Windows.Forms.Panel()
        Me.BtnEliminar = New System.Windows.Forms.Button()
        Me.BtnCancelar = New System.Windows.Forms.Button()
        Me.BtnGravar = New System.Windows.Forms.Button()
        Me.lbOperacao = New System.Windows.Forms.Label()
        Me.StsBarraStatus = New System.Windows.Forms.StatusStrip()
        Me.TsLblInformacoes = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ImgsOlhoMagico = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1.SuspendLayout()
        CType(Me.NumericIntervaloDataInicialFinal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericListaRpsGeradosMaisDeXDias, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRelatorioNfse.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        CType(Me.pictureBoxPublicidadeBoleto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GbLogoDanfe.SuspendLayout()
        CType(Me.PictureBoxLogoDanfe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LogoPrefeituraGroupBox.SuspendLayout()
        CType(Me.PictureBoxLogoPrefeitura, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LogoEmpresaGroupBox.SuspendLayout()
        CType(Me.pictureBoxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutDevExpressGroupBox.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.tabTributacao.SuspendLayout()
        Me.GroupConfiguracoes2.SuspendLayout()
        Me.GroupConfiguracoes.SuspendLayout()
        Me.gbxEmpresa.SuspendLayout()
        CType(Me.PictureBoxLogoEmpresa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxServicosAtividades.SuspendLayout()
        CType(Me.GridCodigosTributacao, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabControl.SuspendLayout()
        Me.TabGerais.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.gbxReciboLocacao.SuspendLayout()
        Me.Diversos.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.TabConfiguracoesEmail.SuspendLayout()
        Me.grbAcoesEnvioEmail.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.TabEspecificoPrestadora.SuspendLayout()
        Me.FlpEspecificoPrestadora.SuspendLayout()
        Me.gbxSerieAutorizada.SuspendLayout()
        Me.gbxIdEntidade.SuspendLayout()
        Me.GbxRegApTribSN.SuspendLayout()
        Me.GbxDataAdesaoSN.SuspendLayout()
        Me.GbxAliquotaSN.SuspendLayout()
        CType(Me.txtAliquotaSimplesNacional, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GbxReceitaBruta.SuspendLayout()
        CType(Me.txtReceitaBrutaPrefeitura, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GbxAnexo.SuspendLayout()
        Me.GbxDataInicioAtividade.SuspendLayout()
        Me.GbxTokenAcesso.SuspendLayout()
        Me.GbxChaveAutenticacao.SuspendLayout()
        Me.GbxCnpjRemetente.SuspendLayout()
        Me.GbxModeloDoc.SuspendLayout()
        Me.GbxTipoEnquadramento.SuspendLayout()
        Me.GbxTipoRecolhimentoIss.SuspendLayout()
        Me.GbxCasasDecimaisAliquota.SuspendLayout()
        Me.pnlChave.SuspendLayout()
        Me.pnlBotoesAcoes.SuspendLayout()
        Me.StsBarraStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(11, 149)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(30, 13)
        Me.Label32.TabIndex = 194
        Me.Label32.Text = "CEP:"
        '
        'ComboBox2
        '
        Me.ComboBox2.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.ComboBox2.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.IntegralHeight = False
        Me.ComboBox2.ItemHeight = 13
        Me.ComboBox2.Location = New System.Drawing.Point(663, 123)
        Me.ComboBox2.MaxDropDownItems = 10
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(55, 21)
        Me.ComboBox2.TabIndex = 193
        Me.ComboBox2.Tag = "2"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(609, 126)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(48, 13)
        Me.Label33.TabIndex = 192
        Me.Label33.Text = "Estado:"
        '
        'TextBox9
        '
        Me.TextBox9.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBox9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox9.Location = New System.Drawing.Point(481, 123)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(123, 21)
        Me.TextBox9.TabIndex = 191
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(417, 126)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(63, 13)
        Me.Label34.TabIndex = 190
        Me.Label34.Text = "Município:"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(11, 126)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(44, 13)
        Me.Label35.TabIndex = 188
        Me.Label35.Text = "Bairro:"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(11, 104)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(62, 13)
        Me.Label36.TabIndex = 186
        Me.Label36.Text = "Endereço:"
        '
        'ComboBox3
        '
        Me.ComboBox3.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.ComboBox3.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox3.FormattingEnabled = True
        Me.ComboBox3.IntegralHeight = False
        Me.ComboBox3.ItemHeight = 13
        Me.ComboBox3.Location = New System.Drawing.Point(370, 190)
        Me.ComboBox3.MaxDropDownItems = 10
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(131, 21)
        Me.ComboBox3.TabIndex = 162
        Me.ComboBox3.Tag = "2"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(285, 193)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(56, 13)
        Me.Label37.TabIndex = 161
        Me.Label37.Text = "Unidade:"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(11, 193)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(93, 13)
        Me.Label38.TabIndex = 159
        Me.Label38.Text = "Percentual ISS:"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(417, 149)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(59, 13)
        Me.Label39.TabIndex = 155
        Me.Label39.Text = "Telefone:"
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(549, 170)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(65, 13)
        Me.Label40.TabIndex = 151
        Me.Label40.Text = "Cód. CNAE:"
        '
        'ComboBox4
        '
        Me.ComboBox4.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.ComboBox4.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox4.FormattingEnabled = True
        Me.ComboBox4.IntegralHeight = False
        Me.ComboBox4.ItemHeight = 13
        Me.ComboBox4.Location = New System.Drawing.Point(370, 168)
        Me.ComboBox4.MaxDropDownItems = 10
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(131, 21)
        Me.ComboBox4.TabIndex = 150
        Me.ComboBox4.Tag = "2"
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(285, 171)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(81, 13)
        Me.Label41.TabIndex = 149
        Me.Label41.Text = "Situação ISS:"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(11, 171)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(118, 13)
        Me.Label42.TabIndex = 147
        Me.Label42.Text = "Inscrição Municipal:"
        '
        'Label43
        '
        Me.Label43.Location = New System.Drawing.Point(0, 0)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(100, 23)
        Me.Label43.TabIndex = 0
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(11, 59)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(82, 13)
        Me.Label44.TabIndex = 137
        Me.Label44.Text = "Responsável:"
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(271, 82)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(113, 13)
        Me.Label45.TabIndex = 135
        Me.Label45.Text = "Inscrição Estadual:"
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(11, 82)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(37, 13)
        Me.Label46.TabIndex = 133
        Me.Label46.Text = "CNPJ:"
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(11, 36)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(93, 13)
        Me.Label47.TabIndex = 98
        Me.Label47.Text = "Nome Fantasia:"
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(11, 14)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(81, 13)
        Me.Label48.TabIndex = 97
        Me.Label48.Text = "Razão Social:"
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.ForeColor = System.Drawing.Color.MediumBlue
        Me.Label49.Location = New System.Drawing.Point(211, 193)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(18, 13)
        Me.Label49.TabIndex = 197
        Me.Label49.Text = "%"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.CheckBox2)
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(14, 210)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(487, 50)
        Me.GroupBox1.TabIndex = 163
        Me.GroupBox1.TabStop = False
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(157, 21)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(124, 17)
        Me.CheckBox1.TabIndex = 1
        Me.CheckBox1.Text = "Simples Federal ?"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox2.Location = New System.Drawing.Point(10, 21)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(130, 17)
        Me.CheckBox2.TabIndex = 0
        Me.CheckBox2.Text = "Simples Estadual ?"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'AbreArquivoCertificado
        '
        Me.AbreArquivoCertificado.Filter = "Certificados (*.Pfx,*.Cer)|*.Pfx;*.Cer"
        Me.AbreArquivoCertificado.Title = "Localize o Arquivo do Certificado"
        '
        'Legenda
        '
        Me.Legenda.AutoPopDelay = 10000
        Me.Legenda.InitialDelay = 500
        Me.Legenda.IsBalloon = True
        Me.Legenda.ReshowDelay = 100
        Me.Legenda.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.Legenda.ToolTipTitle = "Informação!"
        '
        'txtNumeroLote
        '
        Me.txtNumeroLote.AcceptsTab = True
        Me.txtNumeroLote.BackColor = System.Drawing.SystemColors.Window
        Me.txtNumeroLote.Cursor = System.Windows.Forms.Cursors.Hand
        Me.txtNumeroLote.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtNumeroLote.Location = New System.Drawing.Point(353, 201)
        Me.txtNumeroLote.MaxLength = 18
        Me.txtNumeroLote.Name = "txtNumeroLote"
        Me.txtNumeroLote.QuantidadeDeNúmeros = 15
        Me.txtNumeroLote.Size = New System.Drawing.Size(151, 22)
        Me.txtNumeroLote.TabIndex = 5
        Me.txtNumeroLote.TabStop = False
        Me.Legenda.SetToolTip(Me.txtNumeroLote, "Nº do Lote da Empresa.")
        Me.txtNumeroLote.UtilizarMáscara = False
        '
        'ChkUsaCodCompletoLc116
        '
        Me.ChkUsaCodCompletoLc116.AutoSize = True
        Me.ChkUsaCodCompletoLc116.Enabled = False
        Me.ChkUsaCodCompletoLc116.Location = New System.Drawing.Point(3, 99)
        Me.ChkUsaCodCompletoLc116.Name = "ChkUsaCodCompletoLc116"
        Me.ChkUsaCodCompletoLc116.Size = New System.Drawing.Size(181, 18)
        Me.ChkUsaCodCompletoLc116.TabIndex = 14
        Me.ChkUsaCodCompletoLc116.Text = "Código Completo (LC 116/2003)"
        Me.Legenda.SetToolTip(Me.ChkUsaCodCompletoLc116, "Indica se o código da LC116/2003 será gerado no XML no formato completo ou não. E" &
        "x.: 1102 (completo) ou 11 (incompleto)")
        Me.ChkUsaCodCompletoLc116.UseVisualStyleBackColor = True
        Me.ChkUsaCodCompletoLc116.Visible = False
        '
        'chkEnviarInscricaoMunicipal
        '
        Me.chkEnviarInscricaoMunicipal.AutoSize = True
        Me.chkEnviarInscricaoMunicipal.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkEnviarInscricaoMunicipal.Enabled = False
        Me.chkEnviarInscricaoMunicipal.Location = New System.Drawing.Point(3, 147)
        Me.chkEnviarInscricaoMunicipal.Name = "chkEnviarInscricaoMunicipal"
        Me.chkEnviarInscricaoMunicipal.Size = New System.Drawing.Size(194, 18)
        Me.chkEnviarInscricaoMunicipal.TabIndex = 26
        Me.chkEnviarInscricaoMunicipal.Text = "Enviar Inscrição Municipal no XML"
        Me.Legenda.SetToolTip(Me.chkEnviarInscricaoMunicipal, "Ao marcar esta opção, o endereço do tomador será preenchido com endereço informad" &
        "o nos dados gerais")
        Me.chkEnviarInscricaoMunicipal.UseVisualStyleBackColor = True
        Me.chkEnviarInscricaoMunicipal.Visible = False
        '
        'chkDadosGeraisLocalPrestacao
        '
        Me.chkDadosGeraisLocalPrestacao.AutoSize = True
        Me.chkDadosGeraisLocalPrestacao.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDadosGeraisLocalPrestacao.Enabled = False
        Me.chkDadosGeraisLocalPrestacao.Location = New System.Drawing.Point(3, 171)
        Me.chkDadosGeraisLocalPrestacao.Name = "chkDadosGeraisLocalPrestacao"
        Me.chkDadosGeraisLocalPrestacao.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkDadosGeraisLocalPrestacao.Size = New System.Drawing.Size(260, 18)
        Me.chkDadosGeraisLocalPrestacao.TabIndex = 7
        Me.chkDadosGeraisLocalPrestacao.Text = "Priorizar dados gerais para o Local de Prestação"
        Me.Legenda.SetToolTip(Me.chkDadosGeraisLocalPrestacao, "Ao marcar esta opção, o local de prestação será preenchido com endereço informado" &
        " nos dados gerais")
        Me.chkDadosGeraisLocalPrestacao.UseVisualStyleBackColor = True
        Me.chkDadosGeraisLocalPrestacao.Visible = False
        '
        'chkDadosGeraisTomador
        '
        Me.chkDadosGeraisTomador.AutoSize = True
        Me.chkDadosGeraisTomador.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkDadosGeraisTomador.Enabled = False
        Me.chkDadosGeraisTomador.Location = New System.Drawing.Point(3, 221)
        Me.chkDadosGeraisTomador.Name = "chkDadosGeraisTomador"
        Me.chkDadosGeraisTomador.Size = New System.Drawing.Size(212, 18)
        Me.chkDadosGeraisTomador.TabIndex = 6
        Me.chkDadosGeraisTomador.Text = "Priorizar dados gerais para o Tomador"
        Me.Legenda.SetToolTip(Me.chkDadosGeraisTomador, "Ao marcar esta opção, o endereço do tomador será preenchido com endereço informad" &
        "o nos dados gerais")
        Me.chkDadosGeraisTomador.UseVisualStyleBackColor = True
        Me.chkDadosGeraisTomador.Visible = False
        '
        'chkPrefAcataEnderecoXml
        '
        Me.chkPrefAcataEnderecoXml.AutoSize = True
        Me.chkPrefAcataEnderecoXml.Enabled = False
        Me.chkPrefAcataEnderecoXml.Location = New System.Drawing.Point(3, 295)
        Me.chkPrefAcataEnderecoXml.Name = "chkPrefAcataEnderecoXml"
        Me.chkPrefAcataEnderecoXml.Size = New System.Drawing.Size(194, 18)
        Me.chkPrefAcataEnderecoXml.TabIndex = 39
        Me.chkPrefAcataEnderecoXml.Text = "Prefeitura Acata Endereço do XML"
        Me.Legenda.SetToolTip(Me.chkPrefAcataEnderecoXml, "Ao marcar está opção, a Prefeitura passará acatar o endereço do tomador informado" &
        " no XML de Envio." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "OBS.: Recurso sujeito a disponibilidade do municíp" &
        "io!")
        Me.chkPrefAcataEnderecoXml.UseVisualStyleBackColor = True
        Me.chkPrefAcataEnderecoXml.Visible = False
        '
        'ChkTributarNotaLocacaoMunicipioPrestador
        '
        Me.ChkTributarNotaLocacaoMunicipioPrestador.AutoSize = True
        Me.ChkTributarNotaLocacaoMunicipioPrestador.Enabled = False
        Me.ChkTributarNotaLocacaoMunicipioPrestador.Location = New System.Drawing.Point(465, 267)
        Me.ChkTributarNotaLocacaoMunicipioPrestador.Name = "ChkTributarNotaLocacaoMunicipioPrestador"
        Me.ChkTributarNotaLocacaoMunicipioPrestador.Size = New System.Drawing.Size(284, 18)
        Me.ChkTributarNotaLocacaoMunicipioPrestador.TabIndex = 60
        Me.ChkTributarNotaLocacaoMunicipioPrestador.Text = "Tributar Notas de Locação no município do prestador"
        Me.Legenda.SetToolTip(Me.ChkTributarNotaLocacaoMunicipioPrestador, "Quando este parâmetro estiver marcado e o Código de Serviço for 3010, o municípi" &
        "o de incidência será o do prestador.")
        Me.ChkTributarNotaLocacaoMunicipioPrestador.UseVisualStyleBackColor = True
        Me.ChkTributarNotaLocacaoMunicipioPrestador.Visible = False
        '
        'TxtIdEntidade
        '
        Me.TxtIdEntidade.Location = New System.Drawing.Point(73, 17)
        Me.TxtIdEntidade.MaxLength = 10
        Me.TxtIdEntidade.Name = "TxtIdEntidade"
        Me.TxtIdEntidade.Size = New System.Drawing.Size(69, 22)
        Me.TxtIdEntidade.TabIndex = 3
        Me.Legenda.SetToolTip(Me.TxtIdEntidade, "Este código é encontrado ao acessar o portal da prefeitura, ficando no canto supe" &
        "rior da tela, ao lado do nome e da logo do município.")
        '
        'ChkSolicitarLiberacaoExclusaoLote
        '
        Me.ChkSolicitarLiberacaoExclusaoLote.AutoSize = True
        Me.ChkSolicitarLiberacaoExclusaoLote.Location = New System.Drawing.Point(6, 91)
        Me.ChkSolicitarLiberacaoExclusaoLote.Name = "ChkSolicitarLiberacaoExclusaoLote"
        Me.ChkSolicitarLiberacaoExclusaoLote.Size = New System.Drawing.Size(190, 18)
        Me.ChkSolicitarLiberacaoExclusaoLote.TabIndex = 3
        Me.ChkSolicitarLiberacaoExclusaoLote.Text = "Exigir liberação para excluir lotes"
        Me.Legenda.SetToolTip(Me.ChkSolicitarLiberacaoExclusaoLote, "Determina se será solicitado a liberação gerencial quando houver tentativa de exc" &
        "lusão em lotes com status ""Não Processado"" ou ""Enviado"".")
        Me.ChkSolicitarLiberacaoExclusaoLote.UseVisualStyleBackColor = True
        '
        'NumericIntervaloDataInicialFinal
        '
        Me.NumericIntervaloDataInicialFinal.Location = New System.Drawing.Point(186, 198)
        Me.NumericIntervaloDataInicialFinal.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.NumericIntervaloDataInicialFinal.Name = "NumericIntervaloDataInicialFinal"
        Me.NumericIntervaloDataInicialFinal.Size = New System.Drawing.Size(35, 22)
        Me.NumericIntervaloDataInicialFinal.TabIndex = 13
        Me.Legenda.SetToolTip(Me.NumericIntervaloDataInicialFinal, "Telas com essa funcionalidade implementada:  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FrmPrincipal -> Tela de en" &
        "vio das notas")
        '
        'NumericListaRpsGeradosMaisDeXDias
        '
        Me.NumericListaRpsGeradosMaisDeXDias.Location = New System.Drawing.Point(186, 226)
        Me.NumericListaRpsGeradosMaisDeXDias.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.NumericListaRpsGeradosMaisDeXDias.Name = "NumericListaRpsGeradosMaisDeXDias"
        Me.NumericListaRpsGeradosMaisDeXDias.Size = New System.Drawing.Size(35, 22)
        Me.NumericListaRpsGeradosMaisDeXDias.TabIndex = 20
        Me.Legenda.SetToolTip(Me.NumericListaRpsGeradosMaisDeXDias, "Telas com essa funcionalidade implementada:  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FrmPrincipal -> Tela de en" &
        "vio das notas")
        '
        'btnLocalizaPrestadora
        '
        Me.btnLocalizaPrestadora.BackColor = System.Drawing.Color.Transparent
        Me.btnLocalizaPrestadora.Image = My.Resources.Resources.Icon_Sync
        Me.btnLocalizaPrestadora.Location = New System.Drawing.Point(647, 33)
        Me.btnLocalizaPrestadora.Name = "btnLocalizaPrestadora"
        Me.btnLocalizaPrestadora.Size = New System.Drawing.Size(28, 23)
        Me.btnLocalizaPrestadora.TabIndex = 30
        Me.Legenda.SetToolTip(Me.btnLocalizaPrestadora, "Este botão localiza a Prestadora por IBGE." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.btnLocalizaPrestadora.UseVisualStyleBackColor = False
        '
        'BtnEditarCodServico
        '
        Me.BtnEditarCodServico.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.BtnEditarCodServico.Image = My.Resources.Resources.Icon_Edit
        Me.BtnEditarCodServico.Location = New System.Drawing.Point(613, 157)
        Me.BtnEditarCodServico.Name = "BtnEditarCodServico"
        Me.BtnEditarCodServico.Size = New System.Drawing.Size(28, 25)
        Me.BtnEditarCodServico.TabIndex = 31
        Me.Legenda.SetToolTip(Me.BtnEditarCodServico, "Edição de código de serviço da Lei Complementar 116." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.BtnEditarCodServico.UseVisualStyleBackColor = True
        '
        'btnSincronizaTipoIssService
        '
        Me.btnSincronizaTipoIssService.Image = My.Resources.Resources.Icon_Sync
        Me.btnSincronizaTipoIssService.Location = New System.Drawing.Point(647, 75)
        Me.btnSincronizaTipoIssService.Name = "btnSincronizaTipoIssService"
        Me.btnSincronizaTipoIssService.Size = New System.Drawing.Size(28, 23)
        Me.btnSincronizaTipoIssService.TabIndex = 29
        Me.Legenda.SetToolTip(Me.btnSincronizaTipoIssService, "Este botão sincroniza as informações do campo Tipo ISS do Service" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "com as informaçõ" &
        "es do campo Natureza da Operação do Service NFS-e." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.btnSincronizaTipoIssService.UseVisualStyleBackColor = True
        '
        'BtnCadastroCodServico
        '
        Me.BtnCadastroCodServico.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.BtnCadastroCodServico.Image = My.Resources.Resources.Icon_Add
        Me.BtnCadastroCodServico.Location = New System.Drawing.Point(647, 157)
        Me.BtnCadastroCodServico.Name = "BtnCadastroCodServico"
        Me.BtnCadastroCodServico.Size = New System.Drawing.Size(28, 25)
        Me.BtnCadastroCodServico.TabIndex = 30
        Me.Legenda.SetToolTip(Me.BtnCadastroCodServico, "Cadastro de código de serviço da Lei Complementar 116." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.BtnCadastroCodServico.UseVisualStyleBackColor = True
        '
        'tabRelatorioNfse
        '
        Me.tabRelatorioNfse.Controls.Add(Me.GroupBox9)
        Me.tabRelatorioNfse.Controls.Add(Me.GbLogoDanfe)
        Me.tabRelatorioNfse.Controls.Add(Me.LogoPrefeituraGroupBox)
        Me.tabRelatorioNfse.Controls.Add(Me.LogoEmpresaGroupBox)
        Me.tabRelatorioNfse.Controls.Add(Me.LayoutDevExpressGroupBox)
        Me.tabRelatorioNfse.Controls.Add(Me.chkUtilizarDevExpress)
        Me.tabRelatorioNfse.Location = New System.Drawing.Point(4, 23)
        Me.tabRelatorioNfse.Name = "tabRelatorioNfse"
        Me.tabRelatorioNfse.Padding = New System.Windows.Forms.Padding(3)
        Me.tabRelatorioNfse.Size = New System.Drawing.Size(996, 539)
        Me.tabRelatorioNfse.TabIndex = 5
        Me.tabRelatorioNfse.Text = "DevExpress/Imagens"
        Me.tabRelatorioNfse.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.pictureBoxPublicidadeBoleto)
        Me.GroupBox9.Controls.Add(Me.btnAddImagemPublicidade)
        Me.GroupBox9.Controls.Add(Me.btnLimparImagemPublicidade)
        Me.GroupBox9.Location = New System.Drawing.Point(12, 222)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(978, 311)
        Me.GroupBox9.TabIndex = 5
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Imagem de Publicidade nos Boletos"
        '
        'pictureBoxPublicidadeBoleto
        '
        Me.pictureBoxPublicidadeBoleto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pictureBoxPublicidadeBoleto.Location = New System.Drawing.Point(6, 21)
        Me.pictureBoxPublicidadeBoleto.Name = "pictureBoxPublicidadeBoleto"
        Me.pictureBoxPublicidadeBoleto.Size = New System.Drawing.Size(966, 247)
        Me.pictureBoxPublicidadeBoleto.TabIndex = 0
        Me.pictureBoxPublicidadeBoleto.TabStop = False
        '
        'btnAddImagemPublicidade
        '
        Me.btnAddImagemPublicidade.Location = New System.Drawing.Point(816, 274)
        Me.btnAddImagemPublicidade.Name = "btnAddImagemPublicidade"
        Me.btnAddImagemPublicidade.Size = New System.Drawing.Size(75, 23)
        Me.btnAddImagemPublicidade.TabIndex = 0
        Me.btnAddImagemPublicidade.Text = "Adicionar"
        Me.btnAddImagemPublicidade.UseVisualStyleBackColor = True
        '
        'btnLimparImagemPublicidade
        '
        Me.btnLimparImagemPublicidade.Location = New System.Drawing.Point(897, 274)
        Me.btnLimparImagemPublicidade.Name = "btnLimparImagemPublicidade"
        Me.btnLimparImagemPublicidade.Size = New System.Drawing.Size(75, 23)
        Me.btnLimparImagemPublicidade.TabIndex = 1
        Me.btnLimparImagemPublicidade.Text = "Limpar"
        Me.btnLimparImagemPublicidade.UseVisualStyleBackColor = True
        '
        'GbLogoDanfe
        '
        Me.GbLogoDanfe.Controls.Add(Me.PictureBoxLogoDanfe)
        Me.GbLogoDanfe.Controls.Add(Me.BtnAdicionarLogoDanfe)
        Me.GbLogoDanfe.Controls.Add(Me.BtnLimparLogoDanfe)
        Me.GbLogoDanfe.Location = New System.Drawing.Point(814, 6)
        Me.GbLogoDanfe.Name = "GbLogoDanfe"
        Me.GbLogoDanfe.Size = New System.Drawing.Size(176, 210)
        Me.GbLogoDanfe.TabIndex = 4
        Me.GbLogoDanfe.TabStop = False
        Me.GbLogoDanfe.Text = "Logo Danfe"
        '
        'PictureBoxLogoDanfe
        '
        Me.PictureBoxLogoDanfe.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxLogoDanfe.Location = New System.Drawing.Point(11, 16)
        Me.PictureBoxLogoDanfe.Name = "PictureBoxLogoDanfe"
        Me.PictureBoxLogoDanfe.Size = New System.Drawing.Size(156, 156)
        Me.PictureBoxLogoDanfe.TabIndex = 0
        Me.PictureBoxLogoDanfe.TabStop = False
        '
        'BtnAdicionarLogoDanfe
        '
        Me.BtnAdicionarLogoDanfe.Location = New System.Drawing.Point(11, 178)
        Me.BtnAdicionarLogoDanfe.Name = "BtnAdicionarLogoDanfe"
        Me.BtnAdicionarLogoDanfe.Size = New System.Drawing.Size(75, 23)
        Me.BtnAdicionarLogoDanfe.TabIndex = 0
        Me.BtnAdicionarLogoDanfe.Text = "Adicionar"
        Me.BtnAdicionarLogoDanfe.UseVisualStyleBackColor = True
        '
        'BtnLimparLogoDanfe
        '
        Me.BtnLimparLogoDanfe.Location = New System.Drawing.Point(92, 178)
        Me.BtnLimparLogoDanfe.Name = "BtnLimparLogoDanfe"
        Me.BtnLimparLogoDanfe.Size = New System.Drawing.Size(75, 23)
        Me.BtnLimparLogoDanfe.TabIndex = 1
        Me.BtnLimparLogoDanfe.Text = "Limpar"
        Me.BtnLimparLogoDanfe.UseVisualStyleBackColor = True
        '
        'LogoPrefeituraGroupBox
        '
        Me.LogoPrefeituraGroupBox.Controls.Add(Me.PictureBoxLogoPrefeitura)
        Me.LogoPrefeituraGroupBox.Controls.Add(Me.btnAdicionarLogoPrefeitura)
        Me.LogoPrefeituraGroupBox.Controls.Add(Me.btnLimparLogoPrefeitura)
        Me.LogoPrefeituraGroupBox.Location = New System.Drawing.Point(632, 6)
        Me.LogoPrefeituraGroupBox.Name = "LogoPrefeituraGroupBox"
        Me.LogoPrefeituraGroupBox.Size = New System.Drawing.Size(176, 210)
        Me.LogoPrefeituraGroupBox.TabIndex = 3
        Me.LogoPrefeituraGroupBox.TabStop = False
        Me.LogoPrefeituraGroupBox.Text = "Logo Prefeitura"
        '
        'PictureBoxLogoPrefeitura
        '
        Me.PictureBoxLogoPrefeitura.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxLogoPrefeitura.Location = New System.Drawing.Point(10, 16)
        Me.PictureBoxLogoPrefeitura.Name = "PictureBoxLogoPrefeitura"
        Me.PictureBoxLogoPrefeitura.Size = New System.Drawing.Size(156, 156)
        Me.PictureBoxLogoPrefeitura.TabIndex = 0
        Me.PictureBoxLogoPrefeitura.TabStop = False
        '
        'btnAdicionarLogoPrefeitura
        '
        Me.btnAdicionarLogoPrefeitura.Location = New System.Drawing.Point(10, 178)
        Me.btnAdicionarLogoPrefeitura.Name = "btnAdicionarLogoPrefeitura"
        Me.btnAdicionarLogoPrefeitura.Size = New System.Drawing.Size(75, 23)
        Me.btnAdicionarLogoPrefeitura.TabIndex = 0
        Me.btnAdicionarLogoPrefeitura.Text = "Adicionar"
        Me.btnAdicionarLogoPrefeitura.UseVisualStyleBackColor = True
        '
        'btnLimparLogoPrefeitura
        '
        Me.btnLimparLogoPrefeitura.Location = New System.Drawing.Point(91, 178)
        Me.btnLimparLogoPrefeitura.Name = "btnLimparLogoPrefeitura"
        Me.btnLimparLogoPrefeitura.Size = New System.Drawing.Size(75, 23)
        Me.btnLimparLogoPrefeitura.TabIndex = 1
        Me.btnLimparLogoPrefeitura.Text = "Limpar"
        Me.btnLimparLogoPrefeitura.UseVisualStyleBackColor = True
        '
        'LogoEmpresaGroupBox
        '
        Me.LogoEmpresaGroupBox.Controls.Add(Me.pictureBoxLogo)
        Me.LogoEmpresaGroupBox.Controls.Add(Me.btnAdicionarLogo)
        Me.LogoEmpresaGroupBox.Controls.Add(Me.btnLimparLogo)
        Me.LogoEmpresaGroupBox.Location = New System.Drawing.Point(450, 6)
        Me.LogoEmpresaGroupBox.Name = "LogoEmpresaGroupBox"
        Me.LogoEmpresaGroupBox.Size = New System.Drawing.Size(176, 210)
        Me.LogoEmpresaGroupBox.TabIndex = 2
        Me.LogoEmpresaGroupBox.TabStop = False
        Me.LogoEmpresaGroupBox.Text = "Logo Empresa"
        '
        'pictureBoxLogo
        '
        Me.pictureBoxLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pictureBoxLogo.Location = New System.Drawing.Point(10, 16)
        Me.pictureBoxLogo.Name = "pictureBoxLogo"
        Me.pictureBoxLogo.Size = New System.Drawing.Size(156, 156)
        Me.pictureBoxLogo.TabIndex = 0
        Me.pictureBoxLogo.TabStop = False
        '
        'btnAdicionarLogo
        '
        Me.btnAdicionarLogo.Location = New System.Drawing.Point(10, 178)
        Me.btnAdicionarLogo.Name = "btnAdicionarLogo"
        Me.btnAdicionarLogo.Size = New System.Drawing.Size(75, 23)
        Me.btnAdicionarLogo.TabIndex = 0
        Me.btnAdicionarLogo.Text = "Adicionar"
        Me.btnAdicionarLogo.UseVisualStyleBackColor = True
        '
        'btnLimparLogo
        '
        Me.btnLimparLogo.Location = New System.Drawing.Point(91, 178)
        Me.btnLimparLogo.Name = "btnLimparLogo"
        Me.btnLimparLogo.Size = New System.Drawing.Size(75, 23)
        Me.btnLimparLogo.TabIndex = 1
        Me.btnLimparLogo.Text = "Limpar"
        Me.btnLimparLogo.UseVisualStyleBackColor = True
        '
        'LayoutDevExpressGroupBox
        '
        Me.LayoutDevExpressGroupBox.Controls.Add(Me.btnVerificaLayout)
        Me.LayoutDevExpressGroupBox.Controls.Add(Me.btnExcluirRelatorioDevExpress)
        Me.LayoutDevExpressGroupBox.Controls.Add(Me.CbxModeloRelatorio)
        Me.LayoutDevExpressGroupBox.Controls.Add(Me.GroupBox4)
        Me.LayoutDevExpressGroupBox.Controls.Add(Me.btnNovoLayoutDevExpress)
        Me.LayoutDevExpressGroupBox.Controls.Add(Me.btnVisualizarLayoutDevExpress)
        Me.LayoutDevExpressGroupBox.Controls.Add(Me.btnEditarLayoutDevExpress)
        Me.LayoutDevExpressGroupBox.Location = New System.Drawing.Point(6, 30)
        Me.LayoutDevExpressGroupBox.Name = "LayoutDevExpressGroupBox"
        Me.LayoutDevExpressGroupBox.Size = New System.Drawing.Size(438, 186)
        Me.LayoutDevExpressGroupBox.TabIndex = 1
        Me.LayoutDevExpressGroupBox.TabStop = False
        Me.LayoutDevExpressGroupBox.Text = "Layout DevExpress"
        '
        'btnVerificaLayout
        '
        Me.btnVerificaLayout.Location = New System.Drawing.Point(54, 137)
        Me.btnVerificaLayout.Name = "btnVerificaLayout"
        Me.btnVerificaLayout.Size = New System.Drawing.Size(330, 23)
        Me.btnVerificaLayout.TabIndex = 6
        Me.btnVerificaLayout.Text = "Verificar Disponibilidade de Layout Online"
        Me.btnVerificaLayout.UseVisualStyleBackColor = True
        '
        'btnExcluirRelatorioDevExpress
        '
        Me.btnExcluirRelatorioDevExpress.Image = My.Resources.Resources.Icon_Cancel
        Me.btnExcluirRelatorioDevExpress.Location = New System.Drawing.Point(405, 18)
        Me.btnExcluirRelatorioDevExpress.Name = "btnExcluirRelatorioDevExpress"
        Me.btnExcluirRelatorioDevExpress.Size = New System.Drawing.Size(27, 24)
        Me.btnExcluirRelatorioDevExpress.TabIndex = 5
        Me.btnExcluirRelatorioDevExpress.UseVisualStyleBackColor = True
        '
        'CbxModeloRelatorio
        '
        Me.CbxModeloRelatorio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxModeloRelatorio.FormattingEnabled = True
        Me.CbxModeloRelatorio.Location = New System.Drawing.Point(6, 19)
        Me.CbxModeloRelatorio.Name = "CbxModeloRelatorio"
        Me.CbxModeloRelatorio.Size = New System.Drawing.Size(393, 22)
        Me.CbxModeloRelatorio.TabIndex = 4
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.btnExportarLayoutDevExpress)
        Me.GroupBox4.Controls.Add(Me.btnImportarLayoutDevExpress)
        Me.GroupBox4.Location = New System.Drawing.Point(54, 75)
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
    End Sub

End Class
End Namespace
