' Fills the NFS-e configuration form's parameter combo boxes and resets the form to an empty state
' with no provider options shown. CarregarComboBoxParametros takes one combo and finds it by
' reference among the form's known combos. It then either binds a fixed code list built from
' paired code and description arrays, or binds an enum's values, and picks a default in each case.
' Enum-backed combos also write their default into dadosConfigurador, so the form and that object
' start from the same choice. LimparCampos blanks inputs, unchecks options, hides and disables the
' provider-specific controls and group boxes, and puts the enum combos back on the same defaults.
' It sets those combos through SelectedItem, so it expects CarregarComboBoxParametros to have
' bound them first.
#Region "Imports"

Imports System.DirectoryServices.ActiveDirectory
Imports BetterComboEdit.BetterComboEdit
Imports DevExpress.DataAccess.Json
Imports Inside.Service
Imports Inside.Service.Servicos
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores
Imports ServiceNFSe.WebService.Parametros.Consulta

#End Region

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits Form

    ''' <summary>
    ''' Configura o DataSource dos comboBox
    ''' </summary>
    Public Sub CarregarComboBoxParametros(Combo As ComboBox)
        ' Collects ClassItemDoCbx entries for the fixed-list combos. The enum-backed branches
        ' leave it empty, which is how the binding block after Try knows to skip them.
        Dim cbxItens As New ArrayList
        Try

            ' Combos are matched by reference (Is), so a combo that matches no branch is left
            ' untouched. ItemCodigo and ItemDescricao pair by index and must stay the same length,
            ' because the loop runs to ItemCodigo's length and reads ItemDescricao with the same
            ' index.
            If Combo Is cbxAcaoEnvioEmailEnderecoInvalido Then
                ' The string literals are stored as Integer elements, so
                ' ItemCodigo(index).ToString gives the digit back when the display text is built.
                Dim ItemCodigo As Integer() = {"0", "1", "2"}
                Dim ItemDescricao As String() = {"Nenhuma", "Alertar, informa o usuário e envia a mensagem", "Não Enviar, não envia a mensagem"}

                For index As Integer = 0 To ItemCodigo.Length - 1
                    ' Each entry gets a display text of code, dash and description, and keeps the
                    ' numeric code as its value. For index 2 this gives "2 - Não Enviar, não envia
                    ' a mensagem" with code 2.
                    cbxItens.Add(New ClassItemDoCbx(ItemCodigo(index).ToString & " - " & ItemDescricao(index), ItemCodigo(index)))
                Next
            ElseIf Combo Is cbxLayoutEnvio Then
                ' Codes start at 1 here, not 0: index 0 gives "1 - Nota de Cobrança" and index 1
                ' gives "2 - Recibo".
                Dim ItemCodigo As Integer() = {"1", "2"}
                Dim ItemDescricao As String() = {"Nota de Cobrança", "Recibo"}

                For index As Integer = 0 To ItemCodigo.Length - 1
                    cbxItens.Add(New ClassItemDoCbx(ItemCodigo(index).ToString & " - " & ItemDescricao(index), ItemCodigo(index)))
                Next
            ElseIf Combo Is cbxAcaoEnvioEmailBoletoNaoGerado Then
                ' Uses the same three codes and texts as the invalid-address combo. The lists are
                ' separate, so editing one does not change the other.
                Dim ItemCodigo As Integer() = {"0", "1", "2"}
                Dim ItemDescricao As String() = {"Nenhuma", "Alertar, informa o usuário e envia a mensagem", "Não Enviar, não envia a mensagem"}

                For index As Integer = 0 To ItemCodigo.Length - 1
                    cbxItens.Add(New ClassItemDoCbx(ItemCodigo(index).ToString & " - " & ItemDescricao(index), ItemCodigo(index)))
                Next
            ElseIf Combo Is cbxAcaoEnvioEmailPdfNfseNaoGerado Then
                ' Two choices only: code 0 skips the e-mail and code 1 sends the default espelho.
                ' Code 1 is chosen as the default below.
                Dim ItemCodigo As Integer() = {"0", "1"}
                Dim ItemDescricao As String() = {"Não Enviar o E-mail", "Enviar o espelho padrao"}

                For index As Integer = 0 To ItemCodigo.Length - 1
                    cbxItens.Add(New ClassItemDoCbx(ItemCodigo(index).ToString & " - " & ItemDescricao(index), ItemCodigo(index)))
                Next
            ElseIf Combo Is cbxCampoIdentificadorSimplesNacional Then
                ' Code 0 maps to Simples Estadual and code 1 to Simples Nacional. The default
                ' chosen below is 1.
                Dim ItemCodigo As Integer() = {"0", "1"}
                Dim ItemDescricao As String() = {"Simples Estadual", "Simples Nacional"}

                For index As Integer = 0 To ItemCodigo.Length - 1
                    cbxItens.Add(New ClassItemDoCbx(ItemCodigo(index).ToString & " - " & ItemDescricao(index), ItemCodigo(index)))
                Next
            ElseIf Combo Is CbxRegApTribSN Then
                ' Four codes, 0 to 3, one for each description; two of the descriptions span extra
                ' source lines. The default below is code 2, the third description.
                Dim ItemCodigo As Integer() = {"0", "1", "2", "3"}
                Dim ItemDescricao As String() = {"Nenhum", "Federais e municipal pelo SN",
                                                 "Federais pelo SN e o ISSQN pela NFS-e conforme respectiva legislação municipal do tributo",
                                                 "Federais e municipal pela NFS-e conforme respectivas legilações federal e municipal de cada tributo"}

                For index As Integer = 0 To ItemCodigo.Length - 1
                    cbxItens.Add(New ClassItemDoCbx(ItemCodigo(index).ToString & " - " & ItemDescricao(index), ItemCodigo(index)))
                Next
            ElseIf Combo Is CbxModeloRelatorio Then
                ' Binds the enum values only while the combo has no DataSource, so repeated calls
                ' do not rebind. Each call still resets the selection and the configurator value
                ' below.
                If Combo.DataSource Is Nothing Then
                    Combo.DataSource = [Enum].GetValues(GetType(TipoRelatorio))
                End If

                ' SelectedItem takes the enum member itself, because the DataSource is the array
                ' returned by Enum.GetValues.
                Combo.SelectedItem = TipoRelatorio.NotaFiscalServico

                ' Stores the same default in dadosConfigurador, so the saved setting matches what
                ' the combo shows before the user changes anything.
                dadosConfigurador.ModeloRelatorio = TipoRelatorio.NotaFiscalServico
            ElseIf Combo Is CbxFormaEnvioTagEmail Then
                ' Follows the same pattern as the report model: bind once, force the default
                ' selection, then store it in dadosConfigurador.
                If Combo.DataSource Is Nothing Then
                    Combo.DataSource = [Enum].GetValues(GetType(FormaEnvioTagEmail))
                End If

                Combo.SelectedItem = FormaEnvioTagEmail.EnviarTodosConfigurados

                dadosConfigurador.FormaEnvioTagEmail = FormaEnvioTagEmail.EnviarTodosConfigurados
            ElseIf Combo Is CbxFormaEnvioNumeroEndereco Then
                ' The address-number setting defaults to EnviarZero, both on screen and in
                ' dadosConfigurador.
                If Combo.DataSource Is Nothing Then
                    Combo.DataSource = [Enum].GetValues(GetType(FormaEnvioNumeroEndereco))
                End If

                Combo.SelectedItem = FormaEnvioNumeroEndereco.EnviarZero

                dadosConfigurador.FormaEnvioNumeroEndereco = FormaEnvioNumeroEndereco.EnviarZero

            ElseIf Combo Is CbxFormaEnvioRelatorioGR Then
                ' The GR report setting defaults to sending for every billing type.
                If Combo.DataSource Is Nothing Then
                    Combo.DataSource = [Enum].GetValues(GetType(FormaEnvioRelatorioGR))
                End If

                Combo.SelectedItem = FormaEnvioRelatorioGR.EnviarEmTodosOsTiposDeFaturamento

                dadosConfigurador.FormaEnvioRelatorioGR = FormaEnvioRelatorioGR.EnviarEmTodosOsTiposDeFaturamento
            ElseIf Combo Is CbxNomenclaturaDosArquivos Then
                ' File naming defaults to NumeroNotaRazaoSocialCliente.
                If Combo.DataSource Is Nothing Then
                    Combo.DataSource = [Enum].GetValues(GetType(NomenclaturaDosArquivos))
                End If

                Combo.SelectedItem = NomenclaturaDosArquivos.NumeroNotaRazaoSocialCliente

                dadosConfigurador.NomenclaturaDosArquivos = NomenclaturaDosArquivos.NumeroNotaRazaoSocialCliente
            ElseIf Combo Is CbxAliquotaEtheriumtech Then
                ' Codes 1 to 4 pair with masks of one to four decimal places, so code n means n
                ' places. The default below is 4, shown as "4 - 0,0000".
                Dim ItemCodigo As Integer() = {"1", "2", "3", "4"}
                Dim ItemDescricao As String() = {"0,0", "0,00", "0,000", "0,0000"}

                For index As Integer = 0 To ItemCodigo.Length - 1
                    cbxItens.Add(New ClassItemDoCbx(ItemCodigo(index).ToString & " - " & ItemDescricao(index), ItemCodigo(index)))
                Next
            End If

        Catch ex As Exception
            ' Errors are shown in a modal box and not rethrown. Any items added before the failure
            ' still reach the binding block below.
            MsgBox(GetExceptionInfo(ex, "CarregarComboBoxParametros"), MsgBoxStyle.Critical, "Erro")
        End Try

        ' An empty list means an enum branch ran or the combo matched no branch. In both cases the
        ' combo keeps its current DataSource and selection.
        If cbxItens.Count <> 0 Then
            'seta códigos e descrições
            Combo.DataSource = cbxItens
            ' These names refer to properties of ClassItemDoCbx: the combo displays descreveItem
            ' and reports codigoItem as its SelectedValue.
            Combo.DisplayMember = "descreveItem"
            Combo.ValueMember = "codigoItem"

            ' Seleciona o item padrão
            If Combo Is cbxAcaoEnvioEmailEnderecoInvalido Then
                ' Defaults are requested by code through SelectedValue, which comes after
                ' ValueMember is set, since setting SelectedValue on a list control with no
                ' ValueMember throws. The Count check skips a combo with no items.
                If Combo.Items.Count > 0 Then Combo.SelectedValue = "2"
            ElseIf Combo Is cbxLayoutEnvio Then
                If Combo.Items.Count > 0 Then Combo.SelectedValue = "1"
            ElseIf Combo Is cbxAcaoEnvioEmailBoletoNaoGerado Then
                If Combo.Items.Count > 0 Then Combo.SelectedValue = "2"
            ElseIf Combo Is cbxAcaoEnvioEmailPdfNfseNaoGerado Then
                If Combo.Items.Count > 0 Then Combo.SelectedValue = "1"
            ElseIf Combo Is cbxCampoIdentificadorSimplesNacional Then
                If Combo.Items.Count > 0 Then Combo.SelectedValue = "1"
            ElseIf Combo Is CbxRegApTribSN Then
                If Combo.Items.Count > 0 Then Combo.SelectedValue = "2"
            ElseIf Combo Is CbxAliquotaEtheriumtech Then
                ' This combo defaults to code 4, four decimal places.
                If Combo.Items.Count > 0 Then Combo.SelectedValue = "4"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Limpa todos os campos
    ''' </summary>
    Private Sub LimparCampos()

        'Limpa as imagens
        LimparImagem(pictureBoxLogo)
        LimparImagem(PictureBoxLogoEmpresa)
        LimparImagem(PictureBoxLogoPrefeitura)
        LimparImagem(PictureBoxLogoDanfe)
        LimparImagem(pictureBoxPublicidadeBoleto)

        ' Raised at the start of the reset, alongside hiding the provider-specific options further
        ' down.
        _ocultaEspecificoPrestadora = True

        txtChave.Text = ""
        txtDadosEmpresa.Text = ""
        txtProxy.Text = ""
        txtPorta.Text = ""
        txtDominio.Text = ""
        txtUsuarioProxy.Text = ""
        txtSenhaProxy.Text = ""
        txtSerieRPS.Text = ""
        cbxVersaoLayout.Text = ""
        txtUrlWebService.Text = ""
        txtUrlAutenticidade.Text = ""
        txtUsuarioCnpj.Text = ""
        txtSenha.Text = ""
        lbOperacao.Text = ""
        txtPastaXmls.Text = ""
        TxtPastaPdfs.Text = ""
        txtQtdeConsultas.Text = ""
        ' Lot number and RPS quantity go back to "0" rather than blank, unlike the other text
        ' boxes.
        txtNumeroLote.Text = "0"
        txtQuantRps.Text = "0"
        chkIncentivoCultural.Checked = False
        chkProducao.Checked = False
        chkExibeVencimentoNota.Checked = False
        chkSepararServicos.Checked = False
        chkAliquotaISSZerada.Checked = False
        chkEnviarSomenteLinkNfse.Checked = False
        chkPermiteBaseIssZerada.Checked = False
        chkUtilizarRotinaEmailService.Checked = False
        chkQuebrarLinhasDiscriminacaoServicos.Checked = False
        chkUtilizarDevExpress.Checked = False
        chkUtilizaCertificadoDataValidade.Checked = False
        chkNaoEnviarEmailEmissaoNota.Checked = False
        chkNaoExibirMensagemEspelhoNfse.Checked = False
        chkNaoEnviarServicosZeradosXml.Checked = False
        chkNaoEnviarCopiaEmail.Checked = False
        chkZerarBaseIss.Checked = False
        chkUtilizaQuantidadeServicosAdicionaisCliente.Checked = False
        chkFiltrarPorRpsEmail.Checked = False
        chkExibirNfseNavegador.Checked = False
        chkConciliaLote.Checked = False
        chkUsaCertificado.Checked = False
        chkAssinarXmlConsulta.Checked = False
        chkExibirValoresDiscriminacaoServicos.Checked = False
        ChkExportaServicoPrestadoIssNet.Checked = False
        chkTransparenciaDetalhada.Checked = False
        chkUtilizaSituacaoTributariaPadraoAtendeNet.Checked = False
        ChkEnviarValorLiquidoObservacaoNota.Checked = False
        chkPrestadoraEnviaLoteContinuamente.Checked = False
        ChkEnviarServicoDescricaoItemNota.Checked = False
        ChkExibeInstrucaoNormativaRFBInss.Checked = False
        ChkSeparaServicosAgrupados.Checked = False
        chkDadosGeraisTomador.Checked = False
        chkDadosGeraisLocalPrestacao.Checked = False
        ChkExibirNfseComDuplicataLiquidada.Checked = False
        chkAssinarXmlCancelamento.Checked = False

        ' SelectedIndex -1 leaves these combos with nothing chosen: no provider, operation nature,
        ' tax regime, RPS type or service list code.
        cbxPrestadora.SelectedIndex = -1
        cbxNaturezaOperacao.SelectedIndex = -1
        cbxRegimeTributacao.SelectedIndex = -1
        cbxTipoRPS.SelectedIndex = -1
        cbxCodItemListaServico.SelectedIndex = -1

        ' The key and authenticity-URL fields and the whole tab control are disabled, so no
        ' settings tab can be edited while the form is cleared. The layout version picker is
        ' hidden.
        lbChave.Enabled = False
        lbUrlAutenticidade.Enabled = False
        txtChave.Enabled = False
        txtUrlAutenticidade.Enabled = False
        tabControl.Enabled = False
        lbVersaoLayout.Visible = False
        cbxVersaoLayout.Visible = False

        txtAnexoPrefeitura.Text = ""
        txtReceitaBrutaPrefeitura.Value = 0
        ' The activity start date is reset to the current date and time rather than to a fixed
        ' value.
        dtDataInicioAtividadesPrefeitura.Value = Date.Now()
        tabControl.SelectedTab = tabTributacao
        cbxAcaoEnvioEmailEnderecoInvalido.SelectedIndex = -1
        ' This is the one combo reset to a value instead of to no selection: code 1, Nota de
        ' Cobrança.
        cbxLayoutEnvio.SelectedValue = 1
        cbxAcaoEnvioEmailBoletoNaoGerado.SelectedIndex = -1
        cbxAcaoEnvioEmailPdfNfseNaoGerado.SelectedIndex = -1
        CbxAliquotaEtheriumtech.SelectedIndex = -1
        cbxCampoIdentificadorSimplesNacional.SelectedIndex = -1
        CbxRegApTribSN.SelectedIndex = -1
        TxtDescricaoReciboLocacao.Text = String.Empty
        CbxModeloDocumentoExportaIssNet.SelectedIndex = -1

        ' From here, each provider-specific option is disabled, hidden and unchecked as a group of
        ' three. A cleared form therefore shows none of them and none keeps a checked value. Some
        ' were already unchecked above and are unchecked again here.
        ChkSempreEnviarValorIss.Enabled = False
        ChkSempreEnviarValorIss.Visible = False
        ChkSempreEnviarValorIss.Checked = False

        chkUtilizaDataMovimentoParaEmissao.Enabled = False
        chkUtilizaDataMovimentoParaEmissao.Visible = False
        chkUtilizaDataMovimentoParaEmissao.Checked = False

        chkVoltarNumeracaoLoteNaExclusao.Enabled = False
        chkVoltarNumeracaoLoteNaExclusao.Visible = False
        chkVoltarNumeracaoLoteNaExclusao.Checked = False

        chkSomenteEnviarLoteQuandoNaoHouverPendencias.Enabled = False
        chkSomenteEnviarLoteQuandoNaoHouverPendencias.Visible = False
        chkSomenteEnviarLoteQuandoNaoHouverPendencias.Checked = False

        ChkUsaCodCompletoLc116.Enabled = False
        ChkUsaCodCompletoLc116.Visible = False
        ChkUsaCodCompletoLc116.Checked = False


        ChkEnviarAliquotaIssNoXml.Enabled = False
        ChkEnviarAliquotaIssNoXml.Visible = False
        ChkEnviarAliquotaIssNoXml.Checked = False

        chkEnviarInscricaoMunicipal.Enabled = False
        chkEnviarInscricaoMunicipal.Visible = False
        chkEnviarInscricaoMunicipal.Checked = False

        chkDadosGeraisLocalPrestacao.Enabled = False
        chkDadosGeraisLocalPrestacao.Visible = False
        chkDadosGeraisLocalPrestacao.Checked = False

        ChkMonitoramentoPrestadoNoEnderecoPrestador.Enabled = False
        ChkMonitoramentoPrestadoNoEnderecoPrestador.Visible = False
        ChkMonitoramentoPrestadoNoEnderecoPrestador.Checked = False

        chkDadosGeraisTomador.Enabled = False
        chkDadosGeraisTomador.Visible = False
        chkDadosGeraisTomador.Checked = False

        ChkExibeInstrucaoNormativaRFBInss.Enabled = False
        ChkExibeInstrucaoNormativaRFBInss.Visible = False
        ChkExibeInstrucaoNormativaRFBInss.Checked = False

        chkUtilizaLayoutBetha202.Enabled = False
        chkUtilizaLayoutBetha202.Visible = False
        chkUtilizaLayoutBetha202.Checked = False

        'Foi criada opção de permitir ao usuário não enviar no cancelamento servico CancelarNota
        ChkNaoInformarIMCancelamento.Enabled = False
        ChkNaoInformarIMCancelamento.Visible = False
        ChkNaoInformarIMCancelamento.Checked = False

        chkPrefAcataEnderecoXml.Enabled = False
        chkPrefAcataEnderecoXml.Visible = False
        chkPrefAcataEnderecoXml.Checked = False

        ChkEnviarValorLiquidoObservacaoNota.Enabled = False
        ChkEnviarValorLiquidoObservacaoNota.Visible = False
        ChkEnviarValorLiquidoObservacaoNota.Checked = False

        chkUtilizaCodigoUnidadeServicoPreCadastrada.Enabled = False
        chkUtilizaCodigoUnidadeServicoPreCadastrada.Visible = False
        chkUtilizaCodigoUnidadeServicoPreCadastrada.Checked = False

        chkUtilizaSituacaoTributariaPadraoAtendeNet.Enabled = False
        chkUtilizaSituacaoTributariaPadraoAtendeNet.Visible = False
        chkUtilizaSituacaoTributariaPadraoAtendeNet.Checked = False

        chkEnviarIdentificacaoRPSnoXML.Enabled = False
        chkEnviarIdentificacaoRPSnoXML.Visible = False
        chkEnviarIdentificacaoRPSnoXML.Checked = False

        ChkExibirDuplicatasDiscriminacaoServicos.Enabled = False
        ChkExibirDuplicatasDiscriminacaoServicos.Visible = False
        ChkExibirDuplicatasDiscriminacaoServicos.Checked = False

        chkExibirValoresDiscriminacaoServicos.Enabled = False
        chkExibirValoresDiscriminacaoServicos.Visible = False
        chkExibirValoresDiscriminacaoServicos.Checked = False

        chkUtilizaAliquotaQuatroCasas.Enabled = False
        chkUtilizaAliquotaQuatroCasas.Visible = False
        chkUtilizaAliquotaQuatroCasas.Checked = False

        chkInformaAliquotaISSEmValorPercentual.Enabled = False
        chkInformaAliquotaISSEmValorPercentual.Visible = False
        ' The informaAliquotaISSEmValorPercentual field is reset together with its checkbox, so
        ' the stored flag does not keep a value the hidden checkbox no longer shows.
        informaAliquotaISSEmValorPercentual = False
        chkInformaAliquotaISSEmValorPercentual.Checked = False

        ChkEnviaInscricaoEstadual.Enabled = False
        ChkEnviaInscricaoEstadual.Visible = False
        ChkEnviaInscricaoEstadual.Checked = False

        chkInfiscEnviaTagCobranca.Enabled = False
        chkInfiscEnviaTagCobranca.Visible = False
        chkInfiscEnviaTagCobranca.Checked = False

        ChkSempreEnviarMensagemRetencaoISS.Enabled = False
        ChkSempreEnviarMensagemRetencaoISS.Visible = False
        ChkSempreEnviarMensagemRetencaoISS.Checked = False

        chkEnviaCSTConfigurada.Enabled = False
        chkEnviaCSTConfigurada.Visible = False
        chkEnviaCSTConfigurada.Checked = False

        ChkEnviarValorNotaTagFatura.Enabled = False
        ChkEnviarValorNotaTagFatura.Visible = False
        ChkEnviarValorNotaTagFatura.Checked = False

        ChkEnviarApenasServicosAdicionais.Enabled = False
        ChkEnviarApenasServicosAdicionais.Visible = False
        ChkEnviarApenasServicosAdicionais.Checked = False

        chkEnviarTagFatura.Enabled = False
        chkEnviarTagFatura.Visible = False
        chkEnviarTagFatura.Checked = False

        ChkSeparaServicosAgrupados.Enabled = False
        ChkSeparaServicosAgrupados.Visible = False
        ChkSeparaServicosAgrupados.Checked = False

        ChkExportaServicoPrestadoIssNet.Enabled = False
        ChkExportaServicoPrestadoIssNet.Visible = False
        ChkExportaServicoPrestadoIssNet.Checked = False

        ChkRegimeISSHomologado.Enabled = False
        ChkRegimeISSHomologado.Visible = False
        ChkRegimeISSHomologado.Checked = False

        ChkTributarNotaLocacaoMunicipioPrestador.Enabled = False
        ChkTributarNotaLocacaoMunicipioPrestador.Visible = False
        ChkTributarNotaLocacaoMunicipioPrestador.Checked = False

        ChkEnviarTextoDadosRPS.Enabled = False
        ChkEnviarTextoDadosRPS.Visible = False
        ChkEnviarTextoDadosRPS.Checked = False

        ChkEnviaValorAliquotaISSConformeTelaPrincipal.Enabled = False
        ChkEnviaValorAliquotaISSConformeTelaPrincipal.Visible = False
        ChkEnviaValorAliquotaISSConformeTelaPrincipal.Checked = False

        ChkEnviarAliquotaISSGeracaoLote.Enabled = False
        ChkEnviarAliquotaISSGeracaoLote.Visible = False
        ChkEnviarAliquotaISSGeracaoLote.Checked = False

        ChkEnviarAliquotaIssComoPadrao.Enabled = False
        ChkEnviarAliquotaIssComoPadrao.Visible = False
        ChkEnviarAliquotaIssComoPadrao.Checked = False

        ChkEnviarIE.Enabled = False
        ChkEnviarIE.Visible = False
        ChkEnviarIE.Checked = False

        ChkUtilizaRpsPrefeituraParaCancelamento.Enabled = False
        ChkUtilizaRpsPrefeituraParaCancelamento.Visible = False
        ChkUtilizaRpsPrefeituraParaCancelamento.Checked = False

        ChkEnviarServicoDescricaoItemNota.Enabled = False
        ChkEnviarServicoDescricaoItemNota.Visible = False
        ChkEnviarServicoDescricaoItemNota.Checked = False

        ' The group boxes for series, entity id, Simples Nacional data, token, authentication key,
        ' sender CNPJ, document model, enquadramento, ISS collection and aliquota decimals are
        ' hidden and disabled in the same way.
        gbxSerieAutorizada.Enabled = False
        gbxSerieAutorizada.Visible = False
        gbxIdEntidade.Enabled = False
        gbxIdEntidade.Visible = False
        GbxRegApTribSN.Enabled = False
        GbxRegApTribSN.Visible = False
        GbxDataAdesaoSN.Enabled = False
        GbxDataAdesaoSN.Visible = False
        GbxAliquotaSN.Enabled = False
        GbxAliquotaSN.Visible = False
        GbxReceitaBruta.Enabled = False
        GbxReceitaBruta.Visible = False
        GbxAnexo.Enabled = False
        GbxAnexo.Visible = False
        GbxDataInicioAtividade.Enabled = False
        GbxDataInicioAtividade.Visible = False
        GbxTokenAcesso.Enabled = False
        GbxTokenAcesso.Visible = False
        GbxChaveAutenticacao.Enabled = False
        GbxChaveAutenticacao.Visible = False
        GbxCnpjRemetente.Enabled = False
        GbxCnpjRemetente.Visible = False
        GbxModeloDoc.Enabled = False
        GbxModeloDoc.Visible = False
        GbxTipoEnquadramento.Enabled = False
        GbxTipoEnquadramento.Visible = False
        GbxTipoRecolhimentoIss.Enabled = False
        GbxTipoRecolhimentoIss.Visible = False
        GbxCasasDecimaisAliquota.Enabled = False
        GbxCasasDecimaisAliquota.Visible = False

        ' The tax code grid loses its data source and is redrawn, so no codes from a previously
        ' shown provider stay on screen. The buttons that register and edit service codes are
        ' disabled further down.
        GridCodigosTributacao.Enabled = False
        GridCodigosTributacao.DataSource = Nothing
        GridCodigosTributacao.Refresh()
        chkUtilizaDataMovimentoParaEmissao.Checked = False

        ' Text inputs inside the hidden group boxes are also disabled and emptied, so values typed
        ' for one provider are not kept when the boxes appear again.
        txtChaveAutenticacao.Enabled = False
        txtChaveAutenticacao.Text = String.Empty

        TxtCnpjRemetenteDsf.Enabled = False
        TxtCnpjRemetenteDsf.Text = String.Empty

        chkEnviarTagFatura.Checked = False
        ChkEnviarValorNotaTagFatura.Checked = False

        TxtD2tiTokenEmissaoNFSe.Enabled = False
        TxtD2tiTokenEmissaoNFSe.Text = String.Empty

        ChkDetalharRetencaoISSTextoNota.Checked = False

        ' The Simples Nacional adhesion date, the aliquota input and their labels are disabled
        ' here but, unlike the options above, not hidden.
        lblDataAdesaoSimplesNacional.Enabled = False
        dtpDataAdesaoSimplesNacional.Enabled = False
        txtAliquotaSimplesNacional.Enabled = False
        lblAliquotaSimplesNacional.Enabled = False

        ChkMonitoramentoPrestadoNoEnderecoPrestador.Checked = False

        ChkSolicitarLiberacaoExclusaoLote.Checked = False

        ChkEnviarApenasServicosAdicionais.Checked = False

        ChkRegimeISSHomologado.Checked = False

        ChkUsaCodCompletoLc116.Checked = False

        TxtSerieAutorizada.Text = String.Empty
        ' The enum combos go back to the defaults CarregarComboBoxParametros picks, which assumes
        ' that method has already bound the enum values. Unlike that method, this reset does not
        ' write the values into dadosConfigurador.
        CbxFormaEnvioTagEmail.SelectedItem = FormaEnvioTagEmail.EnviarTodosConfigurados
        BtnCadastroCodServico.Enabled = False
        BtnEditarCodServico.Enabled = False
        CbxFormaEnvioNumeroEndereco.SelectedItem = FormaEnvioNumeroEndereco.EnviarZero
        CbxFormaEnvioRelatorioGR.SelectedItem = FormaEnvioRelatorioGR.EnviarEmTodosOsTiposDeFaturamento
        CbxNomenclaturaDosArquivos.SelectedItem = NomenclaturaDosArquivos.NumeroNotaRazaoSocialCliente

        ' The provider search button is disabled last, joining the service code buttons disabled
        ' above.
        btnLocalizaPrestadora.Enabled = False

    End Sub

End Class
End Namespace
