' Provides the shared groundwork for sending fiscal documents by e-mail or WhatsApp, for printing
' them and for saving them: NFS-e notes, standalone rental receipts and grouped billing documents.
' Filter and option properties are set through IEnvioEmail, and ValidarFiltros and ValidarProcesso
' check them. For each note, helpers decide which attachments apply and generate the PDF and XML
' files for them. ConverteValorVariaveis fills the template placeholders from a SQL query. Derived
' classes supply the SQL filter fragments, the document listing, the processing and the
' placeholder entry point, and they reuse these helpers. Progress goes to two BackgroundWorkers,
' and _ultimoErro holds the last validation message.
Imports System.Threading
Imports System.Web
Imports System.Windows.Forms
Imports ServiceNFSe.Controladores.Emails
Imports ServiceNFSe.Models

Namespace Controladores.Emails
    ''' <summary>
    ''' Abstract base behind IEnvioEmail. Its implementing members are Protected, so outside code
    ''' reaches them only through the interface, while derived classes call them directly.
    ''' </summary>
    Public MustInherit Class EnvioEmail
        Implements IEnvioEmail

#Region "Atributos"

        ''' <summary>
        ''' Holds the message of the last failed ValidarProcesso run and is read through UltimoErro.
        ''' Both validators clear it on entry, but ValidarFiltros throws instead of storing a
        ''' message.
        ''' </summary>
        Protected _ultimoErro As String = String.Empty
        ''' <summary>
        ''' Prefix put before every message sent to WorkerProcessamentoNotas, followed by a line
        ''' break. It is only initialised to empty in this class.
        ''' </summary>
        Protected _msgProgresso As String = String.Empty

#End Region

        ''' <summary>
        ''' One parsed template placeholder. It collects the value or values taken from the query
        ''' rows, and those values are later joined with ", " in place of the raw token.
        ''' </summary>
        Public Class VariavelEmail
            ''' <summary>
            ''' Raw token including its brackets, such as "[NFS.Valor!N2]", used as the exact text
            ''' to replace in the subject and body.
            ''' </summary>
            Public Property Variavel As String
            ''' <summary>
            ''' Part before the first "!", such as "NFS.Valor". It is emitted as a bracketed column
            ''' reference in the SELECT list.
            ''' </summary>
            Public Property NomeColunaBanco As String
            ''' <summary>
            ''' Column name with dots turned into underscores, such as "NFS_Valor". It is the alias
            ''' the reader looks values up by.
            ''' </summary>
            Public Property AliasColunaBanco As String
            ''' <summary>
            ''' True when the token contains "!". Only then are ConversaoUtilizada and
            ''' ParametrosAdicionais filled.
            ''' </summary>
            Public Property Converte As Boolean
            Public Property ConversaoUtilizada As String
            ''' <summary>
            ''' Last "!"-separated part. With only two parts, as in "[X.Data!dd/MM/yyyy]", it is the
            ''' same text as ConversaoUtilizada.
            ''' </summary>
            Public Property ParametrosAdicionais As String
            Public Property ValoresConvertidos As New List(Of String)
            ''' <summary>
            ''' When true, every distinct value across all rows is kept. Otherwise only the first
            ''' row's value is used.
            ''' </summary>
            Public Property PrecisaConcatenarTodosRegistros As Boolean
        End Class

#Region "Propriedades de Parametrização"

        ''' <summary>
        ''' Loaded once for the type through RetornarCertificado and shared by every instance. It is
        ''' passed to GerarLayoutNota when the note PDF is drawn.
        ''' </summary>
        Private Shared Property Certificado As System.Security.Cryptography.X509Certificates.X509Certificate = Util.Certificados.RetornarCertificado()
        ''' <summary>
        ''' The option properties below are Overridable and mostly mapped to IEnvioEmail members, so
        ''' callers set them through the interface before validating or processing. TipoFiltro,
        ''' EnviarDanfe, EnviarDanfce, UsaContatoNota and LetraDuplicata have no interface mapping.
        ''' </summary>
        Protected Overridable Property CodEmpresa As Integer Implements IEnvioEmail.CodEmpresa
        Protected Overridable Property Processo As Enumeradores.ProcessoEmailWhatsapp Implements IEnvioEmail.Processo
        Protected Overridable Property Acao As Enumeradores.AcaoTelaEmail Implements IEnvioEmail.Acao
        Protected Overridable Property TipoLayoutBoleto As Enumeradores.TipoBoleto Implements IEnvioEmail.TipoLayoutBoleto
        Protected Overridable Property TipoFiltro As Enumeradores.TipoFiltroEnvioEmail
        Protected Overridable Property ModeloEmail As Models.ModeloEmail Implements IEnvioEmail.ModeloEmail
        Protected Overridable Property ManterArquivos As Boolean Implements IEnvioEmail.ManterArquivos
        Protected Overridable Property EnviarArquivoXml As Boolean Implements IEnvioEmail.EnviarArquivoXml
        Protected Overridable Property EnviarReciboLocacao As Boolean Implements IEnvioEmail.EnviarReciboLocacao
        Protected Overridable Property EnviarDanfe As Boolean
        Protected Overridable Property EnviarDanfce As Boolean
        Protected Overridable Property UsaEmailDadosGerais As Boolean Implements IEnvioEmail.UsaEmailDadosGerais
        Protected Overridable Property UsaEmailEnderecoNota As Boolean Implements IEnvioEmail.UsaEmailEnderecoNota
        Protected Overridable Property UsaEmailCobrancaCliente As Boolean Implements IEnvioEmail.UsaEmailCobrancaCliente
        Protected Overridable Property UsaContatoDadosGerais As Boolean Implements IEnvioEmail.UsaContatoDadosGerais
        Protected Overridable Property UsaContatoNota As Boolean
        Protected Overridable Property UsaContatoCobrancaCliente As Boolean Implements IEnvioEmail.UsaContatoCobrancaCliente
        Protected Overridable Property OpcaoFiltroData As Enumeradores.TipoFiltroData Implements IEnvioEmail.OpcaoFiltroData
        Protected Overridable Property DataInicial As Date Implements IEnvioEmail.DataInicial
        Protected Overridable Property DataFinal As Date Implements IEnvioEmail.DataFinal
        Protected Overridable Property OpcaoFiltroNumeracao As Enumeradores.TipoFiltroNumeracao Implements IEnvioEmail.OpcaoFiltroNumeracao
        ''' <summary>
        ''' A zero NumeroInicial and NumeroFinal mean that no numbering range was given, per the
        ''' checks in ValidarFiltros.
        ''' </summary>
        Protected Overridable Property NumeroInicial As Int64 Implements IEnvioEmail.NumeroInicial
        Protected Overridable Property NumeroFinal As Int64 Implements IEnvioEmail.NumeroFinal
        Protected Overridable Property SerieRps As String Implements IEnvioEmail.SerieRps
        Protected Overridable Property CodCliente As Integer Implements IEnvioEmail.CodCliente
        ''' <summary>
        ''' Receives consultation progress through AtualizarWorkerConsulta.
        ''' </summary>
        Protected Overridable Property WorkerConsulta As System.ComponentModel.BackgroundWorker Implements IEnvioEmail.WorkerConsulta
        ''' <summary>
        ''' Receives per-note generation progress through AtualizarWorkerProcessamentoNotas, and is
        ''' also handed to the boleto generator.
        ''' </summary>
        Protected Overridable Property WorkerProcessamentoNotas As System.ComponentModel.BackgroundWorker Implements IEnvioEmail.WorkerProcessamentoNotas
        Protected Overridable Property LetraDuplicata As String
        Protected Overridable Property ListarDocumentosEnviados As Boolean Implements IEnvioEmail.ListarDocumentosEnviados
        Protected Overridable Property ListarDocumentosCancelados As Boolean Implements IEnvioEmail.ListarDocumentosCancelados
        Protected Overridable Property ListarSomenteComEntradaConfirmada As Boolean Implements IEnvioEmail.ListarSomenteComEntradaConfirmada
        Protected Overridable Property TipoEnvioDoBoleto As Enumeradores.TipoEnvioBoleto Implements IEnvioEmail.TipoEnvioDoBoleto

#End Region

#Region "Métodos"

        ''' <summary>
        ''' Each filter builder appends SQL condition fragments to the shared list. ByRef also lets
        ''' an override replace the list itself.
        ''' </summary>
        Protected MustOverride Sub ObterFiltroSQLEmpresa(ByRef filtroSql As List(Of String)) Implements IEnvioEmail.ObterFiltroSQLEmpresa
        Protected MustOverride Sub ObterFiltroSQLData(ByRef filtroSql As List(Of String)) Implements IEnvioEmail.ObterFiltroSQLData
        Protected MustOverride Sub ObterFiltroSQLCliente(ByRef filtroSql As List(Of String)) Implements IEnvioEmail.ObterFiltroSQLCliente
        Protected MustOverride Sub ObterFiltroSQLListarDocumentosEnviados(ByRef filtroSql As List(Of String)) Implements IEnvioEmail.ObterFiltroSQLListarDocumentosEnviados
        ''' <summary>
        ''' Combines the fragments into the final filter text used by the derived query.
        ''' </summary>
        Protected MustOverride Function ObterFiltroSQL() As String Implements IEnvioEmail.ObterFiltroSQL
        Protected MustOverride Sub ObterFiltroSQLListarDocumentosCancelados(ByRef filtroSql As List(Of String)) Implements IEnvioEmail.ObterFiltroSQLListarDocumentosCancelados
        ''' <summary>
        ''' Works on the rows the user marked. ValidarProcesso checks that at least one is selected.
        ''' </summary>
        Protected MustOverride Sub ProcessarDocumentosSelecionados(listaEnvioEmails As List(Of InfoEnvioEmail)) Implements IEnvioEmail.ProcessarDocumentosSelecionados
        Protected MustOverride Function FiltrarDocumentos() As List(Of InfoEnvioEmail) Implements IEnvioEmail.FiltrarDocumentos

        ''' <summary>
        ''' Adds a condition on Cli.EnvioBoleto equal to the enum's integer value, so the query must
        ''' expose alias Cli and store values matching that numbering. Ambos adds nothing and leaves
        ''' the column unrestricted.
        ''' </summary>
        Protected Sub ObterFiltroSQLTipoEnvioBoleto(ByRef filtroSql As List(Of String))

            If TipoEnvioDoBoleto = Enumeradores.TipoEnvioBoleto.Ambos Then Return

            filtroSql.Add($" Cli.EnvioBoleto = {CInt(TipoEnvioDoBoleto)} ")

        End Sub

        Protected Function RetornarEmailsCliente(nota As Models.NotaDadosRelatorio) As String Implements IEnvioEmail.RetornarEmailsCliente

            Dim listaEnderecos As New List(Of String)

            If UsaEmailDadosGerais AndAlso Not String.IsNullOrWhiteSpace(nota.ClienteEmailDadosGerais) Then
                listaEnderecos.Add(nota.ClienteEmailDadosGerais.Trim)
            End If

            If UsaEmailEnderecoNota AndAlso Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                listaEnderecos.Add(nota.ClienteEmailNotaDigital.Trim)
            End If

            If UsaEmailCobrancaCliente AndAlso Not String.IsNullOrWhiteSpace(nota.ClienteEmailCobranca) Then
                listaEnderecos.Add(nota.ClienteEmailCobranca.Trim)
            End If

            Return String.Join(";", listaEnderecos.Distinct())

        End Function

        ''' <summary>
        ''' Builds a ";"-joined list of phone numbers from up to three sources. The general and
        ''' billing numbers are read from the clientes table with one lookup each per call, while
        ''' the note number comes from the note itself. Each number has parentheses, hyphens and
        ''' spaces removed before removerCaracteresEspeciais runs, so "(11) 98765-4321" becomes
        ''' "11987654321".
        ''' </summary>
        Protected Function RetornarContatosCliente(nota As Models.NotaDadosRelatorio) As String Implements IEnvioEmail.RetornarContatosCliente

            Dim listaTelefones As New List(Of String)

            If UsaContatoDadosGerais Then
                ' The lookup result is converted with ToString before cleaning. An empty result
                ' after cleaning is not added.
                Dim telefone = Util.Funcoes.removerCaracteresEspeciais(Util.Funcoes.pesquisa("celular", "clientes", $"CodCliente = '{nota.ClienteCodigo}'").ToString.Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).Trim)

                If Not String.IsNullOrWhiteSpace(telefone) Then listaTelefones.Add(telefone)
            End If

            ' The note phone is checked for blank before cleaning, and again after, because
            ' cleaning can reduce it to nothing.
            If UsaContatoNota AndAlso Not String.IsNullOrWhiteSpace(nota.NotaTelefone) Then
                Dim telefoneNota = Util.Funcoes.removerCaracteresEspeciais(nota.NotaTelefone.Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).Trim)

                If Not String.IsNullOrWhiteSpace(telefoneNota) Then listaTelefones.Add(telefoneNota)
            End If

            If UsaContatoCobrancaCliente Then
                Dim telefoneCobranca = Util.Funcoes.removerCaracteresEspeciais(Util.Funcoes.pesquisa("CelularCobrança", "clientes", $"CodCliente = '{nota.ClienteCodigo}'").ToString.Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).Trim)

                If Not String.IsNullOrWhiteSpace(telefoneCobranca) Then listaTelefones.Add(telefoneCobranca)
            End If

            ' Duplicates across sources collapse, so the same cell phone in general and billing
            ' data appears once.
            Return String.Join(";", listaTelefones.Distinct())

        End Function

        ''' <summary>
        ''' True only when XML sending is on and either XML text exists. GerarArquivoXML checks the
        ''' same pair, so the two agree on whether a file is produced.
        ''' </summary>
        Protected Function ProcessarXMlNFSe(nota As Models.NotaDadosRelatorio) As Boolean Implements IEnvioEmail.ProcessarXMlNFSe

            Return EnviarArquivoXml AndAlso (Not String.IsNullOrWhiteSpace(nota.XmlNfsePrefZip) OrElse Not String.IsNullOrWhiteSpace(nota.XmlNfse))

        End Function

        ''' <summary>
        ''' The note PDF applies only to the NFS-e and grouped processes. When the configurator asks
        ''' for link-only NFS-e, the PDF is dropped only for the plain EnviarEmail action, while
        ''' print, save and send-and-print still produce it.
        ''' </summary>
        Protected Function ProcessarEspelhoNFSe(nota As Models.NotaDadosRelatorio) As Boolean Implements IEnvioEmail.ProcessarEspelhoNFSe

            Return New Enumeradores.ProcessoEmailWhatsapp() {Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe, Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados}.Contains(Processo) AndAlso
                    (Not Util.Funcoes.dadosConfigurador.EnviarSomenteLinkNfse OrElse Not Acao = Enumeradores.AcaoTelaEmail.EnviarEmail)

        End Function

        ''' <summary>
        ''' A grouped receivables sheet, when given, replaces the note's own Planilha in the
        ''' existence check. Layout NaoProcessar disables boletos before any lookup is made.
        ''' </summary>
        Protected Function ProcessarBoleto(nota As Models.NotaDadosRelatorio, Optional ByVal planilhaCRAgrupada As String = "") As Boolean Implements IEnvioEmail.ProcessarBoleto

            Dim planilhaCr = If(Not String.IsNullOrWhiteSpace(planilhaCRAgrupada), planilhaCRAgrupada, nota.Planilha)

            Return Not TipoLayoutBoleto = Enumeradores.TipoBoleto.NaoProcessar AndAlso
                    Models.Boleto.VerificaBoletoExistente(nota.EmpresaCodigo, planilhaCr)

        End Function

        ''' <summary>
        ''' The standalone rental receipt process always qualifies. Other processes need the receipt
        ''' option on, a non-zero Locacao and a non-blank receipt number.
        ''' </summary>
        Protected Function ProcessarPDFReciboLocacao(nota As Models.NotaDadosRelatorio) As Boolean Implements IEnvioEmail.ProcessarPDFReciboLocacao

            Return Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso OrElse (EnviarReciboLocacao AndAlso Not nota.Locacao = 0 AndAlso Not String.IsNullOrWhiteSpace(nota.NumeroReciboLocacao))

        End Function

        ''' <summary>
        ''' Throws on the first rule that fails rather than returning False, so callers must catch
        ''' the exception. It reaches True only when every check passes, and it never writes a
        ''' message into _ultimoErro.
        ''' </summary>
        Protected Function ValidarFiltros(enviaWhatsapp As Boolean) As Boolean Implements IEnvioEmail.ValidarFiltros

            _ultimoErro = String.Empty

            If CodEmpresa <= 0 Then
                Throw New Exception($"Uma empresa deve ser selecionada.")
            End If

            ' WhatsApp needs at least one contact source. E-mail needs an address source only for
            ' the two sending actions, so print-only and save actions skip that check.
            If enviaWhatsapp Then

                If Not UsaContatoDadosGerais AndAlso Not UsaContatoNota AndAlso Not UsaContatoCobrancaCliente Then
                    Throw New Exception($"Pelo menos um campo de contato deverá estar selecionado.")
                End If

            Else

                If Acao = Enumeradores.AcaoTelaEmail.EnviarEmail OrElse Acao = Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF Then

                    If Not UsaEmailDadosGerais AndAlso Not UsaEmailEnderecoNota AndAlso Not UsaEmailCobrancaCliente Then
                        Throw New Exception($"Pelo menos um campo de endereço de e-mail deverá estar selecionado.")
                    End If

                End If

            End If

            If DataInicial > DataFinal Then
                Throw New Exception($"A data inicial informada não pode ser maior que data final.")
            End If

            ' A start number with a zero end number is rejected. For example, 10 and 0 fails here,
            ' while 0 and 0 passes and means no range.
            If NumeroInicial > 0 AndAlso NumeroFinal = 0 Then
                Throw New Exception($"A numeração final deve ser informada.")
            End If

            ' Equal values pass, so 5 and 5 selects a single number.
            If NumeroInicial > NumeroFinal Then
                Throw New Exception($"A numeração inicial informada não pode ser maior que a numeração final.")
            End If

            Return True

        End Function

        Protected Function UltimoErro() As String Implements IEnvioEmail.UltimoErro
            Return _ultimoErro
        End Function

        ''' <summary>
        ''' Unlike ValidarFiltros, it catches its own exceptions, stores the message in _ultimoErro
        ''' and returns False. A caller should read UltimoErro after a False result.
        ''' </summary>
        Protected Function ValidarProcesso(listaEnvioEmails As List(Of InfoEnvioEmail), enviaWhatsapp As Boolean) As Boolean Implements IEnvioEmail.ValidarProcesso

            _ultimoErro = String.Empty

            Try

                If listaEnvioEmails Is Nothing Then
                    Throw New Exception($"Nenhum documento listado.")
                End If

                If Not listaEnvioEmails.Exists(Function(x) x.Selecionado) Then
                    Throw New Exception($"Nenhum documento foi selecionado para envio.")
                End If

                ' A template is required only when something will be sent, meaning an e-mail
                ' action or WhatsApp. Printing and saving need none.
                If {Enumeradores.AcaoTelaEmail.EnviarEmail, Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF}.Contains(Acao) OrElse enviaWhatsapp Then

                    If ModeloEmail Is Nothing Then
                        Throw New Exception($"Não foi selecionado um modelo.")
                    End If

                    If Not ModeloEmail.Ativo Then
                        Throw New Exception($"O modelo selecionado não está ativo.")
                    End If

                    If Not ModeloEmail.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.Todos) Then
                        If Not Processo.Equals(ModeloEmail.Processo) Then
                            Throw New Exception($"O modelo não corresponde ao processo selecionado.")
                        End If
                    End If

                    If enviaWhatsapp Then

                        ' Repeats the contact-source rule at processing time, since the options
                        ' may have changed after the filter step.
                        If Not {UsaContatoDadosGerais, UsaContatoNota, UsaContatoCobrancaCliente}.Contains(True) Then
                            Throw New Exception($"Para ações de envio de Whatsapp é necessário que seja informado qual campo de contato será utilizado.")
                        End If

                    Else

                        If Not {UsaEmailDadosGerais, UsaEmailEnderecoNota, UsaEmailCobrancaCliente}.Contains(True) Then
                            Throw New Exception($"Para ações de envio de e-mail é necessário que seja informado qual campo de endereço será utilizado.")
                        End If

                    End If

                End If

            Catch ex As Exception
                _ultimoErro = ex.Message
                Return False
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Returns the paths of the generated boleto files, or an empty list when the row is not
        ''' marked to send a boleto. Both generators run with the same note data and their results
        ''' are concatenated in order.
        ''' </summary>
        Protected Function GerarLayoutBoleto(notaSelecionada As InfoEnvioEmail, nota As Models.NotaDadosRelatorio, listaBoletos As List(Of Models.Boleto), Optional ByVal planilhaCRAgrupada As String = "", Optional ByVal caminhoPasta As String = "") As List(Of String) Implements IEnvioEmail.GerarLayoutBoleto

            Dim listaBoletoPDF = New List(Of String)

            If notaSelecionada.EnviarBoleto Then

                ' The standalone receipt and grouped processes identify the document by the note
                ' number. Every other process uses the RPS number.
                Dim numero As String = If(New Enumeradores.ProcessoEmailWhatsapp() {Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso, Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados}.Contains(Processo), nota.NumeroNota, nota.NumeroRPS)
                Dim objBoleto As New Models.Boleto
                ' Passing a grouped receivables sheet switches the generators to per-duplicate
                ' boletos.
                Dim boletoPorDuplicata As Boolean = Not String.IsNullOrWhiteSpace(planilhaCRAgrupada)
                Dim dadosAdicionais As New Models.DadosAdicionais(nota.Locacao,
                                                                  nota.ValorTotalNota,
                                                                  nota.NotaCGCCPF,
                                                                  nota.ClienteInscricaoEstadual,
                                                                  nota.DiscriminacaoServicos,
                                                                  nota.DiscriminacaoServicosSemTributacao,
                                                                  nota.NumeroRPS,
                                                                  nota.SerieRPS,
                                                                  nota.PercentualISS,
                                                                  nota.ValorISS,
                                                                  nota.ValorISSRetido)

                ' The client part of the file name comes from the legal name or the trade name,
                ' depending on the configured naming, after CorrigeNomeArquivo. It is cut to at
                ' most 100 characters, and Left keeps shorter names whole.
                Dim nomeClientePreenchido As String = Left(Util.Funcoes.CorrigeNomeArquivo(If(Util.Funcoes.dadosConfigurador.NomenclaturaDosArquivos.Equals(Enumeradores.NomenclaturaDosArquivos.NumeroNotaRazaoSocialCliente), nota.ClienteRazaoSocial, nota.ClienteNomeFantasia)), 100)
                Dim listaBoletosDevExpress As List(Of String) = objBoleto.GeraImpressaoBoleto(numero, nota.Planilha, nomeClientePreenchido, nota.EmpresaCodigo, dadosAdicionais, TipoLayoutBoleto, listaBoletos, WorkerProcessamentoNotas, notaSelecionada, Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso), boletoPorDuplicata, planilhaCRAgrupada, caminhoPasta)
                Dim listaBoletosInside As List(Of String) = objBoleto.GeraImpressaoBoletoInside(numero, nota.Planilha, nomeClientePreenchido, nota.EmpresaCodigo, TipoLayoutBoleto, listaBoletos, notaSelecionada, boletoPorDuplicata, planilhaCRAgrupada, caminhoPasta)
                listaBoletoPDF.AddRange(listaBoletosDevExpress)
                listaBoletoPDF.AddRange(listaBoletosInside)

            End If

            Return listaBoletoPDF

        End Function

        ''' <summary>
        ''' Returns the receipt PDF path, or an empty string when no receipt applies or generation
        ''' failed. A failure is recorded only as an error message on the selected row.
        ''' </summary>
        Protected Function GerarLayoutReciboPDF(notaSelecionada As InfoEnvioEmail, nota As Models.NotaDadosRelatorio, Optional ByVal caminhoPasta As String = "") As String Implements IEnvioEmail.GerarLayoutReciboPDF

            Dim reciboPDF As String = String.Empty

            If ProcessarPDFReciboLocacao(nota) Then

                AtualizarWorkerProcessamentoNotas($"Gerando arquivo PDF do recibo de locação.{vbCrLf}{vbCrLf}{nota}")

                Try

                    reciboPDF = Relatorios.LayoutReciboLocacao.GerarLayoutReciboLocacao(nota, caminhoPasta)

                Catch ex As Exception
                    notaSelecionada.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Erro, $"Não foi possível gerar o pdf do recibo de locação.{vbCrLf}Mensagem: {ex.Message}")
                End Try

            End If

            Return reciboPDF

        End Function

        ''' <summary>
        ''' Uses the same process and link-only rule as ProcessarEspelhoNFSe. Generation errors
        ''' become an error message on the row that includes the note's NFS-e URL.
        ''' </summary>
        Protected Function GerarEspelhoPDF(notaSelecionada As InfoEnvioEmail, diretorioArquivos As String, nomeArquivo As String, nota As Models.NotaDadosRelatorio, Optional ByRef pdfNfseEspelho As Boolean = False) As String Implements IEnvioEmail.GerarEspelhoPDF

            Dim layoutPDF As String = String.Empty

            ' Link-only NFS-e sending suppresses the PDF only for plain e-mail, as in
            ' ProcessarEspelhoNFSe.
            If New Enumeradores.ProcessoEmailWhatsapp() {Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe, Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados}.Contains(Processo) AndAlso
                (Not Util.Funcoes.dadosConfigurador.EnviarSomenteLinkNfse OrElse Not Acao = Enumeradores.AcaoTelaEmail.EnviarEmail) Then

                AtualizarWorkerProcessamentoNotas($"Gerando arquivo PDF do espelho da nota.{vbCrLf}{vbCrLf}{nota}")

                Try

                    ' With NumeroNota naming, a nomeArquivo of "123" gives "NF 123.pdf". Any other
                    ' naming gives "Nota123.pdf".
                    layoutPDF = IO.Path.Combine(Util.Funcoes.IncluirDelimitadorDiretorio(diretorioArquivos), If(Util.Funcoes.dadosConfigurador.NomenclaturaDosArquivos.Equals(Enumeradores.NomenclaturaDosArquivos.NumeroNota), String.Format("NF {0}.pdf", nomeArquivo), String.Format("Nota{0}.pdf", nomeArquivo)))

                    ' The footer is drawn only for the two printing actions.
                    Dim desenharRodape As Boolean = (Acao = Enumeradores.AcaoTelaEmail.ImprimirArquivoPDF OrElse Acao = Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF)

                    Relatorios.EnvioLayoutNota.GerarLayoutNota(layoutPDF, nota, Certificado, desenharRodape, False, pdfNfseEspelho)

                Catch ex As Exception
                    notaSelecionada.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Erro, $"Não foi possível gerar o pdf da nota.{vbCrLf}Mensagem: {ex.Message}{vbCrLf}URL: {nota.UrlNFSe}")
                End Try

            End If

            Return layoutPDF

        End Function

        ''' <summary>
        ''' Generates the report when the configurator sends it on every billing, or on batch
        ''' billing only and the note's Operacao contains "FATLOTE" in any letter case. The
        ''' configured report must also pass EnviaRelatorioDevExpress. It returns the path, or an
        ''' empty string when skipped.
        ''' </summary>
        Protected Function GerarRelatorioGestaoRisco(diretorioGravacao As String, nota As Models.NotaDadosRelatorio, notaSelecionada As InfoEnvioEmail) As String Implements IEnvioEmail.GerarRelatorioGestaoRisco

            Dim arquivoGestaoRisco As String = String.Empty

            If (Util.Funcoes.dadosConfigurador.FormaEnvioRelatorioGR = Enumeradores.FormaEnvioRelatorioGR.EnviarSomenteEmFaturamentoEmLote AndAlso nota.Operacao.ToUpper.Contains("FATLOTE")) OrElse Util.Funcoes.dadosConfigurador.FormaEnvioRelatorioGR = Enumeradores.FormaEnvioRelatorioGR.EnviarEmTodosFaturamento Then
                If Util.Funcoes.EnviaRelatorioDevExpress(Util.Funcoes.dadosConfigurador.RelatorioGestaoRisco) Then
                    ' The path is built by concatenation, so it relies on
                    ' IncluirDelimitadorDiretorio returning the folder with its trailing
                    ' separator. For example, RPS 450 yields "RelatorioGestaoRisco_450.pdf".
                    arquivoGestaoRisco = $"{Util.Funcoes.IncluirDelimitadorDiretorio(diretorioGravacao)}RelatorioGestaoRisco_{nota.NumeroRPS}.pdf"
                    AtualizarWorkerProcessamentoNotas($"Gerando arquivo PDF do relatório de gestão de risco.{vbCrLf}{vbCrLf}{nota}")
                    Try
                        Relatorios.ExportarLayoutDevexpress.ExportarGestaoRisco(arquivoGestaoRisco, nota)
                    Catch ex As Exception
                        notaSelecionada.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Erro, $"Não foi possível gerar o relatório de gestão de risco.{vbCrLf}Mensagem: {ex.Message}")
                    End Try
                End If
            End If

            Return arquivoGestaoRisco

        End Function

        ''' <summary>
        ''' Walks NumeroOS and PlanilhaOS by the same index, so the two lists must stay aligned.
        ''' Entries with a blank sheet are skipped. For OS 10 and 11 with sheets, two files are
        ''' written and only the path of the last one, "RelatorioCriticaOS_11.pdf", is returned.
        ''' </summary>
        Protected Function GerarRelatorioCriticaOS(diretorioGravacao As String, nota As Models.NotaDadosRelatorio, notaSelecionada As InfoEnvioEmail) As String Implements IEnvioEmail.GerarRelatorioCriticaOS

            Dim arquivoCriticaOS As String = String.Empty

            If Util.Funcoes.EnviaRelatorioDevExpress(Util.Funcoes.dadosConfigurador.RelatorioCriticaOS) _
                AndAlso Not nota.NumeroOS.Count.Equals(0) Then
                ' A single try wraps the whole loop, so the first export error stops the remaining
                ' OS entries and adds one error message.
                Try
                    For indice = 0 To nota.NumeroOS.Count - 1
                        If Not String.IsNullOrWhiteSpace(nota.PlanilhaOS(indice)) Then
                            AtualizarWorkerProcessamentoNotas($"Gerando arquivo PDF referente a Crítica da OS.{vbCrLf}{vbCrLf}OS: {nota.NumeroOS(indice)}")
                            arquivoCriticaOS = $"{Util.Funcoes.IncluirDelimitadorDiretorio(diretorioGravacao)}RelatorioCriticaOS_{nota.NumeroOS(indice)}.pdf"
                            Relatorios.ExportarLayoutDevexpress.ExportarCriticaOS(arquivoCriticaOS, nota.PlanilhaOS(indice))
                        End If
                    Next
                Catch ex As Exception
                    notaSelecionada.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Erro, $"Não foi possível gerar o PDF referente a Crítica da OS.{vbCrLf}Mensagem: {ex.Message}")
                End Try
            End If

            Return arquivoCriticaOS

        End Function

        ''' <summary>
        ''' Writes the XML to "XML{nomeArquivo}.xml", preferring XmlNfsePrefZip over XmlNfse.
        ''' Nothing here catches errors, so a write failure reaches the caller. An existing file of
        ''' the same name is overwritten.
        ''' </summary>
        Protected Function GerarArquivoXML(diretorioArquivos As String, nomeArquivo As String, nota As Models.NotaDadosRelatorio) As String Implements IEnvioEmail.GerarArquivoXML

            Dim arquivoXML As String = String.Empty

            If EnviarArquivoXml Then
                If Not String.IsNullOrWhiteSpace(nota.XmlNfsePrefZip) OrElse Not String.IsNullOrWhiteSpace(nota.XmlNfse) Then
                    AtualizarWorkerProcessamentoNotas($"Gerando arquivo XML.{vbCrLf}{vbCrLf}{nota}")
                    arquivoXML = IO.Path.Combine(Util.Funcoes.IncluirDelimitadorDiretorio(diretorioArquivos), $"XML{nomeArquivo}.xml")
                    Dim xmlNfse As String = If(Not String.IsNullOrWhiteSpace(nota.XmlNfsePrefZip),
                                               nota.XmlNfsePrefZip,
                                               nota.XmlNfse)
                    IO.File.WriteAllText(arquivoXML, xmlNfse)
                End If
            End If

            Return arquivoXML

        End Function

        ''' <summary>
        ''' Removes every bracket, HTML-decodes the rest and splits on "!". For example,
        ''' "[CR.Vencimento!dd/MM/yyyy]" gives "CR.Vencimento" and "dd/MM/yyyy". Decoding lets
        ''' tokens typed into an HTML body carry entities such as "&amp;amp;".
        ''' </summary>
        Protected Function SepararNomeEFormatacao(nomeVariavel As String) As String() Implements IEnvioEmail.SepararNomeEFormatacao
            Return HttpUtility.HtmlDecode(nomeVariavel.Replace("[", "").Replace("]", "")).Split("!"c)
        End Function

        ''' <summary>
        ''' Finds every "[...]" token in the subject and body with a lazy match and keeps each
        ''' distinct token once, brackets included. The line break between subject and body stops a
        ''' bracket at the end of one from pairing with text in the other, because "." does not
        ''' match a newline.
        ''' </summary>
        Protected Function ObtemListaVariaveisModeloEmail(ByRef itemEnvioEmail As InfoEnvioEmail) As List(Of String)

            Dim retorno As New List(Of String)

            For Each itemVariavel As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches((itemEnvioEmail.AssuntoEmail & vbCrLf & itemEnvioEmail.MensagemEmail), "\[(.*?)\]")
                retorno.Add(itemVariavel.Value)
            Next

            retorno = retorno.Distinct.ToList

            Return retorno

        End Function

        ''' <summary>
        ''' Replaces the template placeholders in the row's subject and body. Tokens containing
        ''' "Outros" are computed specially, [LINKNFSE] becomes NFS-e links, and the rest become
        ''' columns put into the "[COLUNAS]" slot of sql, which must contain that slot. It changes
        ''' the caller's listaVariaveis and can drop entries from notasServico.
        ''' </summary>
        Protected Sub ConverteValorVariaveis(sql As String, notasServico As List(Of ServiceNFSe.Models.NotaDadosRelatorio), listaVariaveis As List(Of String), ByRef itemEnvioEmail As InfoEnvioEmail)

            If listaVariaveis.Count > 0 Then

                Dim listaVariaveisEmail As New List(Of VariavelEmail)

                'Declarando as variáveis solicitadas
                Dim listaVariaveisEspeciais = listaVariaveis.FindAll(Function(x) x.Contains("Outros"))
                ' A copy of sql is kept before "[COLUNAS]" is filled, so the installment list can
                ' put its own columns into the same query text.
                Dim variaveisOutros As String = String.Empty
                ' Special tokens are removed from the column list so they never reach the SELECT.
                listaVariaveis.RemoveAll(Function(x) x.Contains("Outros"))
                variaveisOutros = sql

                'Gerando os links se a variável estiver na mensagem
                If itemEnvioEmail.MensagemEmail.Contains("[LINKNFSE]") Then

                    ' Without RPS-based e-mail, notes lacking an NFS-e number are dropped from the
                    ' caller's list. This also affects the later link tokens that use
                    ' notasServico.
                    If Not Util.Funcoes.dadosConfigurador.EmailRps Then
                        notasServico.RemoveAll(Function(x) String.IsNullOrWhiteSpace(x.NumeroNFSe))
                    End If

                    Dim urlsNFSe As New List(Of String)

                    For Each nota As Models.NotaDadosRelatorio In notasServico
                        ' Notes whose URL comes back blank get no link.
                        Dim urlNFSE = Util.Funcoes.RetornaUrlNfse(nota.NumeroNFSe, nota.CodigoVerificacao, nota.NumeroRPS, nota.SerieRPS, nota.UrlNFSe, "")

                        If Not String.IsNullOrWhiteSpace(urlNFSE) Then
                            ' The link text shows the RPS number when RPS-based e-mail is on, and
                            ' the NFS-e number otherwise. For example, NFS-e 987 becomes "<a
                            ' href=...>NFS-e: 987</a>" followed by a line break.
                            urlNFSE = $"<a href=""{urlNFSE}"">NFS-e: {If(Util.Funcoes.dadosConfigurador.EmailRps, nota.NumeroRPS, nota.NumeroNFSe)}</a>{vbCrLf}"
                            urlsNFSe.Add(urlNFSE)
                        End If
                    Next

                    ' Only the body is searched for this token. Each link already ends in a line
                    ' break and the join adds another, so consecutive links are separated by two.
                    itemEnvioEmail.MensagemEmail = itemEnvioEmail.MensagemEmail.Replace("[LINKNFSE]", String.Join(vbCrLf, urlsNFSe))
                    listaVariaveis.RemoveAll(Function(x) x.Equals("[LINKNFSE]"))

                End If

                ' The query runs only when column tokens remain after the special ones and the
                ' link token are taken out.
                If listaVariaveis.Count > 0 Then

                    ' Every query starts with DISTINCT and the payment-form description aliased
                    ' FP_FormaPagto, so the SQL must join alias FP. The payment conversions read
                    ' this column.
                    Dim colunas As String = "DISTINCT FP.FormaPagto AS FP_FormaPagto, "

                    listaVariaveis.ForEach(Sub(variavel)
                                               Dim variavelSplit = SepararNomeEFormatacao(variavel)

                                               ' Concatenation mode is chosen only in the grouped
                                               ' process, and only for column names containing
                                               ' "RPS.", "NFS." or "OS.", where one message covers
                                               ' several notes.
                                               Dim classeVariavel As New VariavelEmail With {
                                                   .Variavel = variavel,
                                                   .NomeColunaBanco = variavelSplit.First,
                                                   .AliasColunaBanco = variavelSplit.First.Replace(".", "_"),
                                                   .Converte = variavel.Contains("!"),
                                                   .ConversaoUtilizada = If(.Converte, variavelSplit(1), String.Empty),
                                                   .ParametrosAdicionais = If(.Converte, variavelSplit.Last, String.Empty),
                                                   .PrecisaConcatenarTodosRegistros = (.NomeColunaBanco.ToUpper.Contains("RPS.") OrElse .NomeColunaBanco.ToUpper.Contains("NFS.") OrElse .NomeColunaBanco.ToUpper.Contains("OS.")) AndAlso
                                                                                      Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados)
                                               }

                                               ' For "NFS.Valor" this appends "[NFS].[Valor] AS
                                               ' [NFS_Valor], ".
                                               colunas &= $"{DelimitarIdentificador(classeVariavel.NomeColunaBanco)} AS {DelimitarIdentificador(classeVariavel.AliasColunaBanco)}, "
                                               listaVariaveisEmail.Add(classeVariavel)
                                           End Sub)

                    ' Trim strips commas and spaces from both ends, which removes the trailing ",
                    ' " left by the last column.
                    colunas = colunas.Trim(","c, " "c)
                    sql = sql.Replace("[COLUNAS]", colunas)

                    ' Runs on Util.Funcoes.strConn1. Nothing here opens that connection, so it
                    ' must already be open.
                    Using consulta = New SqlClient.SqlCommand(sql, Util.Funcoes.strConn1)
                        Using reader = consulta.ExecuteReader()

                        If reader.HasRows Then

                            While reader.Read

                                For Each itemLista In listaVariaveisEmail

                                    ' A NULL column arrives as DBNull. Its type code is
                                    ' TypeCode.DBNull and its text is empty.
                                    Dim valorAntigo As Object = reader(itemLista.AliasColunaBanco)
                                    Dim typeCode As TypeCode = Type.GetTypeCode(valorAntigo.GetType())
                                    Dim valorNovo As String = valorAntigo.ToString
                                    Dim valorFormatado As String = String.Empty

                                    ' With a conversion, only DateTime, Decimal and Single values
                                    ' are formatted. For any other type code, including DBNull,
                                    ' the formatted value stays empty.
                                    If itemLista.Converte Then

                                        Select Case typeCode

                                            Case TypeCode.DateTime

                                                valorFormatado = RetornaDataFormatada(CDate(valorNovo), itemLista)

                                            Case TypeCode.Decimal, TypeCode.Single

                                                ' Payment-form tokens use cod, desc or codDesc. For
                                                ' example, code 3 with description "Boleto" gives
                                                ' "3", "Boleto" or "3-Boleto". Any other conversion
                                                ' name leaves the value empty.
                                                If itemLista.Variavel.Contains("FormaPgto") OrElse itemLista.Variavel.Contains("FormaPagamento") OrElse itemLista.Variavel.Contains("FormaPagamentoPadrãoOS") Then

                                                    Dim descricaoFormaPagamento As String = reader("FP_FormaPagto").ToString

                                                    Select Case itemLista.ConversaoUtilizada

                                                        Case "cod"
                                                            valorFormatado = valorNovo
                                                        Case "desc"
                                                            valorFormatado = descricaoFormaPagamento
                                                        Case "codDesc"
                                                            valorFormatado = $"{valorNovo}-{descricaoFormaPagamento}"

                                                    End Select

                                                Else

                                                    ' Other numeric tokens use ConversaoUtilizada as a
                                                    ' .NET format string, such as "N2", applied with
                                                    ' Util.Funcoes.CultureInfoBr.
                                                    valorFormatado = CDec(valorNovo).ToString(itemLista.ConversaoUtilizada, Util.Funcoes.CultureInfoBr)

                                                End If

                                        End Select

                                    Else

                                        ' Without a conversion, tokens whose name contains
                                        ' SENHAONLINE are passed through DescriptografaSenha, and
                                        ' those containing CODIGOVERIFICACAO through
                                        ' FormataCodigoVerificacao. Everything else is used as
                                        ' read.
                                        If itemLista.Variavel.ToUpper.Contains("SENHAONLINE") Then
                                            valorFormatado = Util.Funcoes.DescriptografaSenha(valorNovo)
                                        ElseIf itemLista.Variavel.ToUpper.Contains("CODIGOVERIFICACAO") Then
                                            valorFormatado = FormataCodigoVerificacao(valorNovo)
                                        Else
                                            valorFormatado = valorNovo
                                        End If

                                    End If

                                    ' In concatenation mode each new distinct value is appended,
                                    ' so RPS numbers 101 and 102 end up as "101, 102". Otherwise
                                    ' only the first row's value is kept.
                                    If itemLista.PrecisaConcatenarTodosRegistros Then
                                        If Not itemLista.ValoresConvertidos.Contains(valorFormatado) Then
                                            itemLista.ValoresConvertidos.Add(valorFormatado)
                                        End If
                                    Else
                                        If itemLista.ValoresConvertidos.Count = 0 Then
                                            itemLista.ValoresConvertidos.Add(valorFormatado)
                                        End If
                                    End If

                                Next

                            End While

                        End If
                        reader.Close()
                        End Using

                    End Using

                End If

                ' The link generator and the external URL are fetched once for all special tokens,
                ' even when there are none.
                Dim GeraLinks As New GerarLinkIntegraDocs

                Dim strURLIntegraDocs As String = Util.Funcoes.BuscaUrlExternaIntegraService()

                If listaVariaveisEspeciais.Count > 0 Then

                    For Each variavel In listaVariaveisEspeciais

                        Dim variavelSplit = SepararNomeEFormatacao(variavel)

                        ' Special tokens are parsed like column tokens, but their values come from
                        ' the cases below instead of the query.
                        Dim classeVariavel As New VariavelEmail With {
                            .Variavel = variavel,
                            .NomeColunaBanco = variavelSplit.First,
                            .AliasColunaBanco = variavelSplit.First.Replace(".", "_"),
                            .Converte = variavel.Contains("!")
                        }
                        classeVariavel.ConversaoUtilizada = If(classeVariavel.Converte, variavelSplit(1), String.Empty)
                        classeVariavel.ParametrosAdicionais = If(classeVariavel.Converte, variavelSplit.Last, String.Empty)
                        classeVariavel.PrecisaConcatenarTodosRegistros = False

                        With classeVariavel
                            Select Case .NomeColunaBanco
                                ' Uses the current time. For example,
                                ' "[Outros.DataAtual!MM/yyyy!+M]" renders next month's month and
                                ' year.
                                Case "Outros.DataAtual"
                                    .ValoresConvertidos.Add(RetornaDataFormatada(Now, classeVariavel))
                                Case "Outros.vURLNotaServico"
                                    ' Service-note links are added only when RPS-based e-mail is
                                    ' off, an external URL is configured, link-only NFS-e is off
                                    ' and the unit does not set NaoAnexarNota. A missing URL adds
                                    ' an alert. Other refusals leave the value empty, so the token
                                    ' is replaced by nothing.
                                    Dim naoAnexarNota As Object = Util.Funcoes.NZ(CBool(Util.Funcoes.pesquisa("NaoAnexarNota", "unidades", $"codUnidade = {Util.Funcoes.dadosEmpresa.Unidade}")), "")
                                    If Not Util.Funcoes.dadosConfigurador.EmailRps AndAlso
                                        Not String.IsNullOrEmpty(strURLIntegraDocs) AndAlso
                                        Not Util.Funcoes.dadosConfigurador.EnviarSomenteLinkNfse AndAlso
                                        Not naoAnexarNota Then
                                        .ValoresConvertidos.Add(String.Join(vbCrLf, GeraLinks.GeraLinkNFSe(notasServico)))
                                        listaVariaveis.RemoveAll(Function(x) x.Equals("[Outros.vURLNotaServico]"))
                                    ElseIf String.IsNullOrEmpty(strURLIntegraDocs) Then
                                        itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "Não Foi possível enviar o documento em formato digital pois não foi configurado URL Externa")
                                    End If
                                ' Product-note links apply only to the grouped process and are
                                ' built from the row's Planilha.
                                Case "Outros.vURLNotaProduto"
                                    Dim naoAnexarNota As Object = Util.Funcoes.NZ(CBool(Util.Funcoes.pesquisa("NaoAnexarNota", "unidades", $"codUnidade = {Util.Funcoes.dadosEmpresa.Unidade}")), "")
                                    If Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) AndAlso
                                        Not Util.Funcoes.dadosConfigurador.EmailRps AndAlso
                                        Not String.IsNullOrEmpty(strURLIntegraDocs) AndAlso
                                        Not naoAnexarNota Then
                                        .ValoresConvertidos.Add(String.Join(vbCrLf, GeraLinks.GeraLinkNotaProduto(itemEnvioEmail.Planilha, notasServico)))
                                        listaVariaveis.RemoveAll(Function(x) x.Equals("[Outros.vURLNotaProduto]"))
                                    ElseIf String.IsNullOrEmpty(strURLIntegraDocs) Then
                                        itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "Não Foi possível enviar o documento em formato digital pois não foi configurado URL Externa")
                                    End If
                                ' Boleto links do not depend on the process. They need only a
                                ' configured URL and a unit that does not set NaoAnexarBoleto.
                                Case "Outros.vURLBoletos"
                                    Dim naoAnexarBoleto As Object = Util.Funcoes.NZ(CBool(Util.Funcoes.pesquisa("NaoAnexarBoleto", "unidades", $"codUnidade = {Util.Funcoes.dadosEmpresa.Unidade}")), "")
                                    If Not String.IsNullOrEmpty(strURLIntegraDocs) AndAlso
                                        Not naoAnexarBoleto Then
                                        .ValoresConvertidos.Add(String.Join(vbCrLf, GeraLinks.GeraLinkBoleto(notasServico, Processo, TipoLayoutBoleto)))
                                        listaVariaveis.RemoveAll(Function(x) x.Equals("[Outros.vURLBoletos]"))
                                    ElseIf String.IsNullOrEmpty(strURLIntegraDocs) Then
                                        itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "Não Foi possível enviar o documento em formato digital pois não foi configurado URL Externa")
                                    End If
                                ' Runs the query copy kept before column filling, with the CR
                                ' letter, due date and amount columns, and builds an HTML list
                                ' numbered from 1. For example, "<li>Duplicata 1 - R$ 100.00
                                ' Vencimento: dd/MM/yyyy</li>". Format follows the current culture
                                ' for the decimal separator. With no rows the value stays empty.
                                Case "Outros.RelacaoParcelas"
                                    variaveisOutros = variaveisOutros.Replace("[COLUNAS]", "DISTINCT CR.Letra AS CR_Letra, CR.Vencimento AS CR_Vencimento, CR.ValorDuplicata AS CR_ValorDuplicata")
                                    Using consulta = New SqlClient.SqlCommand(variaveisOutros, Util.Funcoes.strConn1)
                                        Dim reader = consulta.ExecuteReader()
                                        Dim tabelaParcelas = $"<ul>"
                                        Dim contadorParcela As Integer = 1
                                        If reader.HasRows Then
                                            While reader.Read

                                                Dim valorFormatado As String = $"Duplicata {contadorParcela} - R$ {Format(reader("CR_ValorDuplicata"), "0.00")} Vencimento: {Format(reader("CR_Vencimento"), "dd/MM/yyyy")}"
                                                tabelaParcelas &= $"<li>{valorFormatado}</li>"
                                                contadorParcela += 1

                                            End While
                                            tabelaParcelas &= "</ul>"
                                            .ValoresConvertidos.Add(String.Join(vbCrLf, tabelaParcelas))
                                            listaVariaveis.RemoveAll(Function(x) x.Equals("[Outros.RelacaoParcelas]"))
                                        End If
                                        reader.Close()

                                    End Using
                            End Select
                        End With

                        ' Adding the special token here lets the final loop replace it the same
                        ' way as the column tokens.
                        listaVariaveisEmail.Add(classeVariavel)

                    Next

                End If

                ' Every collected token is replaced in both subject and body, with its values
                ' joined by ", ". A token that gathered no value is replaced by an empty string.
                For Each classeVariavel In listaVariaveisEmail
                    itemEnvioEmail.AssuntoEmail = itemEnvioEmail.AssuntoEmail.Replace(classeVariavel.Variavel, String.Join(", ", classeVariavel.ValoresConvertidos))
                    itemEnvioEmail.MensagemEmail = itemEnvioEmail.MensagemEmail.Replace(classeVariavel.Variavel, String.Join(", ", classeVariavel.ValoresConvertidos))
                Next

            End If

        End Sub

        Protected MustOverride Sub SubstituirVariaveisModeloEmail(ByRef itemEnvioEmail As InfoEnvioEmail, notasServico As List(Of Models.NotaDadosRelatorio)) Implements IEnvioEmail.SubstituirVariaveisModeloEmail

        ''' <summary>
        ''' Splits on dots, trims each part, doubles any "]" and wraps the part in brackets. For
        ''' example, "CR.Valor" gives "[CR].[Valor]", and "a]b" gives "[a]]b]".
        ''' </summary>
        Private Shared Function DelimitarIdentificador(nome As String) As String
            Return String.Join(".", nome.Split("."c).Select(Function(parte) $"[{parte.Trim().Replace("]", "]]")}]"))
        End Function

        ''' <summary>
        ''' Shifts the date by exactly one month when ParametrosAdicionais contains "M" together
        ''' with "+" or "-", and "+" wins if both appear. A digit such as "+2M" still moves only one
        ''' month. AddMonths clamps the day, so 31 January plus one month lands on the last day of
        ''' February.
        ''' </summary>
        Protected Function RetornaDataFormatada(valorAntigo As Date, variavelEmail As VariavelEmail) As String

            If variavelEmail.ParametrosAdicionais.Contains("+") OrElse variavelEmail.ParametrosAdicionais.Contains("-") Then
                If variavelEmail.ParametrosAdicionais.Contains("M") Then
                    If variavelEmail.ParametrosAdicionais.Contains("+") Then
                        Return valorAntigo.AddMonths(1).ToString(variavelEmail.ConversaoUtilizada, Util.Funcoes.CultureInfoBr)
                    Else
                        Return valorAntigo.AddMonths(-1).ToString(variavelEmail.ConversaoUtilizada, Util.Funcoes.CultureInfoBr)
                    End If
                End If
            End If

            Return valorAntigo.ToString(variavelEmail.ConversaoUtilizada, Util.Funcoes.CultureInfoBr)

        End Function

        ''' <summary>
        ''' Prints only paths ending in lowercase ".pdf". For each file it tries the shell "print"
        ''' verb, then Acrobat Reader with the default printer, then a PrintDocument on the first
        ''' installed printer. Each attempt blocks for about 10 seconds, so three files take at
        ''' least 30. It returns False when there is no PDF.
        ''' </summary>
        Protected Function ImprimirArquivos(arquivos As List(Of String)) As Boolean Implements IEnvioEmail.ImprimirArquivos

            Dim arquivosPDF As List(Of String) = arquivos.FindAll(Function(x) x.EndsWith(".pdf"))

            For Each arquivoPDF In arquivosPDF

                Try

                    Dim proc As New Process()
                    proc.StartInfo = New ProcessStartInfo() With {.FileName = arquivoPDF, .WindowStyle = ProcessWindowStyle.Hidden, .Verb = "print", .CreateNoWindow = True}
                    proc.Start()
                    ' The wait gives the viewer time to spool before the last Acrobat process
                    ' found is killed.
                    Threading.Thread.Sleep(10000)
                    Dim acrobat As Process = Process.GetProcessesByName("Acrobat").LastOrDefault
                    If acrobat IsNot Nothing Then acrobat.Kill()
                    proc.Close()

                Catch ex As Exception

                    Try

                        Dim proc As New Process()
                        Dim printDoc As New Printing.PrinterSettings()

                        ' An empty default printer name is turned into an exception, which moves
                        ' this file on to the last fallback.
                        If String.IsNullOrWhiteSpace(printDoc.PrinterName) Then
                            Throw New Exception
                        End If

                        proc.StartInfo = New ProcessStartInfo("AcroRd32.exe", $"/t /h ""{arquivoPDF}"" ""{printDoc.PrinterName}""") With {.WindowStyle = ProcessWindowStyle.Hidden, .UseShellExecute = True, .CreateNoWindow = True}
                        proc.Start()
                        proc.WaitForInputIdle()
                        Threading.Thread.Sleep(10000)
                        Dim AcroRd32 As Process = Process.GetProcessesByName("AcroRd32").LastOrDefault
                        If AcroRd32 IsNot Nothing Then AcroRd32.Kill()
                        proc.Close()

                    Catch ex1 As Exception

                        Try

                            Dim printDoc As New Printing.PrintDocument()
                            printDoc.PrinterSettings.PrinterName = Printing.PrinterSettings.InstalledPrinters.Item(0)
                            printDoc.PrinterSettings.PrintFileName = arquivoPDF
                            printDoc.Print()
                            Dim acrobat As Process = Process.GetProcessesByName("Acrobat").LastOrDefault
                            If acrobat IsNot Nothing Then acrobat.Kill()
                            Threading.Thread.Sleep(10000)

                        Catch ex2 As Exception
                            ' When all three attempts fail for one file, the method returns False
                            ' at once and the remaining files are not printed.
                            Return False
                        End Try

                    End Try

                End Try

            Next

            Return arquivosPDF.Count > 0

        End Function

        Protected Sub AtualizarWorkerConsulta(mensagem As String)
            Util.Funcoes.AtualizarStatusWorker(WorkerConsulta, mensagem)
        End Sub

        ''' <summary>
        ''' Every message is prefixed with _msgProgresso and a line break before it reaches the
        ''' worker.
        ''' </summary>
        Protected Sub AtualizarWorkerProcessamentoNotas(mensagem As String)
            Util.Funcoes.AtualizarStatusWorker(WorkerProcessamentoNotas, $"{_msgProgresso}{vbCrLf}{mensagem}")
        End Sub

        ''' <summary>
        ''' Builds the closing message. An unfinished process always gets the retry text, and
        ''' WhatsApp sends ignore the action. For EnviarEmailImprimirArquivoPDF with the mail server
        ''' on and nothing printed, the result is "O e-mail será enviado através do
        ''' ServiceMailServer, porém os arquivos não foram adicionados na fila de impressão." An
        ''' action not listed yields an empty string.
        ''' </summary>
        Protected Function RetornaMensagemFinalizacaoProcesso(acao As Enumeradores.AcaoTelaEmail, processoFinalizado As Boolean, documentosImpressos As Boolean, Optional enviaWhats As Boolean = False) As String Implements IEnvioEmail.RetornaMensagemFinalizacaoProcesso
            Dim mensagem As String = String.Empty
            If processoFinalizado Then
                If enviaWhats Then
                    mensagem = $"Arquivos foram enviados pelo whatsapp."
                Else
                    Select Case acao
                        Case Enumeradores.AcaoTelaEmail.EnviarEmail, Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF
                            mensagem = If(Util.Funcoes.dadosConfigurador.UsaServidorEmail, "O e-mail será enviado através do ServiceMailServer", "O e-mail foi enviado com sucesso")
                            If acao.Equals(Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF) Then
                                mensagem &= If(documentosImpressos, " e os arquivos foram adicionados na fila de impressão.", ", porém os arquivos não foram adicionados na fila de impressão.")
                            Else
                                mensagem &= "."
                            End If
                        Case Enumeradores.AcaoTelaEmail.ImprimirArquivoPDF
                            mensagem = If(documentosImpressos, "Arquivos adicionados na fila de impressão.", "Os Arquivos não foram adicionados na fila de impressão.")
                        Case Enumeradores.AcaoTelaEmail.SalvarArquivos
                            mensagem = "Arquivos salvos no diretório PDF."
                    End Select
                End If
            Else
                mensagem = $"O processo não foi finalizado, verique as configurações e envie novamente."
            End If

            Return mensagem
        End Function

        ''' <summary>
        ''' Cuts the code to its first 8 characters only for the DSF and DSF_NEW providers with the
        ''' company city exactly "CAMPINAS". For example, "ABCD1234EFGH" becomes "ABCD1234". Every
        ''' other case returns the code unchanged.
        ''' </summary>
        Protected Function FormataCodigoVerificacao(codigoVerificacao As String) As String Implements IEnvioEmail.FormataCodigoVerificacao

            Select Case Util.Funcoes.vPrestadora

                Case Enumeradores.Prestadora.DSF,
                    Enumeradores.Prestadora.DSF_NEW

                    Select Case Util.Funcoes.dadosEmpresa.Cidade

                        Case "CAMPINAS"

                            Return Left(codigoVerificacao, 8)

                    End Select

            End Select

            Return codigoVerificacao

        End Function

        ''' <summary>
        ''' Keyed by each enum's integer value for binding to a UI list. The number prefix in each
        ''' label is a literal and does not come from the enum.
        ''' </summary>
        Public Shared Function ObterProcessosEmail() As Dictionary(Of Integer, String)

            Dim retorno As New Dictionary(Of Integer, String)
            retorno.Add(Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe, $"{1} - Envio NFS-e")
            retorno.Add(Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso, $"{2} - Envio Recibo de Locação Avulso")
            retorno.Add(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados, $"{3} - Envio Documentos Agrupados")
            Return retorno

        End Function

        Public Shared Function ObterAcoesTelaEmail() As Dictionary(Of Integer, String)

            Dim retorno As New Dictionary(Of Integer, String)
            retorno.Add(Enumeradores.AcaoTelaEmail.EnviarEmail, $"{1} - Enviar E-mail")
            retorno.Add(Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF, $"{2} - Enviar E-mail e Imprimir Arquivos")
            retorno.Add(Enumeradores.AcaoTelaEmail.ImprimirArquivoPDF, $"{3} - Imprimir Arquivos PDF")
            retorno.Add(Enumeradores.AcaoTelaEmail.SalvarArquivos, $"{4} - Salvar Arquivos")
            Return retorno

        End Function

        ''' <summary>
        ''' Labels are numbered 0 to 7 in the listed order. The dictionary keys remain the enum
        ''' values themselves.
        ''' </summary>
        Public Shared Function ObterTiposBoleto() As Dictionary(Of Integer, String)

            Dim retorno As New Dictionary(Of Integer, String)
            retorno.Add(Enumeradores.TipoBoleto.NaoProcessar, $"{0} - Não Processar")
            retorno.Add(Enumeradores.TipoBoleto.Individual, $"{1} - Individual")
            retorno.Add(Enumeradores.TipoBoleto.Carne, $"{2} - Carnê")
            retorno.Add(Enumeradores.TipoBoleto.Envelope, $"{3} - Envelope")
            retorno.Add(Enumeradores.TipoBoleto.Fatura, $"{4} - Fatura")
            retorno.Add(Enumeradores.TipoBoleto.Fatura2, $"{5} - Fatura 2")
            retorno.Add(Enumeradores.TipoBoleto.Publicidade, $"{6} - Publicidade")
            retorno.Add(Enumeradores.TipoBoleto.Aceite, $"{7} - Aceite")
            Return retorno

        End Function

        Public Shared Function ObterOpcoesFiltroData(processo As Enumeradores.ProcessoEmailWhatsapp, Optional acao As Enumeradores.AcaoTelaEmail = Nothing) As Dictionary(Of Integer, String)

            If processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe) Then
                Return New Dictionary(Of Integer, String) From {
                        {Enumeradores.TipoFiltroData.DataEmissaoNFSe, "Data Emissão NFS-e"},
                        {Enumeradores.TipoFiltroData.DataEmissaoRPS, "Data Emissão RPS"},
                        {Enumeradores.TipoFiltroData.DataVencimentoDuplicata, "Data Vencimento Duplicata"}}
            ElseIf processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso) Then
                Return New Dictionary(Of Integer, String) From {
                        {Enumeradores.TipoFiltroData.DataEmissaoNotaFiscal, "Data Emissão Nota Fiscal"}}
            ElseIf processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) Then
                Return New Dictionary(Of Integer, String) From {
                        {Enumeradores.TipoFiltroData.DataEmissaoBoleto, "Data Emissão Boleto"},
                        {Enumeradores.TipoFiltroData.DataVencimentoDuplicata, "Data Vencimento Duplicata"}}
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Same per-process pattern as the date options. Only the NFS-e and standalone receipt
        ''' processes offer the rental-receipt number, and any other process returns Nothing.
        ''' </summary>
        Public Shared Function ObterOpcoesFiltroNumeracao(processo As Enumeradores.ProcessoEmailWhatsapp, Optional acao As Enumeradores.AcaoTelaEmail = Nothing) As Dictionary(Of Integer, String)

            If processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe) Then
                Return New Dictionary(Of Integer, String) From {
                        {Enumeradores.TipoFiltroNumeracao.NumeroNFSe, "Número da NFS-e"},
                        {Enumeradores.TipoFiltroNumeracao.NumeroRPS, "Número do RPS"},
                        {Enumeradores.TipoFiltroNumeracao.NumeroLote, "Número do Lote"},
                        {Enumeradores.TipoFiltroNumeracao.NumeroReciboLocacao, "Número do Recibo de Locação"}}
            ElseIf processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso) Then
                Return New Dictionary(Of Integer, String) From {
                        {Enumeradores.TipoFiltroNumeracao.NumeroNota, "Número da Nota"},
                        {Enumeradores.TipoFiltroNumeracao.NumeroReciboLocacao, "Número do Recibo de Locação"}}
            ElseIf processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) Then
                Return New Dictionary(Of Integer, String) From {
                        {Enumeradores.TipoFiltroNumeracao.NumeroDuplicata, "Número da Duplicata"}}
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Ambos is the entry that makes ObterFiltroSQLTipoEnvioBoleto add no condition.
        ''' </summary>
        Public Shared Function ObterOpcoesTipoEnvioEmail() As Dictionary(Of Integer, String)

            Dim retorno As New Dictionary(Of Integer, String)
            retorno.Add(Enumeradores.TipoEnvioBoleto.Ambos, "Ambos")
            retorno.Add(Enumeradores.TipoEnvioBoleto.Email, "Email")
            retorno.Add(Enumeradores.TipoEnvioBoleto.Correio, "Correio")
            retorno.Add(Enumeradores.TipoEnvioBoleto.DDA, "DDA")
            retorno.Add(Enumeradores.TipoEnvioBoleto.WhatsApp, "WhatsApp")
            Return retorno

        End Function

        ''' <summary>
        ''' Derived classes implement this. It receives the company, template, process and action as
        ''' arguments rather than reading the properties.
        ''' </summary>
        Protected MustOverride Sub AtribuirEmailEnviadoManualmente(listaEmails As List(Of InfoEnvioEmail),
                                            codEmpresa As Integer,
                                            modeloEmail As Models.ModeloEmail,
                                            processo As Enumeradores.ProcessoEmailWhatsapp,
                                            acao As Enumeradores.AcaoTelaEmail) Implements IEnvioEmail.AtribuirEmailEnviadoManualmente

#End Region

    End Class

End Namespace
