' Loads a company's NFS-e configuration into this form. SelecionarEmpresa reads the company and
' configuration records, stores the company code in Funcoes.vCODEMPRESA and shows a CNPJ/IM/city
' summary. The text of lbEmpresa picks the mode. In edit mode it selects the stored provider and
' calls preencherCampos. Otherwise it offers to create a configuration, using the provider that
' LocalizaPrestadora finds for the company. preencherCampos reloads the configuration through that
' shared code and copies each stored value into its control, then applies provider overrides,
' logos and URL colours, so the code must be set before it runs.
Imports System.Diagnostics.Eventing.Reader
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.XtraEditors.ImageSlider
Imports DevExpress.XtraReports.UI
Imports ServiceNFSe.Models
Imports ServiceNFSe.Repository
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies every stored setting into the form. The prestadora argument is not read; the provider
    ''' checks below use vPrestadora. It can be called more than once for the same form, so each
    ''' step overwrites or clears what an earlier company left behind.
    ''' </summary>
    Private Sub preencherCampos(ByVal prestadora As Enumeradores.Prestadora)

        ' Reads the configuration again from the repository on every call, keyed by
        ' Funcoes.vCODEMPRESA. The fields therefore always show stored data and drop any unsaved
        ' edits, and SelecionarEmpresa must set that code before calling here.
        Funcoes.dadosConfigurador = ConfiguracaoEmpresa.ListarDadosConfiguracao(Funcoes.vCODEMPRESA)

        ' The provider list is bound only once. Binding a new array on a later call would rebuild
        ' the items and move the selection that SelecionarEmpresa sets just before calling this
        ' method.
        If cbxPrestadora.DataSource Is Nothing Then
            cbxPrestadora.DataSource = System.Enum.GetValues(GetType(Enumeradores.Prestadora))
        End If

        ' Both show/hide buttons are reset to the first image of ImgsOlhoMagico, so each load
        ' starts from the same button state.
        BtnOlhoMagicoUsuario.Image = ImgsOlhoMagico.Images(0)
        BtnOlhoMagicoProxy.Image = ImgsOlhoMagico.Images(0)

        ActivateMdiChild(Me)

        tabControl.Enabled = True

        BloquearDesbloquearGroupDevExpress()

        ' The key is shown in every mode, but SelecionarEmpresa enables the key field only on the
        ' path that includes a new configuration.
        txtChave.Text = dadosConfigurador.Chave

        txtUrlWebService.Text = dadosConfigurador.UrlWebService
        txtUrlAutenticidade.Text = dadosConfigurador.UrlAutenticidade

        txtProxy.Text = dadosConfigurador.Proxy
        txtPorta.Text = dadosConfigurador.Porta
        txtDominio.Text = dadosConfigurador.Dominio
        txtUsuarioProxy.Text = dadosConfigurador.UsuarioProxy

        ' The proxy password goes through Funcoes.DescriptografaSenha, a different routine from
        ' Funcoes.decrypt, which is used for txtSenha further down.
        txtSenhaProxy.Text = (Funcoes.DescriptografaSenha(dadosConfigurador.SenhaProxy))

        ' These combos are set by SelectedValue, so the stored value is matched against the
        ' combo's bound values rather than item positions.
        cbxNaturezaOperacao.SelectedValue = dadosConfigurador.NaturezaOperacao

        cbxRegimeTributacao.SelectedValue = dadosConfigurador.RegimeTributacao

        cbxTipoRPS.SelectedValue = dadosConfigurador.TipoRps

        cbxCodItemListaServico.SelectedValue = dadosConfigurador.ItemListaServico

        chkIncentivoCultural.Checked = dadosConfigurador.IncentivoCulturalFiscal

        chkProducao.Checked = dadosConfigurador.AmbienteProducao

        txtSerieRPS.Text = dadosConfigurador.SerieRps

        txtNumeroLote.Text = dadosConfigurador.NumeroLote

        ' Providers IPM, ATENDE_NET and IPM_SISTEMAS always show 1 RPS per batch whatever is
        ' stored. For example, a stored MaxQtdRpsLote of 50 displays as "1" for IPM and as 50 for
        ' any other provider.
        txtQuantRps.Text = If(
            {Enumeradores.Prestadora.IPM, Enumeradores.Prestadora.ATENDE_NET, Enumeradores.Prestadora.IPM_SISTEMAS}.Contains(vPrestadora),
            "1",
            dadosConfigurador.MaxQtdRpsLote)

        chkExibeVencimentoNota.Checked = dadosConfigurador.ExibeVencimentoNota

        chkSepararServicos.Checked = dadosConfigurador.SeparaServicos

        chkAliquotaISSZerada.Checked = dadosConfigurador.AliquotaISSZerada

        chkDadosGeraisTomador.Checked = dadosConfigurador.DadosGeraisTomador

        chkDadosGeraisLocalPrestacao.Checked = dadosConfigurador.DadosGeraisLocalPrestacao

        txtUsuarioCnpj.Text = dadosConfigurador.Usuario

        txtSenha.Text = Funcoes.decrypt(dadosConfigurador.Senha)

        chkConciliaLote.Checked = dadosConfigurador.ConciliaLote

        chkUsaCertificado.Checked = dadosConfigurador.UsaCertificado

        cbxRpsNota.Checked = dadosConfigurador.EmailRps

        txtPastaXmls.Text = dadosConfigurador.PastaXMLs

        TxtPastaPdfs.Text = dadosConfigurador.DiretorioNotasPdf

        chkUsaServidorEmail.Checked = dadosConfigurador.UsaServidorEmail

        chkAssinarXmlConsulta.Checked = dadosConfigurador.AssinarXmlConsulta

        chkAssinarXmlCancelamento.Checked = dadosConfigurador.AssinarXmlCancelamento

        chkExibirValoresDiscriminacaoServicos.Checked = dadosConfigurador.ExibirValoresDiscriminacaoServicos

        ChkUsaCodCompletoLc116.Checked = dadosConfigurador.UsaCodCompletoLc116

        TxtSerieAutorizada.Text = dadosConfigurador.SerieAutorizada

        ChkExportaServicoPrestadoIssNet.Checked = dadosConfigurador.ExportaServicoPrestadoIssNet

        chkUtilizarRotinaEmailService.Checked = dadosConfigurador.UtilizarRotinaEmailService

        chkQuebrarLinhasDiscriminacaoServicos.Checked = dadosConfigurador.QuebrarLinhasDiscriminacaoServicos

        chkUtilizarDevExpress.Checked = dadosConfigurador.UtilizarDevExpress

        chkUtilizaLayoutEspelhoPadraoDevExpress.Checked = dadosConfigurador.UtilizaLayoutEspelhoPadraoDevExpress

        chkUtilizaCertificadoDataValidade.Checked = dadosConfigurador.UtilizaCertificadoDataValidade

        chkNaoEnviarEmailEmissaoNota.Checked = dadosConfigurador.NaoEnviarEmailEmissaoNota

        chkNaoExibirMensagemEspelhoNfse.Checked = dadosConfigurador.NaoExibirMensagemEspelhoNfse

        chkNaoEnviarServicosZeradosXml.Checked = dadosConfigurador.NaoEnviarServicosZeradosXml

        chkNaoEnviarCopiaEmail.Checked = dadosConfigurador.NaoEnviarCopiaEmail

        chkZerarBaseIss.Checked = dadosConfigurador.ZerarBaseIss

        chkUtilizaQuantidadeServicosAdicionaisCliente.Checked = dadosConfigurador.UtilizaQuantidadeServicosAdicionaisCliente

        chkFiltrarPorRpsEmail.Checked = dadosConfigurador.FiltrarPorRpsEmail

        chkExibirNfseNavegador.Checked = dadosConfigurador.ExibirNfseNavegador

        chkPermiteBaseIssZerada.Checked = dadosConfigurador.PermiteBaseISSZerada

        chkEnviarSomenteLinkNfse.Checked = dadosConfigurador.EnviarSomenteLinkNfse

        txtQtdeConsultas.Text = dadosConfigurador.QtdeConsultas

        chkTransparenciaDetalhada.Checked = dadosConfigurador.TransparenciaDetalhada

        chkUtilizaSituacaoTributariaPadraoAtendeNet.Checked = dadosConfigurador.UtilizaRegimePadraoAtendenet

        chkConsideraEnvioBoletoCadClientes.Checked = dadosConfigurador.ConsideraEnvioBoletoCadClientes

        chkUsaNumeroReciboService.Checked = dadosConfigurador.UsaNumeroReciboService

        ChkAlterarNomenclaturaParaNotaCobranca.Checked = dadosConfigurador.AlterarNomenclaturaParaNotaCobranca

        chkImprimirNumeroRpsRecibo.Checked = dadosConfigurador.ImprimirNumeroRpsRecibo

        ' LayoutReciboLocacao is stored 1-based and the combo index is 0-based. A stored 1 selects
        ' the first layout and 2 the second. A stored 0 gives -1, which leaves no item selected.
        cbxLayoutEnvio.SelectedIndex = dadosConfigurador.LayoutReciboLocacao - 1

        txtAnexoPrefeitura.Text = dadosConfigurador.AnexoPrefeitura

        txtReceitaBrutaPrefeitura.Value = dadosConfigurador.ReceitaBrutaPrefeitura

        ' DateTimePicker.Value throws ArgumentOutOfRangeException below MinDate. An unset date
        ' such as DateTime.MinValue is therefore raised to the picker's MinDate instead of failing
        ' the whole load.
        dtDataInicioAtividadesPrefeitura.Value = If(dadosConfigurador.DataInicioAtividadesPrefeitura < dtDataInicioAtividadesPrefeitura.MinDate,
                                 dtDataInicioAtividadesPrefeitura.MinDate,
                                 dadosConfigurador.DataInicioAtividadesPrefeitura)

        ' Unlike the receipt layout, this setting is stored as the 0-based combo index and
        ' assigned directly. The same holds for the other SelectedIndex assignments below. A
        ' number beyond the item count makes the setter throw.
        cbxAcaoEnvioEmailEnderecoInvalido.SelectedIndex = dadosConfigurador.AcaoEnvioEmailEnderecoInvalido

        chkSomenteEnviarLoteQuandoNaoHouverPendencias.Checked = dadosConfigurador.SomenteEnviarLoteQuandoNaoHouverPendencias

        chkVoltarNumeracaoLoteNaExclusao.Checked = dadosConfigurador.VoltarNumeracaoLoteNaExclusao

        chkNaoEnviarBoletoQuandoAgrupamentoFaturas.Checked = dadosConfigurador.NaoEnviarBoletoQuandoAgrupamentoFaturas

        ' The loaded flag is also kept in a form-level field, so the value read from storage stays
        ' available after the user toggles the checkbox.
        informaAliquotaISSEmValorPercentual = dadosConfigurador.InformaAliquotaISSEmValorPercentual
        chkInformaAliquotaISSEmValorPercentual.Checked = dadosConfigurador.InformaAliquotaISSEmValorPercentual

        chkUtilizaLayoutBetha202.Checked = dadosConfigurador.UtilizaLayoutBetha202

        ChkNaoInformarIMCancelamento.Checked = dadosConfigurador.NaoInformarIMNoCancelamento

        chkPrefAcataEnderecoXml.Checked = dadosConfigurador.PrefeituraAcataEnderecoXml

        chkDetalhaServicosAdicionais.Checked = dadosConfigurador.DetalhaServicosAdicionais

        chkUtilizaAliquotaQuatroCasas.Checked = dadosConfigurador.UtilizaAliquotaQuatroCasas

        ChkEnviarAliquotaIssComoPadrao.Checked = dadosConfigurador.EnviarAliquotaIssComoPadrao

        ChkEnviarIE.Checked = dadosConfigurador.EnviarIE

        ChkEnviarAliquotaIssNoXml.Checked = dadosConfigurador.EnviarAliquotaIssNoXml

        chkUtilizaCodigoUnidadeServicoPreCadastrada.Checked = dadosConfigurador.UtilizaCodigoUnidadeServicoPreCadastrada

        txtChaveAutenticacao.Text = dadosConfigurador.ChaveAutenticacao

        TxtCnpjRemetenteDsf.Text = dadosConfigurador.CnpjRemetenteDsf

        chkUtilizaDataMovimentoParaEmissao.Checked = dadosConfigurador.UtilizaDataMovimentoParaEmissao

        chkEnviarIdentificacaoRPSnoXML.Checked = dadosConfigurador.EnviarIdentificacaoRPSnoXML

        chkUtilizaCampoTextoNotaFiscalServicosAdicionais.Checked = dadosConfigurador.UtilizaCampoTextoNotaFiscalServicosAdicionais

        chkInfiscEnviaTagCobranca.Checked = dadosConfigurador.InfiscEnviaTagCobranca

        ' This checkbox shows the same EnviarIE flag as ChkEnviarIE above, so both controls start
        ' out identical.
        ChkEnviaInscricaoEstadual.Checked = dadosConfigurador.EnviarIE

        cbxAcaoEnvioEmailBoletoNaoGerado.SelectedIndex = dadosConfigurador.AcaoEnvioEmailBoletoNaoGerado

        cbxAcaoEnvioEmailPdfNfseNaoGerado.SelectedIndex = dadosConfigurador.AcaoEnvioEmailPdfNfseNaoGerado

        ' Set by SelectedItem, so the stored value must equal one of the combo's items to be
        ' selected; its position plays no part.
        CbxAliquotaEtheriumtech.SelectedItem = dadosConfigurador.AliquotaEtheriumtech

        chkEnviarTagFatura.Checked = dadosConfigurador.EnviarTagFatura

        cbxCampoIdentificadorSimplesNacional.SelectedIndex = dadosConfigurador.CampoIdentificadorSimplesNacional

        CbxRegApTribSN.SelectedIndex = dadosConfigurador.RegApTribSN

        TxtDescricaoReciboLocacao.Text = dadosConfigurador.DescricaoReciboLocacao

        CbxModeloDocumentoExportaIssNet.SelectedItem = dadosConfigurador.ModeloDocumentoExportaIssNet

        chkEnviaCSTConfigurada.Checked = dadosConfigurador.EnviaCSTConfigurada

        TxtD2tiTokenEmissaoNFSe.Text = dadosConfigurador.TokenEmissaoNFSe

        ChkTributarNotaLocacaoMunicipioPrestador.Checked = dadosConfigurador.TributarNotaLocacaoMunicipioPrestador

        ChkDetalharRetencaoISSTextoNota.Checked = dadosConfigurador.DetalharRetencaoISSTextoNota

        ChkEnviarAliquotaISSGeracaoLote.Checked = dadosConfigurador.EnviarAliquotaISSGeracaoLote

        ' Clamped to MinDate for the same reason as the activity start date above.
        dtpDataAdesaoSimplesNacional.Value = If(dadosConfigurador.DataAdesaoSimplesNacional < dtpDataAdesaoSimplesNacional.MinDate, dtpDataAdesaoSimplesNacional.MinDate, dadosConfigurador.DataAdesaoSimplesNacional)

        txtAliquotaSimplesNacional.Value = dadosConfigurador.AliquotaSimplesNacional

        ChkEnviarValorLiquidoObservacaoNota.Checked = dadosConfigurador.EnviarValorLiquidoObservacaoNota

        ChkMonitoramentoPrestadoNoEnderecoPrestador.Checked = dadosConfigurador.MonitoramentoPrestadoNoEnderecoPrestador

        ChkExibirDuplicatasDiscriminacaoServicos.Checked = dadosConfigurador.ExibirDuplicatasDiscriminacaoServicos

        ChkEnviarFormaPagamento.Checked = dadosConfigurador.EnviarFormaPagamento

        ChkNaoUtilizarApiDeOlhoNoImposto.Checked = dadosConfigurador.NaoUtilizarApiDeOlhoNoImposto

        chkPrestadoraEnviaLoteContinuamente.Checked = dadosConfigurador.PrestadoraEnviaLoteContinuamente

        ChkSolicitarLiberacaoExclusaoLote.Checked = dadosConfigurador.SolicitarLiberacaoExclusaoLoteNaoProcessado

        ChkEnviarApenasServicosAdicionais.Checked = dadosConfigurador.EnviarApenasServicosAdicionais

        ChkEnviarTextoDadosRPS.Checked = dadosConfigurador.EnviarTextoDadosRPS

        chkEnviarInscricaoMunicipal.Checked = dadosConfigurador.EnviarInscricaoMunicipal

        CbxModeloRelatorio.SelectedIndex = dadosConfigurador.ModeloRelatorio

        ChkUtilizarDataEmissaoRpsAtual.Checked = dadosConfigurador.UtilizarDataEmissaoRpsAtual

        ChkValidaCertificadoVencido.Checked = dadosConfigurador.ValidaCertificadoVencido

        ChkRegimeISSHomologado.Checked = dadosConfigurador.RegimeISSHomologado

        ChkEnviaValorAliquotaISSConformeTelaPrincipal.Checked = dadosConfigurador.EnviaValorAliquotaISSConformeTelaPrincipal

        ChkUtilizaRpsPrefeituraParaCancelamento.Checked = dadosConfigurador.UtilizaRpsPrefeituraParaCancelamento

        ChkSempreEnviarMensagemRetencaoISS.Checked = dadosConfigurador.SempreEnviarMensagemRetencaoISS

        ChkEnviarServicoDescricaoItemNota.Checked = dadosConfigurador.EnviarServicoDescricaoItemNota

        ChkSeparaServicosAgrupados.Checked = dadosConfigurador.SeparaServicosAgrupados

        ChkExibeInstrucaoNormativaRFBInss.Checked = dadosConfigurador.ExibeInstrucaoNormativaRFBInss

        ChkEnviarValorNotaTagFatura.Checked = dadosConfigurador.EnviarTagFatura

        ChkExibirNfseComDuplicataLiquidada.Checked = dadosConfigurador.ExibirNfseComDuplicataLiquidada

        CbxFormaEnvioTagEmail.SelectedIndex = dadosConfigurador.FormaEnvioTagEmail

        ChkValidarArquivoXmlAntesTransmissao.Checked = dadosConfigurador.ValidarArquivoXmlAntesTransmissao

        ChkMarcarImpressoEmailsEnviados.Checked = dadosConfigurador.MarcarImpressoEmailsEnviados

        ChkEnviarDocumentoFormatoDigital.Checked = dadosConfigurador.EnviarDocumentoFormatoDigital

        ' NumericUpDown.Value throws ArgumentOutOfRangeException when the stored number lies
        ' outside the control's Minimum and Maximum range. No clamping is applied here, unlike for
        ' the date pickers.
        NumericListaRpsGeradosMaisDeXDias.Value = dadosConfigurador.ListaRpsGeradosMaisDeXDias

        NumericIntervaloDataInicialFinal.Value = dadosConfigurador.IntervaloDataInicialFinal

        ChkVisualizarNfseUrlAutenticidade.Checked = dadosConfigurador.VisualizarNfseUrlAutenticidade

        CbxTipoEnquadramento.SelectedValue = dadosConfigurador.TipoEnquadramento

        CbxTipoRecolhimentoISS.SelectedValue = dadosConfigurador.TipoRecolhimentoISS

        TxtIdEntidade.Text = dadosConfigurador.IdEntidade

        ' The stored ListaOperacoes is passed unchanged to SetaItemsChkListaOperacoes, which sets
        ' the checked list items.
        SetaItemsChkListaOperacoes(dadosConfigurador.ListaOperacoes)

        ChkSempreEnviarValorIss.Checked = dadosConfigurador.SempreEnviarValorIss

        ChkNaoUtilizaMensagemLivrePadrao.Checked = dadosConfigurador.NaoUtilizaMensagemLivrePadrao

        CbxFormaEnvioNumeroEndereco.SelectedIndex = dadosConfigurador.FormaEnvioNumeroEndereco

        CbxFormaEnvioRelatorioGR.SelectedIndex = dadosConfigurador.FormaEnvioRelatorioGR

        CbxNomenclaturaDosArquivos.SelectedIndex = dadosConfigurador.NomenclaturaDosArquivos

        ' A missing image clears the picture box instead of leaving it untouched, so a logo from a
        ' previously loaded company does not stay on screen. The company logo is drawn twice, each
        ' time sized to its own box.
        If dadosConfigurador.LogoEmpresa IsNot Nothing Then
            AtualizarImagemPictureBox(dadosConfigurador.LogoEmpresa, pictureBoxLogo, pictureBoxLogo.Width, pictureBoxLogo.Height)
            AtualizarImagemPictureBox(dadosConfigurador.LogoEmpresa, PictureBoxLogoEmpresa, PictureBoxLogoEmpresa.Width, PictureBoxLogoEmpresa.Height)
        Else
            LimparImagem(pictureBoxLogo)
            LimparImagem(PictureBoxLogoEmpresa)
        End If

        If dadosConfigurador.LogoPrefeitura IsNot Nothing Then
            AtualizarImagemPictureBox(dadosConfigurador.LogoPrefeitura, PictureBoxLogoPrefeitura, PictureBoxLogoPrefeitura.Width, PictureBoxLogoPrefeitura.Height)
        Else
            LimparImagem(PictureBoxLogoPrefeitura)
        End If

        If dadosConfigurador.LogoPrefeitura IsNot Nothing Then
            AtualizarImagemPictureBox(dadosConfigurador.LogoPrefeitura, PictureBoxLogoPrefeitura, PictureBoxLogoPrefeitura.Width, PictureBoxLogoPrefeitura.Height)
        Else
            LimparImagem(PictureBoxLogoPrefeitura)
        End If

        If dadosConfigurador.LogoDanfe IsNot Nothing Then
            AtualizarImagemPictureBox(dadosConfigurador.LogoDanfe, PictureBoxLogoDanfe, PictureBoxLogoDanfe.Width, PictureBoxLogoDanfe.Height)
        Else
            LimparImagem(PictureBoxLogoDanfe)
        End If

        If dadosConfigurador.ImagemPublicidadeBoleto IsNot Nothing Then
            AtualizarImagemPictureBox(dadosConfigurador.ImagemPublicidadeBoleto, pictureBoxPublicidadeBoleto, pictureBoxPublicidadeBoleto.Width, pictureBoxPublicidadeBoleto.Height)
        Else
            LimparImagem(pictureBoxPublicidadeBoleto)
        End If

        ' Marks the form as editing an existing configuration. SelecionarEmpresa sets "Incluindo"
        ' instead when it creates a new one.
        lbOperacao.Text = "Alterando"

        ' DSF and DSF_NEW are always shown as production, overriding the AmbienteProducao value
        ' loaded above. This must come before the colouring below.
        If vPrestadora = Enumeradores.Prestadora.DSF Or vPrestadora = Enumeradores.Prestadora.DSF_NEW Then
            chkProducao.Checked = True
        End If

        ' The URL fields turn red only when the production box is enabled and unchecked, and blue
        ' otherwise. Because the DSF override runs first, DSF providers always get blue.
        If chkProducao.Enabled AndAlso Not chkProducao.Checked Then
            txtUrlWebService.ForeColor = Color.Red
            txtUrlAutenticidade.ForeColor = Color.Red
        Else
            txtUrlWebService.ForeColor = Color.Blue
            txtUrlAutenticidade.ForeColor = Color.Blue
        End If

    End Sub

    ''' <summary>
    ''' Entry point for choosing a company. It loads company and configuration data and sets the
    ''' shared company code, then either edits or offers to create a configuration depending on
    ''' lbEmpresa. The function returns no value.
    ''' </summary>
    Private Function SelecionarEmpresa(ByVal codEmpresa As String, Optional novaPrestadora As String = "")

        dadosEmpresa = Empresa.ListarDadosEmpresa(codEmpresa)

        dadosConfigurador = ConfiguracaoEmpresa.ListarDadosConfiguracao(CInt(codEmpresa))

        ' Must run before preencherCampos, which reloads the configuration through
        ' Funcoes.vCODEMPRESA rather than the codEmpresa passed here.
        Funcoes.vCODEMPRESA = CInt(codEmpresa)

        ' CLng turns the CNPJ digits into a number, and the custom format adds the separators and
        ' pads leading zeros back. For example, "01234567000189" becomes 1234567000189 and then
        ' "01.234.567/0001-89". This runs before the Try, so a non-numeric CNPJ raises an
        ' exception to the caller.
        txtDadosEmpresa.Text = $"CNPJ: {String.Format("{0:00\.000\.000\/0000\-00}", CLng(dadosEmpresa.CNPJ)) & vbNewLine}IM: {dadosEmpresa.IM & vbNewLine & dadosEmpresa.Cidade} - {dadosEmpresa.Estado}"

        ' Covers both modes. The inner Try in edit mode reports its own errors, so this Catch sees
        ' only failures from the create path.
        Try

            'Só configura PRESTADORA se a entrada for pelo menu Editar Dados da Prestadora, pois caso ator já tenha configuração e
            'seja acessado pelo menu Transações, vai passar por aqui para configurar a variável dadosConFiguração, mas não pode trocar a prestadora

            If lbEmpresa.Text = "Empresa:" Then
                ' Enum.Parse throws ArgumentException when the name is empty or matches no member.
                ' The inner Catch then shows the error, and neither preencherCampos nor the grid
                ' load runs.
                Try
                    'Se já tem configuração cadastrada ou se foi passada uma prestadora, carrega ela. Senão vai carregar o nome da prestadora com EM BRANCO

                    cbxPrestadora.SelectedItem = System.Enum.Parse(GetType(Enumeradores.Prestadora), If(String.IsNullOrEmpty(novaPrestadora), dadosConfigurador.Prestadora, novaPrestadora))

                    ' Called only after the provider is selected, so the provider-specific rules
                    ' inside run against the new choice.
                    preencherCampos(vPrestadora)
                    CarregarGridCodigosTributacao(Nothing)
                Catch ex As Exception
                    MsgBox(GetExceptionInfo(ex, "SelecionarEmpresa"), MsgBoxStyle.Critical, "Erro")
                End Try
            Else
                If lbEmpresa.Text = "Selecione a empresa que deseja cadastrar:" Then
                    ' The code is padded to four digits for both the message and the lookup. For
                    ' example, "7" becomes "0007".
                    Dim resp = MsgBox("Empresa: " & codEmpresa.ToString.PadLeft(4, "0") & " não possui configurações para NFS-e. " & vbCrLf & "Deseja cadastrar ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirmação")

                    Dim prestadoraEmpresa As String
                    If resp = vbYes Then
                        ' An empty result means no integration exists for the company's
                        ' municipality. Any other value must be a Prestadora member name for the
                        ' Parse below.
                        prestadoraEmpresa = LocalizaPrestadora(codEmpresa.ToString.PadLeft(4, "0"))

                        ' On a new configuration only the key field is unlocked and the provider
                        ' is selected. preencherCampos is not called on this path.
                        If Not String.IsNullOrEmpty(prestadoraEmpresa) Then
                            lbChave.Enabled = True
                            txtChave.Enabled = True

                            lbOperacao.Text = "Incluindo"

                            cbxPrestadora.SelectedItem = System.Enum.Parse(GetType(Enumeradores.Prestadora), prestadoraEmpresa)
                        Else
                            ' With no integration the operation label is cleared and the form
                            ' returns to CadastrarEmpresa.
                            MsgBox($"O município de {dadosEmpresa.Cidade}-{dadosEmpresa.Estado}, IBGE:{dadosEmpresa.IBGE}, não possui integração disponível!")
                            lbOperacao.Text = String.Empty
                            ControlarObjetosDoFormulario()
                            CadastrarEmpresa()
                        End If

                        ' Runs after a Yes answer whether or not a provider was found.
                        CarregarGridCodigosTributacao(Nothing)
                    Else
                        ' Answering No goes straight back to CadastrarEmpresa without changing the
                        ' form fields.
                        Call CadastrarEmpresa()
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "SelecionarEmpresa"), MsgBoxStyle.Critical, "Erro")
        End Try
    End Function
End Class
End Namespace
