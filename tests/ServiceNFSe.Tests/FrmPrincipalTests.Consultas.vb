Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' The provider's own queries of the operation list (CASTELO): after a lot of one RPS is sent
    ''' through the window, the query picked in the list and Consultar clicked show in the grid what
    ''' the city hall has from that lot: EL ISSONLINE's municipal service, ABASE's taxpayer (the last
    ''' RPS of the series), its lots and its certificate test, DSF's last RPS number of the series,
    ''' SIL's activity. The login is the company's CNPJ.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.EL_ISSONLINE, "Listar Serviços Municipais do Prestador", "0.0500 | 01.07 | SERVICO DE PROGRAMACAO | 1")>
    <InlineData(Prestadora.ABASE, "Consultar Contribuinte", "| 1 | 901")>
    <InlineData(Prestadora.ABASE, "Consultar Protocolo", "| 4 | 1")>
    <InlineData(Prestadora.ABASE, "Testar Assinatura", "nenhum | Nenhum certificado digital apresentado na conexão.")>
    <InlineData(Prestadora.DSF, "Consultar Sequencial RPS", "| 99 | 901")>
    <InlineData(Prestadora.SIL_TECNOLOGIA, "Consultar Atividades", "0107 | 6201501 | 010701 | 0.0500")>
    Public Sub ConsultasDoProvedorMostramNaGradeOQueAPrefeituraTem(prestadora As Prestadora, operacao As String, esperado As String)
        Dim cod = NovaEmpresa(prestadora, cidade:="CASTELO", uf:="ES", ibge:="3201407")
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Usuario = (SELECT CGC FROM Empresas WHERE CodEmpresa = @p0), Senha = @p1 WHERE CodEmpresa = @p0", cod, encrypt("senha"))
        InserirNota(cod, 901)
        Dim resposta As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 901, 901)
                janela.btnGerarLote.PerformClick()
                janela.cbxServicos.SelectedIndex = janela.cbxServicos.FindStringExact(operacao)
                janela.btnTransmitir.PerformClick()
                resposta = Grade(janela)
                janela.Close()
            End Sub, DialogResult.Yes)
        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        Assert.StartsWith("Processo Concluído!: ", resposta)
        Assert.Contains(esperado, resposta)
    End Sub

    ''' <summary>IIBRASIL: after its lot is sent through the window, Consultar Lote Rps shows the lot's NFS-e.</summary>
    <Fact>
    Public Sub IIBrasilConsultaOLotePelaJanela()
        Dim cod = NovaEmpresa(Prestadora.IIBRASIL)
        InserirNota(cod, 911)
        Dim resposta As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 911, 911)
                janela.btnGerarLote.PerformClick()
                Dim lote = CInt(Rps(cod, 911, "NumeroLote"))
                Pesquisar(janela, "Consultar Lote Rps", lote, lote, porLote:=True)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                resposta = Grade(janela)
                janela.Close()
            End Sub, DialogResult.Yes)
        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        Assert.NotEqual("", Rps(cod, 911, "NumeroNfse"))
        Assert.Contains(Rps(cod, 911, "NumeroNfse"), resposta)
    End Sub

End Class
