Imports ServiceNFSe.Util

''' <summary>The start: Config.ini, the connections and the NFS-e tables (Sub Main's steps).</summary>
Public Class InicioTests

    ''' <summary>
    ''' Lines are written in code page 1252 under a "[Banco de Dados]" header, so "Usuário" reaches
    ''' the reader with the encoding a Windows-edited file would have.
    ''' </summary>
    Private Shared Function EscreverIni(ParamArray linhas() As String) As String
        Dim caminho = Path.GetTempFileName()
        File.WriteAllText(caminho, "[Banco de Dados]" & vbCrLf & String.Join(vbCrLf, linhas), Text.Encoding.GetEncoding(1252))
        Return caminho
    End Function

    <Fact>
    Public Sub ConfigIniLeValoresSimplesECriptografados()
        ' The "$#" prefix marks Senha as ciphered, so the reader decrypts it. Servidor loses its
        ' instance name "\SQLEXPRESS" but keeps the ",1433" port.
        Dim caminho = EscreverIni("Servidor=srv\SQLEXPRESS,1433", "Banco=ERP", "Usuário=sa", "Senha=$#" & CriptografaSenha("segredo"))
        Dim config = BancoDeDados.DadosConfigIni.ObtemDadosConfigIni(caminho)
        Assert.Equal("srv,1433", config.Servidor)
        Assert.Equal("ERP", config.Banco)
        Assert.Equal("sa", config.Usuario)
        Assert.Equal("segredo", config.Senha)
    End Sub

    <Fact>
    Public Sub ConfigIniAusenteMostraMensagemEDevolveCamposVazios()
        ' The shared config path points at a file that does not exist, so the reader must report
        ' this once and return empty fields.
        ArquivoConfigServiceNFSe = Path.Combine(Path.GetTempPath(), "nao-existe-" & Guid.NewGuid().ToString() & ".cfg")
        Dim config As BancoDeDados.DadosConfigIni = Nothing
        Dim mensagens = Janelas.Executar(Sub() config = BancoDeDados.DadosConfigIni.ObtemDadosConfigIni())
        Assert.Single(mensagens)
        Assert.Equal("", config.Servidor & config.Banco & config.Usuario & config.Senha)
    End Sub

    <Fact>
    Public Sub InicioComConexaoRecusadaMostraServidorEBancoENaoAbreJanela()
        ArquivoConfigServiceNFSe = Path.GetTempFileName()
        ' A non-numeric port makes the connection fail before any window opens.
        File.WriteAllText(ArquivoConfigServiceNFSe, EscreverIni("Servidor=127.0.0.1,porta", "Banco=ERP", "Usuário=sa", "Senha=sa"))
        Dim mensagens = Janelas.Executar(Sub() Program.Main())
        ' The single message names the server and database as configured, so the user can see
        ' which settings failed.
        Assert.Contains("Servidor: 127.0.0.1,porta" & vbCrLf & "Banco: ERP", Assert.Single(mensagens))
        Assert.Empty(Application.OpenForms.OfType(Of MDIPrincipal)())
    End Sub

    <Fact>
    Public Sub InicioCriaTabelasNFSeESegundoInicioAsEncontra()
        BancoTeste.Preparar()
        ' Preparar already leaves the NFS-e tables in place, so this run checks the second start's
        ' path, which finds them.
        Assert.Equal(1, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'ParametrosGeraisNfse'")))
        Dim mensagens = Janelas.Executar(Sub()
                                             BancoDeDados.CriarTabelasParaNFSe(BancoTeste.Catalogo)
                                             BancoDeDados.CriarColunasDB()
                                         End Sub)
        Assert.Empty(mensagens)
        ' Running the creation again raises no message and leaves exactly one NFSRps index.
        Assert.Equal(1, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM sys.indexes WHERE name = 'NFSRps'")))
    End Sub

End Class
