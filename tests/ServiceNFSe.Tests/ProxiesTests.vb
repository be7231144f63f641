' Sends an ABRASF synchronous lot through the generated PortalFacil Uba client to a local city
' service and checks the outcome. PrepararEnvio sets the shared company, configuration and XML
' folder state, points the client's settings URL at the target, and writes the lot file that
' TransmitirServicos reads. Each test runs the transmission inside Janelas.Executar, which answers
' and records any message box. It then inspects the return value, the recorded messages and the
' response file saved under the same name in PATH_Respostas.
Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Util

''' <summary>
''' The generated web-service clients: an ABRASF lot sent through the PORTALFACIL_Uba_P asmx client
''' (SoapHttpClientProtocol) to the city stand-in (port PREF_PORT), as PortalFacilWs sends it.
''' </summary>
Public Class ProxiesTests

    ''' <summary>
    ''' Falls back to port 8085 when PREF_PORT is not set.
    ''' </summary>
    Private Shared ReadOnly PortaPrefeitura As String = If(Environment.GetEnvironmentVariable("PREF_PORT"), "8085")

    ''' <summary>
    ''' The placeholder {0} appears twice, so String.Format writes the same number as both
    ''' NumeroLote and the RPS Numero.
    ''' </summary>
    Private Const Lote As String =
        "<EnviarLoteRpsSincronoEnvio xmlns=""http://www.abrasf.org.br/nfse.xsd""><LoteRps Id=""L61"" versao=""2.01""><NumeroLote>{0}</NumeroLote>" &
        "<CpfCnpj><Cnpj>11222333000181</Cnpj></CpfCnpj><InscricaoMunicipal>12345</InscricaoMunicipal><QuantidadeRps>1</QuantidadeRps><ListaRps><Rps>" &
        "<InfDeclaracaoPrestacaoServico Id=""R61""><Rps><IdentificacaoRps><Numero>{0}</Numero><Serie>RPS</Serie><Tipo>1</Tipo></IdentificacaoRps>" &
        "<DataEmissao>2026-12-01</DataEmissao><Status>1</Status></Rps><Competencia>2026-12-01</Competencia><Servico><Valores><ValorServicos>150.75</ValorServicos>" &
        "<Aliquota>2.00</Aliquota></Valores><IssRetido>2</IssRetido><ItemListaServico>11.02</ItemListaServico><Discriminacao>MONITORAMENTO ALARME</Discriminacao>" &
        "<CodigoMunicipio>3169901</CodigoMunicipio><ExigibilidadeISS>1</ExigibilidadeISS></Servico><Prestador><CpfCnpj><Cnpj>11222333000181</Cnpj></CpfCnpj>" &
        "<InscricaoMunicipal>12345</InscricaoMunicipal></Prestador><TomadorServico><IdentificacaoTomador><CpfCnpj><Cnpj>98765432000198</Cnpj></CpfCnpj>" &
        "</IdentificacaoTomador><RazaoSocial>PADARIA BOM PAO</RazaoSocial></TomadorServico></InfDeclaracaoPrestacaoServico></Rps></ListaRps></LoteRps></EnviarLoteRpsSincronoEnvio>"

    ''' <summary>Uba's production company behind the licence check, its folders, the signed lot file.</summary>
    Private Shared Function PrepararEnvio(rps As Integer, url As String) As String
        dadosEmpresa = New Models.Empresa With {.Cidade = "UBA", .IM = "12345"}
        dadosConfigurador = New Models.ConfiguracaoEmpresa With {.AmbienteProducao = True}
        ' A fresh Guid-named folder on each call keeps files from earlier runs and from the other
        ' test apart.
        vPastaXMLs = Path.Combine(Path.GetTempPath(), "xmls-" & Guid.NewGuid().ToString())
        CriaInstanciaEstruturaPastas(Enumeradores.Prestadora.PORTAL_FACIL, 61, "", "")
        Global.ServiceNFSe.My.MySettings.Default("ServiceNFSe_PORTALFACIL_Uba_P_NfseWSService") = url
        ' For rps 1 the file is EnviarLoteRpsSincrono61_1.xml, and the tests look for the response
        ' under this same file name.
        Dim arquivo = PATH_EnviosLoteRps & "EnviarLoteRpsSincrono61_" & rps & ".xml"
        File.WriteAllText(arquivo, String.Format(Lote, rps))
        Return arquivo
    End Function

    ''' <summary>
    ''' At 14:30:25.7 the RPS number is 1430257, and the largest possible value, 2359599, fits in an
    ''' Integer.
    ''' </summary>
    <Fact>
    Public Sub PortalFacilUbaEnviaLotePeloClienteGeradoEGuardaANfseDaResposta()
        ' A new lot and RPS number each run: the stand-in keeps what it issued and refuses a number twice.
        Dim rps = CInt(Date.Now.ToString("HHmmssf"))
        Dim arquivo = PrepararEnvio(rps, $"http://127.0.0.1:{PortaPrefeitura}/abrasf")
        Dim enviado As Boolean

        Dim mensagens = Janelas.Executar(Sub() enviado = Integracoes.PortalFacilWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, arquivo, New X509Certificate2()))

        ' An empty list means the transmission showed no message box.
        Assert.Empty(mensagens)
        Assert.True(enviado)
        Dim resposta = XDocument.Load(PATH_Respostas & Path.GetFileName(arquivo))
        Dim inf = resposta.Descendants().Single(Function(e) e.Name.LocalName = "InfNfse")
        Assert.NotEmpty(inf.Elements().Single(Function(e) e.Name.LocalName = "Numero").Value)
        Assert.NotEmpty(inf.Elements().Single(Function(e) e.Name.LocalName = "CodigoVerificacao").Value)
        ' The first child of IdentificacaoRps is Numero, which must echo the number that was sent.
        Assert.Equal(rps.ToString(), inf.Descendants().First(Function(e) e.Name.LocalName = "IdentificacaoRps").Elements().First().Value)
    End Sub

    <Fact>
    Public Sub PortalFacilUbaSemServicoNoArMostraOErroEDevolveFalso()
        Dim arquivo = PrepararEnvio(1, "http://127.0.0.1:9/abrasf")
        ' Starting at True shows that the False assertion comes from the method's return value.
        Dim enviado As Boolean = True

        Dim mensagens = Janelas.Executar(Sub() enviado = Integracoes.PortalFacilWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, arquivo, New X509Certificate2()))

        Assert.False(enviado)
        ' Exactly one message box reports the failure, and no response file is written.
        Assert.Single(mensagens)
        Assert.False(File.Exists(PATH_Respostas & Path.GetFileName(arquivo)))
    End Sub

End Class
