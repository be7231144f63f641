Imports System.Reflection
Imports ServiceNFSe.Util

''' <summary>FrmVincularNFSeRPS: links an NFS-e XML to the RPS of an invoice.</summary>
Public Class FrmVincularNFSeRPSTests

    ''' <summary>
    ''' Semear seeds company codEmpresa through TelasTeste, then invoice 55 series A with status 'A'
    ''' and 1500.75 in each value column, for client 7 in JOINVILLE/SC. Both tests call it with
    ''' their own company code, 901 and 902, and they share the one client row.
    ''' </summary>
    Private Shared Sub Semear(codEmpresa As Integer)
        TelasTeste.SemearEmpresa(codEmpresa)
        ' The tomador CNPJ is stored with punctuation. The mismatch message in
        ' XmlQueNaoConfereComANotaDaAMensagemDaJanela shows it as 98765432000110, and the passing
        ' test's XML carries those bare digits, so the window compares digits alone.
        BancoTeste.Executar("INSERT INTO NotasFiscaisSaída (Empresa, NúmeroNota, Série, Status, CGCCPF, Cidade, Estado, Cliente, BaseISS, ValorNF, ValorNota) VALUES (@p0, '55', 'A', 'A', '98.765.432/0001-10', 'JOINVILLE', 'SC', 7, 1500.75, 1500.75, 1500.75)", codEmpresa)
        ' Client 7 is inserted only when the count is zero, so seeding a second company does not
        ' try to add the same CodCliente again.
        If CInt(BancoTeste.Executar("SELECT COUNT(*) FROM Clientes WHERE CodCliente = 7")) = 0 Then BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Estado) VALUES (7, 'SC')")
    End Sub

    ''' <summary>
    ''' XmlNfse builds an NFS-e whose RPS number 55, series A and service value 1500.75 match the
    ''' invoice Semear seeds. Only the tomador CNPJ varies, so that is the only field a test can
    ''' make disagree.
    ''' </summary>
    Private Shared Function XmlNfse(cnpjTomador As String) As String
        ' A fresh GUID in the name keeps every call in its own temp file. Nothing deletes it
        ' afterwards.
        Dim caminho = Path.Combine(Path.GetTempPath(), "nfse-" & Guid.NewGuid().ToString() & ".xml")
        File.WriteAllText(caminho, "<?xml version=""1.0"" encoding=""utf-8""?><CompNfse xmlns=""http://www.abrasf.org.br/nfse.xsd""><Nfse versao=""2.02""><InfNfse Id=""n1"">" &
            "<Numero>321</Numero><CodigoVerificacao>ABC123</CodigoVerificacao><DataEmissao>2025-03-10T10:00:00</DataEmissao>" &
            "<ValoresNfse><BaseCalculo>1500.75</BaseCalculo><Aliquota>2</Aliquota><ValorIss>30.02</ValorIss><ValorLiquidoNfse>1500.75</ValorLiquidoNfse></ValoresNfse>" &
            "<PrestadorServico><IdentificacaoPrestador><CpfCnpj><Cnpj>11222333000181</Cnpj></CpfCnpj><InscricaoMunicipal>12345</InscricaoMunicipal></IdentificacaoPrestador><RazaoSocial>EMPRESA TESTE</RazaoSocial></PrestadorServico>" &
            "<DeclaracaoPrestacaoServico><InfDeclaracaoPrestacaoServico><Rps><IdentificacaoRps><Numero>55</Numero><Serie>A</Serie><Tipo>1</Tipo></IdentificacaoRps></Rps><Competencia>2025-03-01</Competencia>" &
            "<Servico><Valores><ValorServicos>1500.75</ValorServicos><ValorIss>30.02</ValorIss></Valores><IssRetido>2</IssRetido><ItemListaServico>1.07</ItemListaServico></Servico>" &
            "<Prestador><CpfCnpj><Cnpj>11222333000181</Cnpj></CpfCnpj><InscricaoMunicipal>12345</InscricaoMunicipal></Prestador>" &
            "<Tomador><IdentificacaoTomador><CpfCnpj><Cnpj>" & cnpjTomador & "</Cnpj></CpfCnpj></IdentificacaoTomador><RazaoSocial>CLIENTE</RazaoSocial></Tomador>" &
            "</InfDeclaracaoPrestacaoServico></DeclaracaoPrestacaoServico></InfNfse></Nfse></CompNfse>")
        ' It returns the path rather than the XML text, because the window loads the file through
        ' its file choice.
        Return caminho
    End Function

    ''' <summary>
    ''' Opens the window, leaves the state that choosing a company leaves once the licence check has
    ''' passed (the check itself stays in force), checks invoice 55 and loads the XML through the
    ''' window's own buttons.
    ''' </summary>
    Private Shared Function AbrirECarregar(codEmpresa As Integer, xml As String) As FrmVincularNFSeRPS
        Dim janela As New FrmVincularNFSeRPS()
        janela.Show()
        ' These Funcoes fields are shared state and stay set for later tests in the same run. They
        ' are set after Show and before the first click, so the handlers read this company.
        Funcoes.vCODEMPRESA = codEmpresa
        Funcoes.vPrestadora = Enumeradores.Prestadora.BETHA
        Funcoes.dadosEmpresa = Models.Empresa.ListarDadosEmpresa(codEmpresa)
        Funcoes.dadosConfigurador = Models.ConfiguracaoEmpresa.ListarDadosConfiguracao(codEmpresa)
        ' HabilitarCampos is not public, so reflection reaches it. If it is renamed, GetMethod
        ' returns Nothing and Invoke throws before any assertion runs.
        janela.GetType().GetMethod("HabilitarCampos", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(janela, {True})
        janela.txtNumeroNotaFiscal.Text = "55"
        janela.txtSerieNotaFiscal.Text = "A"
        ' PerformClick runs the handler synchronously. The enabled file group right after it is
        ' the sign that invoice 55/A was found for this company.
        janela.btnVerificarNotaFiscal.PerformClick()
        Assert.True(janela.gbVerificarArquivo.Enabled)
        ' The choice is registered before the search click, so the XML path is already in place
        ' when the button's handler asks for a file.
        TelasTeste.Escolher(xml)
        janela.btnPesquisarXML.PerformClick()
        ' The window is handed back still open, and each caller closes it inside its
        ' Janelas.Executar action.
        Return janela
    End Function

    <Fact>
    Public Sub VincularNfseAoRpsGravaLoteERps()
        Semear(901)
        ' Janelas.Executar runs the action and returns the messages shown during it. The tests
        ' assert on that list instead of on a visible dialog.
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = AbrirECarregar(901, XmlNfse("98765432000110"))
                ' With matching tomador digits, loading the XML leaves the link button enabled.
                Assert.True(janela.btnVincularNotaFiscal.Enabled)
                janela.btnVincularNotaFiscal.PerformClick()
                janela.Close()
            End Sub)
        ' Exactly one message is expected: NFS-e 321 and RPS 55, both taken from the XML.
        Assert.Equal("NFSe: 321 | RPS: 55" & vbCrLf & "Vinculados com sucesso!", Assert.Single(mensagens))
        ' The RPS row keyed by company, number 55 and series A now carries the XML's NFS-e number
        ' and verification code. The lot row carries the fixed link text.
        Assert.Equal(321, CInt(BancoTeste.Executar("SELECT NumeroNFSe FROM RPS WHERE CodEmpresa = 901 AND NumeroRPS = 55 AND SerieRPS = 'A'")))
        Assert.Equal("ABC123", CStr(BancoTeste.Executar("SELECT CodigoVerificacao FROM RPS WHERE CodEmpresa = 901")))
        Assert.Equal("NFSE E RPS VINCULADOS VIA ServiceNFSe", CStr(BancoTeste.Executar("SELECT MensagemErro FROM EnviosLoteRps WHERE CodEmpresa = 901")))
    End Sub

    <Fact>
    Public Sub XmlQueNaoConfereComANotaDaAMensagemDaJanela()
        Semear(902)
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = AbrirECarregar(902, XmlNfse("00000000000191"))
                ' A differing tomador leaves the link button disabled, so there is nothing to
                ' click.
                Assert.False(janela.btnVincularNotaFiscal.Enabled)
                janela.Close()
            End Sub)
        Assert.Contains("CPF/CNPJ Tomador - XML: 00000000000191 - NF: 98765432000110", Assert.Single(mensagens))
        ' Zero RPS rows for company 902 confirms the mismatch wrote nothing.
        Assert.Equal(0, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM RPS WHERE CodEmpresa = 902")))
    End Sub

    <Fact>
    Public Sub AbrePeloMenuDoMDIPrincipal()
        BancoTeste.Preparar()
        Janelas.Executar(
            Sub()
                Dim mdi As New MDIPrincipal()
                mdi.Show()
                ' The menu item is found by its caption, and First throws if the caption changes.
                CType(mdi.MenuPrincipal.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Vincular NFS-e ao RPS"), ToolStripMenuItem).PerformClick()
                Assert.Single(mdi.MdiChildren.OfType(Of FrmVincularNFSeRPS)())
                ' The shared flag is raised only for this Close and lowered again, so later tests
                ' start with it False.
                MDIPrincipal.FinalizarSistema = True
                mdi.Close()
                MDIPrincipal.FinalizarSistema = False
            End Sub)
    End Sub

End Class
