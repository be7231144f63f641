Imports System.IO.Compression
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports Newtonsoft.Json.Linq
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

''' <summary>
''' One test per provider family outside plain ABRASF, through a class of the family as the
''' dispatch in FrmPrincipal (CancelarNFSe through SubstituirNfse) calls it: the request built from NotaDados, then the reply of the
''' family's format read into the grid's table and the lot/RPS rows. The national standard goes
''' through the city stand-in; the families it does not speak get their reply as a file.
''' </summary>
Public Class IntegracoesFamiliasTests

    Private Shared Function Notas(numeroRps As String) As List(Of NotaDados)
        Return New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps)}
    End Function

    Private Shared Function Campo(caminho As String, nome As String) As String
        Dim xml As New XmlDocument
        xml.Load(caminho)
        Return RespostaNfse.Campo(xml.DocumentElement, nome)
    End Function

    ''' <summary>The row of the grid for an issued NFS-e and the RPS row it updated.</summary>
    Private Shared Sub ConfereNfse(tabela As DataTable, numeroRps As String, numeroNfse As String, codigo As String)
        Dim linha = Assert.Single(tabela.Rows.Cast(Of DataRow))
        Assert.Equal({"NFS-e Gerada", numeroNfse, codigo}, {linha("Situacao"), linha("NFS-e"), linha("Autenticidade")})
        Dim rps = IntegracaoTeste.Rps(numeroRps)
        Assert.Equal({numeroNfse, codigo}, {Convert.ToString(rps("NumeroNFSe")), Convert.ToString(rps("CodigoVerificacao"))})
    End Sub

    ''' <summary>A self-signed test certificate (public part): the class hands it to RestSharp as the client certificate.</summary>
    Private Shared ReadOnly CertificadoTeste As New X509Certificate2(Convert.FromBase64String(
        "MIIB/jCCAWegAwIBAgIUTgxmqWv9Qp4df2aCgbz0uh+znB0wDQYJKoZIhvcNAQELBQAwEDEOMAwGA1UEAwwFVGVzdGUwIBcNMjYxMjE1MDEwMDUxWhgPMjEyNjExMjEwMTAwNTFaMBAxDjAMBgNVBA" &
        "MMBVRlc3RlMIGfMA0GCSqGSIb3DQEBAQUAA4GNADCBiQKBgQD5Ob/8gdZ8dGNBFvYBvsSQhJ5Hiu6qgGSwI0rYb5fVzd2Hgh3Z0nQoGqraujh+kitD6vvDByYrSK+n+lq3m/6iSDfWLjAUEmQVNlLg" &
        "k98tTSoaYwMgOeAf8LQNLZFGHZ1ceHMiLDLhOT5wW80kBMyYDGvyJtf1g4d2fziCa/piFwIDAQABo1MwUTAdBgNVHQ4EFgQU7iwFaTGCJa06mC6XL00ueJuasukwHwYDVR0jBBgwFoAU7iwFaTGCJa" &
        "06mC6XL00ueJuasukwDwYDVR0TAQH/BAUwAwEB/zANBgkqhkiG9w0BAQsFAAOBgQAkMoJdfqhCOJTTHWwLLmtchXW2AYkB4Wk6gk40EVV5KMIRlA+mcri6He/ybmLB49sv31dWqqMuJCeQFadkcgXI" &
        "0Lm2GmlzK9b5/ohrGayksRApe3PR8//yf3qdI5yPfoK1Xdk/zUs+rFAlv/b02mRcVOUhATfjPxH6XWtXbNtRDQ=="))

    <Fact>
    Public Sub NacionalEnviaDpsGzipBase64EGravaNfse()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL, "/SefinNacional")
        dadosConfigurador.UrlAutenticidade = "http://nfse.teste/{chaveAcesso}"
        Dim certificado = CertificadoTeste
        ' The national DPS series is numeric (5 digits in the DPS Id).
        vSERIE = "1"
        BancoTeste.Executar("UPDATE RPS SET SerieRPS = '1' WHERE NumeroRPS = @p0", numeroRps)
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.SerieRps = "1"
        Dim caminho = IntegracaoTeste.Rodar(Function() PadraoNFSeNacional.GerarXml(New List(Of NotaDados) From {nota}, certificado))
        Assert.True(IntegracaoTeste.Rodar(Function() PadraoNFSeNacional.TransmitirServicos(Enumeradores.Servicos.GerarNfse, caminho, certificado)))
        Dim resposta = PATH_Respostas & Path.GetFileName(caminho)
        ' The stand-in returns the NFS-e with the DPS it unpacked from dpsXmlGZipB64.
        Dim json = JObject.Parse(Campo(resposta, "json").Replace("<![CDATA[", "").Replace("]]>", ""))
        Dim nfse As New XmlDocument
        Using gzip As New GZipStream(New MemoryStream(Convert.FromBase64String(json("nfseXmlGZipB64").ToString())), CompressionMode.Decompress), leitor As New StreamReader(gzip)
            nfse.LoadXml(leitor.ReadToEnd())
        End Using
        Dim dps = nfse.SelectSingleNode("//*[local-name()='infDPS']")
        Assert.Equal($"DPS355030821122233300018100001{numeroRps.PadLeft(15, "0"c)}", dps.Attributes("Id").Value)
        Assert.Equal({numeroRps, "11222333000181", "1133334444", "11444777000161", "1000.00", "2"},
                     {RespostaNfse.Campo(dps, "nDPS"), RespostaNfse.Campo(dps.SelectSingleNode("*[local-name()='prest']"), "CNPJ"), RespostaNfse.Campo(dps.SelectSingleNode("*[local-name()='prest']"), "fone"),
                      RespostaNfse.Campo(dps.SelectSingleNode("*[local-name()='toma']"), "CNPJ"), RespostaNfse.Campo(dps, "vServ"), RespostaNfse.Campo(dps, "tpAmb")})

        Dim tabela = IntegracaoTeste.Rodar(Function() PadraoNFSeNacional.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, resposta))
        Dim linha = Assert.Single(tabela.Rows.Cast(Of DataRow))
        Assert.Equal({numeroRps, json("chaveAcesso").ToString(), "http://nfse.teste/" & json("chaveAcesso").ToString()}, {linha("Numero DPS"), linha("CodigoVerificacao"), linha("URL NFS-e")})
        Assert.Equal(CDec(linha("Numero NFSe")), IntegracaoTeste.Rps(numeroRps)("NumeroNFSe"))
        Assert.Equal("NFS-e Gerada", IntegracaoTeste.Lote()("Status"))
    End Sub

    ''' <summary>A DPS the national API refuses: its errors go to the grid and the lot.</summary>
    <Fact>
    Public Sub NacionalRecusaDpsMostraErrosNaGradeENoLote()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL, "/SefinNacional")
        ' A letter series does not fit the DPS Id (5 digits).
        Dim caminho = IntegracaoTeste.Rodar(Function() PadraoNFSeNacional.GerarXml(Notas(numeroRps), CertificadoTeste))
        Assert.True(IntegracaoTeste.Rodar(Function() PadraoNFSeNacional.TransmitirServicos(Enumeradores.Servicos.GerarNfse, caminho, CertificadoTeste)))
        Dim tabela = IntegracaoTeste.Rodar(Function() PadraoNFSeNacional.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, PATH_Respostas & Path.GetFileName(caminho)))
        Assert.Contains("E0006", Assert.Single(tabela.Rows.Cast(Of DataRow))("Codigo").ToString())
        Assert.Equal("Processado com Erro", IntegracaoTeste.Lote()("Status"))
        Assert.True(IsDBNull(IntegracaoTeste.Rps(numeroRps)("NumeroNFSe")))
    End Sub

    ''' <summary>
    ''' The national DPS file: a client with no phone stored gets a DPS without fone, a CNPJ lookup reply without
    ''' simples (here the error for a CNPJ it refuses) counts as not MEI, and a note's DPS is closed before another begins.
    ''' </summary>
    <Fact>
    Public Sub NacionalGeraDpsSemTelefoneECadaDpsFechado()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL, "/SefinNacional")
        dadosEmpresa.CNPJ = "11222333000100"
        PadraoNFSeNacional._utilizouConsultaMei = False
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.ClienteTelefone = Nothing
        Dim xml As New XmlDocument
        xml.Load(IntegracaoTeste.Rodar(Function() PadraoNFSeNacional.GerarXml(New List(Of NotaDados) From {nota}, CertificadoTeste)))
        Assert.Null(xml.SelectSingleNode("//*[local-name()='toma']/*[local-name()='fone']"))
        ' The national lot is one DPS (its size is fixed at 1 in the settings): a second note
        ' finds the first DPS closed, and no DPS is written inside another.
        Janelas.Executar(Sub() PadraoNFSeNacional.GerarXml(New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps), IntegracaoTeste.Nota(numeroRps & "1")}, CertificadoTeste))
        xml.Load(RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA))
        Assert.Empty(xml.SelectNodes("//*[local-name()='DPS']//*[local-name()='DPS']").Cast(Of XmlNode))
    End Sub

    ''' <summary>Tecnos: ABRASF 2.01 in its own envelope (mEnvioLoteRPSSincrono) at its own .asmx.</summary>
    <Fact>
    Public Sub TecnosEnviaLoteAoSeuAsmxEGravaNfse()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.TECNOS, "/tecnos/Servico.asmx")
        Dim caminho = IntegracaoTeste.Rodar(Function() Tecnos.GerarXml(Notas(numeroRps)))
        Assert.True(IntegracaoTeste.Rodar(Function() Tecnos.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, caminho, Nothing, True)))
        Assert.EndsWith("/tecnos/Servico.asmx", dadosConfigurador.UrlWebService)
        Dim tabela = IntegracaoTeste.Rodar(Function() Tecnos.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, PATH_Respostas & Path.GetFileName(caminho), String.Empty, vSERIE, ""))
        Assert.Equal(numeroRps, Assert.Single(tabela.Rows.Cast(Of DataRow))("RPS"))
        Assert.Equal(CDec(tabela.Rows(0)("NFS-e")), IntegracaoTeste.Rps(numeroRps)("NumeroNFSe"))
    End Sub

    <Fact>
    Public Sub EquiplanoEscreveLoteELeProtocolo()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.EQUIPLANO)
        Dim caminho = IntegracaoTeste.Rodar(Function() Equiplano.GerarXml(Notas(numeroRps)))
        Assert.Equal({vNUMEROLOTE, numeroRps, "11444777000161", "1000.00", "5.00"},
                     {Campo(caminho, "nrLote"), Campo(caminho, "nrRps"), Campo(caminho, "nrDocumento"), Campo(caminho, "vlServico"), Campo(caminho, "vlAliquota")})
        Dim resposta = IntegracaoTeste.Resposta("<es:enviarLoteRpsResposta xmlns:es=""http://www.equiplano.com.br/esnfs""><nrProtocolo>EQ-9</nrProtocolo></es:enviarLoteRpsResposta>")
        Dim tabela = IntegracaoTeste.Rodar(Function() Equiplano.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, resposta, "", ""))
        Assert.Equal({vNUMEROLOTE, "Enviado", "EQ-9"}, tabela.Rows(0).ItemArray)
        Assert.Equal("EQ-9", IntegracaoTeste.Lote()("Protocolo"))
    End Sub

    <Fact>
    Public Sub DsfEscreveLoteELeNotasDoRetorno()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.DSF)
        Dim caminho = IntegracaoTeste.Rodar(Function() Dsf.GerarXml(Notas(numeroRps)))
        Assert.Equal({"7107", numeroRps, "1000.00"}, {Campo(caminho, "CodCidade"), Campo(caminho, "NumeroRPS"), Campo(caminho, "ValorTotalServicos")})
        Dim resposta = IntegracaoTeste.Resposta($"<ns1:RetornoEnvioLoteRPS xmlns:ns1=""http://localhost:8080/WsNFe2/lote""><Cabecalho><Sucesso>true</Sucesso><NumeroLote>D5</NumeroLote></Cabecalho>" &
                                                $"<ChavesNFSeRPS><ChaveNFSeRPS><ChaveNFe><NumeroNFe>311</NumeroNFe><CodigoVerificacao>DSF311</CodigoVerificacao></ChaveNFe>" &
                                                $"<ChaveRPS><NumeroRPS>{numeroRps}</NumeroRPS><SerieRPS>A</SerieRPS></ChaveRPS></ChaveNFSeRPS></ChavesNFSeRPS></ns1:RetornoEnvioLoteRPS>")
        ConfereNfse(IntegracaoTeste.Rodar(Function() Dsf.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, resposta, "", 0, "")), numeroRps, "311", "DSF311")
    End Sub

    <Fact>
    Public Sub InfiscEscreveLoteELeNotas()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.INFISC)
        Dim caminho = IntegracaoTeste.Rodar(Function() Infisc.GerarXml(Notas(numeroRps)))
        Assert.Equal({"11222333000181", numeroRps, "11444777000161"}, {Campo(caminho, "CNPJ"), Campo(caminho, "nNFS-e"), RespostaNfse.Campo(CarregarNo(caminho, "TomS"), "CNPJ")})
        Dim resposta = IntegracaoTeste.Resposta($"<confirmaLote><sit>100</sit><NFS-e><nNFS-e>412</nNFS-e><chvAcessoNFS-e>INF412</chvAcessoNFS-e><nRPS>{numeroRps}</nRPS><dEmi>2024-03-05</dEmi></NFS-e></confirmaLote>")
        ConfereNfse(IntegracaoTeste.Rodar(Function() Infisc.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, resposta, vNUMEROLOTE, 0, 0)), numeroRps, "412", "INF412")
    End Sub

    Private Shared Function CarregarNo(caminho As String, nome As String) As XmlNode
        Dim xml As New XmlDocument
        xml.Load(caminho)
        Return RespostaNfse.Elementos(xml, nome)(0)
    End Function

    <Fact>
    Public Sub IssOnlineEscreveLoteELeNotasDaConsulta()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.ISSONLINE)
        Dim caminho = IntegracaoTeste.Rodar(Function() IssOnline.GerarXml(Notas(numeroRps)))
        Assert.Equal({"123456", numeroRps, "11444777000161", "1000,00"}, {Campo(caminho, "INSCRICAO"), Campo(caminho, "SEQUENCIA"), Campo(caminho, "CPFCNPJ"), Campo(caminho, "VALORUNIT")})
        Dim resposta = IntegracaoTeste.Resposta($"<RETORNO><NOTA><NUMERO>513</NUMERO><COD>ISS513</COD><SEQUENCIA>{numeroRps}</SEQUENCIA><DATAEMISSAO>05/03/2024</DATAEMISSAO></NOTA></RETORNO>")
        ConfereNfse(IntegracaoTeste.Rodar(Function() IssOnline.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, resposta, "", 0, 0)), numeroRps, "513", "ISS513")
    End Sub

    <Fact>
    Public Sub GovernaEscreveLoteComAidfELeNota()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.GOVERNA)
        BancoTeste.Executar("UPDATE RPS SET NumeroRpsPref = 8801 WHERE NumeroRPS = @p0", numeroRps)
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.AIDFGoverna = New AIDFGoverna With {.NumeroRpsPref = 8801, .CodigoVerificacaoPref = "AIDF1", .NumeroSequencialPref = 3}
        ' An RPS without the city's AIDF number is not sent.
        Assert.Contains("AIDF", Assert.Single(Janelas.Executar(Sub() Assert.Equal("", Governa.GerarXml(Notas(numeroRps))))))
        Dim caminho = IntegracaoTeste.Rodar(Function() Governa.GerarXml(New List(Of NotaDados) From {nota}))
        Assert.Equal({"123456", "8801", "AIDF1", "11444777000161", "1000.00"},
                     {Campo(caminho, "cod_cadastro"), Campo(caminho, "num_rps"), Campo(caminho, "cod_verificacao_rps"), Campo(caminho, "num_cpf_cnpj_tomador"), Campo(caminho, "vlr_servico")})
        Dim resposta = IntegracaoTeste.Resposta("<tcRetornoNota><tcInfNota><num_nota>614</num_nota><cod_verificacao>GOV614</cod_verificacao><num_rps>8801</num_rps><dat_emissao>05/03/2024</dat_emissao></tcInfNota></tcRetornoNota>")
        ConfereNfse(IntegracaoTeste.Rodar(Function() Governa.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, resposta, CLng(vNOTAi))), numeroRps, "614", "GOV614")
    End Sub

    <Fact>
    Public Sub SaoPauloEscreveLoteELeChaveNFeRps()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.SAO_PAULO_WS)
        Dim caminho = IntegracaoTeste.Rodar(Function() SaoPauloWs.GerarXml(Notas(numeroRps), Nothing))
        Assert.Equal({"00123456", numeroRps, "1000.00", "0.0500", "11444777000161"},
                     {Campo(caminho, "InscricaoPrestador"), Campo(caminho, "NumeroRPS"), Campo(caminho, "ValorServicos"), Campo(caminho, "AliquotaServicos"), RespostaNfse.Campo(CarregarNo(caminho, "CPFCNPJTomador"), "CNPJ")})
        PATHTEMP_Resposta = IntegracaoTeste.Resposta($"<RetornoEnvioLoteRPS xmlns=""http://www.prefeitura.sp.gov.br/nfe""><Cabecalho><Sucesso>true</Sucesso></Cabecalho><ChaveNFeRPS xmlns=""""><ChaveNFe><NumeroNFe>715</NumeroNFe>" &
                                                     $"<CodigoVerificacao>SP715</CodigoVerificacao></ChaveNFe><ChaveRPS><SerieRPS>A</SerieRPS><NumeroRPS>{numeroRps}</NumeroRPS></ChaveRPS></ChaveNFeRPS></RetornoEnvioLoteRPS>")
        ConfereNfse(IntegracaoTeste.Rodar(Function() SaoPauloWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, PATHTEMP_Resposta, "", 0, 0)), numeroRps, "715", "SP715")
    End Sub

    <Fact>
    Public Sub SoftplanEscreveRpsELeNotasJson()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.SOFTPLAN)
        Dim caminho = IntegracaoTeste.Rodar(Function() Softplan.EnvioRps(Notas(numeroRps)))
        Assert.Equal({"11222333000181", "11444777000161", "1000.00", "5.00"}, {Campo(caminho, "cnpjPrestador"), Campo(caminho, "cpfCnpjTomador"), Campo(caminho, "valorServicos"), Campo(caminho, "aliquota")})
        Dim resposta = IntegracaoTeste.Resposta($"<msg><json><![CDATA[{{""notas"":[{{""cdVerificacao"":""SOF816"",""numero"":""816"",""dataProcessamento"":""2024-03-05T10:00:00""}}]}}]]></json><rps numero=""{numeroRps}"" serie=""A"" /></msg>")
        ConfereNfse(IntegracaoTeste.Rodar(Function() Softplan.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, resposta, "", "", "")), numeroRps, "816", "SOF816")
    End Sub

    <Fact>
    Public Sub SaturnoEscreveGerarNfseELeNota()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.SATURNO)
        Dim caminho = IntegracaoTeste.Rodar(Function() Saturno.GerarXml(Notas(numeroRps)))
        Assert.Equal({"GerarNfseEnvio", numeroRps}, {CarregarNo(caminho, "GerarNfseEnvio").LocalName, RespostaNfse.Campo(CarregarNo(caminho, "IdentificacaoRps"), "Numero")})
        Dim resposta = IntegracaoTeste.Resposta("<Nota><numero>917</numero><mensagem></mensagem></Nota>")
        IntegracaoTeste.Rodar(Function() Saturno.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, resposta, vSERIE, 0, 0))
        Assert.Equal(917D, IntegracaoTeste.Rps(numeroRps)("NumeroNFSe"))
        Assert.Equal("NFS-e Gerada", IntegracaoTeste.Lote()("Status"))
    End Sub

    <Fact>
    Public Sub BauhausConsultaRpsJsonELeNota()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BAUHAUS)
        Dim caminho = IntegracaoTeste.Rodar(Function() Integracoes.Bauhaus.ConsultarNfsePorRps(numeroRps))
        Assert.Equal(numeroRps, Campo(caminho, "NumeroRps"))
        Dim resposta = IntegracaoTeste.Resposta($"{{""DadosNfse"":{{""NumeroNfse"":""118"",""CodigoValidacao"":""BH118"",""Numero"":""{numeroRps}"",""DataEmissao"":""2024-03-05T10:00:00"",""LinkNfse"":""http://nfse/118""}}}}")
        ConfereNfse(IntegracaoTeste.Rodar(Function() Integracoes.Bauhaus.ProcessarRespostas(Enumeradores.Servicos.ConsultarNfsePorRps, resposta, numeroRps, "", "")), numeroRps, "118", "BH118")
        Assert.Equal("http://nfse/118", IntegracaoTeste.Rps(numeroRps)("UrlNFSe"))
    End Sub

    <Fact>
    Public Sub BelsavikCancelaComJsonEMarcaRpsCancelado()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.BELSAVIK_INFORMATICA)
        BancoTeste.Executar("UPDATE RPS SET NumeroNFSe = 219 WHERE NumeroRPS = @p0", numeroRps)
        Dim caminho = IntegracaoTeste.Rodar(Function() BelsavikInformatica.CancelarNfse(vCODEMPRESA, "219", "Emitida com erro"))
        Assert.Equal({"123456", "219", "Emitida com erro"}, {Campo(caminho, "im"), Campo(caminho, "numeroNota"), Campo(caminho, "motivoCancelamento")})
        Dim resposta = IntegracaoTeste.Resposta("<SetCancelNfeOnlyResponse><SetCancelNfeOnlyResult>{""status"":""OK""}</SetCancelNfeOnlyResult></SetCancelNfeOnlyResponse>")
        Dim tabela = IntegracaoTeste.Rodar(Function() BelsavikInformatica.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, resposta, "", "", "219"))
        Assert.Equal("219", tabela.Rows(0)("NumeroNFSe"))
        Assert.Equal("C", IntegracaoTeste.Rps(numeroRps)("StatusRps"))
    End Sub

    ''' <summary>
    ''' CONAM's protocol query answered with Retorno true while the city is still waiting: the grid
    ''' and the lot keep the status the reply gives (PrtXSts 1), not "NFS-e Gerada".
    ''' </summary>
    <Fact>
    Public Sub ConamWsConsultaProtocoloAguardandoNaoMarcaGerada()
        IntegracaoTeste.Preparar(Enumeradores.Prestadora.CONAM_WS)
        Dim resposta = IntegracaoTeste.Resposta("<SDT_ConsultaProtocoloOut xmlns=""NFe""><Retorno>true</Retorno><PrtXSts>1</PrtXSts>" &
                                                "<Messages><Message><Id>0</Id><Description>Aguardando</Description></Message></Messages></SDT_ConsultaProtocoloOut>")
        Dim tabela = IntegracaoTeste.Rodar(Function() ConamWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, resposta, "", 0, 0))
        Assert.Equal("Aguardando Processamento", Assert.Single(tabela.Rows.Cast(Of DataRow))("Situacao"))
        Assert.Equal("Aguardando Processamento", IntegracaoTeste.Lote()("Status"))
    End Sub

    ''' <summary>CONAM's lot for a city with proxies (TABOAO DA SERRA): a note withholding COFINS and PIS sends both as Reg30 items.</summary>
    <Fact>
    Public Sub ConamWsLoteComDuasRetencoesEnviaAsDuas()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.CONAM_WS)
        dadosEmpresa.Cidade = "TABOAO DA SERRA"
        dadosConfigurador.Senha = Funcoes.encrypt("segredo")
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.DeduzCOFINS = True
        nota.ValorCOFINS = 30
        nota.DeduzPIS = True
        nota.ValorPIS = 6.5
        Dim caminho = IntegracaoTeste.Rodar(Function() ConamWs.GerarXml(New List(Of NotaDados) From {nota}, False))
        Dim xml As New XmlDocument
        xml.Load(caminho)
        Assert.Equal({"COFINS", "PIS"}, xml.GetElementsByTagName("TributoSigla").Cast(Of XmlNode).Select(Function(n) n.InnerText))
    End Sub

    ''' <summary>
    ''' Columbia's fixed-width export file (Gerar Arquivo para Exportação): the trailer "9" carries the
    ''' lot's total in cents with two decimals, as each "2" record carries its value.
    ''' </summary>
    <Fact>
    Public Sub ColumbiaTrailerTrazTotalEmCentavos()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.COLUMBIA)
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.IdCNAE = "6201501"
        nota.ClienteInscricaoMunicipal = "ISENTO"
        nota.ClienteEndereco = "Rua Um"
        nota.ClienteEnderecoNumero = "10"
        nota.ClienteComplementoEndereco = ""
        nota.ClienteBairro = "Centro"
        nota.ClienteEstado = "SP"
        nota.ClienteCEP = "01001000"
        Dim caminho = IntegracaoTeste.Rodar(Function() Columbia.GerarArquivo(New List(Of NotaDados) From {nota}))
        Dim linhas = File.ReadAllLines(caminho)
        Assert.Contains("000000000100000", linhas(1))
        Assert.Equal("9001000000000100000000000000000000", linhas.Last())
        ' The rate 5% fills its 4 columns as "0500", just before the ISS-retained flag "2".
        Assert.Equal("05002", linhas(1).Substring(67, 5))
        ' The 75 columns after the CEP hold the customer's e-mail, before the description.
        Assert.Contains("01001000" & "cliente@teste.com".PadRight(75) & "Suporte tecnico mensal", linhas(1))
    End Sub

    ''' <summary>RLZ's fixed-width file: invoices at 5% and 2.5% write the rate in the same width, so their records keep one length.</summary>
    <Fact>
    Public Sub RlzAliquotasDiferentesMantemLarguraDoRegistro()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.RLZ)
        Dim outra = IntegracaoTeste.Nota(numeroRps)
        outra.AliquotaISS = 0.025
        Dim caminho = IntegracaoTeste.Rodar(Function() Rlz.GerarArquivo(New List(Of NotaDados) From {IntegracaoTeste.Nota(numeroRps), outra}))
        Dim linhas = File.ReadAllLines(caminho)
        ' After "E" and the item "0107", the rate in hundredths of a percent.
        Assert.Equal({"00500", "00250"}, {linhas(1).Substring(77, 5), linhas(2).Substring(77, 5)})
        Assert.Equal(linhas(1).Length, linhas(2).Length)
    End Sub

    ''' <summary>
    ''' Aspec's JSON emission: a description with double quotes goes out as valid JSON, so the city
    ''' stand-in issues the NFS-e.
    ''' </summary>
    <Fact>
    Public Sub AspecEmiteNotaComAspasNaDescricao()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.ASPEC, "/aspec")
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.DiscriminacaoServico = "Instalacao de monitor ""Full HD"""
        Dim caminho = IntegracaoTeste.Rodar(Function() Aspec.GerarXml(New List(Of NotaDados) From {nota}))
        Assert.True(IntegracaoTeste.Rodar(Function() Aspec.TransmitirServicos(Enumeradores.Servicos.GerarNfse, caminho, Nothing)))
        Assert.Contains("NFS-e emitida com sucesso!", Campo(PATH_Respostas & Path.GetFileName(caminho), "json"))
    End Sub

    ''' <summary>GISS's fixed-width file: a street address shorter than 50 characters keeps the columns after it in place.</summary>
    <Fact>
    Public Sub GissGravaColunasDeLarguraFixaAposEnderecoCurto()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.GISS)
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.ClienteInscricaoMunicipal = "98765"
        Dim caminho = IntegracaoTeste.Rodar(Function() Giss.GerarArquivo(New List(Of NotaDados) From {nota}))
        Dim linha = File.ReadAllLines(caminho)(0)
        ' Address 50, blanks 40, number 10 and district 50: the state follows 150 characters after the address starts.
        Assert.Equal("SP", linha.Substring(linha.LastIndexOf("Rua Um") + 150, 2))
    End Sub

    ''' <summary>
    ''' DEISS's pipe file: an accented name goes without its accents (not as "?"), the street type is cut from the start
    ''' of the address only, a square (PRACA, as listarNotas gives it without the accent) gets PC, and observations
    ''' on two lines keep the record on one line.
    ''' </summary>
    <Fact>
    Public Sub DeIssGravaNomeSemAcentoETipoDeLogradouro()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.DEISS)
        Dim rua = IntegracaoTeste.Nota(numeroRps), praca = IntegracaoTeste.Nota(numeroRps)
        rua.ClienteInscricaoMunicipal = "98765"
        rua.ClienteRazao = "JOSÉ DA CONCEIÇÃO"
        rua.Endereco = "R SENADOR FEIJO"
        rua.ObservacoesServico = "LINHA 1" & vbCrLf & "LINHA 2"
        praca.ClienteInscricaoMunicipal = "98765"
        praca.Endereco = "PRACA DA SE"
        Dim linhas = File.ReadAllLines(IntegracaoTeste.Rodar(Function() DeIss.GerarArquivo(New List(Of NotaDados) From {rua, praca})))
        ' Observations are field 28; customer name, street type and street name are fields 31 to 33.
        Assert.Equal(2, linhas.Length)
        Assert.Equal("LINHA 1  LINHA 2", linhas(0).Split("|"c)(28))
        Assert.Equal({"JOSE DA CONCEICAO", "R", "SENADOR FEIJO"}, linhas(0).Split("|"c).Skip(31).Take(3).ToArray())
        Assert.Equal({"PC", "DA SE"}, linhas(1).Split("|"c).Skip(32).Take(2).ToArray())
    End Sub

    ''' <summary>
    ''' ISSWeb's fixed-width file under pt-BR: the withheld INSS, IR, PIS, COFINS and CSLL rates take
    ''' four digits each, so record 31 keeps its length.
    ''' </summary>
    <Fact>
    Public Sub IssWebGravaAliquotasRetidasEmQuatroPosicoes()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.ISSWEB)
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.DeduzINSS = True : nota.AliquotaINSS = 0.11
        nota.DeduzIR = True : nota.AliquotaIRRF = 0.015
        nota.DeduzPIS = True : nota.AliquotaPIS = 0.0065
        nota.DeduzCOFINS = True : nota.AliquotaCOFINS = 0.03
        nota.DeduzCSLL = True : nota.AliquotaCSLL = 0.01
        Dim caminho = IntegracaoTeste.Rodar(Function()
                                                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
                                                Return IssWeb.GerarArquivo(New List(Of NotaDados) From {nota})
                                            End Function)
        Dim registro = File.ReadAllLines(caminho)(1)
        ' INSS at column 75, IR at 93, then PIS, COFINS and CSLL from 241; the record is 598 long.
        Assert.Equal({"1100", "0150", "006503000100", "598"},
                     {registro.Substring(75, 4), registro.Substring(93, 4), registro.Substring(241, 12), registro.Length.ToString()})
    End Sub

    ''' <summary>SigISS Web's fixed-width file: with the address number not sent, record 2 keeps the field as blanks.</summary>
    <Fact>
    Public Sub SigIssWebSemNumeroDoEnderecoMantemAsColunasDoRegistro2()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.SIG_ISS_WEB_WS)
        dadosConfigurador.FormaEnvioNumeroEndereco = Enumeradores.FormaEnvioNumeroEndereco.EnviarOriginal
        Dim comNumero = File.ReadAllLines(IntegracaoTeste.Rodar(Function() SigIssWeb.GerarXml(Notas(numeroRps))))(2)
        dadosConfigurador.FormaEnvioNumeroEndereco = Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar
        Dim semNumero = File.ReadAllLines(IntegracaoTeste.Rodar(Function() SigIssWeb.GerarXml(Notas(numeroRps))))(2)
        ' The number "10" sits at column 235, after the address's 60 characters.
        Assert.Equal("10", comNumero.Substring(235, 10).Trim())
        Assert.Equal(comNumero.Substring(0, 235) & Space(10) & comNumero.Substring(245), semNumero)
    End Sub

    ''' <summary>ISS's text file: the T3 line of an additional service with quantity 2 carries the item's total, not its unit price.</summary>
    <Fact>
    Public Sub IssGravaTotalDoItemAdicionalComQuantidade()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.ISS)
        dadosConfigurador.SeparaServicos = True
        Dim nota = IntegracaoTeste.Nota(numeroRps)
        nota.Status = "1"
        nota.Operacao = "FatLote"
        nota.ListaItensServicosAdicionais = New List(Of ItemServicosAdicionais) From {
            New ItemServicosAdicionais With {.Descricao = "MONITORAMENTO", .Quantidade = 1, .ValorUnitario = 800, .ValorTotal = 800},
            New ItemServicosAdicionais With {.Descricao = "RONDA", .Quantidade = 2, .ValorUnitario = 100, .ValorTotal = 200}}
        Dim caminho = IntegracaoTeste.Rodar(Function() Integracoes.Iss.GerarArquivo(New List(Of NotaDados) From {nota}))
        Dim linha = File.ReadAllLines(caminho).Single(Function(l) l.Contains("|RONDA|"))
        Assert.EndsWith("|" & Format(200D, "0.00") & "|", linha)
    End Sub

    ''' <summary>ISS Eletrônico: a reply with several errors leaves every one of them in the lot's message.</summary>
    <Fact>
    Public Sub IssEletronicoGuardaTodosOsErrosNoLote()
        Dim numeroRps = IntegracaoTeste.Preparar(Enumeradores.Prestadora.ISS_ELETRONICO)
        Dim resposta = IntegracaoTeste.Resposta("<Retorno><Erro><ID>10</ID><Erros>Primeiro erro</Erros></Erro><Erro><ID>20</ID><Erros>Segundo erro</Erros></Erro></Retorno>")
        IntegracaoTeste.Rodar(Function() IssEletronico.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, resposta, numeroRps))
        Assert.Equal("10: Primeiro erro; 20: Segundo erro; ", IntegracaoTeste.Lote()("MensagemErro"))
    End Sub

    ''' <summary>
    ''' Isaneto: an accepted lot is stored "Enviado" with its protocol, and the lot query gives its NFS-e
    ''' to an RPS whose number holds the year's digits (sent as the year plus the number in 11 digits).
    ''' </summary>
    <Fact>
    Public Sub IsanetoGravaOLoteEnviadoEANfseDoRpsComOsDigitosDoAno()
        IntegracaoTeste.Preparar(Enumeradores.Prestadora.ISANETO)
        dadosConfigurador.UrlAutenticidade = "http://autenticidade/{NFSE}/{CV}"
        Dim resposta = IntegracaoTeste.Resposta("<Envelope><Body><RecepcionarLoteRpsResponse><NumeroLote>1</NumeroLote><Protocolo>PROT-77</Protocolo></RecepcionarLoteRpsResponse></Body></Envelope>")
        IntegracaoTeste.Rodar(Function() Isaneto.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, resposta))
        Assert.Equal({"Enviado", "PROT-77"}, {IntegracaoTeste.Lote()("Status").ToString, IntegracaoTeste.Lote()("Protocolo").ToString})

        Dim numeroRps = Now.Year & "1"
        BancoTeste.Executar("INSERT INTO RPS (NumeroRPS, SerieRPS, NumeroLote, RPSProducao, CodEmpresa) VALUES (@p0, 'A', @p1, 0, 1)", numeroRps, vNUMEROLOTE)
        resposta = IntegracaoTeste.Resposta("<ConsultarLoteRpsResposta><ListaNfse><CompNfse><Nfse><InfNfse><Numero>77</Numero><CodigoVerificacao>CV77</CodigoVerificacao><DataEmissao>2026-12-15T10:20:30</DataEmissao>" &
                                            $"<DeclaracaoPrestacaoServico><InfDeclaracaoPrestacaoServico><Rps><IdentificacaoRps><Numero>{Now.Year}{numeroRps.PadLeft(11, "0"c)}</Numero><Serie>99</Serie></IdentificacaoRps></Rps>" &
                                            "<Servico><ItemListaServico>0107</ItemListaServico><CodigoCnae>6201501</CodigoCnae></Servico></InfDeclaracaoPrestacaoServico></DeclaracaoPrestacaoServico></InfNfse></Nfse></CompNfse></ListaNfse></ConsultarLoteRpsResposta>")
        IntegracaoTeste.Rodar(Function() Isaneto.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, resposta))
        Assert.Equal(77, CInt(IntegracaoTeste.Rps(numeroRps)("NumeroNFSe")))
    End Sub

End Class
