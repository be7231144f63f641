Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail

Namespace Util
Partial Module Funcoes

    ' Folders of the e-mail/WhatsApp documents of the selected company; CriarDiretorios fills them.
    Public vPastaNFSe As String
    Public vPastaRPS As String
    Public vPastaBoletos As String
    Public vPastaNFSeBaixaManual As String
    Public vPastaRelatorioGestaoRisco As String
    Public vPastaRelatorioCriticaOS As String

    ' Bucket mode of the loaded configuration (set from UtilizaBucket when it is loaded).
    Public _utilizaBucket As Boolean

#Region "Pastas e arquivos"
    ''' <summary>
    ''' Creates the company's document folders under DiretorioNotasPdf (or StartupPath\Relatórios)
    ''' and points the vPasta* globals at them.
    ''' </summary>
    Public Sub CriarDiretorios(codEmpresa As Integer)
        Dim raiz As String = If(dadosConfigurador IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(dadosConfigurador.DiretorioNotasPdf),
                                dadosConfigurador.DiretorioNotasPdf, Path.Combine(Application.StartupPath, "Relatórios"))
        Dim pastaEmpresa As String = Path.Combine(raiz, $"Empresa{codEmpresa}")
        vPastaNFSe = Path.Combine(pastaEmpresa, "NFSe")
        vPastaRPS = Path.Combine(pastaEmpresa, "RPS")
        vPastaBoletos = Path.Combine(pastaEmpresa, "Boletos")
        vPastaNFSeBaixaManual = Path.Combine(pastaEmpresa, "NFSeBaixaManual")
        vPastaRelatorioGestaoRisco = Path.Combine(pastaEmpresa, "RelatorioGestaoRisco")
        vPastaRelatorioCriticaOS = Path.Combine(pastaEmpresa, "RelatorioCriticaOS")
        For Each pasta In {vPastaNFSe, vPastaRPS, vPastaBoletos, vPastaNFSeBaixaManual, vPastaRelatorioGestaoRisco, vPastaRelatorioCriticaOS}
            Directory.CreateDirectory(pasta)
        Next
    End Sub

    ''' <summary>
    ''' The company keeps its files in a bucket when Config.ini names one ([Bucket] EndPoint, see
    ''' Funcoes.Bucket.vb).
    ''' </summary>
    Public Function UtilizaBucket() As Boolean
        Return Not String.IsNullOrWhiteSpace(LerConfigIni("Bucket", "EndPoint"))
    End Function

    ''' <summary>
    ''' Registers a produced file at its final place: in bucket mode it is uploaded under the
    ''' destination's path (GravarArquivoBucket); otherwise the temporary file is copied over the
    ''' destination when the two differ.
    ''' </summary>
    Public Sub ValidaRegistroArquivo(arquivoTemporario As String, arquivoDestino As String, Optional registrarArquivo As Boolean = True)
        If Not registrarArquivo OrElse String.IsNullOrWhiteSpace(arquivoTemporario) OrElse Not File.Exists(arquivoTemporario) Then Exit Sub
        If _utilizaBucket Then
            GravarArquivoBucket(arquivoTemporario, If(String.IsNullOrWhiteSpace(arquivoDestino), arquivoTemporario, If(Directory.Exists(arquivoDestino), Path.Combine(arquivoDestino, Path.GetFileName(arquivoTemporario)), arquivoDestino)))
            Exit Sub
        End If
        If String.IsNullOrWhiteSpace(arquivoDestino) OrElse String.Equals(Path.GetFullPath(arquivoTemporario), Path.GetFullPath(arquivoDestino), StringComparison.OrdinalIgnoreCase) Then Exit Sub
        If Directory.Exists(arquivoDestino) Then arquivoDestino = Path.Combine(arquivoDestino, Path.GetFileName(arquivoTemporario))
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(arquivoDestino)))
        File.Copy(arquivoTemporario, arquivoDestino, True)
    End Sub

    ''' <summary>
    ''' Saves the stored XML of the lot's RPS (RPS.XmlNfse) as files in a folder the user picks.
    ''' Each log entry gives its lot (CodEnvioLoteRPS), narrowed to its RPS range when it has one;
    ''' loteEnviado changes nothing.
    ''' </summary>
    Public Sub ExportarArquivo(codLog As Integer, loteEnviado As Boolean, listaLog As List(Of Models.LogRPS))
        Using dialogo As New FolderBrowserDialog With {.Description = "Selecione a pasta para exportar os XML's"}
            If dialogo.ShowDialog() <> DialogResult.OK Then Exit Sub
            Dim quantidade As Integer = 0
            For Each log In listaLog
                Dim filtroRps As String = If(log.NumeroRPSFinal > 0, " AND NumeroRPS BETWEEN @RpsInicial AND @RpsFinal", String.Empty)
                Using cmd As New SqlCommand($"SELECT NumeroRPS, SerieRPS, NumeroLote, XmlNfse FROM RPS WHERE CodEmpresa = @CodEmpresa AND CodEnvioLoteRPS = @CodEnvioLoteRPS{filtroRps}", strConn1)
                    cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                    cmd.Parameters.AddWithValue("@CodEnvioLoteRPS", log.CodEnvioLoteRPS)
                    cmd.Parameters.AddWithValue("@RpsInicial", log.NumeroRPSInicial)
                    cmd.Parameters.AddWithValue("@RpsFinal", log.NumeroRPSFinal)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            If String.IsNullOrWhiteSpace(NZ(dr("XmlNfse"), String.Empty).ToString) Then Continue While
                            Dim nome As String = CorrigeNomeArquivo($"Log{codLog}_Lote{dr("NumeroLote")}_RPS{dr("NumeroRPS")}_{dr("SerieRPS").ToString.Trim}.xml")
                            File.WriteAllText(Path.Combine(dialogo.SelectedPath, nome), dr("XmlNfse").ToString)
                            quantidade += 1
                        End While
                    End Using
                End Using
            Next
            MsgBox(If(quantidade > 0, $"{quantidade} arquivo(s) exportado(s) para {dialogo.SelectedPath}.", "Nenhum arquivo encontrado"), MsgBoxStyle.Information, "Atenção")
        End Using
    End Sub
#End Region

#Region "Retorno das prestadoras (DataTable)"
    ''' <summary>
    ''' Adds a text column for each name not yet in the table.
    ''' </summary>
    Public Sub CriarColunasDataTable(tabela As DataTable, colunas As IEnumerable(Of String))
        For Each coluna In colunas
            If Not tabela.Columns.Contains(coluna) Then tabela.Columns.Add(coluna, GetType(String))
        Next
    End Sub

    ''' <summary>
    ''' Columns of the reply grid of a service: the lot's status (with Codigo/Mensagem/Correcao when the
    ''' reply holds errors), the NFS-e data for the queries and the cancellation data for CancelarNfse.
    ''' colunasSituacao adds Situacao and Protocolo to the NFS-e queries.
    ''' </summary>
    Public Function RetornarColunasDataTable(servico As Enumeradores.Servicos, existeErro As Boolean, Optional colunasSituacao As Boolean = True) As List(Of String)
        Dim colunas As New List(Of String) From {"NumeroLote", "Situacao", "Protocolo"}
        If existeErro Then
            colunas.AddRange({"Codigo", "Mensagem", "Correcao"})
            Return colunas
        End If
        Select Case servico
            Case Enumeradores.Servicos.EnviarLoteRps
                colunas.Add("DataRecebimento")
            Case Enumeradores.Servicos.CancelarNfse
                ' No Mensagem column: CancelarNFSe takes one as the city's refusal.
                colunas.AddRange({"NumeroNfse", "Status", "DataCancelamento"})
            Case Enumeradores.Servicos.ConsultarSituacao
            Case Else
                If Not colunasSituacao Then colunas.RemoveRange(1, 2)
                colunas.AddRange({"NumeroRPS", "SerieRPS", "NumeroNFSe", "DataEmissaoNFSe", "Competencia", "CodigoVerificacao", "URL NFS-e"})
        End Select
        Return colunas
    End Function
#End Region

#Region "BackgroundWorker"
    ''' <summary>
    ''' Hands the exception to the worker's ProgressChanged, which shows it.
    ''' </summary>
    Public Sub EnviarExceptionWorker(ex As Exception, worker As BackgroundWorker)
        If worker IsNot Nothing AndAlso worker.WorkerReportsProgress Then worker.ReportProgress(0, ex)
    End Sub

    ''' <summary>
    ''' Hands a status text to the worker's ProgressChanged.
    ''' </summary>
    Public Sub AtualizarStatusWorker(worker As BackgroundWorker, mensagem As String)
        If worker IsNot Nothing AndAlso worker.WorkerReportsProgress Then worker.ReportProgress(0, mensagem)
    End Sub

    Public Sub AtualizarStatusWorker(mensagem As String, cor As Color, worker As BackgroundWorker)
        AtualizarStatusWorker(worker, mensagem)
    End Sub
#End Region

#Region "Relatórios DevExpress"
    ''' <summary>
    ''' True when a report layout is stored (the bytes are not empty).
    ''' </summary>
    Public Function EnviaRelatorioDevExpress(relatorio As Byte()) As Boolean
        Return relatorio IsNot Nothing AndAlso relatorio.Length > 0
    End Function

    ''' <summary>
    ''' Clears the stored layout of the report type (its ParametrosNFSe column and the loaded
    ''' configuration); False when it could not be cleared.
    ''' </summary>
    Public Function ExcluirRelatorioDevExpress(modeloRelatorio As Enumeradores.TipoRelatorio, codEmpresa As Integer) As Boolean
        Dim campoBD As String
        Select Case modeloRelatorio
            Case Enumeradores.TipoRelatorio.NotaFiscalServico : campoBD = "RelatorioDevExpressArray"
            Case Enumeradores.TipoRelatorio.GestaoRisco : campoBD = "RelatorioGestaoRisco"
            Case Enumeradores.TipoRelatorio.CriticaOS : campoBD = "RelatorioCriticaOS"
            Case Else : Return False
        End Select
        Try
            Using cmd As New SqlCommand($"UPDATE ParametrosNFSe SET {campoBD} = NULL WHERE CodEmpresa = @CodEmpresa", strConn1)
                cmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                If cmd.ExecuteNonQuery() = 0 Then Return False
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ExcluirRelatorioDevExpress"), MsgBoxStyle.Information, "Atenção")
            Return False
        End Try
        If dadosConfigurador IsNot Nothing Then
            Select Case modeloRelatorio
                Case Enumeradores.TipoRelatorio.NotaFiscalServico : dadosConfigurador.RelatorioDevExpressArray = Nothing
                Case Enumeradores.TipoRelatorio.GestaoRisco : dadosConfigurador.RelatorioGestaoRisco = Nothing
                Case Enumeradores.TipoRelatorio.CriticaOS : dadosConfigurador.RelatorioCriticaOS = Nothing
            End Select
        End If
        Return True
    End Function
#End Region

#Region "Integrações externas"
    ''' <summary>
    ''' Base address of the IntegraService (document links), from [IntegraService] UrlExterna of
    ''' Config.ini; "" when not configured.
    ''' </summary>
    Public Function BuscaUrlExternaIntegraService() As String
        Return LerConfigIni("IntegraService", "UrlExterna")
    End Function

    ''' <summary>
    ''' WhatsApp sending is on when the attachment folder of entity 252 is set.
    ''' </summary>
    Public Function UsaEnvioPorWhatsapp() As Boolean
        Return Not String.IsNullOrWhiteSpace(NZ(pesquisa("Descreve", "DadosEntidades", "CodEntidade = 252"), String.Empty).ToString)
    End Function

    ''' <summary>
    ''' Makes the company's Natureza da Operação of ParametrosNFSe known to the Service's Tipo ISS
    ''' list (entity 221): inserts it when the list does not hold that code.
    ''' </summary>
    Public Sub SincronizarNaturezaOperacaoService()
        If dadosConfigurador Is Nothing Then Exit Sub
        Dim natureza As String = NZ(pesquisa("NaturezaOperacao", "ParametrosNFSe", "CodEmpresa = @CodEmpresa", New Dictionary(Of String, Object) From {{"@CodEmpresa", Val(dadosConfigurador.CodEmpresa)}}), String.Empty).ToString.Trim()
        If String.IsNullOrWhiteSpace(natureza) Then Exit Sub
        Using cmd As New SqlCommand("IF NOT EXISTS (SELECT 1 FROM DadosEntidades WHERE CodEntidade = 221 AND Codigo = @Codigo AND (Empresa = @Empresa OR Empresa IS NULL)) INSERT INTO DadosEntidades (CodEntidade, Codigo, Descreve, Empresa) VALUES (221, @Codigo, @Codigo, @Empresa)", strConn1)
            cmd.Parameters.AddWithValue("@Codigo", natureza)
            cmd.Parameters.AddWithValue("@Empresa", Val(dadosConfigurador.CodEmpresa))
            cmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#Region "Email"
    ''' <summary>
    ''' The sender gets a copy when the user asks for it (Senhas.CopiaEmail) and the company does not
    ''' forbid copies (NaoEnviarCopiaEmail).
    ''' </summary>
    Public Function EnviaCopiaEmail(copiaEmail As Object) As Boolean
        Return CBool(NZ(copiaEmail, False)) AndAlso Not (dadosConfigurador IsNot Nothing AndAlso dadosConfigurador.NaoEnviarCopiaEmail)
    End Function

    ''' <summary>
    ''' Hands the message to the e-mail server service: it is written as a .eml file in its pickup
    ''' folder ([Servidor de Email] PastaColeta of Config.ini, or StartupPath\EmailServidor).
    ''' </summary>
    Public Function EnviarEmailServidor(destinatarios As String, assunto As String, mensagem As String, remetente As String, cliente As String, confirmaLeitura As Boolean, copias As String, arquivos As List(Of String)) As Boolean
        Dim pastaColeta As String = LerConfigIni("Servidor de Email", "PastaColeta", Path.Combine(Application.StartupPath, "EmailServidor"))
        Directory.CreateDirectory(pastaColeta)
        Using email As New MailMessage()
            email.From = New MailAddress(remetente.Trim())
            For Each endereco In destinatarios.Split(";"c).Where(Function(x) Not String.IsNullOrWhiteSpace(x))
                email.To.Add(endereco.Trim())
            Next
            For Each endereco In If(copias, String.Empty).Split(";"c).Where(Function(x) Not String.IsNullOrWhiteSpace(x))
                email.CC.Add(endereco.Trim())
            Next
            email.Subject = assunto
            email.Body = mensagem
            email.IsBodyHtml = True
            email.Headers.Add("X-Cliente", cliente)
            If confirmaLeitura Then email.Headers.Add("Disposition-Notification-To", email.From.Address)
            For Each arquivo In arquivos
                email.Attachments.Add(New Attachment(arquivo, "application/octet-stream"))
            Next
            Using servidor As New SmtpClient() With {.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = pastaColeta}
                servidor.Send(email)
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Stores the user's renewed OAuth tokens in SenhasEmailOAuth.
    ''' </summary>
    Public Sub AtualizarDadosEmailBanco(token As OAuth.TokenOAuth, usuario As String)
        Using cmd As New SqlCommand("UPDATE SenhasEmailOAuth SET AccesTokenUser = @AccessToken, RefreshTokenUser = @RefreshToken WHERE Usuario = @Usuario", strConn1)
            cmd.Parameters.AddWithValue("@AccessToken", If(token.AccessToken, String.Empty))
            cmd.Parameters.AddWithValue("@RefreshToken", If(token.RefreshToken, String.Empty))
            cmd.Parameters.AddWithValue("@Usuario", If(usuario, String.Empty))
            cmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#Region "Boleto (padrão FEBRABAN)"
    ''' <summary>
    ''' Due-date factor: days since 07/10/1997; after 9999 it starts again at 1000 (22/02/2025 is
    ''' 1000).
    ''' </summary>
    Public Function MontaFatorVencimento(vencimento As Date) As String
        Dim dias As Integer = CInt((vencimento.Date - New Date(1997, 10, 7)).TotalDays)
        If dias > 9999 Then dias = ((dias - 1000) Mod 9000) + 1000
        Return dias.ToString("0000")
    End Function

    ''' <summary>
    ''' 44-digit barcode: bank, currency 9, check digit, due-date factor, value (10) and campo livre
    ''' (25).
    ''' </summary>
    Public Function MontaCodigoBarras(banco As String, campoLivre As String, fatorVencimento As String, valor As String) As String
        Dim semDigito As String = banco & "9" & fatorVencimento & valor & campoLivre
        Return semDigito.Substring(0, 4) & DigitoCodigoBarras(semDigito) & semDigito.Substring(4)
    End Function

    ''' <summary>
    ''' Typeable line: three fields with the campo livre, each with its modulo-10 digit, then the
    ''' barcode check digit and the factor with the value.
    ''' </summary>
    Public Function MontaLinhaDigitavel(banco As String, campoLivre As String, digitoCodigoBarras As Object, fatorVencimento As String, valor As String) As String
        Dim campo1 As String = banco & "9" & campoLivre.Substring(0, 5)
        Dim campo2 As String = campoLivre.Substring(5, 10)
        Dim campo3 As String = campoLivre.Substring(15, 10)
        campo1 &= Modulo10Febraban(campo1)
        campo2 &= Modulo10Febraban(campo2)
        campo3 &= Modulo10Febraban(campo3)
        Return $"{campo1.Substring(0, 5)}.{campo1.Substring(5)} {campo2.Substring(0, 5)}.{campo2.Substring(5)} {campo3.Substring(0, 5)}.{campo3.Substring(5)} {digitoCodigoBarras} {fatorVencimento}{valor}"
    End Function

    ' Modulo 11 with weights 2 to 9 from the right; results 0, 10 and 11 become 1.
    Private Function DigitoCodigoBarras(numero As String) As Integer
        Dim soma As Integer = 0
        Dim peso As Integer = 2
        For indice = numero.Length - 1 To 0 Step -1
            soma += CInt(Val(numero(indice))) * peso
            peso = If(peso = 9, 2, peso + 1)
        Next
        Dim digito As Integer = 11 - (soma Mod 11)
        Return If(digito = 0 OrElse digito > 9, 1, digito)
    End Function

    ' Modulo 10 with weights 2,1 from the right, summing the digits of each product.
    Private Function Modulo10Febraban(numero As String) As Integer
        Dim soma As Integer = 0
        Dim peso As Integer = 2
        For indice = numero.Length - 1 To 0 Step -1
            Dim produto As Integer = CInt(Val(numero(indice))) * peso
            soma += (produto \ 10) + (produto Mod 10)
            peso = If(peso = 2, 1, 2)
        Next
        Return (10 - (soma Mod 10)) Mod 10
    End Function

    ''' <summary>
    ''' Abbreviation of the document kind: the CNAB numeric codes become their abbreviation, an
    ''' abbreviation is kept, and a one-letter or blank code gives "DM" (duplicata mercantil).
    ''' </summary>
    Public Function ObtemSiglaEspecie(especie As Object) As String
        Dim codigo As String = NZ(especie, String.Empty).ToString.Trim().ToUpper()
        Dim siglas() As String = {"", "CH", "DM", "DMI", "DS", "DSI", "DR", "LC", "NCC", "NCE", "NCI", "NCR", "NP", "NPR", "TM", "TS", "NS", "RC", "FAT", "ND", "AP", "ME", "PC", "NF", "DD", "CPR"}
        If IsNumeric(codigo) Then
            Dim numero As Integer = CInt(codigo)
            Return If(numero > 0 AndAlso numero < siglas.Length, siglas(numero), "OU")
        End If
        Return If(codigo.Length >= 2, codigo, "DM")
    End Function

    ''' <summary>
    ''' Readjustment sentence of the slip. The tree holds no readjustment data for clients, so no
    ''' sentence is printed.
    ''' </summary>
    Public Function ObtemFraseReajuste(codCliente As String, emissao As Date) As String
        Return String.Empty
    End Function
#End Region

End Module
End Namespace
