Imports System.Data.SqlClient
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

''' <summary>
''' Test helper for the provider integrations: leaves the state that choosing a company leaves
''' (vCODEMPRESA, vPrestadora, dadosEmpresa, dadosConfigurador, the PATH_* folders of
''' CriaInstanciaEstruturaPastas) plus one lot and its RPS row, as GerarLoteRPS has them before it
''' calls a provider class; the city stand-in's port comes from PREF_PORT (default 8085).
''' </summary>
Public Module IntegracaoTeste

    Public ReadOnly PortaPrefeitura As String = If(Environment.GetEnvironmentVariable("PREF_PORT"), "8085")
    ' Lot and RPS numbers new to the stand-in on every run (it keeps what it issued).
    Private _numero As Integer = CInt((Date.Now - Date.Today).TotalSeconds) * 100

    ''' <summary>Prepares the company and one lot holding one RPS; returns the RPS number.</summary>
    Public Function Preparar(prestadora As Enumeradores.Prestadora, Optional caminhoUrl As String = "/abrasf") As String
        BancoTeste.Preparar()
        _numero += 1
        vCODEMPRESA = 1
        vPrestadora = prestadora
        dadosEmpresa = New Empresa With {.CodEmpresa = "1", .CNPJ = "11222333000181", .IM = "123456", .IBGE = "3550308", .Cidade = "SAO PAULO",
                                         .Estado = "SP", .CodigoSiafi = "7107", .RazaoSocial = "Prestadora Teste Ltda", .Telefone = "1133334444", .Unidade = "1"}
        dadosConfigurador = New ConfiguracaoEmpresa With {.UrlWebService = $"http://127.0.0.1:{PortaPrefeitura}{caminhoUrl}", .TipoRps = "1",
                                                          .RegimeTributacao = "0", .Usuario = "usuario", .Senha = "senha"}
        vPastaXMLs = Path.Combine(Path.GetTempPath(), "IntegracaoTeste") & "\"
        CriaInstanciaEstruturaPastas(prestadora, 1, "", "")
        vNUMEROLOTE = _numero.ToString()
        vSERIE = "A"
        vNOTAi = _numero.ToString()
        vNOTAf = _numero.ToString()
        vPROTOCOLO = String.Empty
        BancoTeste.Executar("INSERT INTO EnviosLoteRPS (NumeroLote, CodEmpresa, Status, LoteProducao) VALUES (@p0, 1, 'Gerado', 0)", _numero)
        BancoTeste.Executar("INSERT INTO RPS (NumeroRPS, SerieRPS, NumeroLote, RPSProducao, CodEmpresa) VALUES (@p0, 'A', @p0, 0, 1)", _numero)
        Return _numero.ToString()
    End Function

    ''' <summary>The note of that RPS as listarNotas fills it for a company customer in the same city.</summary>
    Public Function Nota(numeroRps As String) As NotaDados
        Return New NotaDados With {.NumeroRps = numeroRps, .SerieRps = "A", .DataEmissao = Date.Today.AddHours(10).ToString(), .CnpjCpf = "Cnpj11444777000161",
            .ClienteRazao = "Cliente Teste Ltda", .Endereco = "Rua Um", .EnderecoNumero = "10", .Bairro = "Centro", .Estado = "SP", .Cep = "01001000",
            .IbgeNotaFiscal = "3550308", .IbgeClienteDadosGerais = "3550308", .IbgePrestacaoServico = "3550308", .ClienteNaturezaOperacao = "1",
            .ItemListaServico = "0107", .CodigoTributacaoMunicipio = "0107", .DiscriminacaoServico = "Suporte tecnico mensal", .ValorServicos = 1000,
            .AliquotaISS = 0.05, .ValorISS = 50, .ValorLiquido = 1000, .ClienteInscricaoEstadual = "ISENTO", .ClienteEmailNotaDigital = "cliente@teste.com",
            .Cidade = "SAO PAULO", .ClienteCidade = "SAO PAULO", .ClienteCodigoSIAFI = "7107", .ClienteTelefone = "1144445555", .Status = "A", .Operacao = "FatAvulso", .CFOP = "", .ObservacoesServico = ""}
    End Function

    ''' <summary>Runs a job of the program, answering its message boxes; fails when it shows one.</summary>
    Public Function Rodar(Of T)(job As Func(Of T)) As T
        Dim resultado As T
        Dim mensagens = Janelas.Executar(Sub() resultado = job())
        Assert.True(mensagens.Count = 0, String.Join(vbLf, mensagens))
        Return resultado
    End Function

    ''' <summary>Writes a reply as the transport saves it (PATH_Respostas, the request's name).</summary>
    Public Function Resposta(texto As String) As String
        Dim caminho = PATH_Respostas & "Resposta" & vNUMEROLOTE & ".xml"
        File.WriteAllText(caminho, texto)
        Return caminho
    End Function

    ''' <summary>The RPS row (NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, UrlNFSe, StatusRps, XmlNfse ...).</summary>
    Public Function Rps(numeroRps As String) As DataRow
        Return Linha("SELECT * FROM RPS WHERE NumeroRPS = @p0 AND CodEmpresa = 1", numeroRps)
    End Function

    ''' <summary>The lot row (Status, Protocolo, MensagemErro).</summary>
    Public Function Lote() As DataRow
        Return Linha("SELECT * FROM EnviosLoteRPS WHERE NumeroLote = @p0", vNUMEROLOTE)
    End Function

    Private Function Linha(sql As String, valor As String) As DataRow
        Dim tabela As New DataTable
        Using cmd As New SqlCommand(sql, strConn1)
            cmd.Parameters.AddWithValue("@p0", Val(valor))
            Using adaptador As New SqlDataAdapter(cmd)
                adaptador.Fill(tabela)
            End Using
        End Using
        Return tabela.Rows(0)
    End Function

End Module
