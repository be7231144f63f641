Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

''' <summary>
''' End to end: the lot jobs of the NFS-e window, driven through the program's own
''' classes in the order FrmPrincipal's dispatch calls them (listarNotas builds the lot and writes
''' EnviosLoteRPS/RPS in strConn2's transaction, then the provider's GerarXml → TransmitirServicos →
''' ProcessarRespostas), against the city-hall stand-in on PREF_PORT (stubs/Prefeitura) and, for the
''' national standard's CNPJ/convênio lookups, its https listener on 127.0.0.2:443.
''' </summary>
Public Class FluxoNFSeTests

    ''' <summary>
    ''' This is the city-hall service's port: 8085 unless PREF_PORT is set.
    ''' </summary>
    Private Shared ReadOnly PortaPrefeitura As String = If(Environment.GetEnvironmentVariable("PREF_PORT"), "8085")

    ''' <summary>A CNPJ with valid check digits, new on each run (the stand-in keeps lots per CNPJ across runs).</summary>
    Private Shared Function NovoCnpj() As String
        ' The eight base digits are the clock's ticks modulo 100000000, zero-padded. The branch
        ' 0001 follows, giving the twelve digits the first check digit is computed from.
        Dim cnpj = (Date.Now.Ticks Mod 100000000).ToString("00000000") & "0001"
        ' The two passes use the CNPJ mod-11 weights: twelve for the first check digit, then
        ' thirteen, including the digit just appended. Each pass reads exactly as many characters
        ' of cnpj as its weight string has.
        For Each pesos In {"543298765432", "6543298765432"}
            Dim soma = Enumerable.Range(0, pesos.Length).Sum(Function(i) Val(cnpj(i)) * Val(pesos(i)))
            ' A remainder below 2 gives 0; otherwise the digit is 11 minus the remainder. For
            ' example, a sum of 150 leaves 150 mod 11 = 7, so the digit is 4.
            cnpj &= If(soma Mod 11 < 2, 0, 11 - soma Mod 11).ToString
        Next
        Return cnpj
    End Function

    ''' <summary>
    ''' The state the window leaves after choosing the company (cbxEmpresas_SelectedValueChanged),
    ''' without its licence-key step: company, customer, tax code and parameters rows, then the
    ''' globals and folders as the handler sets them.
    ''' </summary>
    Private Shared Sub EscolherEmpresa(cod As Integer, prestadora As Prestadora, cnpj As String, cidade As String, uf As String, ibge As String, url As String)
        ' Every row is keyed by cod. It serves as the company code, its unit, the customer code
        ' InserirNota bills, and the entity 160 and 227 rows' key, so each test's company stands
        ' apart as long as its code is unique.
        BancoTeste.Preparar()
        BancoTeste.Executar("INSERT INTO Empresas (CodEmpresa, Unidade, CGC, RazãoSocial, Fantasia, InscriçãoMunicipal, Município, Uf, CEP, Endereço, Bairro, CNAE, Telefone, Email, SimplesFederal, Simples, LucroRealCumulativo, TipoLucro) " &
                            "VALUES (@p0, @p0, @p1, 'PRESTADORA TESTE LTDA', 'PRESTADORA', '12345', @p2, @p3, '69900000', 'RUA UM', 'CENTRO', '6201501', '6832230000', 'p@teste.com', 0, 0, 0, '0')", cod, cnpj, cidade, uf)
        ' The IBGE code splits into state and municipality: 1200401 gives Uf 12 and Munic 00401.
        BancoTeste.Executar("INSERT INTO MunicípiosIBGE (Uf, Munic, NomeMunic) VALUES (@p0, @p1, @p2)", ibge.Substring(0, 2), ibge.Substring(2), cidade)
        BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Nome, Fantasia, CGCCPF, Endereço, NumCasa, Bairro, Cidade, Estado, CEP, Email, TpISS, CodOcupação) " &
                            "VALUES (@p0, 'TOMADOR TESTE SA', 'TOMADOR', '11444777000161', 'AV BRASIL', '100', 'BOSQUE', @p1, @p2, '69900100', 't@teste.com', '1', '1')", cod, cidade, uf)
        ' PastaXMLs is a folder under the temp path named after this run's catalog, so each run
        ' writes its XML files apart from earlier runs. UsaCertificado 0 is copied into
        ' vUsaCertificado below.
        BancoTeste.Executar("INSERT INTO ParametrosNFSe (CodEmpresa, Prestadora, URLWebService, Producao, MaxQtdRPSLote, SerieRPS, TipoRPS, NaturezaOperacao, RegimeTributacao, CodItemListaServico, PastaXMLs, UsaCertificado, ConciliaLote, NaoUtilizaMensagemLivrePadrao, FormaEnvioNumeroEndereco, FormaEnvioRelatorioGR, NomenclaturaDosArquivos, URLAutenticidade) " &
                            "VALUES (@p0, @p1, @p2, 0, 50, '1', '1', '1', '0', '0107', @p3, 0, 0, 0, 3, 0, 2, 'http://autenticidade/{chaveAcesso}')",
                            cod, prestadora.ToString, url, Path.Combine(Path.GetTempPath(), "e2e" & BancoTeste.Catalogo))
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Unidade, Codigo) VALUES (160, @p0, 'False')", cod)
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Codigo, Descreve) VALUES (227, @p0, '')", cod)
        ' The tax code row matches the parameters' item 0107 and the company's CNAE 6201501.
        BancoTeste.Executar("INSERT INTO CodigosTributacaoNFSe (ItemListaServico, Cnae, CodigoTributacaoMunicipio, CodEmpresa) VALUES ('0107', '6201501', '010701', @p0)", cod)

        SemMensagens(
            Sub()
                Funcoes.vCODEMPRESA = cod
                Funcoes.vPrestadora = Funcoes.RetornarPrestadora(cod)
                Funcoes.dadosEmpresa = Empresa.ListarDadosEmpresa(cod)
                Funcoes.dadosConfigurador = ConfiguracaoEmpresa.ListarDadosConfiguracao(cod)
                ' The folder check must succeed before any step writes under the PATH_ folders
                ' that Salvar and Resposta use.
                Assert.True(Funcoes.VerificaPaths(Funcoes.dadosEmpresa))
                Funcoes.vSERIE = Funcoes.dadosConfigurador.SerieRps
                ' This is set to 50 directly, the same limit as MaxQtdRPSLote in the parameters
                ' row.
                Funcoes.vMAXQtdRPSLote = 50
                Funcoes.vUsaCertificado = Funcoes.dadosConfigurador.UsaCertificado
                Funcoes.vAssinarXmlConsulta = Funcoes.dadosConfigurador.AssinarXmlConsulta
                Funcoes.vAssinarXmlCancelamento = Funcoes.dadosConfigurador.AssinarXmlCancelamento
                ' The flag is shared by every test, so it is cleared each time a company is
                ' chosen.
                PadraoNFSeNacional._utilizouConsultaMei = False
            End Sub)
    End Sub

    ''' <summary>
    ''' Runs a step as the window would, on a Brazilian Windows (pt-BR dates and numbers), with its
    ''' messages answered; fails on any message shown.
    ''' </summary>
    Private Shared Sub SemMensagens(passo As Action)
        Dim mensagens = Janelas.Executar(Sub()
                                             ' The culture is set inside the delegate, so it
                                             ' applies on the thread the step runs on before passo
                                             ' formats dates and amounts.
                                             Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
                                             passo()
                                         End Sub)
        ' The failure text lists every collected message, one per line.
        Assert.True(mensagens.Count = 0, String.Join(vbLf, mensagens))
    End Sub

    Private Shared Sub InserirNota(cod As Integer, numero As String, planilha As Integer, Optional plaSubstituida As Object = Nothing)
        ' The customer is the company's own code, matching the Clientes row EscolherEmpresa
        ' inserted. Amounts are fixed: base 150 at ISS 5 gives VISS 7.5 (150 × 5 / 100). A Nothing
        ' plaSubstituida is stored as NULL, so only replacement notes name a replaced planilha.
        BancoTeste.Executar("INSERT INTO NotasFiscaisSaída (Empresa, Cliente, NúmeroNota, Série, Planílha, PlaSubstituída, DataEmissão, DataMovimento, ValorNF, ValorNota, BaseISS, ISS, VISS, Status, CodTipoServiço, Operação, TextoNF1, DISS, DPIS, DCOFINS, DCSLL, DINSS, DIRPF) " &
                            "VALUES (@p0, @p0, @p1, '1', @p2, @p3, @p4, @p4, 150, 150, 150, 5, 7.5, 'A', '0107', 'NF', 'SERVICO DE PROGRAMACAO', 0, 0, 0, 0, 0, 0)", cod, numero, planilha, plaSubstituida, Date.Today)
    End Sub

    ''' <summary>The window's save step before a send: signatures removed, written UTF-8 under the service folder.</summary>
    Private Shared Function Salvar(arquivoGerado As String, pasta As String) As String
        Assert.True(File.Exists(arquivoGerado), "arquivo não gerado: " & arquivoGerado)
        Dim xml As New XmlDocument
        xml.Load(arquivoGerado)
        ' Signatures are stripped by reloading the document from RemoverAssinaturas' output.
        xml.LoadXml(Assinatura.RemoverAssinaturas(xml.OuterXml))
        ' This is plain concatenation, so pasta must already end with a directory separator.
        Dim destino = pasta & Path.GetFileName(arquivoGerado)
        ' UTF8Encoding(False) writes UTF-8 without a byte order mark.
        Using writer As New StreamWriter(destino, False, New Text.UTF8Encoding(False))
            xml.Save(writer)
        End Using
        Return destino
    End Function

    Private Shared Function Resposta(arquivo As String) As String
        ' The reply is expected under PATH_Respostas with the same file name as the sent file.
        Return Funcoes.PATH_Respostas & Path.GetFileName(arquivo)
    End Function

    ''' <summary>GerarLoteRPS for one lot: listarNotas, the provider's build, save, send, commit, read the reply.</summary>
    Private Shared Function EnviarLote(notaI As String, notaF As String, gerar As Func(Of List(Of NotaDados), String),
                                       transmitir As Func(Of String, Boolean), processar As Func(Of String, DataTable)) As DataTable
        Funcoes.vNOTAi = notaI
        Funcoes.vNOTAf = notaF
        Dim notas = NotaDados.listarNotas(Funcoes.vCODEMPRESA, Funcoes.vSERIE, notaI, notaF, New List(Of CodigosTributacaoNFSe), "", False, False, False, False)
        ' With no note in the range nothing is built or sent, and the caller gets Nothing instead
        ' of a table.
        If notas.Count = 0 Then Return Nothing
        Dim envio = Salvar(gerar(notas), Funcoes.PATH_EnviosLoteRps)
        Funcoes.vPROTOCOLO = String.Empty
        Assert.True(transmitir(envio))
        ' The commit comes only after a successful send and before the reply is read. This way the
        ' reply step and the tests' own queries on strConn1 work with committed rows.
        Funcoes.confirmarSqlTransaction()
        Return processar(Resposta(envio))
    End Function

    Private Shared Function Rps(numero As String, campo As String) As String
        ' The column name is interpolated and the values are parameters. Convert.ToString turns
        ' DBNull and Nothing into an empty string, which is why the tests compare with "".
        Return Convert.ToString(BancoTeste.Executar($"SELECT {campo} FROM RPS WHERE CodEmpresa = @p0 AND NumeroRps = @p1", Funcoes.vCODEMPRESA, numero))
    End Function

    Private Shared Function Lote(campo As String) As String
        ' This reads the lot most recently listed, through the vNUMEROLOTE global.
        Return Convert.ToString(BancoTeste.Executar($"SELECT {campo} FROM EnviosLoteRPS WHERE CodEmpresa = @p0 AND NumeroLote = @p1", Funcoes.vCODEMPRESA, Funcoes.vNUMEROLOTE))
    End Function

    Private Shared Function Texto(tabela As DataTable) As String
        ' All cells of all rows are flattened into one string, so Assert.Contains finds a value
        ' whatever its column.
        Return String.Join(" | ", tabela.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Select(Function(v) Convert.ToString(v))))
    End Function

    ''' <summary>A query, cancel or substitute step: the provider's build, the window's save, send, read the reply.</summary>
    Private Shared Function Executar(arquivoGerado As String, pasta As String, transmitir As Func(Of String, Boolean), processar As Func(Of String, DataTable)) As DataTable
        ' Unlike EnviarLote, there is no listarNotas step here, so there is no transaction to
        ' commit.
        Dim envio = Salvar(arquivoGerado, pasta)
        Assert.True(transmitir(envio))
        Return processar(Resposta(envio))
    End Function

    ''' <summary>SubstituirNfse's lookup of the cancelled original by the replacement's PlaSubstituída.</summary>
    Private Shared Function Original(planilha As Integer, campo As String) As String
        ' The cancelled note of a planilha is joined to its RPS by company, number and series.
        ' Only a note with Status 'C' qualifies, so the ERP's cancellation must be in place before
        ' this is called.
        Return Convert.ToString(BancoTeste.Executar($"SELECT r.{campo} FROM NotasFiscaisSaída nfs INNER JOIN RPS r ON r.CodEmpresa = nfs.Empresa AND r.NumeroRps = nfs.NúmeroNota AND r.SerieRps = nfs.Série WHERE nfs.Status = 'C' AND nfs.Planílha = @p0 AND nfs.Empresa = @p1", planilha, Funcoes.vCODEMPRESA))
    End Function

    <Fact>
    Public Sub AbrasfRioBrancoEnviaConsultaCancelaESubstitui()
        EscolherEmpresa(11, Prestadora.RIO_BRANCO, NovoCnpj(), "RIO BRANCO", "AC", "1200401", $"http://127.0.0.1:{PortaPrefeitura}/abrasf")
        InserirNota(11, "1001", 1)
        InserirNota(11, "1002", 2)
        Dim grid As DataTable = Nothing
        ' The send uses Servicos.EnviarLoteRps, while the reply is read as EnviarLoteRpsSincrono.
        SemMensagens(Sub() grid = EnviarLote("1001", "1002", Function(n) RioBranco.GerarXml(n),
                                              Function(a) RioBranco.TransmitirServicos(Servicos.EnviarLoteRps, a, Nothing),
                                              Function(r) RioBranco.ProcessarRespostas(Servicos.EnviarLoteRpsSincrono, r, "", "", "")))
        ' The lot number is kept because the query steps below take it as an argument.
        Dim nfse1 = Rps("1001", "NumeroNfse"), nfse2 = Rps("1002", "NumeroNfse"), numeroLote = Funcoes.vNUMEROLOTE
        Assert.NotEqual("", nfse1)
        ' A different nfse2 shows that each note of the lot got its own NFS-e.
        Assert.NotEqual(nfse1, nfse2)
        Assert.Contains(nfse1, Texto(grid))
        Assert.NotEqual("", Rps("1001", "CodigoVerificacao"))
        Assert.Equal("NFS-e Gerada", Lote("Status"))

        ' Consultar Lote Rps (FrmPrincipal.ConsultarLoteRps) and Consultar NFS-e por Rps (FrmPrincipal.ConsultarNfsePorRps).
        SemMensagens(Sub() grid = Executar(RioBranco.ConsultarLoteRps(Funcoes.vCODEMPRESA, numeroLote), Funcoes.PATH_Consultas,
                                           Function(a) RioBranco.TransmitirServicos(Servicos.ConsultarLoteRps, a, Nothing),
                                           Function(r) RioBranco.ProcessarRespostas(Servicos.ConsultarLoteRps, r, "", "", "")))
        Assert.Contains(nfse1, Texto(grid))
        Assert.Contains(nfse2, Texto(grid))
        ' This queries RPS 1002 of series 1 within the same lot.
        SemMensagens(Sub() grid = Executar(RioBranco.ConsultarNfsePorRps(CStr(Funcoes.vCODEMPRESA), "1002", "1", numeroLote), Funcoes.PATH_Consultas,
                                           Function(a) RioBranco.TransmitirServicos(Servicos.ConsultarNfsePorRps, a, Nothing),
                                           Function(r) RioBranco.ProcessarRespostas(Servicos.ConsultarNfsePorRps, r, "", "", "")))
        Assert.Contains(nfse2, Texto(grid))

        ' Cancelar NFS-e (FrmPrincipal.CancelarNFSe, ABRASF 2.x group, reason code from FrmMotivoCancela).
        SemMensagens(Sub() grid = Executar(RioBranco.CancelarNfse(Funcoes.dadosEmpresa.CNPJ, nfse1, "1"), Funcoes.PATH_Cancelamentos,
                                           Function(a) RioBranco.TransmitirServicos(Servicos.CancelarNfse, a, Nothing),
                                           Function(r) RioBranco.ProcessarRespostas(Servicos.CancelarNfse, r, "1001", nfse1, "")))
        ' The cancel reply was processed for RPS 1001 and NFS-e nfse1, so that RPS is expected
        ' marked C with a cancellation date.
        Assert.Equal("C", Rps("1001", "StatusRps"))
        Assert.NotEqual("", Rps("1001", "DataCancelamento"))

        ' Substituir NFS-e (FrmPrincipal.SubstituirNfse): the ERP cancelled note 1002 and made 1003 to replace it.
        BancoTeste.Executar("UPDATE NotasFiscaisSaída SET Status = 'C' WHERE Empresa = 11 AND Planílha = 2")
        ' Note 1003 on planilha 3 names planilha 2 as the one it replaces.
        InserirNota(11, "1003", 3, 2)
        SemMensagens(
            Sub()
                ' This is the same listing as EnviarLote's, except the second boolean is passed as
                ' True for a substitution.
                Dim notas = NotaDados.listarNotas(Funcoes.vCODEMPRESA, "1", "1003", "1003", New List(Of CodigosTributacaoNFSe), "", False, True, False, False)
                ' Original(2, ...) supplies the cancelled RPS 1002's number and NFS-e.
                Dim envio = Salvar(RioBranco.SubstituirNfse(notas, Original(2, "NumeroRps"), Original(2, "NumeroNfse"), "1003", "1"), Funcoes.PATH_Substituicao)
                Assert.True(RioBranco.TransmitirServicos(Servicos.SubstituirNfse, envio, Nothing))
                ' The commit comes after the send and before the reply is processed, as in
                ' EnviarLote.
                Funcoes.confirmarSqlTransaction()
                ' FrmPrincipal.SubstituirNfse passes ("", notaSubstituta, notaOriginal) here, which lands the new RPS number
                ' in serieRps and no RPS gets the new NFS-e; the parameters' own order is used.
                grid = RioBranco.ProcessarRespostas(Servicos.SubstituirNfse, Resposta(envio), "1002", Funcoes.vSERIE, Original(2, "NumeroNfse"))
            End Sub)
        Dim nfse3 = Rps("1003", "NumeroNfse")
        Assert.NotEqual("", nfse3)
        Assert.NotEqual(nfse2, nfse3)
        Assert.Contains(nfse3, Texto(grid))
        ' The replaced RPS records the new NFS-e as its substitute and is itself marked C.
        Assert.Equal(nfse3, Rps("1002", "NFSeSubstituta"))
        Assert.Equal("C", Rps("1002", "StatusRps"))
    End Sub

    ''' <summary>
    ''' RioBranco's substitution sends as access key the verification code of the company's own RPS of
    ''' its series, with another company and another series holding an RPS of the same number.
    ''' </summary>
    <Fact>
    Public Sub AbrasfRioBrancoSubstituiComAChaveDoProprioRps()
        EscolherEmpresa(16, Prestadora.RIO_BRANCO, NovoCnpj(), "RIO BRANCO", "AC", "1200401", $"http://127.0.0.1:{PortaPrefeitura}/abrasf")
        InserirNota(16, "1102", 42)
        ' Three RPS rows share the number 1102: one of company 17, one of company 16 in series B,
        ' and one of company 16 in series 1. Only the last matches both the company and the series
        ' passed to SubstituirNfse, so its code PROPRIA must be the one sent.
        BancoTeste.Executar("INSERT INTO RPS (NumeroRPS, SerieRPS, NumeroLote, RPSProducao, CodEmpresa, CodigoVerificacao) VALUES (1102, '1', 1, 0, 17, 'OUTRA-EMPRESA'), (1102, 'B', 1, 0, 16, 'OUTRA-SERIE'), (1102, '1', 1, 0, 16, 'PROPRIA')")
        InserirNota(16, "1103", 43, 42)
        Dim envio As String = Nothing
        SemMensagens(
            Sub()
                Dim notas = NotaDados.listarNotas(Funcoes.vCODEMPRESA, "1", "1103", "1103", New List(Of CodigosTributacaoNFSe), "", False, True, False, False)
                ' 55 is passed as the original NFS-e number; only the access key is checked here.
                envio = RioBranco.SubstituirNfse(notas, "1102", "55", "1103", "1")
                ' Nothing is sent, but the transaction listarNotas opened is still committed.
                Funcoes.confirmarSqlTransaction()
            End Sub)
        ' The generated file is read as written, before any saving step removes its signatures.
        Assert.Contains("<ChaveAcesso>PROPRIA</ChaveAcesso>", File.ReadAllText(envio))
    End Sub

    ''' <summary>A throwaway self-signed certificate (openssl; a PFX Mono reads): the national client puts one in every request.</summary>
    Private Shared Function CertificadoDescartavel() As X509Certificate2
        ' Each call gets a new folder, so the PEM and PFX files of different tests do not collide.
        Dim pasta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cert" & Guid.NewGuid().ToString("N"))).FullName
        ' The first command makes an RSA key and a self-signed certificate valid for 30 days. The
        ' second packs both into a PFX protected with SHA1, 3DES and the password x, which the
        ' last line uses to load it.
        For Each argumentos In {"req -x509 -newkey rsa:2048 -nodes -keyout k.pem -out c.pem -days 30 -subj /CN=PrestadoraTeste",
                                "pkcs12 -export -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 -in c.pem -inkey k.pem -out c.pfx -passout pass:x"}
            Using processo = Process.Start(New ProcessStartInfo("openssl", argumentos) With {.WorkingDirectory = pasta, .UseShellExecute = False, .RedirectStandardError = True})
                ' Standard error is read to the end before waiting, so a full pipe cannot block
                ' openssl while the test waits for it to exit; the output is discarded.
                processo.StandardError.ReadToEnd()
                processo.WaitForExit()
            End Using
        Next
        Return New X509Certificate2(Path.Combine(pasta, "c.pfx"), "x")
    End Function

    <Fact>
    Public Sub NacionalEmiteConsultaCancelaESubstitui()
        ' The national client is given the /SefinNacional path of the same service.
        EscolherEmpresa(13, Prestadora.PADRAO_NFSE_NACIONAL, NovoCnpj(), "PORTO VELHO", "RO", "1100205", $"http://127.0.0.1:{PortaPrefeitura}/SefinNacional")
        InserirNota(13, "3001", 31)
        InserirNota(13, "3002", 32)
        Dim certificado = CertificadoDescartavel()
        Dim grid As DataTable = Nothing
        ' Enviar Lote Rps, one DPS a lot: GerarLoteRPS has no national case, so the test makes the class's emission call itself.
        For Each numero In {"3002", "3001"}
            ' 3002 is sent first and 3001 last. After the loop, grid, vNUMEROLOTE and the Lote
            ' queries therefore refer to 3001's lot, whose protocol is compared with 3001's key.
            SemMensagens(Sub() grid = EnviarLote(numero, numero, Function(n) PadraoNFSeNacional.GerarXml(n, certificado),
                                                  Function(a) PadraoNFSeNacional.TransmitirServicos(Servicos.GerarNfse, a, certificado),
                                                  Function(r) PadraoNFSeNacional.ProcessarRespostas(Servicos.GerarNfse, r)))
        Next
        Dim chave = Rps("3001", "CodigoVerificacao"), nfse = Rps("3001", "NumeroNfse")
        Assert.NotEqual("", nfse)
        Assert.Contains(nfse, Texto(grid))
        ' For the national standard, the lot's protocol is expected to be the access key kept in
        ' CodigoVerificacao.
        Assert.Equal(chave, Lote("Protocolo"))
        Assert.Equal("NFS-e Gerada", Lote("Status"))

        ' Consultar NFS-e (FrmPrincipal.ConsultarNfse): the national API's one query, by access key.
        SemMensagens(Sub() grid = Executar(PadraoNFSeNacional.ConsultarNfse(chave, nfse), Funcoes.PATH_Consultas,
                                           Function(a) PadraoNFSeNacional.TransmitirServicos(Servicos.ConsultarNfse, a, certificado, chave),
                                           Function(r) PadraoNFSeNacional.ProcessarRespostas(Servicos.ConsultarNfse, r)))
        Assert.Contains(nfse, Texto(grid))

        ' Cancelar NFS-e (FrmPrincipal.CancelarNFSe): event e101101 on the key.
        SemMensagens(Sub() grid = Executar(PadraoNFSeNacional.CancelarNfse(nfse, "1", "Erro na emissao da nota", chave), Funcoes.PATH_Cancelamentos,
                                           Function(a) PadraoNFSeNacional.TransmitirServicos(Servicos.CancelarNfse, a, certificado, chave),
                                           Function(r) PadraoNFSeNacional.ProcessarRespostas(Servicos.CancelarNfse, r, "3001", "", nfse)))
        ' The cancel reply was processed for RPS 3001 and NFS-e nfse, so that RPS is expected
        ' marked C.
        Assert.Equal("C", Rps("3001", "StatusRps"))

        ' Substituir NFS-e (FrmPrincipal.SubstituirNfse): DPS 3003 replaces the NFS-e of 3002 (chSubstda = its key).
        BancoTeste.Executar("UPDATE NotasFiscaisSaída SET Status = 'C' WHERE Empresa = 13 AND Planílha = 32")
        InserirNota(13, "3003", 33, 32)
        ' This is read before the substitution, so the new NFS-e can be told apart from the
        ' replaced one.
        Dim nfse2 = Rps("3002", "NumeroNfse")
        SemMensagens(
            Sub()
                Dim notas = NotaDados.listarNotas(Funcoes.vCODEMPRESA, "1", "3003", "3003", New List(Of CodigosTributacaoNFSe), "", False, True, False, False)
                ' FrmPrincipal.SubstituirNfse leaves out InscricaoMunicipal, shifting every later argument.
                Dim envio = Salvar(PadraoNFSeNacional.GerarXml(notas, certificado, False, False, Original(32, "NumeroRps"), "3003", Original(32, "CodigoVerificacao"), "1"), Funcoes.PATH_Substituicao)
                Assert.True(PadraoNFSeNacional.TransmitirServicos(Servicos.SubstituirNfse, envio, certificado, ""))
                Funcoes.confirmarSqlTransaction()
                ' FrmPrincipal.SubstituirNfse reads no national reply; it is an emission reply.
                grid = PadraoNFSeNacional.ProcessarRespostas(Servicos.GerarNfse, Resposta(envio))
            End Sub)
        Dim nfse3 = Rps("3003", "NumeroNfse")
        Assert.NotEqual("", nfse3)
        Assert.NotEqual(nfse2, nfse3)
        Assert.Contains(nfse3, Texto(grid))
    End Sub

    <Fact>
    Public Sub AbrasfLoteComErroTrazMensagemDaPrefeituraNaGrade()
        ' A fixed CNPJ is used instead of NovoCnpj, and this lot is expected to come back with
        ' error E47.
        EscolherEmpresa(12, Prestadora.RIO_BRANCO, "11222333000100", "RIO BRANCO", "AC", "1200401", $"http://127.0.0.1:{PortaPrefeitura}/abrasf")
        InserirNota(12, "2001", 21)
        Dim grid As DataTable = Nothing
        SemMensagens(Sub() grid = EnviarLote("2001", "2001", Function(n) RioBranco.GerarXml(n),
                                              Function(a) RioBranco.TransmitirServicos(Servicos.EnviarLoteRps, a, Nothing),
                                              Function(r) RioBranco.ProcessarRespostas(Servicos.EnviarLoteRpsSincrono, r, "", "", "")))
        Assert.Contains("E47", Texto(grid))
        ' No NFS-e number is stored for the rejected RPS, and the lot is marked Processado com
        ' Erro.
        Assert.Equal("", Rps("2001", "NumeroNfse"))
        Assert.Equal("Processado com Erro", Lote("Status"))
    End Sub

    ''' <summary>GerarLoteRPS on "por Lote RPS": the notes of a lot that came back with errors are listed again under a new lot.</summary>
    <Fact>
    Public Sub AbrasfLoteComErroEListadoDeNovoPeloLote()
        ' This uses the same fixed CNPJ as the E47 test, so the first send is expected to fail the
        ' same way.
        EscolherEmpresa(15, Prestadora.RIO_BRANCO, "11222333000100", "RIO BRANCO", "AC", "1200401", $"http://127.0.0.1:{PortaPrefeitura}/abrasf")
        InserirNota(15, "5001", 51)
        SemMensagens(Sub() EnviarLote("5001", "5001", Function(n) RioBranco.GerarXml(n),
                                      Function(a) RioBranco.TransmitirServicos(Servicos.EnviarLoteRps, a, Nothing),
                                      Function(r) RioBranco.ProcessarRespostas(Servicos.EnviarLoteRpsSincrono, r, "", "", "")))
        Assert.Equal("Processado com Erro", Lote("Status"))
        Dim notas As List(Of NotaDados) = Nothing
        ' This time the notes are listed by the failed lot's number with the first boolean True,
        ' and note 5001 is expected again.
        SemMensagens(Sub() notas = NotaDados.listarNotas(Funcoes.vCODEMPRESA, Funcoes.vSERIE, "5001", "5001", New List(Of CodigosTributacaoNFSe), Funcoes.vNUMEROLOTE, True, False, False, False))
        ' Nothing is sent, so the transaction listarNotas opened is ended here.
        Funcoes.finalizarSqlTransaction()
        Assert.Equal("5001", Assert.Single(notas).NumeroRps)
    End Sub

    <Fact>
    Public Sub NacionalDpsJaUsadoTrazErroDaSefinNaGrade()
        EscolherEmpresa(14, Prestadora.PADRAO_NFSE_NACIONAL, NovoCnpj(), "PORTO VELHO", "RO", "1100205", $"http://127.0.0.1:{PortaPrefeitura}/SefinNacional")
        InserirNota(14, "4001", 41)
        Dim certificado = CertificadoDescartavel()
        Dim grid As DataTable = Nothing
        ' The DPS is sent, its lot deleted here (as "Excluir Lote" does), and the same DPS sent again.
        For Each vez In {1, 2}
            ' The second pass deletes this company's RPS and lot rows so listarNotas lists 4001
            ' again, although the remote service has already received that DPS.
            If vez = 2 Then BancoTeste.Executar("DELETE FROM RPS WHERE CodEmpresa = 14; DELETE FROM EnviosLoteRPS WHERE CodEmpresa = 14")
            SemMensagens(Sub() grid = EnviarLote("4001", "4001", Function(n) PadraoNFSeNacional.GerarXml(n, certificado),
                                                  Function(a) PadraoNFSeNacional.TransmitirServicos(Servicos.GerarNfse, a, certificado),
                                                  Function(r) PadraoNFSeNacional.ProcessarRespostas(Servicos.GerarNfse, r)))
        Next
        ' grid holds the second reply, which is expected to carry E0014 and leave the RPS without
        ' an NFS-e.
        Assert.Contains("E0014", Texto(grid))
        Assert.Equal("", Rps("4001", "NumeroNfse"))
        Assert.Equal("Processado com Erro", Lote("Status"))
    End Sub

End Class
