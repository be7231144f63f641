Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

''' <summary>
''' Rules of Util.Funcoes that the jobs rest on: the stored-password cipher, the lookups and domain
''' aggregates as their callers use them, reading the providers' answers, the request/answer files
''' and the lot/RPS rows written from an answer.
''' </summary>
Public Class FuncoesTests

    <Theory>
    <InlineData("segredo~123")>
    <InlineData("Ação#Senha")>
    Public Sub SenhaCriptografadaVoltaAoTextoOriginal(senha As String)
        Dim cifrada As String = Nothing
        ' The cipher runs inside Janelas.Executar so any message box it raises is captured. None
        ' is expected.
        Dim mensagens = Janelas.Executar(Sub() cifrada = CriptografaSenha(senha))
        Assert.Empty(mensagens)
        ' The cipher text must differ from the input and decrypt back to it exactly. The two
        ' inputs cover a tilde, a hash and accented letters.
        Assert.NotEqual(senha, cifrada)
        Assert.Equal(senha, DescriptografaSenha(cifrada))
    End Sub

    <Fact>
    Public Sub PesquisaEAgregadosSemLinhaDaoVazioComoOsChamadoresEsperam()
        BancoTeste.Preparar()
        ' Two due dates for sheet 880, March and then February. The minimum must pick February 10
        ' no matter the insertion order.
        BancoTeste.Executar("INSERT INTO ContasReceber (Planílha, Vencimento) VALUES (880, @p0)", #3/10/2026#)
        BancoTeste.Executar("INSERT INTO ContasReceber (Planílha, Vencimento) VALUES (880, @p0)", #2/10/2026#)

        ' As NotaDados does: the earliest due date goes into a String, empty when there is none.
        Dim vencimento As String = dMin("Vencimento", "ContasReceber", "Planílha=880")
        Assert.Equal(#2/10/2026#, CDate(vencimento))
        ' Sheet 881 has no rows, so dMin yields an empty or blank string, which is what a String
        ' caller must test for.
        vencimento = dMin("Vencimento", "ContasReceber", "Planílha=881")
        Assert.True(String.IsNullOrWhiteSpace(vencimento))

        ' dCount counts 2 rows for 880 and returns 0, not nothing, for 881.
        Assert.Equal({2, 0}, {dCount("1", "ContasReceber", "Planílha=880"), dCount("1", "ContasReceber", "Planílha=881")})
        ' With no row, pesquisa's value prints as blank after Trim, and NZ turns that same value
        ' into the default 0.
        Assert.Equal("", pesquisa("Vencimento", "ContasReceber", "Planílha=881").ToString.Trim)
        Assert.Equal(0, NZ(pesquisa("Vencimento", "ContasReceber", "Planílha=881"), 0))
    End Sub

    <Fact>
    Public Sub RetornarCampoXmlLeOCampoDaLinhaOuVazio()
        Dim ds As New DataSet
        ' ReadXml infers an InfNfse table with two rows. The second row has no CodigoVerificacao
        ' element, so its cell holds no value.
        ds.ReadXml(New StringReader("<Resposta><InfNfse><Numero>123</Numero><CodigoVerificacao>AB-9</CodigoVerificacao></InfNfse><InfNfse><Numero>124</Numero></InfNfse></Resposta>"))
        Dim campos As String() = Nothing
        Dim mensagens = Janelas.Executar(
            Sub() campos = {retornarCampoXml(ds, "InfNfse", 0, "Numero"), retornarCampoXml(ds, "InfNfse", 1, "Numero"),
                            retornarCampoXml(ds, "InfNfse", 0, "CodigoVerificacao"), retornarCampoXml(ds, "InfNfse", 1, "CodigoVerificacao"),
                            retornarCampoXml(ds, "InfNfse", 2, "Numero"), retornarCampoXml(ds, "MensagemRetorno", 0, "Codigo")})
        Assert.Empty(mensagens)
        ' Each miss yields "": a missing cell (row 1's code), a row index past the end (2), and a
        ' table absent from the DataSet (MensagemRetorno).
        Assert.Equal({"123", "124", "AB-9", "", "", ""}, campos)
    End Sub

    <Fact>
    Public Sub PedidoERespostaDoLoteTemOMesmoNomeEmPastasQueExistem()
        ' A unique folder ending in a backslash keeps this test's files apart from other runs.
        vPastaXMLs = Path.Combine(Path.GetTempPath(), "xmls-" & Guid.NewGuid().ToString()) & "\"
        ' This sets the PATH_ folders for GINFES and company 331 under vPastaXMLs. The StartsWith
        ' checks below rely on them.
        CriaInstanciaEstruturaPastas(Enumeradores.Prestadora.GINFES, 331, "", "")
        ' A non-production configuration is what puts the _H suffix on the file names.
        dadosConfigurador = New ConfiguracaoEmpresa With {.AmbienteProducao = False}

        Dim pedido = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, "7", "11", "12", "A", "331")
        Dim resposta = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, "7", "11", "12", "A", "331", caminhoResposta:=True)
        ' A lot differing in its numeric arguments must get its own file name, or a new request
        ' would overwrite the earlier one.
        Dim outroLote = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, "8", "13", "13", "A", "331")

        Assert.StartsWith(PATH_EnviosLoteRps, pedido)
        Assert.StartsWith(PATH_Respostas, resposta)
        ' Backslashes are turned into slashes so GetFileName splits the path on any platform, then
        ' request and answer are compared by name alone.
        Assert.Equal(Path.GetFileName(pedido.Replace("\", "/")), Path.GetFileName(resposta.Replace("\", "/")))
        Assert.EndsWith("_H.xml", pedido)  ' homologation files never overwrite production ones
        Assert.NotEqual(pedido, outroLote)
        ' Writing the answer file succeeds only if the answers folder was actually created.
        File.WriteAllText(resposta, "<Resposta/>")
        Assert.True(File.Exists(resposta))
    End Sub

    ''' <summary>
    ''' A user set to generate the e-mail token (OAuth) who has no stored token yet: the e-mail service routine's
    ''' test mail goes out through the SMTP sink, authenticated with the user's password.
    ''' </summary>
    <Fact>
    Public Sub EmailDaRotinaSemTokenGravadoUsaASenhaDoUsuario()
        BancoTeste.Preparar()
        ' The address embeds the test catalog, so the .eml search below matches this run's mail
        ' only.
        Dim endereco = $"token{BancoTeste.Catalogo}@empresa.test"
        vNOMEUsuario = "TOKEN"
        dadosConfigurador = New ConfiguracaoEmpresa
        ' The port comes from SMTP_PORT, defaulting to 2525. The password is stored as "$p$" plus
        ' CriptografaSenha's output. GeraEmailToken is 1, yet no token row is inserted.
        BancoTeste.Executar("INSERT INTO Senhas (Usuário, Email, EmailSmtp, PortaEmail, SSL, EmailAutenticado, GeraEmailToken, EmailUsuário, EmailSenha) VALUES ('TOKEN', @p0, '127.0.0.1', @p1, 2, 1, 1, 'token', @p2)",
                            endereco, CInt(If(Environment.GetEnvironmentVariable("SMTP_PORT"), "2525")), "$p$" & CriptografaSenha("segredo"))
        Dim enviado As Boolean
        ' The async send is awaited synchronously inside Janelas.Executar so message boxes are
        ' still collected.
        Dim mensagens = Janelas.Executar(Sub() enviado = TestarEnvioEmail(False, True).GetAwaiter().GetResult())
        Assert.Empty(mensagens)
        Assert.True(enviado)
        Assert.Contains(Directory.GetFiles(If(Environment.GetEnvironmentVariable("SMTP_DIR"), "/tmp/smtp-stand-in/mail"), "*.eml"), Function(f) File.ReadAllText(f).Contains(endereco))
    End Sub

    ''' <summary>
    ''' NovoLoteComRps resets the database and sets company 331 to non-production. It then inserts
    ''' lot `lote` with protocol P1 and status Enviado, plus RPS 11/A in that lot with RPSProducao
    ''' 0.
    ''' </summary>
    Private Shared Sub NovoLoteComRps(lote As Integer)
        BancoTeste.Preparar()
        vCODEMPRESA = 331
        dadosConfigurador = New ConfiguracaoEmpresa With {.AmbienteProducao = False}
        BancoTeste.Executar("INSERT INTO EnviosLoteRPS (NumeroLote, CodEmpresa, LoteProducao, Protocolo, Status) VALUES (@p0, 331, 0, 'P1', 'Enviado')", lote)
        BancoTeste.Executar("INSERT INTO RPS (NumeroRPS, SerieRPS, NumeroLote, RPSProducao, CodEmpresa) VALUES (11, 'A', @p0, 0, 331)", lote)
    End Sub

    Private Shared Function Linha(sql As String, lote As Integer) As DataRow
        Return retornarResultadoSELECT(sql, New Dictionary(Of String, Object) From {{"@Lote", lote}})(0)
    End Function

    ''' <summary>The answer tables of the two callers: WebGoverno's (through Sollemex) and ElIssOnline's.</summary>
    <Theory>
    <InlineData(601, "Lote|NFS-e|Autenticidade|Data Emissão NFS-e|Número RPS|Série RPS|URL NFS-e")>
    <InlineData(602, "NumeroLote|Numero|ID Nota|DataProcessamento|Rps Numero||URL NFS-e")>
    Public Sub UpdateRpsGravaANfseDeCadaLinhaDoRetorno(lote As Integer, colunas As String)
        NovoLoteComRps(lote)
        vNUMEROLOTE = lote.ToString : vSERIE = "A"
        Dim retorno As New DataTable
        ' Values line up with the column names by position. For 602 the sixth name is empty, so
        ' "A" is dropped and the row has six cells.
        Dim valores = {lote.ToString, "123", "CV-9", "2026-12-15 10:20:30", "11", "A", "http://127.0.0.1/nfse/123"}
        Dim nomes = colunas.Split("|"c)
        For i = 0 To nomes.Length - 1
            If nomes(i) <> "" Then retorno.Columns.Add(nomes(i))
        Next
        retorno.Rows.Add(Enumerable.Range(0, nomes.Length).Where(Function(i) nomes(i) <> "").Select(Function(i) CObj(valores(i))).ToArray())

        Dim mensagens = Janelas.Executar(Sub() UPDATE_RPS(retorno))

        Assert.Empty(mensagens)
        Dim rps = Linha("SELECT NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, DataCompetencia, UrlNFSe FROM RPS WHERE CodEmpresa = 331 AND NumeroLote = @Lote", lote)
        Assert.Equal(123, CInt(rps("NumeroNFSe")))
        ' The emission date is parsed from "2026-12-15 10:20:30", and DataCompetencia is derived
        ' from it as month-year, "12-2026".
        Assert.Equal(#12/15/2026 10:20:30 AM#, CDate(rps("DataEmissaoNFSe")))
        Assert.Equal({"CV-9", "12-2026", "http://127.0.0.1/nfse/123"}, {rps("CodigoVerificacao").ToString, rps("DataCompetencia").ToString, rps("UrlNFSe").ToString})
    End Sub

    <Fact>
    Public Sub UpdateEnviosLoteRpsGravaASituacaoESoOEnvioTrocaOProtocolo()
        NovoLoteComRps(610)
        Dim mensagens = Janelas.Executar(
            Sub()
                ' This call has an empty date and a final True. Its status is stored, but protocol
                ' P2 is not, so P1 remains.
                UPDATE_EnviosLoteRps(610, "", "P2", "NFS-e Gerada", "", True)  ' a consultation's answer
            End Sub)
        Dim envio = Linha("SELECT Status, Protocolo, MensagemErro FROM EnviosLoteRPS WHERE NumeroLote = @Lote", 610)
        Assert.Equal({"NFS-e Gerada", "P1"}, {envio("Status").ToString, envio("Protocolo").ToString})

        ' With a date and no final argument, the call replaces the protocol with P3 and stores the
        ' error text alongside the status.
        mensagens.AddRange(Janelas.Executar(Sub() UPDATE_EnviosLoteRps(610, Date.Now, "P3", "Processado com Erro", "E160 - CNPJ inválido")))
        envio = Linha("SELECT Status, Protocolo, MensagemErro FROM EnviosLoteRPS WHERE NumeroLote = @Lote", 610)
        Assert.Equal({"Processado com Erro", "P3", "E160 - CNPJ inválido"}, {envio("Status").ToString, envio("Protocolo").ToString, envio("MensagemErro").ToString})
        Assert.Empty(mensagens)
    End Sub

    ''' <summary>UpdateLote moves the RPS of the current lot and environment alone to the city's lot number.</summary>
    <Fact>
    Public Sub UpdateLoteMudaSoORpsDoLoteEAmbienteAtuais()
        NovoLoteComRps(620)
        NovoLoteComRps(621)
        ' RPS 11/A now exists three times: in lot 620, in lot 621 non-production, and in lot 621
        ' production.
        BancoTeste.Executar("INSERT INTO RPS (NumeroRPS, SerieRPS, NumeroLote, RPSProducao, CodEmpresa) VALUES (11, 'A', 621, 1, 331)")
        vNUMEROLOTE = "621"
        Assert.Empty(Janelas.Executar(Sub() UpdateLote("11", "A", 331, "9621")))
        Dim lotes = retornarResultadoSELECT("SELECT NumeroLote, RPSProducao FROM RPS WHERE CodEmpresa = 331 AND NumeroRPS = 11 AND NumeroLote IN (620, 621, 9621) ORDER BY NumeroLote, RPSProducao", New Dictionary(Of String, Object))
        ' Math.Abs is needed because CInt of a true bit is -1 in VB. Only the non-production row
        ' of lot 621 may move to 9621, while 620 and the production row stay.
        Assert.Equal({"620 0", "621 1", "9621 0"}, lotes.Cast(Of DataRow).Select(Function(r) $"{r("NumeroLote")} {Math.Abs(CInt(r("RPSProducao")))}"))
    End Sub

End Class
