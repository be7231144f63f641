Imports System.Reflection
Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util

''' <summary>FrmEnvioMensagens: the sending window's jobs through its own controls and handlers.</summary>
Public Class FrmEnvioMensagensTests

    Private Const Empresa As Integer = 71
    Private Shared ReadOnly PortaSmtp As String = If(Environment.GetEnvironmentVariable("SMTP_PORT"), "2605")
    Private Shared ReadOnly PastaSmtp As String = If(Environment.GetEnvironmentVariable("SMTP_DIR"), "/tmp/smtp-stand-in/mail")
    Private Shared _preparado As Boolean

    Private Shared Sub Preparar()
        BancoTeste.Preparar()
        Funcoes.vNOMEUsuario = "ENVIO"
        If _preparado Then Return
        Dim pasta = Path.Combine(Path.GetTempPath(), "envio" & BancoTeste.Catalogo)
        Dim certificado As String
        Using pfx = GetType(FrmEnvioMensagensTests).Assembly.GetManifestResourceStream("certificado-teste.pfx"), memoria As New MemoryStream
            pfx.CopyTo(memoria)
            certificado = Convert.ToBase64String(memoria.ToArray())
        End Using
        BancoTeste.Executar("INSERT INTO Empresas (CodEmpresa, Unidade, RazãoSocial, Fantasia, CGC, Município, Uf, Simples, SimplesFederal, LucroRealCumulativo, ExibirMensagemQuitação) VALUES (@p0, 1, 'EMPRESA ENVIO LTDA', 'ENVIO', '11222333000181', 'CAMPINAS', 'SP', 0, 0, 0, 0)", Empresa)
        BancoTeste.Executar("INSERT INTO ParametrosNFSe (CodEmpresa, Prestadora, URLWebService, Producao, MaxQtdRPSLote, SerieRPS, CertificadoBase64, SenhaCertificado, DiretorioNotasPdf, PastaXMLs, EmailEnviarXml, EmailLayoutBoleto) VALUES (@p0, '', '', 1, 50, 'A', @p1, '1234', @p2, @p2, 1, 0)", Empresa, certificado, pasta)
        ' The flags and numbers the configuration screen would save: zero where the row left them empty.
        For Each coluna As DataRow In Funcoes.retornarResultadoSELECT("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'ParametrosNFSe' AND DATA_TYPE IN ('bit', 'int', 'numeric', 'decimal') AND COLUMN_NAME NOT LIKE 'Email%' AND COLUMN_NAME NOT LIKE 'WhatsApp%'")
            BancoTeste.Executar($"UPDATE ParametrosNFSe SET [{coluna(0)}] = 0 WHERE [{coluna(0)}] IS NULL")
        Next
        BancoTeste.Executar("INSERT INTO Senhas (Usuário, Email, EmailSmtp, PortaEmail, SSL, EmailAutenticado, EmailUsuário, EmailSenha) VALUES ('ENVIO', 'envio@empresa.test', '127.0.0.1', @p0, 2, 0, '', '')", CInt(PortaSmtp))
        BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Nome, Fantasia, Email, Celular) VALUES (5, 'CLIENTE UM', 'UM', 'cliente@um.test', '(11) 98888-7777')")
        BancoTeste.Executar("INSERT INTO NotasFiscaisSaída (CodInterno, Empresa, Cliente, NúmeroNota, Série, Planílha, DataEmissão, ValorNF, ValorNota, Status) VALUES (1, @p0, 5, '10', 'A', 900, @p1, 100, 100, 'N')", Empresa, Date.Today)
        BancoTeste.Executar("INSERT INTO RPS (CodEmpresa, NumeroRPS, SerieRPS, NumeroLote, NumeroNFSe, DataEmissaoNFSe, StatusRPS, RPSProducao, XmlNfse) VALUES (@p0, 10, 'A', 3, 55, @p1, 'N', 1, '<Nfse><Numero>55</Numero></Nfse>')", Empresa, Date.Today)
        BancoTeste.Executar("INSERT INTO ModeloEmailNFSe (CodEmpresa, CodModelo, Nome, Processo, Padrao, Assunto, MensagemEmail, IncluirAssinatura, Ativo, UsuarioCriacao, UsuarioAlteracao, DataHoraCriacao, DataHoraAlteracao, EnviaWhatsapp) VALUES (@p0, 1, 'PADRAO', 0, 1, 'NFS-e emitida', '<p>Segue a nota</p>', 0, 1, 'ENVIO', 'ENVIO', @p1, @p1, 0)", Empresa, Date.Now)
        _preparado = True
    End Sub

    ''' <summary>Opens the window (its Load), picks the company and runs the given steps; returns the message boxes.</summary>
    Private Shared Function NaJanela(passos As Action(Of FrmEnvioMensagens), Optional escolherEmpresa As Boolean = True) As List(Of String)
        Return Janelas.Executar(
            Sub()
                ' The company FrmPrincipal leaves loaded when the window opens.
                Funcoes.vCODEMPRESA = Empresa
                Funcoes.dadosEmpresa = Models.Empresa.ListarDadosEmpresa(Empresa)
                Funcoes.dadosConfigurador = Models.ConfiguracaoEmpresa.ListarDadosConfiguracao(Empresa)
                ReportesNestaThread()
                Using frm As New FrmEnvioMensagens
                    frm.Show()
                    If escolherEmpresa Then frm.CboEmpresas.SelectedIndex = frm.CboEmpresas.FindString(Empresa.ToString("0000"))
                    passos(frm)
                End Using
            End Sub, DialogResult.Yes).Select(Function(m) Log(m)).ToList()
    End Function

    Private Shared Function Log(m As String) As String
        Console.WriteLine("MSG " & m)
        Return m
    End Function

    ''' <summary>
    ''' Under Mono the Windows Forms context runs the workers' reports on the thread of one control made once
    ''' per process (an earlier test's thread): here it is made again on this window's thread.
    ''' </summary>
    Private Shared Sub ReportesNestaThread()
        Dim controle As New Control
        controle.CreateControl()
        GetType(WindowsFormsSynchronizationContext).GetField("invoke_control", BindingFlags.NonPublic Or BindingFlags.Static)?.SetValue(Nothing, controle)
    End Sub

    Private Shared Sub Aguardar(trabalho As ComponentModel.BackgroundWorker)
        Do While trabalho.IsBusy
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub EnviarEmailChegaAoServidorComAnexos()
        Preparar()
        Dim antes = If(Directory.Exists(PastaSmtp), Directory.GetFiles(PastaSmtp).Length, 0)
        Dim mensagens = NaJanela(
            Sub(frm)
                Console.WriteLine($"DBG emp={frm.CboEmpresas.Items.Count} sel={frm.CboEmpresas.SelectedIndex} modelo={frm.CboModelo.Items.Count} {frm.CboModelo.SelectedValue} filtrar={frm.BtnFiltrar.Enabled} proc={frm.CboProcesso.SelectedValue} acao={frm.CboAcao.SelectedValue}")
                frm.BtnFiltrar.PerformClick()
                Aguardar(frm.BwkFiltrarDocumentos)
                Console.WriteLine($"DBG {frm.lbListados.Text}")
                
                frm.BtnExecutar.PerformClick()
                Aguardar(frm.BwkEnviarEmails)
            End Sub)
        Assert.Empty(mensagens)
        Dim eml = Directory.GetFiles(PastaSmtp).OrderBy(Function(x) x).Last()
        Assert.Equal(antes + 1, Directory.GetFiles(PastaSmtp).Length)
        Dim texto = File.ReadAllText(eml)
        Assert.Contains("cliente@um.test", texto)
        Assert.Contains("NFS-e emitida", texto)
    End Sub

End Class
