Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports ServiceNFSe.Classes
Imports ServiceNFSe.Forms
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits Form

    ''' <summary>
    ''' Saves the NFSe settings of the company picked in cbxSelecionarEmpresa. It inserts or updates
    ''' its ParametrosNFSe row and stores the last batch number in DadosEntidades (CodEntidade 185).
    ''' Then it replaces the company's tax codes, resets the form, syncs operation types and reloads
    ''' the company list. Each write is a separate command, so an exception stops the later steps
    ''' but leaves the earlier writes stored.
    ''' </summary>
    Private Sub BtnGravar_Click(sender As System.Object, e As System.EventArgs) Handles BtnGravar.Click
        Dim strMsg As String = String.Empty
        ' The company code is the text before the first "|" of the selected item, so "12 |
        ' Company" gives 12. This runs before the Try, so a missing selection or a non-numeric
        ' prefix is not handled by the Catch below.
        Dim Empresa = CInt(cbxSelecionarEmpresa.SelectedItem.ToString.Split(CChar("|"))(0).Trim())
        ' dadosEmpresa is loaded now because its CNPJ decides which companies share a batch number
        ' further down.
        dadosEmpresa = Models.Empresa.ListarDadosEmpresa(Empresa)

        ' The system key is checked apart from ValidarCampos; when it is empty nothing is written
        ' and focus goes back to the field.
        If txtChave.Text.Trim = String.Empty Then
            ' The check uses the trimmed text, so a key made only of spaces is refused too. @Chave
            ' later stores this same trimmed text.
            MsgBox("Informe a Chave do sistema!", MsgBoxStyle.Critical, "Informação")
            txtChave.Focus()
            Exit Sub
        End If

        ' When ValidarCampos returns False, the method ends without writing anything and shows no
        ' message of its own here.
        If ValidarCampos() Then
            Try
                ' The command starts with no text and no connection. The branch below fills
                ' CommandText, and the connection is attached afterwards, before any parameter is
                ' added. Disposing the command at End Using does not close strConn1.
                Using comando = New SqlCommand()
                    ' Only the exact label text "Incluindo" chooses INSERT; any other text updates
                    ' the existing row for this CodEmpresa.
                    If lbOperacao.Text = "Incluindo" Then
                        ' In the insert case the new row takes CodEmpresa from Empresa, the code
                        ' parsed from the combo text at the top.
                        strMsg = "Cadastro efetuado com Sucesso!"
                        ' The column list and the VALUES list are matched by position, so a new
                        ' setting has to go into both at the same place. Some parameter names
                        ' differ from their columns: @ExibeVencimento feeds ExibeVencimentoNota,
                        ' @SeparaServicos feeds SeparaServicosRps, and @AliquotaISS feeds
                        ' AliquotaISSZerada.
                        comando.CommandText = "INSERT INTO ParametrosNFSe 
                                                     (CodEmpresa, Prestadora, URLWebService, Proxy, UsuarioProxy, SenhaProxy, Porta, Dominio, 
                                                     NaturezaOperacao, RegimeTributacao, IncentivoCultural, TipoRPS, CodItemListaServico, SerieRPS, 
                                                     Producao, MaxQtdRPSLote, Chave, ExibeVencimentoNota, SeparaServicosRps,
                                                     AliquotaISSZerada, URLAutenticidade, Usuario, Senha, ConciliaLote, UsaCertificado, EmailRps, PastaXMLs, DiretorioNotasPdf, UsaServidorEmail,
                                                     AssinarXmlConsulta, AssinarXmlCancelamento, ExibirValoresDiscriminacaoServicos, QtdeConsultas,
                                                     TransparenciaDetalhada, UtilizaRegimePadraoAtendenet,
                                                     VersaoLayout, UtilizarRotinaEmailService, UtilizarDevExpress, UtilizaLayoutEspelhoPadraoDevExpress ,UtilizaCertificadoDataValidade, NaoEnviarEmailEmissaoNota,
                                                     PermiteBaseIssZerada, EnviarSomenteLinkNfse,  NaoExibirMensagemEspelhoNfse, 
                                                     NaoEnviarServicosZeradosXml,  UtilizaQuantidadeServicosAdicionaisCliente, NaoEnviarCopiaEmail, ZerarBaseIss,
                                                     ExibirNfseNavegador, FiltrarPorRpsEmail, LogoEmpresa, LogoPrefeitura, ImagemPublicidadeBoleto,
                                                     QuebrarLinhasDiscriminacaoServicos,
                                                     ReceitaBrutaPrefeitura,
                                                     DataInicioAtividadesPrefeitura,
                                                     AnexoPrefeitura,
                                                     UsaCodCompletoLc116,
                                                     SerieAutorizada,
                                                     ExportaServicoPrestadoIssNet,
                                                     ConsideraEnvioBoletoCadClientes, 
                                                     UsaNumeroReciboService, 
                                                     AlterarNomenclaturaParaNotaCobranca,
                                                     ImprimirNumeroRpsRecibo,
                                                     LayoutReciboLocacao,   
                                                     AcaoEnvioEmailEnderecoInvalido, /*AR231589*/
                                                     SomenteEnviarLoteQuandoNaoHouverPendencias, /*AR242649*/
                                                     VoltarNumeracaoLoteNaExclusao, /*AR242649*/ 
                                                     InformaAliquotaISSEmValorPercentual, /*AR243768*/
                                                     UtilizaLayoutBetha202,
                                                     NaoInformarIMNoCancelamento,
                                                     PrefeituraAcataEnderecoXml,
                                                     NaoEnviarBoletoQuandoAgrupamentoFaturas, /*AR243150*/
                                                     DetalhaServicosAdicionais, 
                                                     IssWebWsUtilizaAliquotaQuatroCasas,
                                                     EnviarAliquotaIssComoPadrao,
                                                     EnviarIE,
                                                     EnviarAliquotaIssNoXml,
                                                     UtilizaCodigoUnidadeServicoPreCadastrada,
                                                     UtilizaDataMovimentoParaEmissao,
                                                     EnviarIdentificacaoRPSnoXML,
                                                     UtilizaCampoTextoNotaFiscalServicosAdicionais, 
                                                     EIssNfeChaveAutenticacao,
                                                     AcaoEnvioEmailBoletoNaoGerado,
                                                     AcaoEnvioEmailPdfNfseNaoGerado,
                                                     AliquotaEtheriumtech,
                                                     InfiscEnviaTagCobranca,
                                                     EnviaInscricaoEstadual,
                                                     EnviarTagFatura, 
                                                     CampoIdentificadorSimplesNacional,
                                                     RegApTribSN,
                                                     DescricaoReciboLocacao,
                                                     ModeloDocumentoExportaIssNet,
                                                     EnviaCSTConfigurada, 
                                                     D2tiTokenEmissaoNFSe, 
                                                     TributarNotaLocacaoMunicipioPrestador,  
                                                     DetalharRetencaoISSTextoNota, 
                                                     EnviarAliquotaISSGeracaoLote, 
                                                     DataAdesaoSimplesNacional, 
                                                     AliquotaSimplesNacional, 
                                                     EnviarValorLiquidoObservacaoNota, 
                                                     MonitoramentoPrestadoNoEnderecoPrestador,
                                                     EnviarFormaPagamento, 
                                                     ApiDeOlhoNoImposto, 
                                                     PrestadoraEnviaLoteContinuamente,
                                                     ExibirDuplicatasDiscriminacaoServicos,
                                                     SolicitarLiberacaoExclusaoLoteNaoProcessado,
                                                     EnviarApenasServicosAdicionais,
                                                     UtilizarDataEmissaoRpsAtual,
                                                     ValidaCertificadoVencido,
                                                     RegimeISSHomologado,
                                                     EnviaValorAliquotaISSConformeTelaPrincipal,
                                                     UtilizaRpsPrefeituraParaCancelamento,
                                                     SempreEnviarMensagemRetencaoISS,
                                                     EnviarServicoDescricaoItemNota,
                                                     SeparaServicosAgrupados,
                                                     ExibeInstrucaoNormativaRFBInss,
                                                     EnviarValorNotaTagFatura,
                                                     FormaEnvioTagEmail,
                                                     ValidarArquivoXmlAntesTransmissao,
                                                     ExibirNfseComDuplicataLiquidada,
                                                     MarcarImpressoEmailsEnviados,
                                                     EnviarDocumentoFormatoDigital,
                                                     CnpjRemetenteDsf,
                                                     ListaRpsGeradosMaisDeXDias,              
                                                     IntervaloDataInicialFinal,
                                                     VisualizarNfseUrlAutenticidade,
                                                     TipoEnquadramento,
                                                     TipoRecolhimentoISS,
                                                     LogoDanfe,
                                                     EnviarTextoDadosRPS,
                                                     EnviarInscricaoMunicipal,
                                                     IdEntidade,
                                                     ListaOperacoes,
                                                     SempreEnviarValorIss,
                                                     NaoUtilizaMensagemLivrePadrao,
                                                     FormaEnvioNumeroEndereco,
                                                     FormaEnvioRelatorioGR,
                                                     NomenclaturaDosArquivos,
                                                     DadosGeraisTomador,
                                                     DadosGeraisLocalPrestacao) 
                                           VALUES 
                                                     (@CodEmpresa, @Prestadora, @URLWebService, @Proxy, @UsuarioProxy, @SenhaProxy, @Porta, @Dominio, 
                                                     @NaturezaOperacao, @RegimeTributacao, @IncentivoCultural, @TipoRPS, @CodItemListaServico, @SerieRPS, 
                                                     @Producao, @MaxQtdRPSLote, @Chave, @ExibeVencimento, @SeparaServicos, @AliquotaISS,
                                                     @URLAutenticidade, @Usuario, @Senha, @ConciliaLote, 
                                                     @UsaCertificado, @EmailRps, @PastaXmls, @DiretorioNotasPdf, @UsaServidorEmail, @AssinarXmlConsulta, 
                                                     @AssinarXmlCancelamento, @ExibirValoresDiscriminacaoServicos, @QtdeConsultas, @TransparenciaDetalhada,
                                                     @UtilizaRegimePadraoAtendenet,
                                                     @VersaoLayout, @UtilizarRotinaEmailService, @UtilizarDevExpress, @UtilizaLayoutEspelhoPadraoDevExpress, @UtilizaCertificadoDataValidade, @NaoEnviarEmailEmissaoNota,
                                                     @PermiteBaseIssZerada,  @EnviarSomenteLinkNfse,  @NaoExibirMensagemEspelhoNfse, 
                                                     @NaoEnviarServicosZeradosXml, @UtilizaQuantidadeServicosAdicionaisCliente, @NaoEnviarCopiaEmail, @ZerarBaseIss,
                                                     @ExibirNfseNavegador, @FiltrarPorRpsEmail, @LogoEmpresa, @LogoPrefeitura, @ImagemPublicidadeBoleto,                                                     
                                                     @QuebrarLinhasDiscriminacaoServicos,
                                                     @ReceitaBrutaPrefeitura,
                                                     @DataInicioAtividadesPrefeitura,
                                                     @AnexoPrefeitura,
                                                     @UsaCodCompletoLc116,
                                                     @SerieAutorizada,
                                                     @ExportaServicoPrestadoIssNet,
                                                     @ConsideraEnvioBoletoCadClientes, 
                                                     @UsaNumeroReciboService,
                                                     @AlterarNomenclaturaParaNotaCobranca, 
                                                     @ImprimirNumeroRpsRecibo,
                                                     @LayoutReciboLocacao,
                                                     @AcaoEnvioEmailEnderecoInvalido, /*AR231589*/
                                                     @SomenteEnviarLoteQuandoNaoHouverPendencias, /*AR242649*/
                                                     @VoltarNumeracaoLoteNaExclusao, /*AR242649*/ 
                                                     @InformaAliquotaISSEmValorPercentual, /*AR243768*/
                                                     @UtilizaLayoutBetha202,
                                                     @NaoInformarIMNoCancelamento,
                                                     @PrefeituraAcataEnderecoXml,
                                                     @NaoEnviarBoletoQuandoAgrupamentoFaturas, /*AR243150*/
                                                     @DetalhaServicosAdicionais,
                                                     @IssWebWsUtilizaAliquotaQuatroCasas,
                                                     @EnviarAliquotaIssComoPadrao,
                                                     @EnviarIE,
                                                     @EnviarAliquotaIssNoXml,
                                                     @UtilizaCodigoUnidadeServicoPreCadastrada,   
                                                     @UtilizaDataMovimentoParaEmissao,
                                                     @EnviarIdentificacaoRPSnoXML,
                                                     @UtilizaCampoTextoNotaFiscalServicosAdicionais, 
                                                     @EIssNfeChaveAutenticacao,
                                                     @AcaoEnvioEmailBoletoNaoGerado,
                                                     @AcaoEnvioEmailPdfNfseNaoGerado,
                                                     @AliquotaEtheriumtech,
                                                     @InfiscEnviaTagCobranca,
                                                     @EnviaInscricaoEstadual, 
                                                     @EnviarTagFatura, 
                                                     @CampoIdentificadorSimplesNacional,
                                                     @RegApTribSN,
                                                     @DescricaoReciboLocacao,
                                                     @ModeloDocumentoExportaIssNet,
                                                     @EnviaCSTConfigurada, 
                                                     @D2tiTokenEmissaoNFSe, 
                                                     @TributarNotaLocacaoMunicipioPrestador,  
                                                     @DetalharRetencaoISSTextoNota, 
                                                     @EnviarAliquotaISSGeracaoLote, 
                                                     @DataAdesaoSimplesNacional, 
                                                     @AliquotaSimplesNacional, 
                                                     @EnviarValorLiquidoObservacaoNota,
                                                     @MonitoramentoPrestadoNoEnderecoPrestador,
                                                     @EnviarFormaPagamento, 
                                                     @ApiDeOlhoNoImposto, 
                                                     @PrestadoraEnviaLoteContinuamente,
                                                     @ExibirDuplicatasDiscriminacaoServicos,
                                                     @SolicitarLiberacaoExclusaoLoteNaoProcessado,
                                                     @EnviarApenasServicosAdicionais,
                                                     @UtilizarDataEmissaoRpsAtual,
                                                     @ValidaCertificadoVencido,
                                                     @RegimeISSHomologado,
                                                     @EnviaValorAliquotaISSConformeTelaPrincipal,
                                                     @UtilizaRpsPrefeituraParaCancelamento,
                                                     @SempreEnviarMensagemRetencaoISS,
                                                     @EnviarServicoDescricaoItemNota,
                                                     @SeparaServicosAgrupados,
                                                     @ExibeInstrucaoNormativaRFBInss,
                                                     @EnviarValorNotaTagFatura,
                                                     @FormaEnvioTagEmail,
                                                     @ValidarArquivoXmlAntesTransmissao,
                                                     @ExibirNfseComDuplicataLiquidada,
                                                     @MarcarImpressoEmailsEnviados,
                                                     @EnviarDocumentoFormatoDigital,
                                                     @CnpjRemetenteDsf,
                                                     @ListaRpsGeradosMaisDeXDias,   
                                                     @IntervaloDataInicialFinal,
                                                     @VisualizarNfseUrlAutenticidade,
                                                     @TipoEnquadramento,
                                                     @TipoRecolhimentoISS,
                                                     @LogoDanfe,
                                                     @EnviarTextoDadosRPS,
                                                     @EnviarInscricaoMunicipal,
                                                     @IdEntidade,
                                                     @ListaOperacoes,
                                                     @SempreEnviarValorIss,
                                                     @NaoUtilizaMensagemLivrePadrao,
                                                     @FormaEnvioNumeroEndereco,
                                                     @FormaEnvioRelatorioGR,
                                                     @NomenclaturaDosArquivos,
                                                     @DadosGeraisTomador,
                                                     @DadosGeraisLocalPrestacao)"
                    Else
                        ' The SET list also assigns CodEmpresa=@CodEmpresa, the same value the
                        ' WHERE matches, so the key is rewritten with itself. DadosGeraisTomador
                        ' and DadosGeraisLocalPrestacao sit early in this list but last in the
                        ' INSERT. Position matters only in the INSERT, where columns and values
                        ' pair by place.
                        strMsg = "Cadastro alterado com Sucesso!"

                        ' One set of parameters serves both statements, so every @name used here
                        ' or in the INSERT has to be added in the With block below. The row is
                        ' found by CodEmpresa. If no row exists for it, nothing is updated and the
                        ' success message is still shown.
                        comando.CommandText = "UPDATE ParametrosNFSe SET 
                                                     CodEmpresa=@CodEmpresa, Prestadora=@Prestadora, URLWebService=@URLWebService, 
                                                     Proxy =@Proxy, UsuarioProxy=@UsuarioProxy, Porta=@Porta, Dominio=@Dominio, 
                                                     SenhaProxy=@SenhaProxy, NaturezaOperacao=@NaturezaOperacao, RegimeTributacao=@RegimeTributacao, 
                                                     IncentivoCultural =@IncentivoCultural, TipoRPS=@TipoRPS, CodItemListaServico=@CodItemListaServico, 
                                                     SerieRPS=@SerieRPS, Producao=@Producao, MaxQtdRPSLote=@MaxQtdRPSLote, Chave=@Chave, 
                                                     ExibeVencimentoNota =@ExibeVencimento, SeparaServicosRps=@SeparaServicos,
                                                     AliquotaISSZerada=@AliquotaISS,DadosGeraisTomador=@DadosGeraisTomador,DadosGeraisLocalPrestacao=@DadosGeraisLocalPrestacao, URLAutenticidade=@URLAutenticidade, Usuario=@Usuario, Senha=@Senha, 
                                                     ConciliaLote =@ConciliaLote, 
                                                     UsaCertificado=@UsaCertificado, 
                                                     EmailRps =@EmailRps, PastaXMLs=@PastaXmls, DiretorioNotasPdf=@DiretorioNotasPdf, UsaServidorEmail=@UsaServidorEmail, 
                                                     AssinarXmlConsulta=@AssinarXmlConsulta, 
                                                     AssinarXmlCancelamento =@AssinarXmlCancelamento, 
                                                     ExibirValoresDiscriminacaoServicos=@ExibirValoresDiscriminacaoServicos, 
                                                     FiltrarPorRpsEmail=@FiltrarPorRpsEmail, 
                                                     QtdeConsultas=@QtdeConsultas, 
                                                     TransparenciaDetalhada=@TransparenciaDetalhada, 
                                                     UtilizaRegimePadraoAtendenet=@UtilizaRegimePadraoAtendenet,
                                                     UtilizarRotinaEmailService=@UtilizarRotinaEmailService,
                                                     QuebrarLinhasDiscriminacaoServicos=@QuebrarLinhasDiscriminacaoServicos,
                                                     UtilizarDevExpress=@UtilizarDevExpress,
                                                     UtilizaLayoutEspelhoPadraoDevExpress=@UtilizaLayoutEspelhoPadraoDevExpress,
                                                     UtilizaCertificadoDataValidade=@UtilizaCertificadoDataValidade,
                                                     NaoEnviarEmailEmissaoNota=@NaoEnviarEmailEmissaoNota,
                                                     NaoExibirMensagemEspelhoNfse=@NaoExibirMensagemEspelhoNfse,
                                                     NaoEnviarServicosZeradosXml=@NaoEnviarServicosZeradosXml,
                                                     NaoEnviarCopiaEmail=@NaoEnviarCopiaEmail,
                                                     ZerarBaseIss=@ZerarBaseIss,
                                                     UtilizaQuantidadeServicosAdicionaisCliente=@UtilizaQuantidadeServicosAdicionaisCliente,
                                                     PermiteBaseIssZerada=@PermiteBaseIssZerada,
                                                     EnviarSomenteLinkNfse=@EnviarSomenteLinkNfse,
                                                     ExibirNfseNavegador =@ExibirNfseNavegador,
                                                     VersaoLayout =@VersaoLayout, 
                                                     LogoPrefeitura =@LogoPrefeitura, 
                                                     LogoEmpresa=@LogoEmpresa,
                                                     ImagemPublicidadeBoleto=@ImagemPublicidadeBoleto,
                                                     ReceitaBrutaPrefeitura=@ReceitaBrutaPrefeitura,
                                                     DataInicioAtividadesPrefeitura=@DataInicioAtividadesPrefeitura,
                                                     AnexoPrefeitura=@AnexoPrefeitura,
                                                     UsaCodCompletoLc116=@UsaCodCompletoLc116,
                                                     SerieAutorizada=@SerieAutorizada,
                                                     ExportaServicoPrestadoIssNet=@ExportaServicoPrestadoIssNet,
                                                     ConsideraEnvioBoletoCadClientes=@ConsideraEnvioBoletoCadClientes, 
                                                     UsaNumeroReciboService=@UsaNumeroReciboService, 
                                                     AlterarNomenclaturaParaNotaCobranca=@AlterarNomenclaturaParaNotaCobranca, 
                                                     ImprimirNumeroRpsRecibo=@ImprimirNumeroRpsRecibo,
                                                     LayoutReciboLocacao=@LayoutReciboLocacao,
                                                     AcaoEnvioEmailEnderecoInvalido=@AcaoEnvioEmailEnderecoInvalido, /*AR231589*/
                                                     SomenteEnviarLoteQuandoNaoHouverPendencias=@SomenteEnviarLoteQuandoNaoHouverPendencias, /*AR242649*/
                                                     VoltarNumeracaoLoteNaExclusao=@VoltarNumeracaoLoteNaExclusao, /*AR242649*/
                                                     NaoEnviarBoletoQuandoAgrupamentoFaturas=@NaoEnviarBoletoQuandoAgrupamentoFaturas, /*AR243150*/
                                                     DetalhaServicosAdicionais=@DetalhaServicosAdicionais,
                                                     PrefeituraAcataEnderecoXml=@PrefeituraAcataEnderecoXml,
                                                     IssWebWsUtilizaAliquotaQuatroCasas=@IssWebWsUtilizaAliquotaQuatroCasas,
                                                     EnviarAliquotaIssComoPadrao=@EnviarAliquotaIssComoPadrao,
                                                     EnviarIE=@EnviarIE,
                                                     EnviarAliquotaIssNoXml=@EnviarAliquotaIssNoXml,
                                                     UtilizaCodigoUnidadeServicoPreCadastrada=@UtilizaCodigoUnidadeServicoPreCadastrada,
                                                     UtilizaDataMovimentoParaEmissao=@UtilizaDataMovimentoParaEmissao,
                                                     EnviarIdentificacaoRPSnoXML=@EnviarIdentificacaoRPSnoXML,
                                                     UtilizaCampoTextoNotaFiscalServicosAdicionais=@UtilizaCampoTextoNotaFiscalServicosAdicionais, 
                                                     EIssNfeChaveAutenticacao=@EIssNfeChaveAutenticacao,
                                                     AcaoEnvioEmailBoletoNaoGerado=@AcaoEnvioEmailBoletoNaoGerado,
                                                     AcaoEnvioEmailPdfNfseNaoGerado=@AcaoEnvioEmailPdfNfseNaoGerado,
                                                     AliquotaEtheriumtech=@AliquotaEtheriumtech,
                                                     InfiscEnviaTagCobranca=@InfiscEnviaTagCobranca,
                                                     EnviaInscricaoEstadual=@EnviaInscricaoEstadual,
                                                     EnviarTagFatura=@EnviarTagFatura, 
                                                     CampoIdentificadorSimplesNacional=@CampoIdentificadorSimplesNacional,
                                                     RegApTribSN=@RegApTribSN,
                                                     DescricaoReciboLocacao=@DescricaoReciboLocacao,
                                                     ModeloDocumentoExportaIssNet=@ModeloDocumentoExportaIssNet,
                                                     EnviaCSTConfigurada=@EnviaCSTConfigurada, 
                                                     D2tiTokenEmissaoNFSe=@D2tiTokenEmissaoNFSe,
                                                     TributarNotaLocacaoMunicipioPrestador=@TributarNotaLocacaoMunicipioPrestador, 
                                                     DetalharRetencaoISSTextoNota=@DetalharRetencaoISSTextoNota, 
                                                     EnviarAliquotaISSGeracaoLote=@EnviarAliquotaISSGeracaoLote, 
                                                     DataAdesaoSimplesNacional=@DataAdesaoSimplesNacional, 
                                                     AliquotaSimplesNacional=@AliquotaSimplesNacional, 
                                                     EnviarValorLiquidoObservacaoNota=@EnviarValorLiquidoObservacaoNota, 
                                                     MonitoramentoPrestadoNoEnderecoPrestador=@MonitoramentoPrestadoNoEnderecoPrestador,
                                                     EnviarFormaPagamento=@EnviarFormaPagamento, 
                                                     ApiDeOlhoNoImposto=@ApiDeOlhoNoImposto, 
                                                     PrestadoraEnviaLoteContinuamente=@PrestadoraEnviaLoteContinuamente,
                                                     ExibirDuplicatasDiscriminacaoServicos=@ExibirDuplicatasDiscriminacaoServicos,
                                                     SolicitarLiberacaoExclusaoLoteNaoProcessado=@SolicitarLiberacaoExclusaoLoteNaoProcessado,
                                                     EnviarApenasServicosAdicionais=@EnviarApenasServicosAdicionais,
                                                     UtilizarDataEmissaoRpsAtual=@UtilizarDataEmissaoRpsAtual,
                                                     ValidaCertificadoVencido=@ValidaCertificadoVencido,
                                                     RegimeISSHomologado=@RegimeISSHomologado,
                                                     EnviaValorAliquotaISSConformeTelaPrincipal=@EnviaValorAliquotaISSConformeTelaPrincipal,
                                                     UtilizaRpsPrefeituraParaCancelamento=@UtilizaRpsPrefeituraParaCancelamento,
                                                     SempreEnviarMensagemRetencaoISS=@SempreEnviarMensagemRetencaoISS,
                                                     EnviarServicoDescricaoItemNota=@EnviarServicoDescricaoItemNota,
                                                     SeparaServicosAgrupados=@SeparaServicosAgrupados,
                                                     ExibeInstrucaoNormativaRFBInss=@ExibeInstrucaoNormativaRFBInss,
                                                     EnviarValorNotaTagFatura=@EnviarValorNotaTagFatura,
                                                     FormaEnvioTagEmail=@FormaEnvioTagEmail,
                                                     ValidarArquivoXmlAntesTransmissao=@ValidarArquivoXmlAntesTransmissao,
                                                     ExibirNfseComDuplicataLiquidada=@ExibirNfseComDuplicataLiquidada,
                                                     MarcarImpressoEmailsEnviados=@MarcarImpressoEmailsEnviados,
                                                     EnviarDocumentoFormatoDigital=@EnviarDocumentoFormatoDigital,
                                                     CnpjRemetenteDsf=@CnpjRemetenteDsf,
                                                     ListaRpsGeradosMaisDeXDias=@ListaRpsGeradosMaisDeXDias,   
                                                     IntervaloDataInicialFinal=@IntervaloDataInicialFinal,
                                                     VisualizarNfseUrlAutenticidade=@VisualizarNfseUrlAutenticidade,
                                                     TipoEnquadramento=@TipoEnquadramento,
                                                     TipoRecolhimentoISS=@TipoRecolhimentoISS,
                                                     LogoDanfe=@LogoDanfe,
                                                     EnviarTextoDadosRPS=@EnviarTextoDadosRPS,
                                                     EnviarInscricaoMunicipal=@EnviarInscricaoMunicipal,
                                                     IdEntidade=@IdEntidade,
                                                     ListaOperacoes=@ListaOperacoes,
                                                     SempreEnviarValorIss=@SempreEnviarValorIss,
                                                     NaoUtilizaMensagemLivrePadrao=@NaoUtilizaMensagemLivrePadrao,
                                                     FormaEnvioNumeroEndereco=@FormaEnvioNumeroEndereco,
                                                     FormaEnvioRelatorioGR=@FormaEnvioRelatorioGR,
                                                     NomenclaturaDosArquivos=@NomenclaturaDosArquivos,
                                                     UtilizaLayoutBetha202=@UtilizaLayoutBetha202,
                                                     NaoInformarIMNoCancelamento=@NaoInformarIMNoCancelamento,
                                                     InformaAliquotaISSEmValorPercentual=@InformaAliquotaISSEmValorPercentual
                                           WHERE CodEmpresa =@CodEmpresa"
                    End If

                    ' ExecuteNonQuery runs without any Open call, so strConn1 must already be an
                    ' open SqlConnection; SqlCommand throws when its connection is closed.
                    comando.Connection = strConn1
                    ' The checked operations are joined with commas, for example items "A", "B"
                    ' and "C" give "A,B,C". With nothing checked the column gets an empty string.
                    Dim ListaOperacoes As String = String.Join(",", ChkListOperacoes.CheckedItems.Cast(Of Object).Select(Function(item) item.ToString()))

                    ' SqlClient binds parameters by name, so the order of these Add calls need not
                    ' follow either statement. A name used in the SQL but missing here makes
                    ' ExecuteNonQuery fail.
                    With comando
                        ' Empresa is the code parsed from cbxSelecionarEmpresa, while the filter
                        ' dialog and the delete button use Funcoes.vCODEMPRESA. Both must refer to
                        ' the same company for those screens to act on the row saved here.
                        .Parameters.AddWithValue("@CodEmpresa", Empresa)
                        ' The provider is stored as the text shown for the selected item, not as a
                        ' number.
                        .Parameters.AddWithValue("@Prestadora", cbxPrestadora.Text.Trim)
                        .Parameters.AddWithValue("@URLWebService", txtUrlWebService.Text.Trim)
                        ' Proxy host, port, domain and user go as trimmed text with no fallback,
                        ' so an empty box stores an empty string rather than NULL.
                        .Parameters.AddWithValue("@Proxy", txtProxy.Text.Trim)
                        .Parameters.AddWithValue("@Porta", txtPorta.Text.Trim)
                        .Parameters.AddWithValue("@Dominio", txtDominio.Text.Trim)
                        .Parameters.AddWithValue("@UsuarioProxy", txtUsuarioProxy.Text.Trim)
                        ' The proxy password is stored through CriptografaSenha, while @Senha
                        ' below goes through encrypt. Each column has to stay with its own
                        ' routine.
                        .Parameters.AddWithValue("@SenhaProxy", CriptografaSenha(txtSenhaProxy.Text.Trim))
                        ' When a combo has no selection, a fixed default is stored in its place: 0
                        ' here, and "", 1, 2 or 4 on the other combos below, each kept as written.
                        .Parameters.AddWithValue("@NaturezaOperacao", If(cbxNaturezaOperacao.SelectedValue Is Nothing, 0, cbxNaturezaOperacao.SelectedValue))
                        .Parameters.AddWithValue("@RegimeTributacao", If(cbxRegimeTributacao.SelectedValue Is Nothing, 0, cbxRegimeTributacao.SelectedValue))
                        ' A check box passes its Boolean, which AddWithValue maps to a bit
                        ' parameter. The same holds for every .Checked value below.
                        .Parameters.AddWithValue("@IncentivoCultural", chkIncentivoCultural.Checked)
                        ' Like the two combos before it, this stores SelectedValue, the bound
                        ' value of the chosen item. Prestadora and VersaoLayout instead store the
                        ' displayed text.
                        .Parameters.AddWithValue("@TipoRPS", If(cbxTipoRPS.SelectedValue Is Nothing, 0, cbxTipoRPS.SelectedValue))
                        .Parameters.AddWithValue("@CodItemListaServico", If(cbxCodItemListaServico.SelectedValue Is Nothing, "", cbxCodItemListaServico.SelectedValue))
                        .Parameters.AddWithValue("@SerieRPS", txtSerieRPS.Text.Trim)
                        ' chkProducao also decides, in btnVerificaLayout_Click, which prefeitura
                        ' authenticity URL is used when txtUrlAutenticidade is blank: the
                        ' production URL when checked, the homologation URL otherwise.
                        .Parameters.AddWithValue("@Producao", chkProducao.Checked)
                        ' For Enumeradores.Prestadora.SOFTPLAN the batch size is always stored as
                        ' "1", whatever txtQuantRps holds.
                        .Parameters.AddWithValue("@MaxQtdRPSLote", If(vPrestadora = Enumeradores.Prestadora.SOFTPLAN, "1", txtQuantRps.Text.Trim))
                        ' Chave cannot be empty at this point, because the check before
                        ' ValidarCampos already returned for blank or space-only text.
                        .Parameters.AddWithValue("@Chave", txtChave.Text.Trim)
                        .Parameters.AddWithValue("@ExibeVencimento", chkExibeVencimentoNota.Checked)
                        .Parameters.AddWithValue("@SeparaServicos", chkSepararServicos.Checked)
                        .Parameters.AddWithValue("@AliquotaISS", chkAliquotaISSZerada.Checked)
                        .Parameters.AddWithValue("@DadosGeraisTomador", chkDadosGeraisTomador.Checked)
                        .Parameters.AddWithValue("@DadosGeraisLocalPrestacao", chkDadosGeraisLocalPrestacao.Checked)
                        ' A blank authenticity URL is stored as an empty string.
                        ' btnVerificaLayout_Click treats blank as "use the prefeitura list" and
                        ' reports no online layout only if that list has none either.
                        .Parameters.AddWithValue("@URLAutenticidade", txtUrlAutenticidade.Text.Trim)
                        ' The Usuario column takes the text of txtUsuarioCnpj.
                        .Parameters.AddWithValue("@Usuario", txtUsuarioCnpj.Text.Trim)
                        ' The password is trimmed before encrypt, so spaces typed before or after
                        ' it in the box are not part of the stored value.
                        .Parameters.AddWithValue("@Senha", encrypt(txtSenha.Text.Trim))
                        ' The same chkConciliaLote state saved here also decides, after this
                        ' statement runs, whether the batch number goes to a CNPJ-keyed row or a
                        ' company-keyed row.
                        .Parameters.AddWithValue("@ConciliaLote", chkConciliaLote.Checked)
                        .Parameters.AddWithValue("@UsaCertificado", chkUsaCertificado.Checked)
                        ' EmailRps takes the checked state of cbxRpsNota, which is read through
                        ' .Checked like the check boxes.
                        .Parameters.AddWithValue("@EmailRps", cbxRpsNota.Checked)
                        .Parameters.AddWithValue("@PastaXmls", txtPastaXmls.Text.Trim)
                        .Parameters.AddWithValue("@DiretorioNotasPdf", TxtPastaPdfs.Text.Trim)
                        ' This box also decides, in btnTestarEnvioEmail_Click, whether the test
                        ' button is enabled again after a test; it is enabled only when this box
                        ' is unchecked.
                        .Parameters.AddWithValue("@UsaServidorEmail", chkUsaServidorEmail.Checked)
                        .Parameters.AddWithValue("@AssinarXmlConsulta", chkAssinarXmlConsulta.Checked)
                        .Parameters.AddWithValue("@AssinarXmlCancelamento", chkAssinarXmlCancelamento.Checked)
                        .Parameters.AddWithValue("@ExibirValoresDiscriminacaoServicos", chkExibirValoresDiscriminacaoServicos.Checked)
                        .Parameters.AddWithValue("@UsaCodCompletoLc116", ChkUsaCodCompletoLc116.Checked)
                        .Parameters.AddWithValue("@SerieAutorizada", TxtSerieAutorizada.Text.Trim)
                        .Parameters.AddWithValue("@ExportaServicoPrestadoIssNet", ChkExportaServicoPrestadoIssNet.Checked)
                        .Parameters.AddWithValue("@QtdeConsultas", NZ(txtQtdeConsultas.Text.Trim, 0))
                        .Parameters.AddWithValue("@TransparenciaDetalhada", chkTransparenciaDetalhada.Checked)
                        ' The column UtilizaRegimePadraoAtendenet is fed by
                        ' chkUtilizaSituacaoTributariaPadraoAtendeNet; the control and column
                        ' names differ.
                        .Parameters.AddWithValue("@UtilizaRegimePadraoAtendenet", chkUtilizaSituacaoTributariaPadraoAtendeNet.Checked)
                        .Parameters.AddWithValue("@FiltrarPorRpsEmail", chkFiltrarPorRpsEmail.Checked)
                        ' btnTestarEnvioEmail_Click passes this box's state straight to
                        ' Funcoes.TestarEnvioEmail, so a test can run with a value that has not
                        ' been saved yet.
                        .Parameters.AddWithValue("@UtilizarRotinaEmailService", chkUtilizarRotinaEmailService.Checked)
                        .Parameters.AddWithValue("@QuebrarLinhasDiscriminacaoServicos", chkQuebrarLinhasDiscriminacaoServicos.Checked)
                        .Parameters.AddWithValue("@UtilizarDevExpress", chkUtilizarDevExpress.Checked)
                        .Parameters.AddWithValue("@UtilizaLayoutEspelhoPadraoDevExpress", chkUtilizaLayoutEspelhoPadraoDevExpress.Checked)
                        .Parameters.AddWithValue("@UtilizaCertificadoDataValidade", chkUtilizaCertificadoDataValidade.Checked)
                        .Parameters.AddWithValue("@NaoEnviarEmailEmissaoNota", chkNaoEnviarEmailEmissaoNota.Checked)
                        .Parameters.AddWithValue("@NaoExibirMensagemEspelhoNfse", chkNaoExibirMensagemEspelhoNfse.Checked)
                        .Parameters.AddWithValue("@NaoEnviarServicosZeradosXml", chkNaoEnviarServicosZeradosXml.Checked)
                        .Parameters.AddWithValue("@NaoEnviarCopiaEmail", chkNaoEnviarCopiaEmail.Checked)
                        .Parameters.AddWithValue("@ZerarBaseIss", chkZerarBaseIss.Checked)
                        .Parameters.AddWithValue("@UtilizaQuantidadeServicosAdicionaisCliente", chkUtilizaQuantidadeServicosAdicionaisCliente.Checked)
                        .Parameters.AddWithValue("@ExibirNfseNavegador", chkExibirNfseNavegador.Checked)
                        .Parameters.AddWithValue("@PermiteBaseIssZerada", chkPermiteBaseIssZerada.Checked)
                        .Parameters.AddWithValue("@EnviarSomenteLinkNfse", chkEnviarSomenteLinkNfse.Checked)
                        ' The layout version is taken from the combo's Text, not from
                        ' SelectedValue.
                        .Parameters.AddWithValue("@VersaoLayout", cbxVersaoLayout.Text.Trim) 'Teste27252
                        ' The images are added with an explicit VarBinary type so that a DBNull
                        ' value still goes as binary. AddWithValue with DBNull would infer a
                        ' character type, which SQL Server will not convert to varbinary. The
                        ' CType to Object gives If() a common type for DBNull and the byte array.
                        .Parameters.Add("@LogoEmpresa", SqlDbType.VarBinary).Value = If(pictureBoxLogo.Image Is Nothing, CType(DBNull.Value, Object), ConverteImagemParaArray(pictureBoxLogo.Image))
                        ' Clearing a picture box and saving writes NULL, so on update the stored
                        ' image is removed rather than kept.
                        .Parameters.Add("@LogoPrefeitura", SqlDbType.VarBinary).Value = If(PictureBoxLogoPrefeitura.Image Is Nothing, CType(DBNull.Value, Object), ConverteImagemParaArray(PictureBoxLogoPrefeitura.Image))
                        ' The boleto advertising image follows the same rule. An image left in
                        ' place is converted again through ConverteImagemParaArray on every save.
                        .Parameters.Add("@ImagemPublicidadeBoleto", SqlDbType.VarBinary).Value = If(pictureBoxPublicidadeBoleto.Image Is Nothing, CType(DBNull.Value, Object), ConverteImagemParaArray(pictureBoxPublicidadeBoleto.Image))
                        ' The numeric control's Value is passed as is, so the column receives a
                        ' number rather than the displayed text.
                        .Parameters.AddWithValue("@ReceitaBrutaPrefeitura", txtReceitaBrutaPrefeitura.Value)
                        ' The start date goes as the control's Value, with no empty case handled
                        ' here.
                        .Parameters.AddWithValue("@DataInicioAtividadesPrefeitura", dtDataInicioAtividadesPrefeitura.Value)
                        .Parameters.AddWithValue("@AnexoPrefeitura", txtAnexoPrefeitura.Text.Trim)
                        .Parameters.AddWithValue("@ConsideraEnvioBoletoCadClientes", chkConsideraEnvioBoletoCadClientes.Checked) ''Arted2085
                        .Parameters.AddWithValue("@UsaNumeroReciboService", chkUsaNumeroReciboService.Checked)
                        .Parameters.AddWithValue("@AlterarNomenclaturaParaNotaCobranca", ChkAlterarNomenclaturaParaNotaCobranca.Checked)
                        .Parameters.AddWithValue("@ImprimirNumeroRpsRecibo", chkImprimirNumeroRpsRecibo.Checked)
                        .Parameters.AddWithValue("@LayoutReciboLocacao", If(cbxLayoutEnvio.SelectedValue Is Nothing, 1, cbxLayoutEnvio.SelectedValue))
                        ' The defaults 2, 2, 1, 4, 1 and 1 on these action and identifier combos
                        ' are stored only when the combo has no selection.
                        .Parameters.AddWithValue("@AcaoEnvioEmailEnderecoInvalido", If(cbxAcaoEnvioEmailEnderecoInvalido.SelectedValue Is Nothing, 2, cbxAcaoEnvioEmailEnderecoInvalido.SelectedValue)) 'AR231589
                        .Parameters.AddWithValue("@SomenteEnviarLoteQuandoNaoHouverPendencias", chkSomenteEnviarLoteQuandoNaoHouverPendencias.Checked) 'AR242649
                        .Parameters.AddWithValue("@VoltarNumeracaoLoteNaExclusao", chkVoltarNumeracaoLoteNaExclusao.Checked) 'AR242649
                        .Parameters.AddWithValue("@InformaAliquotaISSEmValorPercentual", chkInformaAliquotaISSEmValorPercentual.Checked) 'AR243768
                        .Parameters.AddWithValue("@UtilizaLayoutBetha202", chkUtilizaLayoutBetha202.Checked) 'AR44845 (Parte 2)
                        ' NaoInformarIMNoCancelamento is fed by ChkNaoInformarIMCancelamento, and
                        ' PrefeituraAcataEnderecoXml on the next line by chkPrefAcataEnderecoXml,
                        ' so searching by column name will not find these controls.
                        .Parameters.AddWithValue("@NaoInformarIMNoCancelamento", ChkNaoInformarIMCancelamento.Checked)
                        .Parameters.AddWithValue("@PrefeituraAcataEnderecoXml", chkPrefAcataEnderecoXml.Checked)
                        .Parameters.AddWithValue("@NaoEnviarBoletoQuandoAgrupamentoFaturas", chkNaoEnviarBoletoQuandoAgrupamentoFaturas.Checked) 'AR243150
                        .Parameters.AddWithValue("@DetalhaServicosAdicionais", chkDetalhaServicosAdicionais.Checked)
                        ' The column IssWebWsUtilizaAliquotaQuatroCasas takes
                        ' chkUtilizaAliquotaQuatroCasas.
                        .Parameters.AddWithValue("@IssWebWsUtilizaAliquotaQuatroCasas", chkUtilizaAliquotaQuatroCasas.Checked) 'AR244452
                        .Parameters.AddWithValue("@EnviarAliquotaIssComoPadrao", ChkEnviarAliquotaIssComoPadrao.Checked)
                        .Parameters.AddWithValue("@EnviarIE", ChkEnviarIE.Checked)
                        .Parameters.AddWithValue("@EnviarAliquotaIssNoXml", ChkEnviarAliquotaIssNoXml.Checked)
                        .Parameters.AddWithValue("@UtilizaDataMovimentoParaEmissao", chkUtilizaDataMovimentoParaEmissao.Checked)
                        .Parameters.AddWithValue("@EnviarIdentificacaoRPSnoXML", chkEnviarIdentificacaoRPSnoXML.Checked)
                        .Parameters.AddWithValue("@UtilizaCampoTextoNotaFiscalServicosAdicionais", chkUtilizaCampoTextoNotaFiscalServicosAdicionais.Checked)
                        ' This key comes from txtChaveAutenticacao and is separate from @Chave,
                        ' the system key checked at the top.
                        .Parameters.AddWithValue("@EIssNfeChaveAutenticacao", txtChaveAutenticacao.Text.Trim)
                        ' The sender CNPJ is stored trimmed and as typed, including any mask the
                        ' user entered. Unlike dadosEmpresa.CNPJ further down, it is not passed
                        ' through LimpaCaracteres.
                        .Parameters.AddWithValue("@CnpjRemetenteDsf", TxtCnpjRemetenteDsf.Text.Trim)
                        .Parameters.AddWithValue("@InfiscEnviaTagCobranca", chkInfiscEnviaTagCobranca.Checked)
                        ' EnviaInscricaoEstadual and EnviarIE are separate columns fed by separate
                        ' boxes: ChkEnviaInscricaoEstadual here and ChkEnviarIE above.
                        .Parameters.AddWithValue("@EnviaInscricaoEstadual", ChkEnviaInscricaoEstadual.Checked)
                        .Parameters.AddWithValue("@AcaoEnvioEmailBoletoNaoGerado", If(cbxAcaoEnvioEmailBoletoNaoGerado.SelectedValue Is Nothing, 2, cbxAcaoEnvioEmailBoletoNaoGerado.SelectedValue))
                        .Parameters.AddWithValue("@AcaoEnvioEmailPdfNfseNaoGerado", If(cbxAcaoEnvioEmailPdfNfseNaoGerado.SelectedValue Is Nothing, 1, cbxAcaoEnvioEmailPdfNfseNaoGerado.SelectedValue))
                        .Parameters.AddWithValue("@AliquotaEtheriumtech", If(CbxAliquotaEtheriumtech.SelectedValue Is Nothing, 4, CbxAliquotaEtheriumtech.SelectedValue))
                        .Parameters.AddWithValue("@UtilizaCodigoUnidadeServicoPreCadastrada", chkUtilizaCodigoUnidadeServicoPreCadastrada.Checked)
                        .Parameters.AddWithValue("@EnviarTagFatura", chkEnviarTagFatura.Checked)
                        .Parameters.AddWithValue("@CampoIdentificadorSimplesNacional", If(cbxCampoIdentificadorSimplesNacional.SelectedValue Is Nothing, 1, cbxCampoIdentificadorSimplesNacional.SelectedValue))
                        .Parameters.AddWithValue("@RegApTribSN", If(CbxRegApTribSN.SelectedValue Is Nothing, 1, CbxRegApTribSN.SelectedValue))
                        .Parameters.AddWithValue("@DescricaoReciboLocacao", TxtDescricaoReciboLocacao.Text.Trim)
                        ' An unselected export model stores String.Empty, as TipoEnquadramento and
                        ' TipoRecolhimentoISS do below.
                        .Parameters.AddWithValue("@ModeloDocumentoExportaIssNet", If(CbxModeloDocumentoExportaIssNet.SelectedValue Is Nothing, String.Empty, CbxModeloDocumentoExportaIssNet.SelectedValue))
                        .Parameters.AddWithValue("@EnviaCSTConfigurada", chkEnviaCSTConfigurada.Checked)
                        .Parameters.AddWithValue("@D2tiTokenEmissaoNFSe", TxtD2tiTokenEmissaoNFSe.Text.Trim)
                        .Parameters.AddWithValue("@TributarNotaLocacaoMunicipioPrestador", ChkTributarNotaLocacaoMunicipioPrestador.Checked)
                        .Parameters.AddWithValue("@DetalharRetencaoISSTextoNota", ChkDetalharRetencaoISSTextoNota.Checked)
                        .Parameters.AddWithValue("@EnviarAliquotaISSGeracaoLote", ChkEnviarAliquotaISSGeracaoLote.Checked)
                        ' Both Simples Nacional values, a date here and a number on the next line,
                        ' go as the controls' Value with no fallback.
                        .Parameters.AddWithValue("@DataAdesaoSimplesNacional", dtpDataAdesaoSimplesNacional.Value)
                        .Parameters.AddWithValue("@AliquotaSimplesNacional", txtAliquotaSimplesNacional.Value)
                        .Parameters.AddWithValue("@EnviarValorLiquidoObservacaoNota", ChkEnviarValorLiquidoObservacaoNota.Checked)
                        .Parameters.AddWithValue("@MonitoramentoPrestadoNoEnderecoPrestador", ChkMonitoramentoPrestadoNoEnderecoPrestador.Checked)
                        .Parameters.AddWithValue("@ExibirDuplicatasDiscriminacaoServicos", ChkExibirDuplicatasDiscriminacaoServicos.Checked)
                        .Parameters.AddWithValue("@EnviarFormaPagamento", ChkEnviarFormaPagamento.Checked)
                        ' The column receives the checked state of the "NaoUtilizar" box
                        ' unchanged, so True here means that box was ticked.
                        .Parameters.AddWithValue("@ApiDeOlhoNoImposto", ChkNaoUtilizarApiDeOlhoNoImposto.Checked)
                        .Parameters.AddWithValue("@PrestadoraEnviaLoteContinuamente", chkPrestadoraEnviaLoteContinuamente.Checked)
                        ' SolicitarLiberacaoExclusaoLoteNaoProcessado is fed by the shorter-named
                        ' ChkSolicitarLiberacaoExclusaoLote.
                        .Parameters.AddWithValue("@SolicitarLiberacaoExclusaoLoteNaoProcessado", ChkSolicitarLiberacaoExclusaoLote.Checked)
                        .Parameters.AddWithValue("@EnviarApenasServicosAdicionais", ChkEnviarApenasServicosAdicionais.Checked)
                        .Parameters.AddWithValue("@UtilizarDataEmissaoRpsAtual", ChkUtilizarDataEmissaoRpsAtual.Checked)
                        .Parameters.AddWithValue("@ValidaCertificadoVencido", ChkValidaCertificadoVencido.Checked)
                        .Parameters.AddWithValue("@RegimeISSHomologado", ChkRegimeISSHomologado.Checked)
                        .Parameters.AddWithValue("@EnviaValorAliquotaISSConformeTelaPrincipal", ChkEnviaValorAliquotaISSConformeTelaPrincipal.Checked)
                        .Parameters.AddWithValue("@UtilizaRpsPrefeituraParaCancelamento", ChkUtilizaRpsPrefeituraParaCancelamento.Checked)
                        .Parameters.AddWithValue("@SempreEnviarMensagemRetencaoISS", ChkSempreEnviarMensagemRetencaoISS.Checked)
                        .Parameters.AddWithValue("@EnviarServicoDescricaoItemNota", ChkEnviarServicoDescricaoItemNota.Checked)
                        .Parameters.AddWithValue("@SeparaServicosAgrupados", ChkSeparaServicosAgrupados.Checked)
                        .Parameters.AddWithValue("@ExibeInstrucaoNormativaRFBInss", ChkExibeInstrucaoNormativaRFBInss.Checked)
                        .Parameters.AddWithValue("@EnviarValorNotaTagFatura", ChkEnviarValorNotaTagFatura.Checked)
                        ' This parameter, like FormaEnvioNumeroEndereco, FormaEnvioRelatorioGR and
                        ' NomenclaturaDosArquivos below, has no fallback. Without a selection the
                        ' Value is Nothing, which ADO.NET treats as a parameter not supplied, so
                        ' the statement fails. These combos need a selection before saving.
                        .Parameters.AddWithValue("@FormaEnvioTagEmail", CbxFormaEnvioTagEmail.SelectedValue)
                        .Parameters.AddWithValue("@ValidarArquivoXmlAntesTransmissao", ChkValidarArquivoXmlAntesTransmissao.Checked)
                        ' This flag is saved in either state.
                        ' ChkExibirNfseComDuplicataLiquidada_CheckedChanged only enables or
                        ' disables ChkListOperacoes, so @ListaOperacoes still carries whatever is
                        ' checked there while the list is disabled.
                        .Parameters.AddWithValue("@ExibirNfseComDuplicataLiquidada", ChkExibirNfseComDuplicataLiquidada.Checked)
                        .Parameters.AddWithValue("@MarcarImpressoEmailsEnviados", ChkMarcarImpressoEmailsEnviados.Checked)
                        .Parameters.AddWithValue("@EnviarDocumentoFormatoDigital", ChkEnviarDocumentoFormatoDigital.Checked)
                        ' The two day counts go as the numeric controls' Value, a number, not as
                        ' their text.
                        .Parameters.AddWithValue("@ListaRpsGeradosMaisDeXDias", NumericListaRpsGeradosMaisDeXDias.Value)
                        .Parameters.AddWithValue("@IntervaloDataInicialFinal", NumericIntervaloDataInicialFinal.Value)
                        .Parameters.AddWithValue("@VisualizarNfseUrlAutenticidade", ChkVisualizarNfseUrlAutenticidade.Checked)
                        ' With nothing selected, these two store an empty string, not NULL.
                        .Parameters.AddWithValue("@TipoEnquadramento", If(CbxTipoEnquadramento.SelectedValue Is Nothing, String.Empty, CbxTipoEnquadramento.SelectedValue))
                        .Parameters.AddWithValue("@TipoRecolhimentoISS", If(CbxTipoRecolhimentoISS.SelectedValue Is Nothing, String.Empty, CbxTipoRecolhimentoISS.SelectedValue))
                        .Parameters.AddWithValue("@EnviarTextoDadosRPS", ChkEnviarTextoDadosRPS.Checked)
                        .Parameters.AddWithValue("@EnviarInscricaoMunicipal", chkEnviarInscricaoMunicipal.Checked)
                        ' IdEntidade is the only text box here passed without Trim, so any spaces
                        ' around the value are stored.
                        .Parameters.AddWithValue("@IdEntidade", TxtIdEntidade.Text)
                        .Parameters.AddWithValue("@ListaOperacoes", ListaOperacoes)
                        .Parameters.AddWithValue("@SempreEnviarValorIss", ChkSempreEnviarValorIss.Checked)
                        ' LogoDanfe follows the same explicit VarBinary rule as the other images.
                        .Parameters.Add("@LogoDanfe", SqlDbType.VarBinary).Value = If(PictureBoxLogoDanfe.Image Is Nothing, CType(DBNull.Value, Object), ConverteImagemParaArray(PictureBoxLogoDanfe.Image))
                        .Parameters.AddWithValue("@NaoUtilizaMensagemLivrePadrao", ChkNaoUtilizaMensagemLivrePadrao.Checked)
                        .Parameters.AddWithValue("@FormaEnvioNumeroEndereco", CbxFormaEnvioNumeroEndereco.SelectedValue)
                        .Parameters.AddWithValue("@FormaEnvioRelatorioGR", CbxFormaEnvioRelatorioGR.SelectedValue)
                        .Parameters.AddWithValue("@NomenclaturaDosArquivos", CbxNomenclaturaDosArquivos.SelectedValue)

                        ' A single execution covers whichever statement was chosen above.
                        .ExecuteNonQuery()

                    End With
                End Using

                ' Empresas collects, as "3-7-12", the codes of the companies that share this CNPJ.
                ' It is filled only in the shared branch and used only for the MAX lookup.
                Dim Empresas As String = String.Empty
                ' Holds the rows from the CGC lookup and stays Nothing when the CNPJ is blank.
                Dim DtEmpresas As DataRowCollection = Nothing
                ' Holds, as text, the number written to the shared row.
                Dim strUltLote As String = String.Empty

                ' With ConciliaLote checked, the last batch number is kept in one row keyed by the
                ' CNPJ digits and shared by every company with that CNPJ. Without it, the row is
                ' keyed by the company code.
                If chkConciliaLote.Checked Then
                    ' With a blank CNPJ no companies are looked up and Empresas stays empty, so
                    ' the MAX below covers only this company.
                    If Not String.IsNullOrWhiteSpace(dadosEmpresa.CNPJ) Then
                        ' CNPJ must be digits only for CLng. The format restores the mask and the
                        ' leading zeros used in Empresas.CGC, for example 12345678000195 gives
                        ' "12.345.678/0001-95" and 1234567000100 gives "01.234.567/0001-00".
                        DtEmpresas = NZ(retornarResultadoSELECT("Select CodEmpresa FROM Empresas WHERE CGC='" & String.Format("{0:00\.000\.000\/0000\-00}", CLng(dadosEmpresa.CNPJ)) & "'"), Nothing)

                        ' Only a row collection that is not Nothing is walked; otherwise Empresas
                        ' stays empty and the single-company fallback applies.
                        If Not DtEmpresas Is Nothing Then
                            For i As Integer = 0 To DtEmpresas.Count - 1
                                ' This builds a hyphen-separated list of company codes, for
                                ' example "3-7-12", with no hyphen after the last code.
                                Empresas &= DtEmpresas.Item(i)("CodEmpresa").ToString & If(DtEmpresas.Count - 1 <> i, "-", "")
                            Next i
                        End If
                    End If

                    ' The typed batch number is used unless the user asks below for the maximum
                    ' across companies.
                    strUltLote = txtNumeroLote.Text

                    ' "Question Or vbYesNo" shows Yes and No buttons. Any answer other than Yes
                    ' keeps the typed number, which is then stored without the integer comparison
                    ' below.
                    If MsgBox("Deseja verificar o maior número do lote entre as empresas com mesmo CNPJ?", MsgBoxStyle.Question Or vbYesNo, "Atenção") = vbYes Then
                        ' The hyphens become commas for the IN list, so "3-7-12" gives IN
                        ' (3,7,12). When Empresas is empty, only this company's code is used. With
                        ' no batch sent yet, NZ yields 0.
                        strUltLote = NZ(pesquisa("MAX(NumeroLote)", "EnviosLoteRps", "CodEmpresa IN (" & If(String.IsNullOrEmpty(Empresas), CStr(Empresa), Empresas.Replace("-", ",")) & ")"), 0)

                        ' The larger of the typed and the stored number is kept, compared as
                        ' integers. Typed 150 against a stored maximum of 120 keeps 150. Typed 100
                        ' against 120 keeps 120.
                        If (CInt(txtNumeroLote.Text) > CInt(strUltLote)) Then
                            ' Reached only when the typed number is greater than the stored one.
                            ' The CInt on both sides throws for non-numeric text after
                            ' ParametrosNFSe was already written, and the Catch reports it. When
                            ' the values are equal, the stored text is kept.
                            strUltLote = txtNumeroLote.Text
                        End If
                    End If

                    ' The row keyed by this company's own code is removed first, so while sharing
                    ' is on, only the CNPJ-keyed row holds the number for this company.
                    If CStr(NZ(pesquisa("Unidade", "DadosEntidades", String.Format("CodEntidade=185 AND Unidade={0}", Empresa)), "")) <> "" Then
                        ' Runs only when the lookup found a row for this company code under
                        ' CodEntidade 185. It deletes exactly that pair, passing both values as
                        ' parameters.
                        Using comando = New SqlCommand()
                            comando.CommandText = "DELETE FROM DadosEntidades WHERE CodEntidade=@CodEntidade AND Unidade=@CodEmpresa"
                            comando.Connection = strConn1
                            comando.Parameters.AddWithValue("@CodEntidade", 185)
                            comando.Parameters.AddWithValue("@CodEmpresa", Empresa)
                            comando.ExecuteNonQuery()
                        End Using
                    End If

                    ' When sharing, Unidade holds the CNPJ digits from LimpaCaracteres. The row is
                    ' inserted the first time and updated after that, so only one shared row
                    ' exists per CNPJ.
                    If CStr(NZ(pesquisa("Unidade", "DadosEntidades", "CodEntidade=185 AND Unidade='" & LimpaCaracteres(dadosEmpresa.CNPJ) & "'"), "")) = "" Then
                        ' The parameter is named @CodEmpresa but carries the CNPJ digits, so
                        ' Unidade holds a CNPJ in this branch and a company code in the unshared
                        ' branch.
                        Using comando = New SqlCommand()
                            comando.CommandText = "INSERT INTO DadosEntidades (CodEntidade, Codigo, Descreve, Unidade) VALUES (@CodEntidade, @Codigo, @Descreve, @CodEmpresa)"
                            comando.Connection = strConn1
                            comando.Parameters.AddWithValue("@CodEntidade", 185)
                            ' The value is stored as text, either the typed number or the maximum
                            ' found above.
                            comando.Parameters.AddWithValue("@Codigo", strUltLote)
                            ' Descreve is the fixed label "Último Número de LoteRPS", the same
                            ' text the unshared insert uses.
                            comando.Parameters.AddWithValue("@Descreve", "Último Número de LoteRPS")
                            comando.Parameters.AddWithValue("@CodEmpresa", LimpaCaracteres(dadosEmpresa.CNPJ))
                            comando.ExecuteNonQuery()
                        End Using
                    Else
                        ' The update rewrites only Codigo; the row's Descreve and Unidade stay as
                        ' first inserted.
                        Using comando = New SqlCommand()
                            comando.CommandText = "UPDATE DadosEntidades SET Codigo=@Codigo WHERE CodEntidade=@CodEntidade AND Unidade=@CodEmpresa;"
                            comando.Connection = strConn1
                            comando.Parameters.AddWithValue("@CodEntidade", 185)
                            comando.Parameters.AddWithValue("@Codigo", strUltLote)
                            comando.Parameters.AddWithValue("@CodEmpresa", LimpaCaracteres(dadosEmpresa.CNPJ))
                            comando.ExecuteNonQuery()
                        End Using
                    End If
                Else
                    ' Without sharing, the row is keyed by the company code. A CNPJ-keyed row left
                    ' from earlier sharing is not touched here.
                    If String.IsNullOrWhiteSpace(NZ(pesquisa("Unidade", "DadosEntidades", String.Format("CodEntidade=185 AND Unidade={0}", Empresa)), "")) Then
                        ' The company-keyed row is created here when the lookup for (185, company
                        ' code) returns nothing or blank text.
                        Using comando = New SqlCommand()
                            comando.CommandText = "INSERT INTO DadosEntidades (CodEntidade, Codigo, Descreve, Unidade) VALUES (@CodEntidade, @Codigo, @Descreve, @CodEmpresa)"
                            comando.Connection = strConn1
                            comando.Parameters.AddWithValue("@CodEntidade", 185)
                            ' The first insert stores the typed text unchanged.
                            comando.Parameters.AddWithValue("@Codigo", txtNumeroLote.Text)
                            comando.Parameters.AddWithValue("@Descreve", "Último Número de LoteRPS")
                            comando.Parameters.AddWithValue("@CodEmpresa", Empresa)
                            comando.ExecuteNonQuery()
                        End Using
                    Else
                        ' On update the text is converted to Decimal first. A non-numeric value
                        ' throws before anything is written and ends up in the Catch.
                        Dim UltimoLote As Decimal = Convert.ToDecimal(txtNumeroLote.Text)

                        ' Only this path parses the number: the insert above and both shared
                        ' writes keep the text, so the numeric check applies only when a
                        ' company-keyed row already exists. The Decimal from the conversion is
                        ' passed, not the text.
                        Using comando = New SqlCommand()
                            comando.CommandText = "UPDATE DadosEntidades SET Codigo=@Codigo WHERE CodEntidade=@CodEntidade AND Unidade=@CodEmpresa"
                            comando.Connection = strConn1
                            comando.Parameters.AddWithValue("@Codigo", UltimoLote)
                            comando.Parameters.AddWithValue("@CodEntidade", 185)
                            comando.Parameters.AddWithValue("@CodEmpresa", Empresa)
                            comando.ExecuteNonQuery()
                        End Using
                    End If
                End If


                ' The grid's DataSource must be a List(Of CodigosTributacaoNFSe). The cast runs
                ' before the delete, so a failing cast leaves the company's stored codes in place.
                Dim lstCodigosTributacao = CType(GridCodigosTributacao.DataSource, List(Of CodigosTributacaoNFSe))
                ' Gravar códigos de tributação
                CodigosTributacaoNFSe.DeletarCodigosTributacao(Empresa)
                ' The codes are replaced as a whole: all rows for the company are deleted first
                ' and then the grid's list is written. If writing fails after the delete, the
                ' company is left with the codes written so far.
                CodigosTributacaoNFSe.GravarCodigosTributacao(lstCodigosTributacao)


                'Desabita Form
                LimparCampos()
                ' After a save the form goes back to its no-company state, so another company has
                ' to be picked before editing again.
                tabControl.Enabled = False
                ' LimparCampos, ControlarObjetosDoFormulario and CarregarEmpresas run in the same
                ' order as in BtnCancelar_Click, so a successful save leaves the form as a cancel
                ' does, with tabControl also disabled.
                ControlarObjetosDoFormulario()

                ' This runs only when every write above has finished; an earlier exception skips
                ' it.
                Util.Funcoes.SincronizarNaturezaOperacaoService()

                ' The company list is reloaded after clearing, so the combo reflects the saved
                ' data.
                CarregarEmpresas()

                ' The message was set by the INSERT or UPDATE branch and is only reached when
                ' every step succeeded.
                MsgBox(strMsg, MsgBoxStyle.Information, "Informação")

            Catch ex As Exception
                ' Exceptions from the writes, conversions and casts inside the Try all land here.
                ' Writes already executed are not undone.
                MsgBox(GetExceptionInfo(ex, System.Reflection.MethodBase.GetCurrentMethod().Name), MsgBoxStyle.Critical, "Erro")
            End Try

        End If

    End Sub
End Class
End Namespace
