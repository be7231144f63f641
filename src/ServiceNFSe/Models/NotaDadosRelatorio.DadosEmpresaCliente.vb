Imports System.Data.SqlClient
Imports System.Globalization

Namespace Models
Partial Public Class NotaDadosRelatorio

#Region " Dados da Empresa e do Cliente "

    ''' <summary>
    ''' Position of the document in the list it was loaded into, starting at 1. The e-mail and
    ''' WhatsApp screens find the document of a row by it.
    ''' </summary>
    Public Property Sequencia As Integer

    Public Property EmpresaCodigo As String
    Public Property EmpresaRazaoSocial As String
    Public Property EmpresaFantasia As String
    Public Property EmpresaCNPJ As String
    Public Property EmpresaEndereco As String
    Public Property EmpresaEstado As String
    Public Property EmpresaCidade As String
    Public Property EmpresaCEP As String
    Public Property EmpresaBairro As String
    Public Property EmpresaTelefone As String
    Public Property EmpresaUnidade As String
    Public Property EmpresaInscricaoMunicipal As String
    Public Property EmpresaInscricaoEstadual As String
    Public Property EmpresaEmail As String

    ''' <summary>
    ''' These client fields keep the general Clientes address; PreencherDadosNota fills the separate
    ''' NotaFiscal address fields from them whenever the client has no invoice address of its own.
    ''' </summary>
    Public Property ClienteCodigo As String
    Public Property ClienteRazaoSocial As String
    Public Property ClienteNomeFantasia As String
    Public Property ClienteEmailNotaDigital As String
    Public Property ClienteEmailDadosGerais As String
    Public Property ClienteEmailCobranca As String
    Public Property ClienteInscricaoMunicipal As String
    Public Property ClienteInscricaoEstadual As String
    Public Property ClienteEndereco As String
    Public Property ClienteEnderecoNumero As String
    Public Property ClienteComplemento As String
    Public Property ClienteBairro As String
    Public Property ClienteCidade As String
    Public Property ClienteEstado As String
    Public Property ClienteCep As String
    ''' <summary>
    ''' Filled from Cli.ComplementoNF only when Cli.EndereçoNF is filled; otherwise it repeats
    ''' ClienteComplemento.
    ''' </summary>
    Public Property ClienteComplementoNotaFiscal As String
    ''' <summary>
    ''' False only when the client receives the boleto by post (Clientes.EnvioBoleto = 2).
    ''' </summary>
    Public Property ClienteEnviaBoleto As Boolean

    ''' <summary>
    ''' Clientes.NotaPersonalizada as text ("True"/"False") and the client's own invoice texts.
    ''' </summary>
    Public Property NotaPersonalizada As String
    ''' <summary>
    ''' PTXT1 to PTXT9 come from Clientes.textoNF1 to textoNF9 in the same order; the query also
    ''' reads textoNF10 as PTXT10, which PreencherDadosNota assigns too.
    ''' </summary>
    Public Property PTXT1 As String
    Public Property PTXT2 As String
    Public Property PTXT3 As String
    Public Property PTXT4 As String
    Public Property PTXT5 As String
    Public Property PTXT6 As String
    Public Property PTXT7 As String
    Public Property PTXT8 As String
    Public Property PTXT9 As String

    Public Property DescricaoTituloReciboLocacaoAvulso As String

#End Region

    ''' <summary>
    ''' Lists the service invoices of the company that pass filtroSQL (a "WHERE ..." text over the
    ''' aliases Nfs, Emp, Cli, RPS, CR and FP), one item per invoice, each with its NFS-e data (RPS of
    ''' the current environment), installments, items and the service text. Rows repeated by the
    ''' receivables join are read once.
    ''' </summary>
    Public Shared Function ListarNotaDadosRelatorio(codEmpresa As Integer, filtroSQL As String) As List(Of NotaDadosRelatorio)
        ' Result list in query order; Sequencia of each item is its position here.
        Dim oListaDadosRelatorio As New List(Of NotaDadosRelatorio)
        ' Holds the CodInterno of every invoice already turned into an item, so repeated rows of
        ' the same invoice are skipped.
        Dim notasLidas As New HashSet(Of String)

        ' filtroSQL goes in verbatim at {0}, between the joins and ORDER BY, so it must be empty
        ' or a full "WHERE ..." clause over the aliases. The RPS join adds rows only for the
        ' current environment, and VencimentoNota is the earliest due date among all receivables
        ' of the invoice's Planílha. Sorting is by NFS-e number, then by the invoice number as a
        ' number, so "10" follows "9"; invoices without an RPS have a NULL NumeroNFSe, which SQL
        ' Server sorts first in ascending order.
        Dim sSQL As String = String.Format("SELECT Emp.RazãoSocial, Emp.Fantasia, Emp.CodEmpresa, Emp.CGC, Emp.Endereço AS EnderecoEmp, Emp.Uf AS EstadoEmp,
                                   Emp.Município AS CidadeEmp, Emp.CEP AS CEPEmp, Emp.Bairro AS BairroEmp, Emp.Telefone AS FoneEmp, Emp.Unidade AS unidade,
                                   Emp.InscriçãoMunicipal AS IM, Emp.InscriçãoEstadual AS EmpInscriçãoEstadual, Emp.Email AS EmailEmp,
                                   Cli.EmailNotaDigital, Cli.Email, Cli.EmailCobrança, Cli.CodCliente, Cli.Nome AS RazaoSocialCli, Cli.Fantasia AS NomeFantasiaCli,
                                   Cli.Endereço AS EnderecoCli, Cli.Cidade AS CidadeCli, Cli.Estado AS EstadoCli, Cli.Bairro AS BairroCli, Cli.Cep AS CepCli,
                                   Cli.NumCasa AS NumCasaCli, Cli.ComplEndereço AS ComplementoCli, Cli.InscriçãoMunicipal,
                                   Cli.EndereçoNF AS EnderecoCliNf, Cli.CidadeNF AS CidadeCliNf, Cli.EstadoNF AS EstadoCliNf, Cli.BairroNF AS BairroCliNf,
                                   Cli.CEPNF AS CepCliNf, Cli.NumCasaNF AS NumCasaCliNf, Cli.ComplementoNF AS ComplementoCliNf, Cli.NotaPersonalizada,
                                   Cli.textoNF1 AS PTXT1, Cli.textoNF2 AS PTXT2, Cli.textoNF3 AS PTXT3, Cli.textoNF4 AS PTXT4, Cli.textoNF5 AS PTXT5,
                                   Cli.textoNF6 AS PTXT6, Cli.textoNF7 AS PTXT7, Cli.textoNF8 AS PTXT8, Cli.textoNF9 AS PTXT9, Cli.textoNF10 AS PTXT10,
                                   Cli.TpISS, Cli.MunicípioISS, Cli.EstadoISS, Cli.MunicípioPrestação AS MunicipioPrestacaoCli, Cli.EstadoPrestação AS EstadoPrestacaoCli,
                                   Cli.InscriçãoEstadual AS InscricaoEstadualCliente, ISNULL(Cli.EnvioBoleto, 0) AS CliEnviaBoleto,
                                   Cli.CodTipoServiço AS CodTipoServiçoCliente, Cli.TextoNFLocação, Cli.GeraCréditoICMS,
                                   Nfs.Operação, Nfs.CodTipoServiço, Nfs.NúmeroNota, Nfs.Série, Nfs.DataEmissão, Nfs.NomeCliente, Nfs.CGCCPF, Nfs.Inscrição,
                                   Nfs.Endereço, Nfs.Estado, Nfs.Bairro, Nfs.Cidade, Nfs.CEP, Nfs.Número, Nfs.Fone, Nfs.BaseISS, Nfs.Locação,
                                   Nfs.TextoReciboLocação, Nfs.NúmeroReciboLocação, Nfs.ISS, Nfs.VISS, Nfs.DISS, Nfs.PIS, Nfs.VPIS, Nfs.DPIS,
                                   Nfs.COFINS, Nfs.VCOFINS, Nfs.DCOFINS, Nfs.CSLL, Nfs.VCSLL, Nfs.DCSLL, Nfs.INSS, Nfs.VINSS, Nfs.DINSS,
                                   Nfs.IRPF, Nfs.VIRPF, Nfs.DIRPF, Nfs.ValorNF AS TotalNota, Nfs.ValorNota AS TotalLiquido, Nfs.TotalAcrescimo, Nfs.Planílha,
                                   Nfs.MunicípioIncidênciaISS, Nfs.EstadoIncidênciaISS, Nfs.TipoISS, Nfs.CodInterno,
                                   Nfs.Observ1, Nfs.Observ2, Nfs.Observ3, Nfs.Observ4, Nfs.Observ5,
                                   Nfs.TextoNF1, Nfs.TextoNF2, Nfs.TextoNF3, Nfs.TextoNF4, Nfs.TextoNF5, Nfs.TextoNF6, Nfs.TextoNF7, Nfs.TextoNF8, Nfs.TextoNF9, Nfs.TextoNF10,
                                   Nfs.BOUTROS, Nfs.VOUTROS, Nfs.OUTROS, Nfs.MunicípioPrestação, Nfs.EstadoPrestação, Nfs.FormaPgto, FP.FormaPagto,
                                   Nfs.DataMovimento, Nfs.CodigoCEI,
                                   RPS.NumeroRPS, RPS.SerieRPS, RPS.NumeroLote, RPS.NumeroNFSe, RPS.CodigoVerificacao, RPS.DataEmissaoNFSe, RPS.DataCompetencia,
                                   RPS.StatusRps, RPS.UrlNFSe, RPS.XmlNfse, RPS.XmlNfsePrefZip, RPS.DiscriminacaoXml, RPS.NFSeSubstituida,
                                   RPS.CodigoTributacaoMunicipio, RPS.RegimeEspecial, RPS.OptanteSimples, RPS.CnaeServico, RPS.IbgeLocalPrestacao,
                                   ISNULL(RPS.EmailEnviado, 0) AS EmailEnviado,
                                   (SELECT MIN(CRV.Vencimento) FROM ContasReceber CRV WITH (NOLOCK) WHERE CRV.Planílha = Nfs.Planílha) AS VencimentoNota
                            FROM NotasFiscaisSaída   AS Nfs WITH (NOLOCK)
                            INNER JOIN Empresas      AS Emp WITH (NOLOCK) ON Emp.CodEmpresa = Nfs.Empresa AND Emp.CodEmpresa = @CodEmpresa
                            INNER JOIN Clientes      AS Cli WITH (NOLOCK) ON Cli.CodCliente = Nfs.Cliente
                            LEFT  JOIN RPS                  WITH (NOLOCK) ON RPS.CodEmpresa = Nfs.Empresa
                                                                         AND RPS.NumeroRPS  = Nfs.NúmeroNota
                                                                         AND RPS.SerieRPS   = Nfs.Série
                                                                         AND RPS.RPSProducao = @Producao
                            LEFT  JOIN ContasReceber AS CR  WITH (NOLOCK) ON CR.Empresa = Nfs.Empresa AND CR.Planílha = Nfs.Planílha
                            LEFT  JOIN FormasPagto   AS FP  WITH (NOLOCK) ON FP.CodFormaPagto = Nfs.FormaPgto
                            {0}
                            ORDER BY RPS.NumeroNFSe, CAST(Nfs.NúmeroNota AS Numeric(18, 0))", filtroSQL)

        ' The whole result is loaded into the table before the loop, so no reader from this query
        ' is still being read while PreencherDadosNota runs its own commands for each invoice.
        Using dtNotas As New DataTable
            Using oCmd = New SqlCommand(sSQL, Util.Funcoes.strConn1)
                ' Raised from the SqlCommand default of 30 seconds to 120.
                oCmd.CommandTimeout = 120
                oCmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                ' Only RPS rows whose RPSProducao matches the configured environment join; because
                ' it is a LEFT JOIN, an invoice with no such RPS still appears, with all RPS
                ' columns null.
                oCmd.Parameters.AddWithValue("@Producao", Util.Funcoes.dadosConfigurador.AmbienteProducao)
                dtNotas.Load(oCmd.ExecuteReader())
            End Using

            For Each oDR As DataRow In dtNotas.Rows
                ' One invoice has one row per installment in the receivables join.
                If Not notasLidas.Add(oDR("CodInterno").ToString()) Then Continue For

                ' Numbered from the list count and not the row index, so positions stay 1, 2, 3…
                ' even when duplicate rows are skipped.
                Dim nota As New NotaDadosRelatorio With {.Sequencia = oListaDadosRelatorio.Count + 1}
                PreencherDadosNota(nota, oDR)
                oListaDadosRelatorio.Add(nota)
            Next
        End Using

        ' Empty list when no invoice matches the filter.
        Return oListaDadosRelatorio
    End Function

    ''' <summary>
    ''' Passes String.Empty as the fallback to Util.Funcoes.NZ and turns the result into text; the
    ''' text fields below all go through this helper so they are read the same way.
    ''' </summary>
    Private Shared Function Texto(valor As Object) As String
        Return Util.Funcoes.NZ(valor, String.Empty).ToString()
    End Function

    ''' <summary>
    ''' Fills one item from one query row, and the order matters: the general client address comes
    ''' before its invoice-address fallbacks, the taxes before the deduction total, TextoNF1–10 and
    ''' ValorServicos before CarregarItensNota, which builds an item from them, and
    ''' DiscriminacaoServicos last, because RetornarTexto receives the filled item.
    ''' </summary>
    Private Shared Sub PreencherDadosNota(nota As NotaDadosRelatorio, oDR As DataRow)
        With nota
            .EmpresaRazaoSocial = Texto(oDR("RazãoSocial"))
            .EmpresaFantasia = Texto(oDR("Fantasia"))
            .EmpresaCodigo = Texto(oDR("CodEmpresa"))
            .EmpresaCNPJ = Texto(oDR("CGC"))
            .EmpresaEndereco = Texto(oDR("EnderecoEmp"))
            .EmpresaEstado = Texto(oDR("EstadoEmp"))
            .EmpresaCidade = Texto(oDR("CidadeEmp"))
            .EmpresaCEP = Texto(oDR("CEPEmp"))
            .EmpresaBairro = Texto(oDR("BairroEmp"))
            .EmpresaTelefone = Texto(oDR("FoneEmp"))
            .EmpresaUnidade = Texto(oDR("unidade"))
            .EmpresaInscricaoMunicipal = Texto(oDR("IM"))
            .EmpresaInscricaoEstadual = Texto(oDR("EmpInscriçãoEstadual"))
            .EmpresaEmail = Texto(oDR("EmailEmp"))

            .ClienteEmailNotaDigital = Texto(oDR("EmailNotaDigital"))
            .ClienteEmailDadosGerais = Texto(oDR("Email"))
            .ClienteEmailCobranca = Texto(oDR("EmailCobrança"))
            .ClienteCodigo = Texto(oDR("CodCliente"))
            .ClienteNomeFantasia = Texto(oDR("NomeFantasiaCli"))
            .ClienteRazaoSocial = Texto(oDR("RazaoSocialCli"))
            .ClienteInscricaoMunicipal = Texto(oDR("InscriçãoMunicipal"))
            .ClienteEndereco = Texto(oDR("EnderecoCli"))
            .ClienteEnderecoNumero = Texto(oDR("NumCasaCli"))
            ' The DadosGerais copies keep the general number, district and CEP beside the
            ' invoice-address versions chosen below.
            .ClienteEnderecoNumeroDadosGerais = .ClienteEnderecoNumero
            .ClienteComplemento = Texto(oDR("ComplementoCli"))
            .ClienteBairro = Texto(oDR("BairroCli"))
            .ClienteBairroDadosGerais = .ClienteBairro
            .ClienteCidade = Texto(oDR("CidadeCli"))
            .ClienteEstado = Texto(oDR("EstadoCli"))
            .ClienteCep = Texto(oDR("CepCli"))
            .ClienteCEPDadosGerais = .ClienteCep

            ' The invoice address of the client replaces the general one only when it is filled.
            Dim usaEnderecoNF As Boolean = Not String.IsNullOrWhiteSpace(Texto(oDR("EnderecoCliNf")))
            ' The choice rests only on the address line. Example: EnderecoCliNf blank and
            ' CidadeCliNf filled still gives all seven NotaFiscal fields from the general address,
            ' including the city.
            .ClienteEnderecoNotaFiscal = If(usaEnderecoNF, Texto(oDR("EnderecoCliNf")), .ClienteEndereco)
            .ClienteCidadeNotaFiscal = If(usaEnderecoNF, Texto(oDR("CidadeCliNf")), .ClienteCidade)
            .ClienteEstadoNotaFiscal = If(usaEnderecoNF, Texto(oDR("EstadoCliNf")), .ClienteEstado)
            .ClienteBairroNotaFiscal = If(usaEnderecoNF, Texto(oDR("BairroCliNf")), .ClienteBairro)
            .ClienteCepNotaFiscal = If(usaEnderecoNF, Texto(oDR("CepCliNf")), .ClienteCep)
            .ClienteEnderecoNumeroNotaFiscal = If(usaEnderecoNF, Texto(oDR("NumCasaCliNf")), .ClienteEnderecoNumero)
            .ClienteComplementoNotaFiscal = If(usaEnderecoNF, Texto(oDR("ComplementoCliNf")), .ClienteComplemento)

            ' Kept as the text of the column, for example "True" or "False", not converted to
            ' Boolean.
            .NotaPersonalizada = Texto(oDR("NotaPersonalizada"))
            .PTXT1 = Texto(oDR("PTXT1"))
            .PTXT2 = Texto(oDR("PTXT2"))
            .PTXT3 = Texto(oDR("PTXT3"))
            .PTXT4 = Texto(oDR("PTXT4"))
            .PTXT5 = Texto(oDR("PTXT5"))
            .PTXT6 = Texto(oDR("PTXT6"))
            .PTXT7 = Texto(oDR("PTXT7"))
            .PTXT8 = Texto(oDR("PTXT8"))
            .PTXT9 = Texto(oDR("PTXT9"))
            .PTXT10 = Texto(oDR("PTXT10"))
            .ClienteTipoISS = Texto(oDR("TpISS"))
            ' A null state registration falls back to the fixed text given here instead of an
            ' empty string.
            .ClienteInscricaoEstadual = Util.Funcoes.NZ(oDR("InscricaoEstadualCliente"), "**********").ToString()
            ' ISNULL in the query turns a null EnvioBoleto into 0, so Convert.ToInt32 never
            ' receives DBNull; only the Correio value gives False.
            .ClienteEnviaBoleto = Not (Convert.ToInt32(oDR("CliEnviaBoleto")) = Enumeradores.TipoEnvioBoleto.Correio)
            ' Filled from the client's GeraCréditoICMS column, defaulting to False.
            .ClienteOptanteSimples = Util.Funcoes.NZ(oDR("GeraCréditoICMS"), False)

            .Operacao = Texto(oDR("Operação"))
            ' Service item: the invoice's own code, then the client's code, then the configurator
            ' default, each used only when the previous one is blank.
            .ItemListaServico = Texto(oDR("CodTipoServiço"))
            If String.IsNullOrWhiteSpace(.ItemListaServico) Then .ItemListaServico = Texto(oDR("CodTipoServiçoCliente"))
            If String.IsNullOrWhiteSpace(.ItemListaServico) Then .ItemListaServico = Util.Funcoes.dadosConfigurador.ItemListaServico

            .NumeroNota = Texto(oDR("NúmeroNota"))
            .Serie = Texto(oDR("Série"))
            ' Missing dates become Date.MinValue rather than Nothing.
            .DataEmissao = Util.Funcoes.NZ(oDR("DataEmissão"), Date.MinValue)
            .DataMovimento = Util.Funcoes.NZ(oDR("DataMovimento"), Date.MinValue)
            .ClienteRazao = Texto(oDR("NomeCliente"))
            .NotaCGCCPF = Texto(oDR("CGCCPF"))
            .NotaInscricaoMunicipal = Texto(oDR("Inscrição"))
            .NotaEndereco = Texto(oDR("Endereço"))
            .NotaEstado = Texto(oDR("Estado"))
            .NotaBairro = Texto(oDR("Bairro"))
            .NotaCidade = Texto(oDR("Cidade"))
            .NotaCEP = Texto(oDR("CEP"))
            .NotaEnderecoNumero = Texto(oDR("Número"))
            ' Example: "Rua A" and "10" give "Rua A, 10"; with an empty number the result is "Rua
            ' A, " with the separator kept.
            .NotaEnderecoLogradouroNumero = .NotaEndereco & ", " & .NotaEnderecoNumero
            .NotaTelefone = Texto(oDR("Fone"))
            .FormaPagamento = Texto(oDR("FormaPgto"))
            .FormaPagamentoDescricao = Texto(oDR("FormaPagto"))
            .CodigoCEI = Texto(oDR("CodigoCEI"))

            .ValorBaseISS = CDec(Util.Funcoes.NZ(oDR("BaseISS"), 0))
            .Locacao = CDec(Util.Funcoes.NZ(oDR("Locação"), 0))
            .TextoReciboLocacaoNota = Texto(oDR("TextoReciboLocação"))
            .TextoReciboLocacaoCliente = Texto(oDR("TextoNFLocação"))
            .NumeroReciboLocacao = Texto(oDR("NúmeroReciboLocação"))

            .DeduzISS = Util.Funcoes.NZ(oDR("DISS"), False)
            ' The column holds a percentage, so 5 becomes 0.05 here; PIS, COFINS, CSLL, INSS and
            ' IRPF instead go through ValidaPercentual.
            .PercentualISS = CDec(Util.Funcoes.NZ(oDR("ISS"), 0)) / 100
            .ValorISS = CDec(Util.Funcoes.NZ(oDR("VISS"), 0))
            ' Withheld ISS is the ISS value only when DISS is set; otherwise it is 0 and the
            ' written flag is "Não".
            .ValorISSRetido = If(.DeduzISS, .ValorISS, 0D)
            .DeduzIssEscrito = If(.DeduzISS, "Sim", "Não")

            .DeduzPIS = Util.Funcoes.NZ(oDR("DPIS"), False)
            ' ValidaPercentual and ValidaValor receive the deduct flag together with the raw
            ' column, so each stored rate and value depends on both.
            .PercentualPIS = ValidaPercentual(.DeduzPIS, Util.Funcoes.NZ(oDR("PIS"), 0))
            .ValorPIS = ValidaValor(.DeduzPIS, Util.Funcoes.NZ(oDR("VPIS"), 0))
            .DeduzCOFINS = Util.Funcoes.NZ(oDR("DCOFINS"), False)
            .PercentualCOFINS = ValidaPercentual(.DeduzCOFINS, Util.Funcoes.NZ(oDR("COFINS"), 0))
            .ValorCOFINS = ValidaValor(.DeduzCOFINS, Util.Funcoes.NZ(oDR("VCOFINS"), 0))
            .DeduzCSLL = Util.Funcoes.NZ(oDR("DCSLL"), False)
            .PercentualCSLL = ValidaPercentual(.DeduzCSLL, Util.Funcoes.NZ(oDR("CSLL"), 0))
            .ValorCSLL = ValidaValor(.DeduzCSLL, Util.Funcoes.NZ(oDR("VCSLL"), 0))
            .DeduzINSS = Util.Funcoes.NZ(oDR("DINSS"), False)
            .PercentualINSS = ValidaPercentual(.DeduzINSS, Util.Funcoes.NZ(oDR("INSS"), 0))
            .ValorINSS = ValidaValor(.DeduzINSS, Util.Funcoes.NZ(oDR("VINSS"), 0))
            .DeduzIRPF = Util.Funcoes.NZ(oDR("DIRPF"), False)
            .PercentualIRPF = ValidaPercentual(.DeduzIRPF, Util.Funcoes.NZ(oDR("IRPF"), 0))
            .ValorIRPF = ValidaValor(.DeduzIRPF, Util.Funcoes.NZ(oDR("VIRPF"), 0))

            ' Other withholdings are kept as Double and converted with the invariant culture; the
            ' OUTROS rate is divided by 100 like ISS, so 2 becomes 0.02.
            .BaseOutrasRetencoes = Convert.ToDouble(Util.Funcoes.NZ(oDR("BOUTROS"), 0), CultureInfo.InvariantCulture)
            .ValorOutrasRetencoes = Convert.ToDouble(Util.Funcoes.NZ(oDR("VOUTROS"), 0), CultureInfo.InvariantCulture)
            .AliquotaOutrasRetencoes = Convert.ToDouble(Util.Funcoes.NZ(oDR("OUTROS"), 0), CultureInfo.InvariantCulture) / 100

            .Planilha = Texto(oDR("Planílha"))
            .NotaTipoISS = Texto(oDR("TipoISS"))
            .CodInterno = Texto(oDR("CodInterno"))
            .Observ1 = Texto(oDR("Observ1"))
            .Observ2 = Texto(oDR("Observ2"))
            .Observ3 = Texto(oDR("Observ3"))
            .Observ4 = Texto(oDR("Observ4"))
            .Observ5 = Texto(oDR("Observ5"))
            .ObservacoesServico = String.Join(" ", { .Observ1.Trim(), .Observ2.Trim(), .Observ3.Trim(), .Observ4.Trim(), .Observ5.Trim()}).Trim()
            .TextoNF1 = Texto(oDR("TextoNF1"))
            .TextoNF2 = Texto(oDR("TextoNF2"))
            .TextoNF3 = Texto(oDR("TextoNF3"))
            .TextoNF4 = Texto(oDR("TextoNF4"))
            .TextoNF5 = Texto(oDR("TextoNF5"))
            .TextoNF6 = Texto(oDR("TextoNF6"))
            .TextoNF7 = Texto(oDR("TextoNF7"))
            .TextoNF8 = Texto(oDR("TextoNF8"))
            .TextoNF9 = Texto(oDR("TextoNF9"))
            .TextoNF10 = Texto(oDR("TextoNF10"))

            ' When the company setting AdicionaAcrescimoFinanceiroBaseISS is on, the invoice total
            ' is the ISS base; otherwise it is ValorNF, which is also always the source of
            ' ValorServicos.
            .ValorTotalNota = CDec(Util.Funcoes.NZ(oDR(If(Util.Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, "BaseISS", "TotalNota")), 0))
            .ValorServicos = CDbl(Util.Funcoes.NZ(oDR("TotalNota"), 0))
            .TotalAcrescimo = CDbl(Util.Funcoes.NZ(oDR("TotalAcrescimo"), 0))
            ' Only taxes whose deduct flag is set count, while other withholdings are always
            ' added. Example: ISS 50 deducted, PIS 6.50 not deducted, other withholdings 10 gives
            ' a total of 60.
            .ValorDeducaoTotal = If(.DeduzCOFINS, .ValorCOFINS, 0D) + If(.DeduzCSLL, .ValorCSLL, 0D) + If(.DeduzINSS, .ValorINSS, 0D) +
                                 If(.DeduzIRPF, .ValorIRPF, 0D) + If(.DeduzISS, .ValorISS, 0D) + If(.DeduzPIS, .ValorPIS, 0D) + CDec(.ValorOutrasRetencoes)
            ' ValorLiquido starts from the ISS base and is rounded to two places;
            ' ValorTotalLiquido starts from ValorTotalNota and is not rounded. Example: base 1000
            ' and deductions 60 give 940 for both when the total equals the base.
            .ValorLiquido = Math.Round(CDbl(.ValorBaseISS - (.ValorDeducaoTotal)), 2)
            .ValorTotalLiquido = .ValorTotalNota - .ValorDeducaoTotal
            ' Amounts written out in words are built from the total and the net total, not from
            ' ValorLiquido.
            .ValorNotaExtenso = Texto(Util.Funcoes.ValorPorExtenso(.ValorTotalNota))
            .ValorLiquidoExtenso = Texto(Util.Funcoes.ValorPorExtenso(.ValorTotalLiquido))

            ' The invoice's TipoISS, or the configurator's nature when it is null; the three
            ' derived fields are filled only when the result is not blank, and the description
            ' also uses the provider and the company's IBGE code.
            .NaturezaOperacao = Util.Funcoes.NZ(oDR("TipoISS"), Util.Funcoes.dadosConfigurador.NaturezaOperacao).ToString()
            If Not String.IsNullOrWhiteSpace(.NaturezaOperacao) Then
                .NaturezaOperacaoTributacao = RetornaNaturezaTributacao(.NaturezaOperacao)
                .NaturezaOperacaoExigibilidade = RetornaNaturezaExigibilidade(.NaturezaOperacao)
                .NaturezaOperacaoDescricao = RetornaNaturezaDescricao(.NaturezaOperacao, Util.Funcoes.vPrestadora, Util.Funcoes.dadosEmpresa.IBGE)
            End If

            ' ISS incidence: the invoice's municipality, then the client's MunicípioISS, then the
            ' invoice's city; the state follows the same three steps on its own, so the city and
            ' state may come from different sources.
            .MunicipioIncidencia = If(String.IsNullOrWhiteSpace(Texto(oDR("MunicípioIncidênciaISS"))), Texto(oDR("MunicípioISS")), Texto(oDR("MunicípioIncidênciaISS")))
            If String.IsNullOrWhiteSpace(.MunicipioIncidencia) Then .MunicipioIncidencia = .NotaCidade
            .EstadoIncidencia = If(String.IsNullOrWhiteSpace(Texto(oDR("EstadoIncidênciaISS"))), Texto(oDR("EstadoISS")), Texto(oDR("EstadoIncidênciaISS")))
            If String.IsNullOrWhiteSpace(.EstadoIncidencia) Then .EstadoIncidencia = .NotaEstado
            ' Place of service: the invoice's municipality decides whether both municipality and
            ' state come from the invoice or from the client; only the municipality is
            ' upper-cased.
            Dim prestacaoNaNota As Boolean = Not String.IsNullOrWhiteSpace(Texto(oDR("MunicípioPrestação")))
            .MunicipioPrestacao = If(prestacaoNaNota, Texto(oDR("MunicípioPrestação")), Texto(oDR("MunicipioPrestacaoCli"))).ToUpper()
            .EstadoPrestacao = If(prestacaoNaNota, Texto(oDR("EstadoPrestação")), Texto(oDR("EstadoPrestacaoCli")))
            .IbgeLocalPrestacaoServico = Texto(oDR("IbgeLocalPrestacao"))

            ' NFS-e of the RPS; all empty while the invoice has no RPS in this environment.
            .NumeroRPS = Texto(oDR("NumeroRPS"))
            .SerieRPS = Texto(oDR("SerieRPS"))
            .NumeroLote = Texto(oDR("NumeroLote"))
            .NumeroNFSe = Texto(oDR("NumeroNFSe"))
            .CodigoVerificacao = Texto(oDR("CodigoVerificacao"))
            .DataEmissaoNFSe = Util.Funcoes.NZ(oDR("DataEmissaoNFSe"), Date.MinValue)
            .DataCompetencia = Texto(oDR("DataCompetencia"))
            .StatusRps = Texto(oDR("StatusRps"))
            .UrlNFSe = Texto(oDR("UrlNFSe"))
            .XmlNfse = Texto(oDR("XmlNfse"))
            ' The compressed XML is decompressed only when the column is not null; otherwise the
            ' property keeps whatever value it already had.
            If Not IsDBNull(oDR("XmlNfsePrefZip")) Then .XmlNfsePrefZip = Util.ZipUtil.DescompactarString(CType(oDR("XmlNfsePrefZip"), Byte()))
            .discriminacaoXml = Texto(oDR("DiscriminacaoXml"))
            .NFSeSubstituida = Texto(oDR("NFSeSubstituida"))
            .RpsCodigoTributacaoMunicipio = Texto(oDR("CodigoTributacaoMunicipio"))
            ' The RPS values also fill the general tribute-code and CNAE fields used elsewhere in
            ' the item.
            .CodigoTributacaoMunicipio = .RpsCodigoTributacaoMunicipio
            .RegimeEspecial = Texto(oDR("RegimeEspecial"))
            .OptanteSimples = Util.Funcoes.NZ(oDR("OptanteSimples"), False)
            .RpsCnaeServico = Texto(oDR("CnaeServico"))
            .CodigoCnae = .RpsCnaeServico
            ' ISNULL in the query makes this 0 when no RPS joined, so CBool gets False instead of
            ' DBNull.
            .EmailEnviado = CBool(oDR("EmailEnviado"))
            ' The description is looked up only for numeric codes; a code with letters leaves
            ' ItemListaServicoDescricao unset.
            If Not String.IsNullOrWhiteSpace(.ItemListaServico) AndAlso IsNumeric(.ItemListaServico) Then
                .ItemListaServicoDescricao = RetornarDescricaoServico(.ItemListaServico)
            End If

            ' Formatted as dd/MM/yyyy; empty when the invoice has no receivable, since MIN over no
            ' rows returns NULL.
            .VencimentoNota = If(IsDBNull(oDR("VencimentoNota")), String.Empty, CDate(oDR("VencimentoNota")).ToString("dd/MM/yyyy"))
            .DataVencimento = .VencimentoNota
            ' The installments are read by a separate query keyed by invoice number and series.
            .ListaFaturas = FaturasNota.ListaFaturas(.NumeroNota, .Serie)

            ' Must come after ValorServicos and TextoNF1–10 are filled, since the batch and loose
            ' billing branch builds its first item from them.
            CarregarItensNota(nota)

            ' The text of the invoice: the typed lines, then the items, due date, tax notice and
            ' withheld ISS by the configuration (RetornarTexto).
            .DiscriminacaoServicosSemTributacao = String.Join(" ", { .TextoNF1.Trim(), .TextoNF2.Trim(), .TextoNF3.Trim(), .TextoNF4.Trim(), .TextoNF5.Trim(),
                                                                     .TextoNF6.Trim(), .TextoNF7.Trim(), .TextoNF8.Trim(), .TextoNF9.Trim(), .TextoNF10.Trim()}).Trim()
            ' DiscriminacaoServicos holds the plain joined text at the moment RetornarTexto is
            ' called with this item; the result then replaces it.
            .DiscriminacaoServicos = .DiscriminacaoServicosSemTributacao
            .DiscriminacaoServicos = RetornarTexto(nota, True)
        End With
    End Sub

    ''' <summary>
    ''' Service-order items (operations with "OS") charged to the client, or the additional services
    ''' of a batch/loose billing (operations with "FatLote"/"FatAvulso") preceded by the remaining
    ''' value of the invoice.
    ''' </summary>
    Private Shared Sub CarregarItensNota(nota As NotaDadosRelatorio)
        ' Both lists are created new on every call, so an operation matching neither branch leaves
        ' them empty rather than Nothing.
        nota.ListaItensOS = New List(Of ItemOS)
        nota.ListaItensServicosAdicionais = New List(Of ItemServicosAdicionais)
        ' Val reads the leading number of the text; an empty or non-numeric Planilha gives 0,
        ' which the queries below use as the key.
        Dim planilha As Long = CLng(Val(nota.Planilha))

        ' Contains is case-sensitive and "OS" is tested first, so an operation containing both
        ' "OS" and "FatLote" takes this branch.
        If nota.Operacao.Contains("OS") Then
            Using cmd As New SqlCommand("SELECT S.Descrição, S.Quantidade, S.Unitário, S.Total, S.TotalBruto
                                         FROM OSServiços AS S WITH (NOLOCK)
                                         INNER JOIN OSs AS O WITH (NOLOCK) ON O.Planílha = S.Planílha
                                         WHERE O.PlaService = @Planilha AND S.CobraCliente = 1", Util.Funcoes.strConn1)
                ' Only service-order lines marked CobraCliente = 1 become items, found through OSs
                ' whose PlaService is the invoice's Planilha.
                cmd.Parameters.AddWithValue("@Planilha", planilha)
                Using dt As New DataTable
                    dt.Load(cmd.ExecuteReader())
                    For Each row As DataRow In dt.Rows
                        nota.ListaItensOS.Add(New ItemOS With {
                            .Descricao = row("Descrição").ToString().Trim().ToUpper(),
                            .Quantidade = CDec(Util.Funcoes.NZ(row("Quantidade"), 0)),
                            .ValorUnitario = CDec(Util.Funcoes.NZ(row("Unitário"), 0)),
                            .ValorTotal = CDec(Util.Funcoes.NZ(row("Total"), 0)),
                            .ValorBruto = CDec(Util.Funcoes.NZ(row("TotalBruto"), 0))})
                    Next
                End Using
            End Using

        ElseIf nota.Operacao.Contains("FatLote") OrElse nota.Operacao.Contains("FatAvulso") Then
            ' The additional services are collected apart so that the remaining value can be
            ' computed and placed before them.
            Dim adicionais As New List(Of ItemServicosAdicionais)
            Using cmd As New SqlCommand("SELECT SA.Descrição, NSA.CodServiço, NSA.ValorServiço
                                         FROM NotasServiçosAdicionais AS NSA WITH (NOLOCK)
                                         LEFT JOIN ServiçosAdicionais AS SA WITH (NOLOCK) ON SA.CodInterno = NSA.CodServiço
                                         WHERE NSA.Planílha = @Planilha", Util.Funcoes.strConn1)
                cmd.Parameters.AddWithValue("@Planilha", planilha)
                Using dt As New DataTable
                    dt.Load(cmd.ExecuteReader())
                    For Each row As DataRow In dt.Rows
                        ' A null service value counts as 0, and each additional service becomes a
                        ' single unit at that value.
                        Dim valor As Decimal = CDec(Util.Funcoes.NZ(row("ValorServiço"), 0))
                        adicionais.Add(New ItemServicosAdicionais With {
                            .ServicoAdicional = True,
                            .Descricao = Util.Funcoes.NZ(row("Descrição"), String.Empty).ToString().Trim().ToUpper(),
                            .CodServico = row("CodServiço").ToString(),
                            .Quantidade = 1, .ValorUnitario = valor, .ValorTotal = valor, .ValorMensal = valor})
                    Next
                End Using
            End Using

            ' Example: ValorServicos 1000 with additional services of 300 and 200 leaves 500,
            ' added first with the joined TextoNF lines as its description; when the additional
            ' services reach or pass the total, no remainder item is added.
            Dim valorRestante As Decimal = CDec(nota.ValorServicos) - adicionais.Sum(Function(x) x.ValorTotal)
            If valorRestante > 0 Then
                Dim descricao = String.Join(" ", {nota.TextoNF1, nota.TextoNF2, nota.TextoNF3, nota.TextoNF4, nota.TextoNF5,
                                                  nota.TextoNF6, nota.TextoNF7, nota.TextoNF8, nota.TextoNF9, nota.TextoNF10}.Select(Function(t) t.Trim())).Trim().ToUpper()
                nota.ListaItensServicosAdicionais.Add(New ItemServicosAdicionais With {
                    .ServicoAdicional = False, .Descricao = descricao, .Quantidade = 1,
                    .ValorUnitario = valorRestante, .ValorTotal = valorRestante, .ValorBruto = valorRestante})
            End If
            ' The additional services always follow the remainder item, in the order the query
            ' returned them.
            nota.ListaItensServicosAdicionais.AddRange(adicionais)
        End If
    End Sub

End Class
End Namespace
