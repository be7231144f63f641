Imports ServiceNFSe.Controladores.Emails
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes
Imports ServiceNFSe.Models

Namespace Models

    Partial Public Class Boleto

#Region "Construtor"

        ''' <summary>
        ''' Starts every text member at String.Empty, so the layout and callers can concatenate or
        ''' test them without a Nothing check. Members not listed keep their type defaults:
        ''' Vencimento, Emissao and Processamento start at Date.MinValue, CorrespondenteSicoob and
        ''' BancoBanrisul at False, and CodInterno at 0. GeraImpressaoBoleto treats a CodInterno of
        ''' 0 as "no PDF to generate".
        ''' </summary>
        Public Sub New()
            CodigoBanco = String.Empty
            Banco = String.Empty
            NomeBanco = String.Empty
            UsoBanco = String.Empty
            LinhaDigitavel = String.Empty
            CodigoBarras = String.Empty
            NumeroDocumento = String.Empty
            NossoNumero = String.Empty
            Especie = String.Empty
            CodigoCedente = String.Empty
            Cedente = String.Empty
            EnderecoCedente = String.Empty
            LocalPagamento = String.Empty
            CarteiraTipoCobranca = String.Empty
            Aceite = String.Empty
            Mensagem1 = String.Empty
            Mensagem2 = String.Empty
            Mensagem3 = String.Empty
            MensagemProtesto = String.Empty
            MensagemLivre = String.Empty
            Sacado = String.Empty
            CnpjCpfSacado = String.Empty
            EnderecoSacado = String.Empty
            ConvenioCred = String.Empty
            AgenciaItau = String.Empty
            CedenteItau = String.Empty
            Agencia = String.Empty
            Multa = String.Empty
            Mora = String.Empty
            Desconto = String.Empty
            Tarifa = String.Empty
            ValorDocumento = String.Empty
            Duplicata = String.Empty

            DadosNfse = String.Empty
            ChaveCliente = String.Empty

            SacadorAvalista = String.Empty
            SacadorAvalistaEndereco = String.Empty
            FormaPagamento = String.Empty
            LinkBoleto = String.Empty

            ' DadosAdicionais, LogoBanco, PublicidadeBoleto and QRCode start as Nothing, so code
            ' that reads them must cope with a missing object. Among the image members, only
            ' LogoEmpresa gets a value at construction.
            DadosAdicionais = Nothing

            LogoBanco = Nothing
            PublicidadeBoleto = Nothing
            ' Starts with no Pix EMV flag. GeraImpressaoBoleto itself passes the row's PixEmv
            ' column to the layout rather than reading this property.
            pixEmv = False
            QRCode = Nothing
            PixCopiaCola = String.Empty

            TextoNota1 = String.Empty
            TextoNota2 = String.Empty
            TextoNota3 = String.Empty
            TextoNota4 = String.Empty
            TextoNota5 = String.Empty
            TextoNota6 = String.Empty
            TextoNota7 = String.Empty
            TextoNota8 = String.Empty
            TextoNota9 = String.Empty
            TextoNota10 = String.Empty
            MensagemQuitacao = String.Empty
            ' Reads the company logo from the shared configurator when the object is built. Every
            ' new boleto starts with the logo configured at that moment, and a later reassignment
            ' in the configurator does not change boletos already created.
            LogoEmpresa = Funcoes.dadosConfigurador.LogoEmpresa
            FraseReajuste = String.Empty
            CodCliente = String.Empty

            ' The daily late-interest amount is the only monetary member held as Decimal. Zero
            ' means no per-day value has been set yet.
            ValorMoraDia = 0
        End Sub

#End Region

#Region "Variável"

        ''' <summary>
        ''' Backing fields for the properties below. Each property reads and writes its field with
        ''' no validation or conversion, so whatever a caller assigns is exactly what the layout
        ''' receives.
        ''' </summary>
        Private _CodigoBanco As String
        Private _Banco As String
        Private _NomeBanco As String
        Private _UsoBanco As String
        Private _LinhaDigitavel As String
        Private _CodigoBarras As String
        ''' <summary>
        ''' Date fields get no explicit initial value and hold Date.MinValue until set, so rendering
        ''' an unset one shows that default date.
        ''' </summary>
        Private _Vencimento As Date
        Private _Emissao As Date
        Private _Processamento As Date
        Private _NumeroDocumento As String
        Private _NossoNumero As String
        Private _Especie As String
        Private _CodigoCedente As String
        Private _Cedente As String
        Private _EnderecoCedente As String
        Private _LocalPagamento As String
        Private _CarteiraTipoCobranca As String
        Private _Aceite As String
        Private _Mensagem1 As String
        Private _Mensagem2 As String
        Private _Mensagem3 As String
        Private _MensagemProtesto As String
        Private _MensagemLivre As String
        Private _Sacado As String
        Private _CnpjCpfSacado As String
        Private _EnderecoSacado As String
        Private _ConvenioCred As String
        Private _AgenciaItau As String
        Private _CedenteItau As String
        Private _Agencia As String
        ''' <summary>
        ''' Fine, late fee, discount, fee and document value are kept as text rather than numbers.
        ''' Their format is whatever the filling code chooses, and nothing in this class parses or
        ''' checks them.
        ''' </summary>
        Private _Multa As String
        Private _Mora As String
        Private _Desconto As String
        Private _Tarifa As String
        Private _ValorDocumento As String
        Private _Duplicata As String
        ''' <summary>
        ''' Bank-specific switches that the constructor leaves at False.
        ''' </summary>
        Private _CorrespondenteSicoob As Boolean
        Private _BancoBanrisul As Boolean

        Private _DadosNfse As String
        Private _ChaveCliente As String
        Private _SacadorAvalista As String
        Private _SacadorAvalistaEndereco As String
        Private _FormaPagamento As String
        Private _LinkBoleto As String
        ''' <summary>
        ''' The constructor sets this to Nothing; only a caller that assigns DadosAdicionais gives
        ''' it a value.
        ''' </summary>
        Private _DadosAdicionais As DadosAdicionais

        Private _LogoBanco As Image
        Private _PublicidadeBoleto As Image
        Private _pixEmv As Boolean
        Private _QRCode As Image
        Private _PixCopiaCola As String

        ''' <summary>
        ''' Internal identifier of the boleto. GeraImpressaoBoleto builds a PDF only when this is
        ''' non-zero.
        ''' </summary>
        Private _CodInterno As Integer
        Private _TextoNota1 As String
        Private _TextoNota2 As String
        Private _TextoNota3 As String
        Private _TextoNota4 As String
        Private _TextoNota5 As String
        Private _TextoNota6 As String
        Private _TextoNota7 As String
        Private _TextoNota8 As String
        Private _TextoNota9 As String
        Private _TextoNota10 As String
        Private _MensagemQuitacao As String
        Private _LogoEmpresa As Image

        Private _FraseReajuste As String

        Private _CodCliente As String
        ''' <summary>
        ''' Per-day late interest as a Decimal, unlike Mora, which is text.
        ''' </summary>
        Private _ValorMoraDia As Decimal

#End Region

#Region "Propriedade"

        Public Property CodigoBanco As String
            Get
                Return _CodigoBanco
            End Get
            Set(value As String)
                _CodigoBanco = value
            End Set
        End Property

        ''' <summary>
        ''' GeraImpressaoBoleto hands this value to CriarDiretoriosBancos to pick the folder the PDF
        ''' goes to when no other location is given.
        ''' </summary>
        Public Property Banco As String
            Get
                Return _Banco
            End Get
            Set(value As String)
                _Banco = value
            End Set
        End Property

        Public Property NomeBanco As String
            Get
                Return _NomeBanco
            End Get
            Set(value As String)
                _NomeBanco = value
            End Set
        End Property

        Public Property UsoBanco As String
            Get
                Return _UsoBanco
            End Get
            Set(value As String)
                _UsoBanco = value
            End Set
        End Property

        Public Property LinhaDigitavel As String
            Get
                Return _LinhaDigitavel
            End Get
            Set(value As String)
                _LinhaDigitavel = value
            End Set
        End Property

        Public Property CodigoBarras As String
            Get
                Return _CodigoBarras
            End Get
            Set(value As String)
                _CodigoBarras = value
            End Set
        End Property

        Public Property Vencimento As Date
            Get
                Return _Vencimento
            End Get
            Set(value As Date)
                _Vencimento = value
            End Set
        End Property

        Public Property Emissao As Date
            Get
                Return _Emissao
            End Get
            Set(value As Date)
                _Emissao = value
            End Set
        End Property

        Public Property Processamento As Date
            Get
                Return _Processamento
            End Get
            Set(value As Date)
                _Processamento = value
            End Set
        End Property

        Public Property NumeroDocumento As String
            Get
                Return _NumeroDocumento
            End Get
            Set(value As String)
                _NumeroDocumento = value
            End Set
        End Property

        Public Property NossoNumero As String
            Get
                Return _NossoNumero
            End Get
            Set(value As String)
                _NossoNumero = value
            End Set
        End Property

        Public Property Especie As String
            Get
                Return _Especie
            End Get
            Set(value As String)
                _Especie = value
            End Set
        End Property

        Public Property CodigoCedente As String
            Get
                Return _CodigoCedente
            End Get
            Set(value As String)
                _CodigoCedente = value
            End Set
        End Property

        Public Property Cedente As String
            Get
                Return _Cedente
            End Get
            Set(value As String)
                _Cedente = value
            End Set
        End Property

        Public Property EnderecoCedente As String
            Get
                Return _EnderecoCedente
            End Get
            Set(value As String)
                _EnderecoCedente = value
            End Set
        End Property

        Public Property LocalPagamento As String
            Get
                Return _LocalPagamento
            End Get
            Set(value As String)
                _LocalPagamento = value
            End Set
        End Property

        Public Property CarteiraTipoCobranca As String
            Get
                Return _CarteiraTipoCobranca
            End Get
            Set(value As String)
                _CarteiraTipoCobranca = value
            End Set
        End Property

        Public Property Aceite As String
            Get
                Return _Aceite
            End Get
            Set(value As String)
                _Aceite = value
            End Set
        End Property

        Public Property Mensagem1 As String
            Get
                Return _Mensagem1
            End Get
            Set(value As String)
                _Mensagem1 = value
            End Set
        End Property

        Public Property Mensagem2 As String
            Get
                Return _Mensagem2
            End Get
            Set(value As String)
                _Mensagem2 = value
            End Set
        End Property

        Public Property Mensagem3 As String
            Get
                Return _Mensagem3
            End Get
            Set(value As String)
                _Mensagem3 = value
            End Set
        End Property

        Public Property MensagemProtesto As String
            Get
                Return _MensagemProtesto
            End Get
            Set(value As String)
                _MensagemProtesto = value
            End Set
        End Property

        Public Property MensagemLivre As String
            Get
                Return _MensagemLivre
            End Get
            Set(value As String)
                _MensagemLivre = value
            End Set
        End Property

        Public Property Sacado As String
            Get
                Return _Sacado
            End Get
            Set(value As String)
                _Sacado = value
            End Set
        End Property

        Public Property CnpjCpfSacado As String
            Get
                Return _CnpjCpfSacado
            End Get
            Set(value As String)
                _CnpjCpfSacado = value
            End Set
        End Property

        Public Property EnderecoSacado As String
            Get
                Return _EnderecoSacado
            End Get
            Set(value As String)
                _EnderecoSacado = value
            End Set
        End Property

        Public Property ConvenioCred As String
            Get
                Return _ConvenioCred
            End Get
            Set(value As String)
                _ConvenioCred = value
            End Set
        End Property

        Public Property AgenciaItau As String
            Get
                Return _AgenciaItau
            End Get
            Set(value As String)
                _AgenciaItau = value
            End Set
        End Property

        Public Property CedenteItau As String
            Get
                Return _CedenteItau
            End Get
            Set(value As String)
                _CedenteItau = value
            End Set
        End Property

        Public Property Agencia As String
            Get
                Return _Agencia
            End Get
            Set(value As String)
                _Agencia = value
            End Set
        End Property

        Public Property Multa As String
            Get
                Return _Multa
            End Get
            Set(value As String)
                _Multa = value
            End Set
        End Property

        Public Property Mora As String
            Get
                Return _Mora
            End Get
            Set(value As String)
                _Mora = value
            End Set
        End Property

        Public Property Desconto As String
            Get
                Return _Desconto
            End Get
            Set(value As String)
                _Desconto = value
            End Set
        End Property

        Public Property Tarifa As String
            Get
                Return _Tarifa
            End Get
            Set(value As String)
                _Tarifa = value
            End Set
        End Property

        Public Property ValorDocumento As String
            Get
                Return _ValorDocumento
            End Get
            Set(value As String)
                _ValorDocumento = value
            End Set
        End Property

        ''' <summary>
        ''' Becomes the first variable part of the PDF file name built in GeraImpressaoBoleto; for
        ''' example, "123" gives "Boleto123_...".
        ''' </summary>
        Public Property Duplicata As String
            Get
                Return _Duplicata
            End Get
            Set(value As String)
                _Duplicata = value
            End Set
        End Property

        Public Property CorrespondenteSicoob As Boolean
            Get
                Return _CorrespondenteSicoob
            End Get
            Set(value As Boolean)
                _CorrespondenteSicoob = value
            End Set
        End Property

        Public Property BancoBanrisul As Boolean
            Get
                Return _BancoBanrisul
            End Get
            Set(value As Boolean)
                _BancoBanrisul = value
            End Set
        End Property

        Public Property DadosNfse As String
            Get
                Return _DadosNfse
            End Get
            Set(value As String)
                _DadosNfse = value
            End Set
        End Property

        Public Property ChaveCliente As String
            Get
                Return _ChaveCliente
            End Get
            Set(value As String)
                _ChaveCliente = value
            End Set
        End Property

        Public Property SacadorAvalista As String
            Get
                Return _SacadorAvalista
            End Get
            Set(value As String)
                _SacadorAvalista = value
            End Set
        End Property

        Public Property SacadorAvalistaEndereco As String
            Get
                Return _SacadorAvalistaEndereco
            End Get
            Set(value As String)
                _SacadorAvalistaEndereco = value
            End Set
        End Property

        Public Property FormaPagamento As String
            Get
                Return _FormaPagamento
            End Get
            Set(value As String)
                _FormaPagamento = value
            End Set
        End Property

        Public Property LinkBoleto As String
            Get
                Return _LinkBoleto
            End Get
            Set(value As String)
                _LinkBoleto = value
            End Set
        End Property

        Public Property DadosAdicionais As DadosAdicionais
            Get
                Return _DadosAdicionais
            End Get
            Set(value As DadosAdicionais)
                _DadosAdicionais = value
            End Set
        End Property

        Public Property LogoBanco As Image
            Get
                Return _LogoBanco
            End Get
            Set(value As Image)
                _LogoBanco = value
            End Set
        End Property

        Public Property PublicidadeBoleto As Image
            Get
                Return _PublicidadeBoleto
            End Get
            Set(value As Image)
                _PublicidadeBoleto = value
            End Set
        End Property

        ''' <summary>
        ''' Flag for a Pix EMV payload on this boleto. The constructor sets it to False, and
        ''' GeraImpressaoBoleto does not read it, passing the row's PixEmv column to the layout
        ''' instead.
        ''' </summary>
        Public Property pixEmv As Boolean
            Get
                Return _pixEmv
            End Get
            Set(value As Boolean)
                _pixEmv = value
            End Set
        End Property

        Public Property QRCode As Image
            Get
                Return _QRCode
            End Get
            Set(value As Image)
                _QRCode = value
            End Set
        End Property

        Public Property PixCopiaCola As String
            Get
                Return _PixCopiaCola
            End Get
            Set(value As String)
                _PixCopiaCola = value
            End Set
        End Property

        ''' <summary>
        ''' GeraImpressaoBoleto tests this on the boleto returned by ObtemDadosBoleto. When it is
        ''' zero, the boleto is still added to the caller's list, but no PDF path is built or
        ''' generated.
        ''' </summary>
        Public Property CodInterno As Integer
            Get
                Return _CodInterno
            End Get
            Set(value As Integer)
                _CodInterno = value
            End Set
        End Property

        Public Property TextoNota1 As String
            Get
                Return _TextoNota1
            End Get
            Set(value As String)
                _TextoNota1 = value
            End Set
        End Property

        Public Property TextoNota2 As String
            Get
                Return _TextoNota2
            End Get
            Set(value As String)
                _TextoNota2 = value
            End Set
        End Property

        Public Property TextoNota3 As String
            Get
                Return _TextoNota3
            End Get
            Set(value As String)
                _TextoNota3 = value
            End Set
        End Property

        Public Property TextoNota4 As String
            Get
                Return _TextoNota4
            End Get
            Set(value As String)
                _TextoNota4 = value
            End Set
        End Property

        Public Property TextoNota5 As String
            Get
                Return _TextoNota5
            End Get
            Set(value As String)
                _TextoNota5 = value
            End Set
        End Property

        Public Property TextoNota6 As String
            Get
                Return _TextoNota6
            End Get
            Set(value As String)
                _TextoNota6 = value
            End Set
        End Property

        Public Property TextoNota7 As String
            Get
                Return _TextoNota7
            End Get
            Set(value As String)
                _TextoNota7 = value
            End Set
        End Property

        Public Property TextoNota8 As String
            Get
                Return _TextoNota8
            End Get
            Set(value As String)
                _TextoNota8 = value
            End Set
        End Property

        Public Property TextoNota9 As String
            Get
                Return _TextoNota9
            End Get
            Set(value As String)
                _TextoNota9 = value
            End Set
        End Property

        Public Property TextoNota10 As String
            Get
                Return _TextoNota10
            End Get
            Set(value As String)
                _TextoNota10 = value
            End Set
        End Property

        Public Property MensagemQuitacao As String
            Get
                Return _MensagemQuitacao
            End Get
            Set(value As String)
                _MensagemQuitacao = value
            End Set
        End Property

        ''' <summary>
        ''' Starts with the configurator's logo; assigning here replaces it for this boleto only.
        ''' </summary>
        Public Property LogoEmpresa As Image
            Get
                Return _LogoEmpresa
            End Get
            Set(value As Image)
                _LogoEmpresa = value
            End Set
        End Property

        Public Property FraseReajuste As String
            Get
                Return _FraseReajuste
            End Get
            Set(value As String)
                _FraseReajuste = value
            End Set
        End Property

        Public Property CodCliente As String
            Get
                Return _CodCliente
            End Get
            Set(value As String)
                _CodCliente = value
            End Set
        End Property

        Public Property ValorMoraDia As Decimal
            Get
                Return _ValorMoraDia
            End Get
            Set(value As Decimal)
                _ValorMoraDia = value
            End Set
        End Property

#End Region

#Region "Método"

        ''' <summary>
        ''' Builds boleto PDFs from the rows of a query. It picks the grouped or single NFS query
        ''' and reads the rows once. For each distinct CodInterno it checks Nosso Número, payment
        ''' and balance, then fills a Boleto, appends it to listaBoleto and writes the PDF. It
        ''' returns the paths of PDFs that exist on disk afterwards; per-row problems are reported
        ''' only through infoEnvio, and exceptions pass to the caller.
        ''' </summary>
        Public Function GeraImpressaoBoleto(codDuplicata As String, planilhaNFS As String, nomeCliente As String, codigoEmpresa As String, dadosAdicionais As DadosAdicionais, layoutBoleto As Enumeradores.TipoBoleto, listaBoleto As List(Of Boleto), TarefaBackgroundWorker As System.ComponentModel.BackgroundWorker, ByRef infoEnvio As InfoEnvioEmail, Optional reciboLocacaoAvulso As Boolean = False, Optional agrupado As Boolean = False, Optional planilhaAgrupada As String = "", Optional novoLocalArquivo As String = "") As List(Of String)
            ' Collected output. It stays empty when the query returns no rows or every row is
            ' rejected, so an empty result is not by itself an error.
            Dim listaArquivos As New List(Of String)
            Try
                'Variaveis uteis 
                Dim dtlNotas As New DataTable
                ' Query text actually executed. In grouped mode, planilhaNFS is still passed to
                ' RetornaConsultaSql alongside it.
                Dim planilhaConsulta As String
                ' CodInterno values already handled, so a boleto repeated across several rows is
                ' processed only once.
                Dim listaDups As List(Of String)
                'Gerando boletos

                'Executa planilha agrupada
                If agrupado Then
                    ' Grouped mode runs planilhaAgrupada instead of the single NFS query. With
                    ' agrupado False, planilhaAgrupada is ignored.
                    planilhaConsulta = planilhaAgrupada
                Else
                    planilhaConsulta = planilhaNFS
                End If

                'Adiciona os dados na Datatable
                dtlNotas = RetornaConsultaSql(planilhaConsulta, agrupado, planilhaNFS)

                ' Created after the query, so each call starts with no handled CodInterno.
                listaDups = New List(Of String)

                ' With zero rows the loop never runs and an empty list is returned.
                If dtlNotas.Rows.Count > 0 Then
                    ' Rows are visited in the order the query returns them, which is also the
                    ' order of the boletos added to listaBoleto and of the returned paths.
                    For Each drNota As DataRow In dtlNotas.Rows
                        ' Only the first row for a given CodInterno is examined. For example, rows
                        ' with CodInterno 7, 7, 9 process 7 once and 9 once, and the second 7 is
                        ' skipped whatever its other columns hold.
                        If Not listaDups.Contains(drNota("CodInterno").ToString) Then
                            ' Checks run in order: missing Nosso Número, then already paid, then
                            ' no balance. The first that matches sets infoEnvio, and the row
                            ' produces no boleto.
                            If String.IsNullOrWhiteSpace(drNota("NossoNumero").ToString) Then
                                infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
                                ' infoEnvio is overwritten row by row and never cleared by this
                                ' loop on success, so after several rows it holds the message of
                                ' the last row that failed a check.
                                infoEnvio.Mensagem = "O boleto não possui 'Nosso Número'"
                            ElseIf CBool(drNota("Pago")) Then
                                ' CBool on Pago must succeed, so a null in that column throws and
                                ' leaves the method. Rows.Count counts every row, duplicates
                                ' included. With more than one row, a paid parcel is only
                                ' informational and the remaining rows may still produce boletos.
                                If dtlNotas.Rows.Count > 1 Then
                                    infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Informacao
                                    infoEnvio.Mensagem = "Uma ou mais parcelas já foram pagas."
                                Else
                                    ' With a single row there is nothing else to print, so the
                                    ' paid boleto is reported as an error.
                                    infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
                                    infoEnvio.Mensagem = "O boleto já foi pago."
                                End If
                            ElseIf String.IsNullOrWhiteSpace(drNota("Saldo").ToString) OrElse Val(drNota("Saldo")) = 0 Then
                                ' Reached when Saldo is blank or Val of it is zero. For example,
                                ' Saldo 0 stops here, while Saldo 150 goes on to generation.
                                infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
                                infoEnvio.Mensagem = "O boleto não possuí saldo."
                            Else
                                ' The status text differs only in the label before codDuplicata:
                                ' NOTA for an avulso lease receipt, RPS otherwise.
                                If reciboLocacaoAvulso Then
                                    ' Sends the progress text, in red, through the background
                                    ' worker passed in by the caller.
                                    AtualizarStatusWorker(String.Format("AGUARDE, GERANDO O BOLETO...{0}CLIENTE: {1}{0}NOTA: {2}", vbNewLine, nomeCliente, codDuplicata), Drawing.Color.Red, TarefaBackgroundWorker)
                                Else
                                    AtualizarStatusWorker(String.Format("AGUARDE, GERANDO O BOLETO...{0}CLIENTE: {1}{0}RPS: {2}", vbNewLine, nomeCliente, codDuplicata), Drawing.Color.Red, TarefaBackgroundWorker)
                                End If
                                ' codDuplicata is converted with CLng on every row, so a
                                ' non-numeric value throws here. The same number is passed with
                                ' each row, while drNota supplies the row-specific data.
                                Dim bol As Boleto = ObtemDadosBoleto(CLng(codDuplicata), drNota, dadosAdicionais)

                                ' Appended before the CodInterno test, so the caller's list also
                                ' receives boletos for which no PDF is produced.
                                listaBoleto.Add(bol)

                                ' A zero CodInterno skips file naming and PDF generation for this
                                ' boleto.
                                If bol.CodInterno <> 0 Then
                                    ' The name is Boleto, the duplicate, an underscore, the
                                    ' cleaned client name cut to 100 characters, then _E and the
                                    ' company code. For example, duplicate "123", client "ACME"
                                    ' and company "2" give "Boleto123_ACME_E2.pdf" if
                                    ' CorrigeNomeArquivo leaves the name unchanged.
                                    Dim nome = String.Format("Boleto{0}_{1}_E{2}.pdf", bol.Duplicata, Strings.Left(CorrigeNomeArquivo(nomeCliente), 100), codigoEmpresa)
                                    Dim caminhoArquivo As String
                                    ' Paths are built by plain concatenation with no separator
                                    ' added. novoLocalArquivo, and likewise the folder from
                                    ' CriarDiretoriosBancos, must already end with a directory
                                    ' separator.
                                    If Not String.IsNullOrWhiteSpace(novoLocalArquivo) Then
                                        caminhoArquivo = String.Format("{0}{1}", novoLocalArquivo, nome)
                                    Else
                                        ' Without an override, the folder comes from the boleto's
                                        ' Banco value.
                                        caminhoArquivo = String.Format("{0}{1}", CriarDiretoriosBancos(bol.Banco), nome)
                                    End If

                                    ' A new layout instance is created for each boleto.
                                    Dim relBoleto As New Relatorios.LayoutBoleto
                                    ' Passes the row's PixEmv column as text rather than
                                    ' bol.pixEmv. infoEnvio and agrupado are handed to the layout
                                    ' as well.
                                    relBoleto.GerarBoleto(caminhoArquivo, bol, layoutBoleto, infoEnvio, agrupado, drNota("PixEmv").ToString)
                                    ' Only files present after generation are returned. A layout
                                    ' run that writes nothing leaves this boleto out of the result
                                    ' without raising an error here.
                                    If IO.File.Exists(caminhoArquivo) Then
                                        listaArquivos.Add(caminhoArquivo)
                                    End If
                                End If
                            End If
                            ' Marked as handled whether the row was rejected or printed, so later
                            ' rows with the same CodInterno never change infoEnvio or add a second
                            ' boleto.
                            listaDups.Add(drNota("CodInterno").ToString)
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Any failure, including the CLng and CBool conversions or layout errors,
                ' propagates to the caller. The paths gathered so far are then not returned,
                ' although PDFs already written stay on disk.
                Throw ex
            End Try
            ' Paths of the PDFs that exist, in row order.
            Return listaArquivos
        End Function

#End Region

    End Class

End Namespace
