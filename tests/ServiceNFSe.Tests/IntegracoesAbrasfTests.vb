Imports System.Xml
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

''' <summary>
''' The ABRASF providers (AbrasfWs classes over PadraoAbrasf) as GerarLoteRPS, ConsultarLoteRps
''' and ConsultarSituacaoLoteRps call them: the lot written from NotaDados, the reply parsing
''' that fills the grid and the RPS/lot rows, and the round trip with the city stand-in.
''' </summary>
Public Class IntegracoesAbrasfTests

    ''' <summary>
    ''' Looks up one element by a slash path written without prefixes. Every step is bound to the
    ''' namespace of the root element, so an element in any other namespace is not matched. When
    ''' nothing matches, the null-conditional makes the result Nothing, so the test's assertion
    ''' reports it rather than the lookup throwing.
    ''' </summary>
    Private Shared Function Valor(xml As XmlDocument, caminho As String) As String
        Dim ns As New XmlNamespaceManager(xml.NameTable)
        ns.AddNamespace("n", xml.DocumentElement.NamespaceURI)
        ' Each "/" becomes "/n:" and then the doubled "/n:/n:" collapses to "//n:". For example,
        ' "//LoteRps/NumeroLote" turns into "/n:/n:LoteRps/n:NumeroLote" and then into
        ' "//n:LoteRps/n:NumeroLote". A path must therefore start with "//" or "/" and must not
        ' contain predicates or attributes.
        Return xml.SelectSingleNode(caminho.Replace("/", "/n:").Replace("/n:/n:", "//n:"), ns)?.InnerText
    End Function

    <Fact>
    Public Sub LoteAbrasfEscritoDosDadosDaNota()
        ' Preparar resets the shared company, configuration, folders and lot globals and inserts a
        ' fresh lot and RPS row. Every test calls it before touching any provider and before
        ' changing any dadosConfigurador field, because Preparar replaces those objects.
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BETHA)
        Dim caminho = IntegracaoTeste.Rodar(Function() Betha.GerarXml(New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps)}))
        Dim xml As New XmlDocument
        xml.Load(caminho)
        Assert.Equal("http://www.betha.com.br/e-nota-contribuinte-ws", xml.DocumentElement.NamespaceURI)
        Assert.Equal("EnviarLoteRpsSincronoEnvio", xml.DocumentElement.LocalName)
        Assert.Equal(vNUMEROLOTE, Valor(xml, "//LoteRps/NumeroLote"))
        Assert.Equal("11222333000181", Valor(xml, "//LoteRps/CpfCnpj/Cnpj"))
        Assert.Equal("123456", Valor(xml, "//LoteRps/InscricaoMunicipal"))
        Assert.Equal("1", Valor(xml, "//LoteRps/QuantidadeRps"))
        ' The children of IdentificacaoRps are joined in document order. Numero, Serie and Tipo
        ' give the RPS number, then "A" from vSERIE, then "1" from TipoRps; a different element
        ' order would fail the assertion.
        Assert.Equal(numeroRps & "A1", String.Concat(xml.SelectNodes("//*[local-name()='IdentificacaoRps']/*").Cast(Of XmlNode).Select(Function(n) n.InnerText)))
        ' The note's DataEmissao is today at 10:00, but the lot carries only the date part in
        ' yyyy-MM-dd.
        Assert.Equal(Date.Today.ToString("yyyy-MM-dd"), Valor(xml, "//Rps/DataEmissao"))
        ' Money values go out with two decimals, so 1000 becomes "1000.00". The 0.05 rate goes out
        ' with four decimals as "0.0500", and the item code "0107" goes out dotted as "01.07".
        Assert.Equal("1000.00", Valor(xml, "//Servico/Valores/ValorServicos"))
        Assert.Equal("50.00", Valor(xml, "//Servico/Valores/ValorIss"))
        Assert.Equal("0.0500", Valor(xml, "//Servico/Valores/Aliquota"))
        Assert.Equal("01.07", Valor(xml, "//Servico/ItemListaServico"))
        Assert.Equal("Suporte tecnico mensal", Valor(xml, "//Servico/Discriminacao"))
        ' The note's CnpjCpf field carries a "Cnpj" prefix before the digits, and the lot's Cnpj
        ' element holds the digits alone.
        Assert.Equal("11444777000161", Valor(xml, "//Tomador/IdentificacaoTomador/CpfCnpj/Cnpj"))
        Assert.Equal("Cliente Teste Ltda", Valor(xml, "//Tomador/RazaoSocial"))
        ' Each RPS is kept on its RPS row as well.
        Assert.Contains("<Numero>" & numeroRps & "</Numero>", IntegracaoTeste.Rps(numeroRps)("XmlNfse").ToString())
    End Sub

    ''' <summary>
    ''' String.Format template: {0} is the NFS-e number, reused in the verification code "CV-{0}",
    ''' and {1} is the RPS number the reply is matched back to. The reply uses the ABRASF namespace
    ''' rather than the Betha one the written lot carries.
    ''' </summary>
    Private Const CompNfse As String = "<EnviarLoteRpsSincronoResposta xmlns=""http://www.abrasf.org.br/nfse.xsd""><Protocolo>P77</Protocolo><ListaNfse><CompNfse><Nfse><InfNfse>" &
        "<Numero>{0}</Numero><CodigoVerificacao>CV-{0}</CodigoVerificacao><DataEmissao>2024-03-05T10:20:30</DataEmissao><ValoresNfse><ValorIss>50.00</ValorIss></ValoresNfse>" &
        "<DeclaracaoPrestacaoServico><InfDeclaracaoPrestacaoServico><Rps><IdentificacaoRps><Numero>{1}</Numero><Serie>A</Serie><Tipo>1</Tipo></IdentificacaoRps></Rps>" &
        "</InfDeclaracaoPrestacaoServico></DeclaracaoPrestacaoServico></InfNfse></Nfse></CompNfse></ListaNfse></EnviarLoteRpsSincronoResposta>"

    <Fact>
    Public Sub RespostaComCompNfsePreencheGradeEGravaRpsELote()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BETHA)
        ' Set after Preparar because Preparar rebuilds dadosConfigurador. The placeholders {CNPJ},
        ' {NFSE} and {CV} become 11222333000181, 901 and CV-901 in the expected URL below.
        dadosConfigurador.UrlAutenticidade = "http://nfse.teste/{CNPJ}/{NFSE}/{CV}"
        Dim resposta = IntegracaoTeste.Resposta(String.Format(CompNfse, "901", numeroRps))
        ' The three empty strings are the series, lot and NFS-e arguments, which this synchronous
        ' reply does not need.
        Dim tabela = IntegracaoTeste.Rodar(Function() Betha.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, resposta, "", "", ""))
        Dim linha = Assert.Single(tabela.Rows.Cast(Of DataRow))
        ' The grid row's columns in order are: lot, situation, NFS-e, verification code, series,
        ' RPS, emission re-written as "yyyy-MM-dd HH:mm:ss", ISS, and the authenticity URL.
        Assert.Equal({vNUMEROLOTE, "NFS-e Gerada", "901", "CV-901", "A", numeroRps, "2024-03-05 10:20:30", "50.00", "http://nfse.teste/11222333000181/901/CV-901"}, linha.ItemArray)
        Dim rps = IntegracaoTeste.Rps(numeroRps)
        ' NumeroNFSe is stored as a decimal, hence 901D. The competence below is derived from the
        ' emission date as "MM-yyyy", so 2024-03-05 gives "03-2024".
        Assert.Equal(901D, rps("NumeroNFSe"))
        Assert.Equal("CV-901", rps("CodigoVerificacao"))
        Assert.Equal(New Date(2024, 3, 5, 10, 20, 30), rps("DataEmissaoNFSe"))
        Assert.Equal("03-2024", rps("DataCompetencia"))
        Assert.Equal("NFS-e Gerada", IntegracaoTeste.Lote()("Status"))
        ' The protocol comes from the reply's root Protocolo element and is kept on the lot row.
        Assert.Equal("P77", IntegracaoTeste.Lote()("Protocolo"))
    End Sub

    <Fact>
    Public Sub RespostaComMensagemRetornoMostraErroNaGradeENoLote()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BETHA)
        ' The reply has a MensagemRetorno with Codigo, Mensagem and Correcao and no ListaNfse.
        Dim resposta = IntegracaoTeste.Resposta("<EnviarLoteRpsSincronoResposta xmlns=""http://www.abrasf.org.br/nfse.xsd""><ListaMensagemRetorno><MensagemRetorno>" &
                                                "<Codigo>E18</Codigo><Mensagem>Valor dos servicos invalido</Mensagem><Correcao>Informe o valor</Correcao></MensagemRetorno></ListaMensagemRetorno></EnviarLoteRpsSincronoResposta>")
        Dim tabela = IntegracaoTeste.Rodar(Function() Betha.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, resposta, "", "", ""))
        ' An error row has five columns: lot, situation, code, message and correction.
        Assert.Equal({vNUMEROLOTE, "Processado com Erro", "E18", "Valor dos servicos invalido", "Informe o valor"}, Assert.Single(tabela.Rows.Cast(Of DataRow)).ItemArray)
        Assert.Equal("Processado com Erro", IntegracaoTeste.Lote()("Status"))
        ' The lot's message is built as "Codigo: Mensagem-Correcao;". Each error ends in ";".
        Assert.Equal("E18: Valor dos servicos invalido-Informe o valor;", IntegracaoTeste.Lote()("MensagemErro"))
        ' No NFS-e number is written to the RPS, so the column stays DBNull as Preparar inserted
        ' it.
        Assert.True(IsDBNull(IntegracaoTeste.Rps(numeroRps)("NumeroNFSe")))
    End Sub

    <Fact>
    Public Sub FalhaSoapMostraFaultEDicaDeCertificado()
        IntegracaoTeste.Preparar(Enumeradores.Prestadora.BETHA)
        ' A SOAP Fault envelope instead of an ABRASF reply; the faultstring carries an xml:lang
        ' attribute.
        Dim resposta = IntegracaoTeste.Resposta("<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body><s:Fault><faultcode>s:Client</faultcode>" &
                                                "<faultstring xml:lang=""pt-BR"">Certificado nao autorizado</faultstring></s:Fault></s:Body></s:Envelope>")
        Dim tabela = IntegracaoTeste.Rodar(Function() Betha.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, resposta, "", "", ""))
        ' A fault fills the code and message columns from faultcode and faultstring, and the
        ' correction column from a fixed certificate hint.
        Assert.Equal({vNUMEROLOTE, "Processado com Erro", "s:Client", "Certificado nao autorizado", "Verifique se o certificado digital vinculado é o correto."},
                     Assert.Single(tabela.Rows.Cast(Of DataRow)).ItemArray)
    End Sub

    ''' <summary>E79 (already cancelled) to a cancellation still marks the RPS cancelled; the lot is left alone.</summary>
    <Fact>
    Public Sub CancelamentoJaFeitoE79MarcaRpsCancelado()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BETHA)
        ' Gives the RPS the NFS-e number 5079, so the cancellation reply for that number finds its
        ' row.
        BancoTeste.Executar("UPDATE RPS SET NumeroNFSe = 5079 WHERE NumeroRPS = @p0", numeroRps)
        Dim resposta = IntegracaoTeste.Resposta("<CancelarNfseResposta xmlns=""http://www.abrasf.org.br/nfse.xsd""><ListaMensagemRetorno><MensagemRetorno>" &
                                                "<Codigo>E79</Codigo><Mensagem>NFS-e ja cancelada</Mensagem></MensagemRetorno></ListaMensagemRetorno></CancelarNfseResposta>")
        ' The arguments are the series "A" and the NFS-e number "5079"; the lot argument is empty.
        IntegracaoTeste.Rodar(Function() Betha.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, resposta, "A", "", "5079"))
        Assert.Equal("C", IntegracaoTeste.Rps(numeroRps)("StatusRps"))
        ' The lot keeps the "Gerado" status Preparar inserted; an E79 reply to a cancellation does
        ' not touch it.
        Assert.Equal("Gerado", IntegracaoTeste.Lote()("Status"))
    End Sub

    <Fact>
    Public Sub RespostaInesperadaMostraAvisoENaoMexeNoLote()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BETHA)
        ' The reply carries only a Protocolo, with neither ListaNfse nor ListaMensagemRetorno.
        Dim resposta = IntegracaoTeste.Resposta("<EnviarLoteRpsSincronoResposta xmlns=""http://www.abrasf.org.br/nfse.xsd""><Protocolo>1</Protocolo></EnviarLoteRpsSincronoResposta>")
        Dim tabela As DataTable = Nothing
        ' Janelas.Executar is called directly rather than through Rodar, because a message box is
        ' expected here and Rodar fails whenever one is shown.
        Dim mensagens = Janelas.Executar(Sub() tabela = Betha.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, resposta, "", "", ""))
        Assert.Contains("Retorno inesperado!", Assert.Single(mensagens))
        ' No grid row is added, and the lot status stays as Preparar left it.
        Assert.Empty(tabela.Rows)
        Assert.Equal("Gerado", IntegracaoTeste.Lote()("Status"))
    End Sub

    ''' <summary>ABRASF 2.02 (Betha's current layout): the synchronous send as GerarLoteRPS does it.</summary>
    <Fact>
    Public Sub BethaEnviaLoteSincronoEGravaNfseDaPrefeitura()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BETHA)
        Dim caminho = IntegracaoTeste.Rodar(Function() Betha.GerarXml(New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps)}))
        ' TransmitirServicos saves the reply in PATH_Respostas under the request file's own name.
        ' That is why the reply is read back from PATH_Respostas joined with Path.GetFileName of
        ' the request.
        Assert.True(IntegracaoTeste.Rodar(Function() Betha.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, caminho, Nothing, True)))
        Dim tabela = IntegracaoTeste.Rodar(Function() Betha.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, PATH_Respostas & Path.GetFileName(caminho), "", "", ""))
        Dim linha = Assert.Single(tabela.Rows.Cast(Of DataRow))
        Assert.Equal("NFS-e Gerada", linha("Situacao"))
        Assert.Equal(numeroRps, linha("RPS"))
        ' The grid holds the NFS-e number as text while the database holds a decimal, hence CDec.
        Assert.Equal(CDec(linha("NFS-e")), IntegracaoTeste.Rps(numeroRps)("NumeroNFSe"))
        Assert.Equal(linha("Autenticidade"), IntegracaoTeste.Rps(numeroRps)("CodigoVerificacao"))
    End Sub

    ''' <summary>
    ''' ABRASF 2.04 (V204 writer), 2.03 synchronous and GerarNfse (Saatri, 2.01) providers, sent and read
    ''' with the services GerarLoteRPS passes them (Vila Velha: sent as EnviarLoteRps, read as synchronous).
    ''' </summary>
    <Theory>
    <InlineData(Enumeradores.Prestadora.TCHE_INFORMATICA)>
    <InlineData(Enumeradores.Prestadora.VILAVELHA_WS)>
    <InlineData(Enumeradores.Prestadora.SAATRI)>
    Public Sub AbrasfV2SincronoEnviaComoODespachoEGravaNfse(prestadora As Enumeradores.Prestadora)
        Dim numeroRps = IntegracaoTeste.Preparar(prestadora)
        Dim notas = New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps)}
        Dim caminho As String = Nothing, tabela As DataTable = Nothing
        ' A lambda, so that caminho is read only when it is called, after the Select branch has
        ' assigned it.
        Dim resposta = Function() PATH_Respostas & Path.GetFileName(caminho)
        Const Sincrono = Enumeradores.Servicos.EnviarLoteRpsSincrono
        Select Case prestadora
            Case Enumeradores.Prestadora.TCHE_INFORMATICA
                caminho = IntegracaoTeste.Rodar(Function() TcheInformatica.GerarXml(notas))
                Assert.True(IntegracaoTeste.Rodar(Function() TcheInformatica.TransmitirServicos(Sincrono, caminho, Nothing)))
                ' TcheInformatica's ProcessarRespostas takes one more string argument than the
                ' others.
                tabela = IntegracaoTeste.Rodar(Function() TcheInformatica.ProcessarRespostas(Sincrono, resposta(), "", "", "", ""))
            Case Enumeradores.Prestadora.VILAVELHA_WS
                caminho = IntegracaoTeste.Rodar(Function() VilaVelhaWs.GerarXml(notas))
                ' Vila Velha is sent with the EnviarLoteRps service but its reply is read as
                ' synchronous, as the summary above says.
                Assert.True(IntegracaoTeste.Rodar(Function() VilaVelhaWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, caminho, Nothing, True)))
                tabela = IntegracaoTeste.Rodar(Function() VilaVelhaWs.ProcessarRespostas(Sincrono, resposta(), "", "", ""))
            Case Else
                caminho = IntegracaoTeste.Rodar(Function() Saatri.GerarXml(notas))
                ' Saatri sends and reads with GerarNfse and takes no certificate argument.
                Assert.True(IntegracaoTeste.Rodar(Function() Saatri.TransmitirServicos(Enumeradores.Servicos.GerarNfse, caminho)))
                tabela = IntegracaoTeste.Rodar(Function() Saatri.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, resposta(), "", "", ""))
        End Select
        Assert.Equal(numeroRps, Assert.Single(tabela.Rows.Cast(Of DataRow))("RPS"))
        Assert.Equal(CDec(tabela.Rows(0)("NFS-e")), IntegracaoTeste.Rps(numeroRps)("NumeroNFSe"))
    End Sub

    ''' <summary>ABRASF 2.03 asynchronous (Fisco): protocol from the send, NFS-e from the lot query.</summary>
    <Fact>
    Public Sub FiscoEnviaLoteAssincronoEConsultaLote()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.FISCO)
        Dim caminho = IntegracaoTeste.Rodar(Function() Fisco.GerarXml(New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps)}))
        Assert.True(IntegracaoTeste.Rodar(Function() Fisco.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, caminho, Nothing)))
        Dim enviado = IntegracaoTeste.Rodar(Function() Fisco.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, PATH_Respostas & Path.GetFileName(caminho), "", "", ""))
        ' ProcessarRespostas fills vPROTOCOLO from the reply, and the same value must reach the
        ' lot row's Protocolo column.
        Assert.Equal({vNUMEROLOTE, "Enviado", vPROTOCOLO}, {enviado.Rows(0)("NumeroLote"), enviado.Rows(0)("Situacao"), IntegracaoTeste.Lote()("Protocolo")})
        ' The lot query is built from the protocol the send just produced, so these steps only
        ' work in this order.
        Dim consulta = IntegracaoTeste.Rodar(Function() Fisco.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO))
        Assert.True(IntegracaoTeste.Rodar(Function() Fisco.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, consulta, Nothing)))
        Dim tabela = IntegracaoTeste.Rodar(Function() Fisco.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, PATH_Respostas & Path.GetFileName(consulta), "", "", ""))
        Assert.Equal(numeroRps, Assert.Single(tabela.Rows.Cast(Of DataRow))("RPS"))
        Assert.Equal(CDec(tabela.Rows(0)("NFS-e")), IntegracaoTeste.Rps(numeroRps)("NumeroNFSe"))
    End Sub

    ''' <summary>ABRASF 1.00 (Ginfes): asynchronous send, situation and lot query read by the 1.00 parser.</summary>
    <Fact>
    Public Sub GinfesEnviaLoteConsultaSituacaoELoteEGravaNfse()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.GINFES)
        ' Ginfes's GerarXml takes two more string arguments.
        Dim caminho = IntegracaoTeste.Rodar(Function() Ginfes.GerarXml(New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps)}, "", ""))
        ' The file must carry the v03 schema name of the 1.00 lot.
        Assert.Contains("servico_enviar_lote_rps_envio_v03.xsd", File.ReadAllText(caminho))
        Assert.True(IntegracaoTeste.Rodar(Function() Ginfes.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, caminho, Nothing)))
        ' Ginfes reads its reply from PATHTEMP_Resposta, which the transmission sets, rather than
        ' from a path under PATH_Respostas. The lot number is passed as the third argument.
        Dim enviado = IntegracaoTeste.Rodar(Function() Ginfes.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, PATHTEMP_Resposta, vNUMEROLOTE, "", "", ""))
        Assert.Equal("Enviado", enviado.Rows(0)("Situacao"))
        Assert.False(String.IsNullOrEmpty(vPROTOCOLO))
        Assert.Equal(vPROTOCOLO, IntegracaoTeste.Lote()("Protocolo"))

        Dim situacao = IntegracaoTeste.Rodar(Function() Ginfes.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE, False))
        Assert.True(IntegracaoTeste.Rodar(Function() Ginfes.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, situacao, Nothing)))
        ' The situation reply is only checked to give at least one row.
        Assert.NotEmpty(IntegracaoTeste.Rodar(Function() Ginfes.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, PATHTEMP_Resposta, "", "", "", "")).Rows)

        ' The argument order is company, protocol, then lot; BhWs below takes the lot before the
        ' protocol.
        Dim consulta = IntegracaoTeste.Rodar(Function() Ginfes.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE))
        Assert.True(IntegracaoTeste.Rodar(Function() Ginfes.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, consulta, Nothing)))
        Dim tabela = IntegracaoTeste.Rodar(Function() Ginfes.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, PATHTEMP_Resposta, "", "", "", ""))
        Assert.Equal(numeroRps, Assert.Single(tabela.Rows.Cast(Of DataRow))("RPS"))
        Assert.Equal(CDec(tabela.Rows(0)("NFS-e")), IntegracaoTeste.Rps(numeroRps)("NumeroNFSe"))
    End Sub

    ''' <summary>BH-ISS (BhWs over PortoAlegre): ABRASF 1.00 lot sent, its protocol kept, the lot query read into the RPS row.</summary>
    <Fact>
    Public Sub BhWsEnviaLoteEConsultaLoteComProtocolo()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BH_WS)
        Dim caminho = IntegracaoTeste.Rodar(Function() BhWs.GerarXml(New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps)}))
        Assert.True(IntegracaoTeste.Rodar(Function() BhWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, caminho, Nothing)))
        IntegracaoTeste.Rodar(Function() BhWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, PATH_Respostas & Path.GetFileName(caminho), "", "", ""))
        Assert.Equal(vPROTOCOLO, IntegracaoTeste.Lote()("Protocolo"))
        ' BhWs takes the lot number before the protocol.
        Dim consulta = IntegracaoTeste.Rodar(Function() BhWs.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO))
        Assert.True(IntegracaoTeste.Rodar(Function() BhWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, consulta, Nothing)))
        Dim tabela = IntegracaoTeste.Rodar(Function() BhWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, PATH_Respostas & Path.GetFileName(consulta), "", "", ""))
        Assert.NotEmpty(tabela.Rows)
        Assert.False(IsDBNull(IntegracaoTeste.Rps(numeroRps)("NumeroNFSe")))
    End Sub

    ''' <summary>The cancellation of an NFS-e the stand-in issued: Confirmacao marks the RPS cancelled.</summary>
    <Fact>
    Public Sub BethaCancelaNfseEMarcaRpsCancelado()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BETHA)
        Dim lote = IntegracaoTeste.Rodar(Function() Betha.GerarXml(New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps)}))
        IntegracaoTeste.Rodar(Function() Betha.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, lote, Nothing, True))
        IntegracaoTeste.Rodar(Function() Betha.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, PATH_Respostas & Path.GetFileName(lote), "", "", ""))
        ' The NFS-e number is read back from the RPS row, which the synchronous send above filled.
        Dim numeroNfse = IntegracaoTeste.Rps(numeroRps)("NumeroNFSe").ToString()
        ' The arguments are the NFS-e number, the company code and the cancellation code "1".
        Dim caminho = IntegracaoTeste.Rodar(Function() Betha.CancelarNfse(numeroNfse, vCODEMPRESA, "1"))
        Assert.True(IntegracaoTeste.Rodar(Function() Betha.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, Nothing, True)))
        ' The reply is read with series "A" and the NFS-e number, so the grid row and the RPS row
        ' can be matched.
        Dim tabela = IntegracaoTeste.Rodar(Function() Betha.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, PATH_Respostas & Path.GetFileName(caminho), "A", "", numeroNfse))
        Assert.Equal(numeroNfse, Assert.Single(tabela.Rows.Cast(Of DataRow))("NumeroNFSe"))
        Assert.Equal("C", IntegracaoTeste.Rps(numeroRps)("StatusRps"))
    End Sub

    ''' <summary>
    ''' PORTO_ALEGRE (BH-ISS) lot with the due date shown: the RPS's stored XML carries the same
    ''' description as the lot sent, with the due date once.
    ''' </summary>
    <Fact>
    Public Sub PortoAlegreXmlGuardadoDoRpsTrazOVencimentoUmaVez()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BH_WS)
        ' Set after Preparar, which rebuilds dadosConfigurador. The due date is given in
        ' dd/MM/yyyy.
        dadosConfigurador.ExibeVencimentoNota = True
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.DataVencimento = "10/01/2027"
        Dim caminho = IntegracaoTeste.Rodar(Function() BhWs.GerarXml(New List(Of NotaDados) From {nota}))
        Dim lote As New XmlDocument, guardado As New XmlDocument
        lote.Load(caminho)
        ' The RPS row's XmlNfse is written by GerarXml, not by a reply, so the stored description
        ' can be compared with the lot file's description before any transmission.
        guardado.LoadXml(IntegracaoTeste.Rps(numeroRps)("XmlNfse").ToString())
        Assert.Contains("Vencimento", Valor(lote, "//Servico/Discriminacao"))
        Assert.Equal(Valor(lote, "//Servico/Discriminacao"), Valor(guardado, "//Servico/Discriminacao"))
    End Sub

    ''' <summary>PORTO_ALEGRE lot query reply with two NFS-e of different months: each RPS keeps its own competence.</summary>
    <Fact>
    Public Sub PortoAlegreConsultaLoteGuardaACompetenciaDeCadaNota()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.PORTO_ALEGRE)
        ' Multiplying by 10 gives a second RPS number that differs from the first. It is inserted
        ' under the lot numbered like the first RPS, since Preparar uses one counter for both.
        Dim outroRps = (CInt(numeroRps) * 10).ToString()
        BancoTeste.Executar("INSERT INTO RPS (NumeroRPS, SerieRPS, NumeroLote, RPSProducao, CodEmpresa) VALUES (@p0, 'A', @p1, 0, 1)", outroRps, numeroRps)
        ' Here Competencia and IdentificacaoRps sit directly under InfNfse, with no
        ' DeclaracaoPrestacaoServico.
        Dim nfse = "<CompNfse><Nfse><InfNfse><Numero>{0}</Numero><CodigoVerificacao>CV{0}</CodigoVerificacao><DataEmissao>2026-11-05T10:00:00</DataEmissao>" &
                   "<IdentificacaoRps><Numero>{1}</Numero><Serie>A</Serie><Tipo>1</Tipo></IdentificacaoRps><Competencia>{2}</Competencia></InfNfse></Nfse></CompNfse>"
        Dim resposta = IntegracaoTeste.Resposta("<ConsultarLoteRpsResposta xmlns=""http://www.abrasf.org.br/nfse.xsd""><ListaNfse>" &
                                                String.Format(nfse, "951", numeroRps, "2026-10-01T00:00:00") & String.Format(nfse, "952", outroRps, "2026-11-01T00:00:00") &
                                                "</ListaNfse></ConsultarLoteRpsResposta>")
        ' PortoAlegre's ProcessarRespostas takes only the service and the reply path.
        IntegracaoTeste.Rodar(Function() PortoAlegre.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, resposta))
        ' Each RPS gets the competence of the NFS-e that names it: October for the first, November
        ' for the second, shown as dd/MM/yyyy text.
        Assert.Equal({"01/10/2026", "01/11/2026"}, {IntegracaoTeste.Rps(numeroRps)("DataCompetencia").ToString(), IntegracaoTeste.Rps(outroRps)("DataCompetencia").ToString()})
    End Sub

    ''' <summary>PORTAL_FACIL lot send refused with E906, read as GerarLoteRPS reads it: the lot is in error and no RPS is marked cancelled.</summary>
    <Fact>
    Public Sub PortalFacilEnvioRecusadoComE906NaoCancelaRps()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.PORTAL_FACIL)
        Dim resposta = IntegracaoTeste.Resposta("<EnviarLoteRpsSincronoResposta xmlns=""http://www.abrasf.org.br/nfse.xsd""><ListaMensagemRetorno><MensagemRetorno>" &
                                                "<Codigo>E906</Codigo><Mensagem>Lote recusado</Mensagem></MensagemRetorno></ListaMensagemRetorno></EnviarLoteRpsSincronoResposta>")
        ' Passes vNUMEROLOTE as the lot argument, as GerarLoteRPS passes it.
        IntegracaoTeste.Rodar(Function() PortalFacilWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, resposta, vNUMEROLOTE, "", ""))
        Assert.Equal("Processado com Erro", IntegracaoTeste.Lote()("Status"))
        ' ToString is used because StatusRps may still be DBNull, and DBNull must not equal "C".
        Assert.NotEqual("C", IntegracaoTeste.Rps(numeroRps)("StatusRps").ToString())
    End Sub

    ''' <summary>ACTCON's lot: CodigoCnae carries the note's CNAE, and CodigoTributacaoMunicipio the municipal code.</summary>
    <Fact>
    Public Sub ActconEnviaCnaeDaNota()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.ACTCON)
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        ' The CNAE is set apart from the municipal code "0107" that the note already carries, so
        ' the two fields can be told apart.
        nota.CodigoCnae = "6201501"
        Dim xml As New XmlDocument
        xml.Load(IntegracaoTeste.Rodar(Function() Actcon.GerarXml(New List(Of NotaDados) From {nota})))
        Assert.Equal({"6201501", "0107"}, {Valor(xml, "//Servico/CodigoCnae"), Valor(xml, "//Servico/CodigoTributacaoMunicipio")})
    End Sub

    ''' <summary>WEBISS's older layout and Erechim's with separated services: the items stand on their own lines in Discriminacao.</summary>
    <Fact>
    Public Sub WebIssSeparaItensEmLinhas()
        ' Preparar runs on each pass and gives fresh lot and RPS numbers. SeparaServicos is set
        ' after it, because Preparar rebuilds dadosConfigurador.
        For Each prestadora In {Enumeradores.Prestadora.WEBISS, Enumeradores.Prestadora.ERECHIM}
            Dim numeroRps = IntegracaoTeste.Preparar(prestadora)
            dadosConfigurador.SeparaServicos = True
            Dim nota = IntegracaoTeste.Nota(numeroRps)
            nota.ListaItensServicosAdicionais = New List(Of ItemServicosAdicionais) From {
                New ItemServicosAdicionais With {.Descricao = "MONITORAMENTO", .Quantidade = 1, .ValorUnitario = 800, .ValorTotal = 800},
                New ItemServicosAdicionais With {.Descricao = "RONDA", .Quantidade = 1, .ValorUnitario = 100, .ValorTotal = 100}}
            Dim notas As New List(Of NotaDados) From {nota}
            Dim xml As New XmlDocument
            ' The lambda captures the loop variable and runs at once inside Rodar, so each pass
            ' uses its own provider.
            xml.Load(IntegracaoTeste.Rodar(Function() If(prestadora = Enumeradores.Prestadora.WEBISS, WebIss.GerarXml(notas), Erechim.GerarXml(notas))))
            ' The first item's description stands alone and the last one carries " - R$: " and its
            ' total. Format uses the current culture, so the decimal separator matches whatever
            ' the provider wrote.
            Assert.Equal("MONITORAMENTO" & vbCrLf & "RONDA - R$: " & Format(100D, "0.00"), Valor(xml, "//Servico/Discriminacao"))
        Next
    End Sub

End Class
