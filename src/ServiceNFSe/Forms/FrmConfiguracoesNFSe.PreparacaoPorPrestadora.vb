' Sets up the NFSe settings form for one issuing provider. It parses the provider name into
' vPrestadora and fills the provider-dependent and general combo boxes. It then resets values,
' labels and check boxes to defaults, and enables, disables, relabels or pre-fills controls
' according to the provider group the Select Case matches. Any branch that shows a provider-only
' option clears _ocultaEspecificoPrestadora, and at the end TabEspecificoPrestadora is removed or
' re-added based on that flag. The main combos are enabled at the end only when they hold items,
' so a branch that drops a combo's DataSource also leaves it disabled.
Imports System.Windows.Forms
Imports BetterEditBox.WinForms.TextBox
Imports ServiceNFSe.Util
Imports ServiceNFSe.Forms
Imports ServiceNFSe.Integracoes
Imports Inside.Service.Commons.Entidades.Enumeradores
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.ServiceModel
Imports DevExpress.XtraEditors

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the form state for nomePrestadora each time it is called. Because it blanks the
    ''' entered values below, anything loaded into these fields before the call is lost, so saved
    ''' settings have to be put back afterwards.
    ''' </summary>
    Private Sub PrepararFormularioPorPrestadora(nomePrestadora As String)
        ' Enum.Parse is case-sensitive and throws ArgumentException when nomePrestadora matches no
        ' Prestadora member. This assignment has to come first, because every loader and every
        ' branch below reads vPrestadora.
        vPrestadora = DirectCast([Enum].Parse(GetType(Prestadora), nomePrestadora), Prestadora)

        'CARREGA OS PARAMETROS COM NATURZA OP, REGIME TIBUTACAO E TIPO RPS ESPECIFICO PELA PRETADORA
        CarregarComboBoxPorPRESTADORA(cbxNaturezaOperacao)
        ' The four CarregarComboBoxPorPRESTADORA calls fill lists that depend on the provider just
        ' parsed. The CarregarComboBoxParametros calls that follow fill the general option lists
        ' for every provider.
        CarregarComboBoxPorPRESTADORA(cbxRegimeTributacao)
        CarregarComboBoxPorPRESTADORA(cbxTipoRPS)
        CarregarComboBoxPorPRESTADORA(cbxCodItemListaServico)
        CarregarComboBoxParametros(cbxAcaoEnvioEmailEnderecoInvalido)
        CarregarComboBoxParametros(cbxLayoutEnvio)
        CarregarComboBoxParametros(cbxAcaoEnvioEmailBoletoNaoGerado)
        CarregarComboBoxParametros(cbxAcaoEnvioEmailPdfNfseNaoGerado)
        CarregarComboBoxParametros(cbxCampoIdentificadorSimplesNacional)
        CarregarComboBoxParametros(CbxRegApTribSN)
        CarregarComboBoxParametros(CbxFormaEnvioTagEmail)
        CarregarComboBoxParametros(CbxFormaEnvioNumeroEndereco)
        CarregarComboBoxParametros(CbxFormaEnvioRelatorioGR)
        CarregarComboBoxParametros(CbxNomenclaturaDosArquivos)

        ' The operations list is loaded here and then disabled further down with the other resets,
        ' so it starts filled but not editable.
        CarregarCheckedListBoxParametros(chkListOperacoes)

        ' Only Porto Alegre gets the document-model combo filled. Its selection is still reset
        ' below for every provider, so for others it stays empty.
        If vPrestadora = Prestadora.PORTO_ALEGRE Then
            CarregarComboBoxPorPRESTADORA(CbxModeloDocumentoExportaIssNet)
        End If

        tabControl.Enabled = True
        ' Labels are put back to their default wording on every call because several branches
        ' below rename them (DSF, LINHARES, SOFTPLAN, SAATRI, ATENDE_NET, EL in Nova Venecia).
        ' Without this reset, a previous provider's wording would carry over to the next one.
        lbNaturezaOperacao.Text = "Natureza da Op. (Padrão):"
        lbRegimeTributarioEspecial.Text = "Regime Especial Tributação:"
        lbTipoRps.Text = "Tipo de Rps:"
        lbCodServico.Text = "Código Serviço (Padrão):"
        lbSerieRps.Text = "Série do Rps:"
        lbUsuario.Text = "Usuário:"
        Label6.Text = "Chave de Autenticação:"
        ' The combos were just loaded, so their selections are cleared here to show no default
        ' choice. Branches such as DSF or LINHARES then pick "RPS" explicitly.
        cbxNaturezaOperacao.SelectedIndex = -1
        cbxRegimeTributacao.SelectedIndex = -1
        cbxTipoRPS.SelectedIndex = -1
        cbxCodItemListaServico.SelectedIndex = -1
        CbxModeloDocumentoExportaIssNet.SelectedIndex = -1
        ' The text boxes and check boxes are blanked or unchecked as a common baseline. Each Case
        ' below only turns on or pre-fills what its providers need.
        txtSerieRPS.Text = String.Empty
        txtQuantRps.Text = String.Empty
        chkIncentivoCultural.Checked = False
        cbxVersaoLayout.SelectedIndex = -1
        txtUrlWebService.Text = String.Empty
        txtUrlAutenticidade.Text = String.Empty
        chkProducao.Checked = False
        txtUsuarioCnpj.Text = String.Empty
        txtSenha.Text = String.Empty
        chkUsaCertificado.Checked = False
        chkExibeVencimentoNota.Checked = False
        chkSepararServicos.Checked = False
        chkAliquotaISSZerada.Checked = False
        chkConciliaLote.Checked = False
        chkListOperacoes.Enabled = False
        cbxRpsNota.Checked = False
        chkUsaServidorEmail.Checked = False
        chkAssinarXmlConsulta.Checked = False
        chkTransparenciaDetalhada.Checked = False
        chkAssinarXmlCancelamento.Checked = False
        chkConsideraEnvioBoletoCadClientes.Checked = False
        chkUsaNumeroReciboService.Checked = False
        ChkAlterarNomenclaturaParaNotaCobranca.Checked = False
        chkImprimirNumeroRpsRecibo.Checked = False
        chkNaoEnviarBoletoQuandoAgrupamentoFaturas.Checked = False
        chkEnviarTagFatura.Checked = False
        ChkEnviaInscricaoEstadual.Checked = False
        ' The consultation count starts at "0" rather than empty. All other numeric fields above
        ' start blank.
        txtQtdeConsultas.Text = "0"
        TxtDescricaoReciboLocacao.Text = String.Empty

        'GERAL
        'VERIFICAR REGRAS DA PRETADORA ENVIAR LOTE

        LblQuantRps.Enabled = Not ParametrosNFSE.UtilizaEnvioRPSUnico(vPrestadora)
        txtQuantRps.Enabled = LblQuantRps.Enabled
        txtQuantRps.Text = "1"

        ' Continuous lot sending is offered to every provider except TECNOS. GOVERNA turns it off
        ' again inside its own branch.
        chkPrestadoraEnviaLoteContinuamente.Enabled = Not vPrestadora = Prestadora.TECNOS
        chkPrestadoraEnviaLoteContinuamente.Checked = False

        ' When _utilizaBucket is True, the XML and PDF folder fields and their browse buttons are
        ' shown but read-only, and their text is left untouched. Otherwise they are editable and
        ' emptied so the user picks new folders.
        If _utilizaBucket Then
            lbPastaXml.Visible = True
            lbPastaXml.Enabled = False
            txtPastaXmls.Visible = True
            txtPastaXmls.Enabled = False
            btnProcuraPastaXml.Visible = True
            btnProcuraPastaXml.Enabled = False

            LbPastaPdfs.Visible = True
            LbPastaPdfs.Enabled = False
            TxtPastaPdfs.Visible = True
            TxtPastaPdfs.Enabled = False
            BtnProcurarPastaPdf.Visible = True
            BtnProcurarPastaPdf.Enabled = False
        Else
            lbPastaXml.Visible = True
            lbPastaXml.Enabled = True
            txtPastaXmls.Visible = True
            txtPastaXmls.Enabled = True
            txtPastaXmls.Text = String.Empty
            btnProcuraPastaXml.Visible = True
            btnProcuraPastaXml.Enabled = True

            LbPastaPdfs.Visible = True
            LbPastaPdfs.Enabled = True
            TxtPastaPdfs.Visible = True
            TxtPastaPdfs.Enabled = True
            TxtPastaPdfs.Text = String.Empty
            BtnProcurarPastaPdf.Visible = True
            BtnProcurarPastaPdf.Enabled = True
        End If

        ' Both arms of this If give True, so the check box ends up enabled for every provider,
        ' GOIANIA included.
        chkNaoEnviarEmailEmissaoNota.Enabled = If(vPrestadora = Prestadora.GOIANIA, True, True)

        ' Porto Alegre shows the document-model group and the ISSNet export option, and marks the
        ' provider-specific tab as needed.
        If vPrestadora = Prestadora.PORTO_ALEGRE Then
            _ocultaEspecificoPrestadora = False

            GbxModeloDoc.Enabled = True
            GbxModeloDoc.Visible = True
            ChkExportaServicoPrestadoIssNet.Enabled = True
            ChkExportaServicoPrestadoIssNet.Visible = True
        End If

        ' The ISS-retention detail option is enabled only for the providers named in this chain
        ' and disabled for all others. It is only enabled here; its Visible state is not set.
        ChkDetalharRetencaoISSTextoNota.Enabled = vPrestadora = Prestadora.DIRETRIZ_XML OrElse
                                                  vPrestadora = Prestadora.RLZ_INFORMATICA OrElse
                                                  vPrestadora = Prestadora.NFSD OrElse
                                                  vPrestadora = Prestadora.VILAVELHA_WS OrElse
                                                  vPrestadora = Prestadora.GOV_DIGITAL OrElse
                                                  vPrestadora = Prestadora.SIAPNET_WS OrElse
                                                  vPrestadora = Prestadora.SEPRORGS OrElse
                                                  vPrestadora = Prestadora.WEB_GOVERNO OrElse
                                                  vPrestadora = Prestadora.MODERNIZACAO_PUBLICA OrElse
                                                  vPrestadora = Prestadora.EL OrElse
                                                  vPrestadora = Prestadora.SMARAPD OrElse
                                                  vPrestadora = Prestadora.SIAPNET OrElse
                                                  vPrestadora = Prestadora.EISSNFE OrElse
                                                  vPrestadora = Prestadora.GIAP OrElse
                                                  vPrestadora = Prestadora.TINUS OrElse
                                                  vPrestadora = Prestadora.SIAPSISTEMAS OrElse
                                                  vPrestadora = Prestadora.SUPERNOVA OrElse
                                                  vPrestadora = Prestadora.ELOTECH_WS

        ' These provider-only check boxes are unchecked on every call. Only their Enabled and
        ' Visible states are set by the branches that use them.
        ChkSolicitarLiberacaoExclusaoLote.Checked = False

        ChkEnviarApenasServicosAdicionais.Checked = False

        ChkRegimeISSHomologado.Checked = False

        ChkSempreEnviarMensagemRetencaoISS.Checked = False

        ChkEnviarValorNotaTagFatura.Checked = False

        ChkEnviaValorAliquotaISSConformeTelaPrincipal.Checked = False

        ChkExibirNfseComDuplicataLiquidada.Checked = False

        ChkMarcarImpressoEmailsEnviados.Checked = False

        ' The first Case group enables the series, lot number, web service URL, authenticity URL,
        ' user, password, production, certificate and services controls. The version combo stays
        ' off. Inside the group, the separate If blocks below can each apply, and after them an
        ' ElseIf chain where only the first match runs.
        Select Case vPrestadora
            Case Prestadora.ABACO, Prestadora.ABASE, Prestadora.ACESSOR_PUBLICO, Prestadora.AGILI, Prestadora.ASPEC,
                 Prestadora.BARUERI_WS,
                 Prestadora.BAUHAUS, Prestadora.BETHA, Prestadora.BH_WS, Prestadora.CENTI, Prestadora.CONAM_WS,
                 Prestadora.COPLAN,
                 Prestadora.COPLAN_V203, Prestadora.CURITIBA, Prestadora.D2TI, Prestadora.DSF,
                 Prestadora.DIGIFRED, Prestadora.DB_SELLER, Prestadora.DSF_ABRASF, Prestadora.DSF_NEW,
                 Prestadora.EISSNFE, Prestadora.EL, Prestadora.EL_ISSONLINE, Prestadora.EL_NFSE,
                 Prestadora.ELOTECH, Prestadora.ELOTECH_WS, Prestadora.EQUIPLANO, Prestadora.ERECEITA,
                 Prestadora.ETHERIUMTECH, Prestadora.E_NOTAFISCAL_WS, Prestadora.FINTEL, Prestadora.FISCO,
                 Prestadora.FISSLEX, Prestadora.GEFISCO_WS, Prestadora.GEMMAP, Prestadora.GESTAO_ISS, Prestadora.GINFES, Prestadora.GNOTA, Prestadora.GOIANIA, Prestadora.GOVERNA,
                 Prestadora.GOV_DIGITAL, Prestadora.IIBRASIL, Prestadora.INFISC, Prestadora.INFISC_NEW, Prestadora.INFOGOV, Prestadora.IPM_SISTEMAS_ABRASF, Prestadora.ISANETO,
                 Prestadora.ISSINTEL_WS, Prestadora.ISSNET, Prestadora.ISSONLINE, Prestadora.ISSWEB_WS, Prestadora.ISS_ELETRONICO,
                 Prestadora.JANELA_UNICA, Prestadora.JOAO_PESSOA, Prestadora.LENCOIS_PAULISTA, Prestadora.LEXSOM,
                 Prestadora.LIBRE, Prestadora.LONDRINA, Prestadora.MEGASOFT, Prestadora.MEMORY, Prestadora.METROPOLIS_WEB, Prestadora.MGA,
                 Prestadora.MODERNIZACAO_PUBLICA, Prestadora.NEA, Prestadora.NFSD, Prestadora.OBARATEC, Prestadora.PADRAO_NFSE_NACIONAL,
                 Prestadora.PORTAL_FACIL,
                 Prestadora.PORTAL_TRIBUTARIO, Prestadora.PORTO_ALEGRE, Prestadora.PREFEITURA_RAPIDA, Prestadora.BELSAVIK_INFORMATICA,
                 Prestadora.PRIMAX, Prestadora.PRONIM_WS, Prestadora.PUBLICA, Prestadora.PUBLICA_XML, Prestadora.QUATRO_R,
                 Prestadora.RECIFE, Prestadora.RESENDE, Prestadora.RIO_BRANCO,
                 Prestadora.RIO_DE_JANEIRO, Prestadora.RLZ_INFORMATICA,
                 Prestadora.SAATRI, Prestadora.SALVADOR, Prestadora.SAO_JOSE_DOS_PINHAIS, Prestadora.SAO_PAULO_SP, Prestadora.SAO_PAULO_WS, Prestadora.SATURNO, Prestadora.SEMFAZ_ONLINE,
                 Prestadora.SEMUT_WS, Prestadora.SEPRORGS, Prestadora.SIAPNET_WS, Prestadora.SIAPPA, Prestadora.SIAPSISTEMAS,
                 Prestadora.SIGCORP, Prestadora.SIGCORP_ABRASF, Prestadora.SIGEP, Prestadora.SIG_ISS_WEB_WS, Prestadora.SIL_TECNOLOGIA, Prestadora.SIL_TECNOLOGIA_V204,
                 Prestadora.SIMPLISS, Prestadora.SIMPLISS_ABRASF,
                 Prestadora.SINSOFT, Prestadora.SINTESE,
                 Prestadora.SMARAPD, Prestadora.SPEEDGOV, Prestadora.SUPERNOVA, Prestadora.SYSTEM,
                 Prestadora.TCHE_INFORMATICA, Prestadora.TECNOS, Prestadora.THEMA,
                 Prestadora.TINUS, Prestadora.TIPLAN,
                 Prestadora.UDIGITAL, Prestadora.VILAVELHA_WS, Prestadora.VITORIA_WS, Prestadora.WEBFISCO, Prestadora.WEBISS_WS, Prestadora.WEB_GOVERNO,
                 Prestadora.GISSONLINE

                lbSerieRps.Enabled = True
                txtSerieRPS.Enabled = True

                lbUltimoLote.Enabled = True
                txtNumeroLote.Enabled = True
                lbVersaoLayout.Enabled = False
                cbxVersaoLayout.Enabled = False

                lbUrlWebService.Enabled = True
                txtUrlWebService.Enabled = True

                lbUrlAutenticidade.Enabled = True
                txtUrlAutenticidade.Enabled = True

                lbUsuario.Enabled = True
                txtUsuarioCnpj.Enabled = True

                lbSenha.Enabled = True
                txtSenha.Enabled = True

                chkProducao.Enabled = True
                chkUsaCertificado.Enabled = True
                gbxServicosAtividades.Enabled = True

                ' This test matches only the SIL_TECNOLOGIA member, not SIL_TECNOLOGIA_V204. It
                ' exposes the invoice-tag options.
                If vPrestadora = Prestadora.SIL_TECNOLOGIA Then
                    _ocultaEspecificoPrestadora = False

                    ChkEnviarValorNotaTagFatura.Enabled = True
                    ChkEnviarValorNotaTagFatura.Visible = True


                    ChkEnviarApenasServicosAdicionais.Enabled = True
                    ChkEnviarApenasServicosAdicionais.Visible = True

                    chkEnviarTagFatura.Enabled = True
                    chkEnviarTagFatura.Visible = True
                End If

                If vPrestadora = Prestadora.DIGIFRED Then
                    _ocultaEspecificoPrestadora = False

                    ChkEnviarAliquotaIssNoXml.Enabled = True
                    ChkEnviarAliquotaIssNoXml.Visible = True
                End If

                If vPrestadora = Prestadora.ABACO Then
                    _ocultaEspecificoPrestadora = False

                    ChkRegimeISSHomologado.Enabled = True
                    ChkRegimeISSHomologado.Visible = True
                End If

                ' For SEMUT_WS this shows the homologated-regime option and keeps the services
                ' group enabled, because Not Equals(SEMUT) gives True.
                If vPrestadora = Prestadora.SEMUT_WS OrElse vPrestadora = Prestadora.SEMUT Then
                    _ocultaEspecificoPrestadora = False

                    ChkRegimeISSHomologado.Enabled = True
                    ChkRegimeISSHomologado.Visible = True
                    chkUsaCertificado.Enabled = True
                    gbxServicosAtividades.Enabled = Not vPrestadora.Equals(Prestadora.SEMUT)
                End If

                ' Start of the ElseIf chain: from here, only the first provider test that matches
                ' runs. AGILI forces a lot size of "1" unless Agili.UtilizaLayoutV100 returns
                ' True.
                If vPrestadora = Prestadora.AGILI Then
                    _ocultaEspecificoPrestadora = False

                    If Not Agili.UtilizaLayoutV100() Then
                        txtQuantRps.Text = "1"
                    End If

                    ChkRegimeISSHomologado.Enabled = True
                    ChkRegimeISSHomologado.Visible = True
                ElseIf vPrestadora = Prestadora.DSF Or vPrestadora = Prestadora.DSF_NEW Then
                    _ocultaEspecificoPrestadora = False

                    GbxCnpjRemetente.Enabled = True
                    GbxCnpjRemetente.Visible = True

                    ChkEnviarServicoDescricaoItemNota.Enabled = True
                    ChkEnviarServicoDescricaoItemNota.Visible = True

                    ChkExibeInstrucaoNormativaRFBInss.Enabled = True
                    ChkExibeInstrucaoNormativaRFBInss.Visible = True

                    ChkSeparaServicosAgrupados.Enabled = True
                    ChkSeparaServicosAgrupados.Visible = True

                    lbNaturezaOperacao.Text = "Tributação ISS (Padrão):"
                    lbRegimeTributarioEspecial.Text = "Operação (Padrão):"
                    ' SelectedValue looks up the item whose bound value is "RPS". This depends on
                    ' CarregarComboBoxPorPRESTADORA having bound cbxTipoRPS with such a value for
                    ' DSF.
                    cbxTipoRPS.SelectedValue = "RPS"
                    lbSerieRps.Enabled = False
                    chkProducao.Enabled = False
                    chkProducao.Checked = True
                    chkAliquotaISSZerada.Checked = True
                    TxtCnpjRemetenteDsf.Enabled = True
                ElseIf vPrestadora = Prestadora.CENTI Then
                    chkProducao.Checked = True
                ElseIf vPrestadora = Prestadora.JOAO_PESSOA Then
                    _ocultaEspecificoPrestadora = False

                    ChkSempreEnviarValorIss.Enabled = True
                    ChkSempreEnviarValorIss.Visible = True

                    ChkEnviarAliquotaIssNoXml.Enabled = True
                    ChkEnviarAliquotaIssNoXml.Visible = True

                    chkUtilizaDataMovimentoParaEmissao.Enabled = True
                    chkUtilizaDataMovimentoParaEmissao.Visible = True

                ElseIf vPrestadora = Prestadora.EL_ISSONLINE Then
                    chkProducao.Checked = True
                ElseIf vPrestadora = Prestadora.EQUIPLANO Then
                    _ocultaEspecificoPrestadora = False

                    chkSomenteEnviarLoteQuandoNaoHouverPendencias.Enabled = True
                    chkSomenteEnviarLoteQuandoNaoHouverPendencias.Visible = True

                    chkVoltarNumeracaoLoteNaExclusao.Enabled = True
                    chkVoltarNumeracaoLoteNaExclusao.Visible = True

                    lbRegimeTributarioEspecial.Enabled = False
                    cbxRegimeTributacao.DataSource = Nothing
                    cbxRegimeTributacao.Enabled = False
                    lbTipoRps.Enabled = False
                    cbxTipoRPS.DataSource = Nothing
                    cbxTipoRPS.Enabled = False

                    gbxIdEntidade.Enabled = True
                    gbxIdEntidade.Visible = True
                    chkSomenteEnviarLoteQuandoNaoHouverPendencias.Enabled = True
                    TxtIdEntidade.Enabled = True
                    LblIdEntidade.Enabled = True
                ElseIf vPrestadora = Prestadora.WEBFISCO OrElse vPrestadora = Prestadora.PRIMAX Then
                    _ocultaEspecificoPrestadora = False

                    GbxReceitaBruta.Enabled = True
                    GbxReceitaBruta.Visible = True

                    GbxAnexo.Enabled = True
                    GbxAnexo.Visible = True

                    GbxDataInicioAtividade.Enabled = True
                    GbxDataInicioAtividade.Visible = True

                    vMaxQtdRPSLote = 1

                    txtQuantRps.Text = "1"
                ElseIf vPrestadora = Prestadora.GOIANIA Then
                    _ocultaEspecificoPrestadora = False

                    ChkEnviarAliquotaISSGeracaoLote.Enabled = True
                    ChkEnviarAliquotaISSGeracaoLote.Visible = True

                    ChkEnviarTextoDadosRPS.Enabled = True
                    ChkEnviarTextoDadosRPS.Visible = True

                    vMaxQtdRPSLote = 1

                    txtQuantRps.Text = "1"
                ElseIf vPrestadora = Prestadora.INFISC Then
                    _ocultaEspecificoPrestadora = False

                    vMaxQtdRPSLote = 1

                    chkProducao.Enabled = True

                    chkProducao.Checked = False

                    txtQuantRps.Text = "1"

                    chkInfiscEnviaTagCobranca.Enabled = True
                    chkInfiscEnviaTagCobranca.Visible = True
                ElseIf vPrestadora = Prestadora.LEXSOM Then
                    'LEXSON
                    chkAliquotaISSZerada.Enabled = True
                ElseIf vPrestadora = Prestadora.LONDRINA Then
                    txtQuantRps.Text = "1"
                    chkAliquotaISSZerada.Enabled = True
                ElseIf vPrestadora = Prestadora.NEA OrElse vPrestadora = Prestadora.PUBLICA OrElse vPrestadora = Prestadora.PORTO_ALEGRE OrElse vPrestadora = Prestadora.RIO_DE_JANEIRO OrElse vPrestadora = Prestadora.THEMA OrElse vPrestadora = Prestadora.VITORIA_WS Then
                    chkAliquotaISSZerada.Enabled = True
                ElseIf vPrestadora = Prestadora.LIBRE Then
                    txtQuantRps.Text = "1"
                    txtQuantRps.Enabled = False

                    'LINK ACESSO
                    lbUrlWebService.Enabled = True
                    txtUrlWebService.Enabled = True
                    chkProducao.Enabled = True
                ElseIf vPrestadora = Prestadora.PUBLICA_XML Then
                    chkAliquotaISSZerada.Enabled = True

                    txtUrlWebService.Enabled = False
                    lbUrlWebService.Enabled = False
                ElseIf vPrestadora = Prestadora.SAATRI Then
                    txtQuantRps.Text = "1"
                    'USUÁRIO CPF
                    lbUsuario.Text = "Usuário  (CPF):"
                ElseIf vPrestadora = Prestadora.SYSTEM Then
                    _ocultaEspecificoPrestadora = False

                    ChkSempreEnviarValorIss.Enabled = True
                    ChkSempreEnviarValorIss.Visible = True

                    chkUtilizaDataMovimentoParaEmissao.Enabled = True
                    chkUtilizaDataMovimentoParaEmissao.Visible = True

                    chkEnviarIdentificacaoRPSnoXML.Enabled = True
                    chkEnviarIdentificacaoRPSnoXML.Visible = True
                    chkEnviarIdentificacaoRPSnoXML.Checked = False

                    txtQuantRps.Enabled = False
                    txtQuantRps.Text = "1"
                ElseIf vPrestadora = Prestadora.WEBISS_WS Then
                    _ocultaEspecificoPrestadora = False

                    chkUtilizaDataMovimentoParaEmissao.Enabled = True
                    chkUtilizaDataMovimentoParaEmissao.Visible = True
                ElseIf vPrestadora = Prestadora.SIGCORP OrElse vPrestadora = Prestadora.SIGEP Then
                    txtQuantRps.Enabled = False
                    txtQuantRps.Text = "1"
                ElseIf vPrestadora = Prestadora.SIAPPA Then
                    txtQuantRps.Text = "1"
                    chkAliquotaISSZerada.Enabled = True
                ElseIf vPrestadora = Prestadora.BH_WS Then
                    _ocultaEspecificoPrestadora = False

                    ChkSempreEnviarValorIss.Enabled = True
                    ChkSempreEnviarValorIss.Visible = True

                    chkUtilizaDataMovimentoParaEmissao.Enabled = True
                    chkUtilizaDataMovimentoParaEmissao.Visible = True
                ElseIf vPrestadora = Prestadora.TECNOS Then
                    _ocultaEspecificoPrestadora = False

                    ChkSempreEnviarValorIss.Enabled = True
                    ChkSempreEnviarValorIss.Visible = True

                    chkUtilizaDataMovimentoParaEmissao.Enabled = True
                    chkUtilizaDataMovimentoParaEmissao.Visible = True

                    chkSomenteEnviarLoteQuandoNaoHouverPendencias.Enabled = True
                    chkSomenteEnviarLoteQuandoNaoHouverPendencias.Visible = True

                    chkVoltarNumeracaoLoteNaExclusao.Enabled = True
                    chkVoltarNumeracaoLoteNaExclusao.Visible = True

                    chkSomenteEnviarLoteQuandoNaoHouverPendencias.Enabled = True

                ElseIf vPrestadora = Prestadora.BETHA Then
                    _ocultaEspecificoPrestadora = False

                    chkInformaAliquotaISSEmValorPercentual.Enabled = True
                    chkInformaAliquotaISSEmValorPercentual.Visible = True

                    chkUtilizaLayoutBetha202.Enabled = True
                    chkUtilizaLayoutBetha202.Visible = True

                    If dadosConfigurador.UtilizaLayoutBetha202 Then
                        chkInformaAliquotaISSEmValorPercentual.Enabled = True
                    Else
                        ChkNaoInformarIMCancelamento.Enabled = True
                        ChkNaoInformarIMCancelamento.Visible = True
                    End If
                ElseIf vPrestadora = Prestadora.SIMPLISS AndAlso Integracoes.SimplIss.UtilizaLayoutV203() Then

                    txtQuantRps.Text = "1"
                    chkExibirNfseNavegador.Checked = True
                    chkAssinarXmlConsulta.Checked = True
                    chkAssinarXmlCancelamento.Enabled = True
                ElseIf vPrestadora = Prestadora.ISSWEB_WS OrElse vPrestadora = Prestadora.SIMPLISS Then
                    _ocultaEspecificoPrestadora = False

                    chkUtilizaAliquotaQuatroCasas.Enabled = True
                    chkUtilizaAliquotaQuatroCasas.Visible = True
                ElseIf vPrestadora = Prestadora.PRONIM_WS Then
                    _ocultaEspecificoPrestadora = False

                    ChkEnviarAliquotaIssComoPadrao.Enabled = True
                    ChkEnviarAliquotaIssComoPadrao.Visible = True
                    chkInformaAliquotaISSEmValorPercentual.Enabled = True
                    chkInformaAliquotaISSEmValorPercentual.Visible = True
                    chkAliquotaISSZerada.Enabled = True
                ElseIf vPrestadora.Equals(Prestadora.GINFES) Then
                    _ocultaEspecificoPrestadora = False

                    ChkSempreEnviarValorIss.Enabled = True
                    ChkSempreEnviarValorIss.Visible = True

                    chkUtilizaDataMovimentoParaEmissao.Enabled = True
                    chkUtilizaDataMovimentoParaEmissao.Visible = True

                    chkSomenteEnviarLoteQuandoNaoHouverPendencias.Enabled = True
                    chkSomenteEnviarLoteQuandoNaoHouverPendencias.Visible = True

                    chkAssinarXmlConsulta.Checked = True
                    chkAssinarXmlCancelamento.Checked = True

                    chkSomenteEnviarLoteQuandoNaoHouverPendencias.Enabled = True
                ElseIf vPrestadora.Equals(Prestadora.SAO_JOSE_DOS_PINHAIS) Then
                    chkAssinarXmlConsulta.Checked = True
                    chkAssinarXmlCancelamento.Checked = True
                    chkUsaCertificado.Checked = True
                ElseIf vPrestadora = Prestadora.EISSNFE OrElse
                       vPrestadora = Prestadora.ISS_ELETRONICO OrElse
                       vPrestadora = Prestadora.GEMMAP OrElse
                       vPrestadora = Prestadora.LENCOIS_PAULISTA Then
                    _ocultaEspecificoPrestadora = False

                    GbxChaveAutenticacao.Enabled = True
                    GbxChaveAutenticacao.Visible = True

                    txtQuantRps.Text = "1"
                    txtChaveAutenticacao.Enabled = True
                ElseIf vPrestadora = Prestadora.COPLAN Then
                    _ocultaEspecificoPrestadora = False
                    ChkEnviaInscricaoEstadual.Enabled = True
                    ChkEnviaInscricaoEstadual.Visible = True

                ElseIf vPrestadora = Prestadora.COPLAN_V203 Then
                    _ocultaEspecificoPrestadora = False
                    ChkSempreEnviarValorIss.Enabled = True
                    ChkSempreEnviarValorIss.Visible = True

                ElseIf vPrestadora = Prestadora.D2TI Then
                    _ocultaEspecificoPrestadora = False

                    GbxTokenAcesso.Enabled = True
                    GbxTokenAcesso.Visible = True

                    txtQuantRps.Text = "1"
                    TxtD2tiTokenEmissaoNFSe.Enabled = True

                ElseIf vPrestadora = Prestadora.ELOTECH_WS Then
                    _ocultaEspecificoPrestadora = False

                    ChkTributarNotaLocacaoMunicipioPrestador.Enabled = True
                    ChkTributarNotaLocacaoMunicipioPrestador.Visible = True
                ElseIf vPrestadora = Prestadora.CONAM_WS Then
                    _ocultaEspecificoPrestadora = False

                    chkDadosGeraisTomador.Enabled = True
                    chkDadosGeraisTomador.Visible = True

                    chkDadosGeraisLocalPrestacao.Enabled = True
                    chkDadosGeraisLocalPrestacao.Visible = True

                    ChkMonitoramentoPrestadoNoEnderecoPrestador.Enabled = True
                    ChkMonitoramentoPrestadoNoEnderecoPrestador.Visible = True

                    GbxDataAdesaoSN.Enabled = True
                    GbxDataAdesaoSN.Visible = True

                    GbxAliquotaSN.Enabled = True
                    GbxAliquotaSN.Visible = True
                ElseIf vPrestadora = Prestadora.PADRAO_NFSE_NACIONAL Then
                    _ocultaEspecificoPrestadora = False

                    ChkEnviarAliquotaIssNoXml.Enabled = True
                    ChkEnviarAliquotaIssNoXml.Visible = True
                    chkEnviarInscricaoMunicipal.Enabled = True
                    chkEnviarInscricaoMunicipal.Visible = True

                    GbxRegApTribSN.Enabled = True
                    GbxRegApTribSN.Visible = True
                ElseIf vPrestadora = Prestadora.IIBRASIL Then
                    _ocultaEspecificoPrestadora = False
                    chkPrefAcataEnderecoXml.Enabled = True
                    chkPrefAcataEnderecoXml.Visible = True

                    ChkEnviarValorLiquidoObservacaoNota.Enabled = True
                    ChkEnviarValorLiquidoObservacaoNota.Visible = True

                    chkUtilizaCodigoUnidadeServicoPreCadastrada.Enabled = True
                    chkUtilizaCodigoUnidadeServicoPreCadastrada.Visible = True

                    chkUtilizaSituacaoTributariaPadraoAtendeNet.Enabled = True
                    chkUtilizaSituacaoTributariaPadraoAtendeNet.Visible = True

                    GbxTokenAcesso.Enabled = True
                    GbxTokenAcesso.Visible = True
                    TxtD2tiTokenEmissaoNFSe.Enabled = True
                    chkExibirNfseNavegador.Checked = True

                    txtQuantRps.Text = "1"
                ElseIf vPrestadora = Prestadora.ISSNET Then
                    _ocultaEspecificoPrestadora = False

                    ChkUsaCodCompletoLc116.Enabled = True
                    ChkUsaCodCompletoLc116.Visible = True

                    gbxSerieAutorizada.Enabled = True
                    gbxSerieAutorizada.Visible = True

                    chkProducao.Enabled = True

                ElseIf vPrestadora = Prestadora.SAO_PAULO_SP Then
                    _ocultaEspecificoPrestadora = False

                    ChkExibirDuplicatasDiscriminacaoServicos.Enabled = True
                    ChkExibirDuplicatasDiscriminacaoServicos.Visible = True

                    chkExibirValoresDiscriminacaoServicos.Enabled = True
                    chkExibirValoresDiscriminacaoServicos.Visible = True

                    chkAliquotaISSZerada.Enabled = True
                    lbUrlAutenticidade.Enabled = True
                    txtUrlAutenticidade.Enabled = True
                ElseIf vPrestadora = Prestadora.SAO_PAULO_WS Then
                    _ocultaEspecificoPrestadora = False

                    ChkExibirDuplicatasDiscriminacaoServicos.Enabled = True
                    ChkExibirDuplicatasDiscriminacaoServicos.Visible = True

                    chkExibirValoresDiscriminacaoServicos.Enabled = True
                    chkExibirValoresDiscriminacaoServicos.Visible = True
                ElseIf vPrestadora = Prestadora.GOVERNA Then
                    _ocultaEspecificoPrestadora = False

                    ' The provider-only cancellation option appears only when the company city
                    ' equals "ARAXA" exactly. Equals is case-sensitive and needs Cidade to be
                    ' non-Nothing. GOVERNA also locks the lot size at 1 and turns off continuous
                    ' lot sending.
                    If dadosEmpresa.Cidade.Equals("ARAXA") Then
                        ChkUtilizaRpsPrefeituraParaCancelamento.Enabled = True
                        ChkUtilizaRpsPrefeituraParaCancelamento.Visible = True
                        ChkUtilizaRpsPrefeituraParaCancelamento.Checked = False
                    End If

                    txtQuantRps.Text = "1"
                    txtQuantRps.Enabled = False

                    chkPrestadoraEnviaLoteContinuamente.Enabled = False
                ElseIf vPrestadora = Prestadora.SATURNO Then
                    _ocultaEspecificoPrestadora = False

                    txtQuantRps.Text = "1"

                    ChkRegimeISSHomologado.Enabled = True
                    ChkRegimeISSHomologado.Visible = True
                ElseIf vPrestadora = Prestadora.INFOGOV OrElse vPrestadora = Prestadora.SIG_ISS_WEB_WS Then
                    vMaxQtdRPSLote = 1
                    txtQuantRps.Text = "1"
                    txtQuantRps.Enabled = False
                ElseIf vPrestadora.Equals(Prestadora.BELSAVIK_INFORMATICA) Then
                    _ocultaEspecificoPrestadora = False

                    GbxTipoRecolhimentoIss.Enabled = True
                    GbxTipoRecolhimentoIss.Visible = True

                    GbxTipoEnquadramento.Enabled = True
                    GbxTipoEnquadramento.Visible = True

                    txtQuantRps.Text = "1"
                    txtQuantRps.Enabled = False

                    CarregarComboBoxPorPRESTADORA(CbxTipoEnquadramento)
                    CarregarComboBoxPorPRESTADORA(CbxTipoRecolhimentoISS)
                ElseIf vPrestadora.Equals(Prestadora.SINSOFT) Then
                    txtQuantRps.Text = "1"
                ElseIf vPrestadora.Equals(Prestadora.GESTAO_ISS) Then
                    txtUrlWebService.Enabled = True

                ElseIf vPrestadora = Prestadora.ETHERIUMTECH Then
                    _ocultaEspecificoPrestadora = False

                    ChkEnviarIE.Enabled = True
                    ChkEnviarIE.Visible = True

                    GbxCasasDecimaisAliquota.Enabled = True
                    GbxCasasDecimaisAliquota.Visible = True

                    CbxAliquotaEtheriumtech.Enabled = True

                    CarregarComboBoxParametros(CbxAliquotaEtheriumtech)
                ElseIf vPrestadora = Prestadora.UDIGITAL Then
                    _ocultaEspecificoPrestadora = False
                    'NOVA VENECIA
                    ChkSempreEnviarValorIss.Enabled = True
                    ChkSempreEnviarValorIss.Visible = True

                    ChkEnviarAliquotaIssNoXml.Enabled = True
                    ChkEnviarAliquotaIssNoXml.Visible = True
                ElseIf vPrestadora = Prestadora.TCHE_INFORMATICA Then
                    _ocultaEspecificoPrestadora = False

                    GbxTokenAcesso.Enabled = True
                    GbxTokenAcesso.Visible = True

                    txtQuantRps.Text = "1"
                    TxtD2tiTokenEmissaoNFSe.Enabled = True

                ElseIf vPrestadora = Prestadora.EL Then
                    If dadosEmpresa.Cidade.Equals("NOVA VENECIA") Then
                        _ocultaEspecificoPrestadora = False
                        GbxChaveAutenticacao.Enabled = True
                        GbxChaveAutenticacao.Visible = True
                        Label6.Text = "IM"
                        txtChaveAutenticacao.Enabled = True
                    End If
                ElseIf vPrestadora = Prestadora.GISSONLINE Then
                    _ocultaEspecificoPrestadora = False
                    ChkEnviarIE.Enabled = True
                    ChkEnviarIE.Visible = True
                End If


            ' The second Case group turns off the web service URL, authenticity URL, user and
            ' password, and pre-checks production while leaving it editable. Certificate use is
            ' editable but unchecked. The ElseIf chain below adjusts individual providers.
            Case Prestadora.ACTCON, Prestadora.ALEGRETE, Prestadora.AWATAR, Prestadora.BHISSDIGITAL, Prestadora.CAMPOS_DO_JORDAO, Prestadora.DEISS, Prestadora.DEMMS, Prestadora.DIGITAL_ISS,
                 Prestadora.DIRETRIZ_XML, Prestadora.DMSE, Prestadora.DSF_XML, Prestadora.ERECHIM,
                 Prestadora.GEFISCO, Prestadora.GIAP, Prestadora.GISS, Prestadora.INFISC_XML, Prestadora.ISS, Prestadora.ISSINTEL,
                 Prestadora.ISSINTEL_XML, Prestadora.ISSWEB, Prestadora.LINHARES, Prestadora.NFSE_NACIONAL, Prestadora.OSASCO,
                 Prestadora.PRONIM, Prestadora.RLZ, Prestadora.SEMUT, Prestadora.SIAT,
                 Prestadora.SIGISS,
                 Prestadora.SIGISSWEB, Prestadora.TINUS_XML, Prestadora.VITORIA_XML, Prestadora.VVISS_WS,
                 Prestadora.WEBISS

                lbSerieRps.Enabled = True
                txtSerieRPS.Enabled = True

                lbUltimoLote.Enabled = True
                txtNumeroLote.Enabled = True
                lbVersaoLayout.Enabled = False
                cbxVersaoLayout.Enabled = False

                lbUrlWebService.Enabled = False
                txtUrlWebService.Enabled = False

                chkProducao.Checked = True
                chkProducao.Enabled = True

                lbUrlAutenticidade.Enabled = False
                txtUrlAutenticidade.Enabled = False

                lbUsuario.Enabled = False
                txtUsuarioCnpj.Enabled = False
                lbSenha.Enabled = False
                txtSenha.Enabled = False

                chkUsaCertificado.Enabled = True
                chkUsaCertificado.Checked = False

                gbxServicosAtividades.Enabled = True

                If vPrestadora = Prestadora.BHISSDIGITAL Then
                    chkUsaCertificado.Enabled = True
                ElseIf vPrestadora = Prestadora.DSF_XML Then
                    _ocultaEspecificoPrestadora = False

                    GbxCnpjRemetente.Enabled = True
                    GbxCnpjRemetente.Visible = True

                    ChkEnviarServicoDescricaoItemNota.Enabled = True
                    ChkEnviarServicoDescricaoItemNota.Visible = True

                    ChkExibeInstrucaoNormativaRFBInss.Enabled = True
                    ChkExibeInstrucaoNormativaRFBInss.Visible = True

                    ChkSeparaServicosAgrupados.Enabled = True
                    ChkSeparaServicosAgrupados.Visible = True

                    txtSerieRPS.Text = "NF"
                    cbxTipoRPS.SelectedValue = "RPS"
                    lbNaturezaOperacao.Text = "Tributação ISS (Padrão):"
                    lbRegimeTributarioEspecial.Text = "Operação (Padrão):"
                    chkAliquotaISSZerada.Enabled = True
                    chkAliquotaISSZerada.Checked = True

                ElseIf vPrestadora = Prestadora.ERECHIM Then
                    'ERECHIM
                    chkAliquotaISSZerada.Enabled = True

                ElseIf vPrestadora = Prestadora.GISS Then
                    'ATUALIZAR CADASTRO DE SERVIÇOS
                    gbxServicosAtividades.Enabled = False

                ElseIf vPrestadora = Prestadora.INFISC_XML Then
                    chkUsaCertificado.Enabled = True
                    lbUrlAutenticidade.Enabled = True
                    txtUrlAutenticidade.Enabled = True
                ElseIf vPrestadora = Prestadora.ISS Then
                    cbxCodItemListaServico.DataSource = Nothing
                    chkAliquotaISSZerada.Enabled = True

                ElseIf vPrestadora = Prestadora.ISSWEB Then
                    chkAliquotaISSZerada.Enabled = True
                    gbxServicosAtividades.Enabled = False
                    'LINHARES
                ElseIf vPrestadora = Prestadora.LINHARES Then
                    lbNaturezaOperacao.Text = "Situação NFSe (Padrão):"
                    lbRegimeTributarioEspecial.Text = "Optante pelo Simples: "
                    cbxTipoRPS.SelectedValue = "RPS"

                ElseIf vPrestadora = Prestadora.NFSE_NACIONAL Then
                    lbUrlAutenticidade.Enabled = True
                    txtUrlAutenticidade.Enabled = True
                ElseIf vPrestadora = Prestadora.GIAP Then
                    chkUsaCertificado.Enabled = False
                    'USUÁRIO CNPJ
                    txtUsuarioCnpj.Enabled = False
                    'SENHA
                    lbSenha.Enabled = True
                    txtSenha.Enabled = True
                    'URL DO WEBSERVICE
                    lbUrlWebService.Enabled = True
                    txtUrlWebService.Enabled = True
                    chkProducao.Enabled = True

                ElseIf vPrestadora = Prestadora.DMSE Then
                    lbNaturezaOperacao.Enabled = False
                    cbxNaturezaOperacao.Enabled = False
                    cbxNaturezaOperacao.DataSource = Nothing
                    lbRegimeTributarioEspecial.Enabled = False
                    cbxRegimeTributacao.Enabled = False
                    cbxRegimeTributacao.DataSource = Nothing
                    lbTipoRps.Enabled = False
                    cbxTipoRPS.Enabled = False
                    cbxTipoRPS.DataSource = Nothing

                ElseIf vPrestadora = Prestadora.PRONIM Then
                    chkUsaCertificado.Enabled = True
                ElseIf vPrestadora = Prestadora.RLZ Then
                    'ALTERAR CÓDIGO DO DEPARTAMENTO E GRUPO PARA O SERVIÇO
                    gbxServicosAtividades.Enabled = False
                    'SIAT

                ElseIf vPrestadora = Prestadora.SIAT Then

                    chkAliquotaISSZerada.Enabled = True
                    lbVersaoLayout.Visible = True
                    lbVersaoLayout.Enabled = True
                    cbxVersaoLayout.Visible = True
                    cbxVersaoLayout.Enabled = True

                    ' The stored value maps by position: "3" selects index 0, "4" index 1 and "5"
                    ' index 2. For example, a stored "4" selects the second entry. Any other value
                    ' leaves nothing selected. These indexes must stay in step with the item order
                    ' of cbxVersaoLayout.
                    Dim versaoLayout As String = CStr(pesquisa("VersaoLayout", "ParametrosNFSe", "CodEmpresa=" & CStr(dadosConfigurador.CodEmpresa)))

                    If versaoLayout = "3" Then
                        cbxVersaoLayout.SelectedIndex = 0
                    ElseIf versaoLayout = "4" Then
                        cbxVersaoLayout.SelectedIndex = 1
                    ElseIf versaoLayout = "5" Then
                        cbxVersaoLayout.SelectedIndex = 2
                    Else
                        cbxVersaoLayout.SelectedIndex = -1
                    End If

                ElseIf vPrestadora = Prestadora.SIGISS Then
                    'SIG ISS STANDART 
                    lbNaturezaOperacao.Text = "Situação NFSe (Padrão):"
                    gbxServicosAtividades.Enabled = False

                ElseIf vPrestadora = Prestadora.SIGISSWEB Then
                    chkProducao.Enabled = True

                End If

            'COLUMBIA
            Case Prestadora.COLUMBIA
                lbSerieRps.Enabled = True
                txtSerieRPS.Enabled = True

                lbUltimoLote.Enabled = True
                txtNumeroLote.Enabled = True
                lbVersaoLayout.Enabled = False
                cbxVersaoLayout.Enabled = False

                lbUrlWebService.Enabled = False
                txtUrlWebService.Enabled = False

                chkProducao.Checked = True
                chkProducao.Enabled = False

                'URL AUTENTICIDADE
                lbUrlAutenticidade.Enabled = False
                txtUrlAutenticidade.Enabled = False
                'USUÁRIO CPF
                lbUsuario.Enabled = False
                txtUsuarioCnpj.Enabled = False
                'SENHA
                lbSenha.Enabled = False
                txtSenha.Enabled = False

                chkUsaCertificado.Enabled = True
                chkUsaCertificado.Checked = False

                gbxServicosAtividades.Enabled = True

            ' DATAPUBLIC and SIAPNET enable the lot-size field outright, overriding the
            ' UtilizaEnvioRPSUnico result, and lock production as checked.
            Case Prestadora.DATAPUBLIC, Prestadora.SIAPNET

                lbSerieRps.Enabled = True
                txtSerieRPS.Enabled = True

                lbUltimoLote.Enabled = True
                txtNumeroLote.Enabled = True

                txtQuantRps.Enabled = True

                lbVersaoLayout.Enabled = False
                cbxVersaoLayout.Enabled = False

                lbUrlWebService.Enabled = False
                txtUrlWebService.Enabled = False

                chkProducao.Checked = True
                chkProducao.Enabled = False

                'URL AUTENTICIDADE
                lbUrlAutenticidade.Enabled = False
                txtUrlAutenticidade.Enabled = False
                'USUÁRIO CPF
                lbUsuario.Enabled = False
                txtUsuarioCnpj.Enabled = False
                'SENHA
                lbSenha.Enabled = False
                txtSenha.Enabled = False

                chkUsaCertificado.Enabled = True
                chkUsaCertificado.Checked = False

                gbxServicosAtividades.Enabled = True

            ' ATENDE_NET and the two IPM variants show four provider-only options, set
            ' vMaxQtdRPSLote to 1 and default the lot text to "1". The lot field's Enabled state
            ' is still the one set near the top. User and password stay editable, while the
            ' authenticity URL is turned off.
            Case Prestadora.ATENDE_NET, Prestadora.IPM, Prestadora.IPM_SISTEMAS
                _ocultaEspecificoPrestadora = False

                chkPrefAcataEnderecoXml.Enabled = True
                chkPrefAcataEnderecoXml.Visible = True

                ChkEnviarValorLiquidoObservacaoNota.Enabled = True
                ChkEnviarValorLiquidoObservacaoNota.Visible = True

                chkUtilizaCodigoUnidadeServicoPreCadastrada.Enabled = True
                chkUtilizaCodigoUnidadeServicoPreCadastrada.Visible = True

                chkUtilizaSituacaoTributariaPadraoAtendeNet.Enabled = True
                chkUtilizaSituacaoTributariaPadraoAtendeNet.Visible = True

                ' Only ATENDE_NET relabels the regime combo as the default tax situation. The IPM
                ' variants keep the default wording.
                If vPrestadora = Prestadora.ATENDE_NET Then
                    lbRegimeTributarioEspecial.Text = "Situação Tribut. (Padrão):"
                End If

                _ocultaEspecificoPrestadora = False

                'VALOR DEFAULT SERIE, LOTE
                vMaxQtdRPSLote = 1

                lbSerieRps.Enabled = True
                txtSerieRPS.Enabled = True

                lbUltimoLote.Enabled = True
                txtNumeroLote.Enabled = True

                txtQuantRps.Text = "1"

                lbVersaoLayout.Enabled = False
                cbxVersaoLayout.Enabled = False

                'URL AUTENTICIDADE
                lbUrlAutenticidade.Enabled = False
                txtUrlAutenticidade.Enabled = False
                'USUÁRIO CPF
                lbUsuario.Enabled = True
                txtUsuarioCnpj.Enabled = True
                'SENHA
                lbSenha.Enabled = True
                txtSenha.Enabled = True

                chkUsaCertificado.Enabled = True

                chkAliquotaISSZerada.Enabled = True
                chkUtilizaSituacaoTributariaPadraoAtendeNet.Enabled = True
                chkUtilizaCodigoUnidadeServicoPreCadastrada.Enabled = True
                ChkEnviarValorLiquidoObservacaoNota.Enabled = True

            ' SOFTPLAN reuses four fields under other meanings: the nature combo holds the CST,
            ' the service code an ID CNAE, the RPS type the AEDF type and the series the AEDF
            ' number. Both URLs and production are editable, and the lot is fixed at one RPS.
            Case Prestadora.SOFTPLAN
                _ocultaEspecificoPrestadora = False

                ChkSempreEnviarMensagemRetencaoISS.Enabled = True
                ChkSempreEnviarMensagemRetencaoISS.Visible = True

                lbNaturezaOperacao.Text = "CST:"
                lbCodServico.Text = "ID CNAE"
                lbTipoRps.Text = "Tipo AEDF:"
                lbSerieRps.Text = "Número AEDF:"

                txtSerieRPS.Enabled = True

                lbUrlWebService.Enabled = True
                txtUrlWebService.Enabled = True

                lbUrlAutenticidade.Enabled = True
                lbUrlAutenticidade.Enabled = True
                txtUrlAutenticidade.Enabled = True

                chkAliquotaISSZerada.Enabled = True

                chkProducao.Checked = True
                chkProducao.Enabled = True

                vMaxQtdRPSLote = 1
                txtQuantRps.Text = "1"

            ' TRIBUTUS gets the same settings as Case Else: series and cultural incentive
            ' editable, both URLs off, production locked on, and the version controls hidden.
            Case Prestadora.TRIBUTUS

                txtSerieRPS.Enabled = True

                chkIncentivoCultural.Checked = False
                chkIncentivoCultural.Enabled = True

                lbUrlWebService.Enabled = False
                txtUrlWebService.Enabled = False

                lbUrlAutenticidade.Enabled = False
                txtUrlAutenticidade.Enabled = False

                chkProducao.Checked = True
                chkProducao.Enabled = False

                gbxServicosAtividades.Enabled = True

                lbVersaoLayout.Visible = False
                lbVersaoLayout.Enabled = False
                cbxVersaoLayout.Visible = False
                cbxVersaoLayout.Enabled = False

            ' CONAM shows the same options as CONAM_WS, and also enables the Simples Nacional
            ' adhesion date and rate inputs inside their groups.
            Case Prestadora.CONAM
                _ocultaEspecificoPrestadora = False

                chkDadosGeraisTomador.Enabled = True
                chkDadosGeraisTomador.Visible = True

                chkDadosGeraisLocalPrestacao.Enabled = True
                chkDadosGeraisLocalPrestacao.Visible = True

                ChkMonitoramentoPrestadoNoEnderecoPrestador.Enabled = True
                ChkMonitoramentoPrestadoNoEnderecoPrestador.Visible = True

                GbxDataAdesaoSN.Enabled = True
                GbxDataAdesaoSN.Visible = True

                GbxAliquotaSN.Enabled = True
                GbxAliquotaSN.Visible = True

                lblDataAdesaoSimplesNacional.Enabled = True
                dtpDataAdesaoSimplesNacional.Enabled = True
                lblAliquotaSimplesNacional.Enabled = True
                txtAliquotaSimplesNacional.Enabled = True

            ' BARUERI only changes the zero rate option. Enabled states the top of the method does
            ' not reset, such as those of the URL, user and password fields, keep whatever they
            ' had before this call.
            Case Prestadora.BARUERI
                chkAliquotaISSZerada.Enabled = True
                chkAliquotaISSZerada.Checked = False

            ' Any provider not listed in a Case above takes these defaults: series editable, both
            ' URLs off, production locked on, and the version combo hidden.
            Case Else

                txtSerieRPS.Enabled = True

                chkIncentivoCultural.Checked = False
                chkIncentivoCultural.Enabled = True

                lbUrlWebService.Enabled = False
                txtUrlWebService.Enabled = False

                lbUrlAutenticidade.Enabled = False
                txtUrlAutenticidade.Enabled = False

                chkProducao.Checked = True
                chkProducao.Enabled = False

                gbxServicosAtividades.Enabled = True

                lbVersaoLayout.Visible = False
                lbVersaoLayout.Enabled = False
                cbxVersaoLayout.Visible = False
                cbxVersaoLayout.Enabled = False

        End Select

        ' These final checks run after every branch and override any earlier Enabled value. A
        ' combo with no items, including one whose DataSource a branch set to Nothing, ends up
        ' disabled. The sync, register and edit buttons follow the same rule.
        btnSincronizaTipoIssService.Enabled = cbxNaturezaOperacao.Items.Count <> 0
        cbxCodItemListaServico.Enabled = cbxCodItemListaServico.Items.Count <> 0
        BtnCadastroCodServico.Enabled = cbxCodItemListaServico.Enabled
        BtnEditarCodServico.Enabled = cbxCodItemListaServico.Enabled

        btnLocalizaPrestadora.Enabled = True

        cbxNaturezaOperacao.Enabled = cbxNaturezaOperacao.Items.Count <> 0
        cbxRegimeTributacao.Enabled = cbxRegimeTributacao.Items.Count <> 0
        cbxTipoRPS.Enabled = cbxTipoRPS.Items.Count <> 0

        ' ObtemUrlsWebService runs only after all control states are settled, so anything it
        ' changes takes precedence over the branches above.
        ObtemUrlsWebService()

        ' This method only ever sets _ocultaEspecificoPrestadora to False. When it is still True,
        ' the provider tab is removed. Otherwise the tab is added back only if it is missing,
        ' which avoids a duplicate page; a re-added tab is placed last.
        If _ocultaEspecificoPrestadora Then
            tabControl.TabPages.Remove(TabEspecificoPrestadora)
        Else
            If Not tabControl.TabPages.Contains(TabEspecificoPrestadora) Then
                tabControl.TabPages.Add(TabEspecificoPrestadora)
            End If
        End If

        ' Refresh repaints the form at once, so the new enabled, visible and label states show
        ' before control returns.
        Me.Refresh()
    End Sub


End Class
End Namespace
