' Part of a partial class that only stores note data: tax deduction flags, bases and rates for
' each tax, totals, the service address, service and municipal codes, cancellation, substitution
' and payment details, and several lists. Every member is an auto-property with no logic. Nothing
' here computes, validates or links values. Totals, bases and rates are set, and kept consistent,
' by whatever code fills the object.
Imports ServiceNFSe.Models

Namespace Models
Partial Public Class NotaDados

    ''' <summary>
    ''' Booleans start as False, so a new instance flags no CSLL, INSS or IR deduction until one of
    ''' these is set.
    ''' </summary>
    Public Property DeduzCSLL As Boolean

    Public Property DeduzINSS As Boolean

    Public Property DeduzIR As Boolean

    ''' <summary>
    ''' Bases and rates are Double, while ValorBruto, Locacao and some other amounts are Decimal, so
    ''' combining them needs an explicit conversion under Option Strict On.
    ''' </summary>
    Public Property BaseISS As Double

    Public Property BaseIR As Double

    Public Property BaseINSS As Double

    Public Property BasePIS As Double

    Public Property BaseCOFINS As Double

    Public Property BaseCSLL As Double

    Public Property AliquotaISS As Double

    Public Property AliquotaPIS As Double

    Public Property AliquotaCOFINS As Double

    Public Property AliquotaCSLL As Double

    Public Property AliquotaINSS As Double

    Public Property AliquotaIRRF As Double

    ''' <summary>
    ''' Stored rather than derived from ValorBruto, the bases or the rates, so whoever writes those
    ''' must also keep this value in step.
    ''' </summary>
    Public Property ValorLiquido As Double

    Public Property BaseCalculo As Double

    Public Property TotalAcrescimo As Double

    Public Property Endereco As String

    Public Property EnderecoNumero As String

    Public Property ComplementoEndereco As String

    Public Property Bairro As String

    Public Property Estado As String

    Public Property Cidade As String

    Public Property Cep As String

    Public Property ItemListaServico As String

    Public Property DescricaoCodServico As String

    ''' <summary>
    ''' A plain stored total that is not recomputed when ValorOutrasRetencoes or any other amount
    ''' changes.
    ''' </summary>
    Public Property ValorTotalRetencoes As Double

    Public Property Planilha As Integer 'Esse campo serve para guardar a planilha que originou a nota. Ele é usado na core, mas depois é carregado novamente pelos arquivos de carga

    ''' <summary>
    ''' Dates are kept as text and not parsed here, so their format is whatever the writer supplies.
    ''' </summary>
    Public Property DataCancelamento As String

    Public Property MotivoCancelamento As String


    ''' <summary>
    ''' This and the other list properties have no initializer and start as Nothing, so a list must
    ''' be assigned before calling Add on it.
    ''' </summary>
    Public Property ListaServicos As List(Of String)


    Public Property ListaObservacoesNota As List(Of String)

    Public Property ListaItensOS As List(Of ItemOS)

    Public Property ListaItensServicosAdicionais As List(Of ItemServicosAdicionais)

    Public Property ListaObservacoesServicos As List(Of String)

    Public Property ListaTextoPersonalizado As List(Of String)

    Public Property TextoPersonalizado As String
    Public Property UsaTextoPersonalizado As Boolean


    Public Property Operacao As String

    Public Property DataVencimento As String

    Public Property ClienteCodigoTom As String

    Public Property ClienteCodigoTomFora As String

    Public Property CodTomPrestacaoServico As String

    Public Property ValorMonitoramentoMenosServicosAdicionais As Decimal

    Public Property CodigoTributacaoMunicipio As String

    Public Property CodigoTributacaoMunicipioPadraoNacional As String

    Public Property CodigoCnae As String

    Public Property CodigoNomencBrasServicos As String

    Public Property CodigoMunicipioGoiania As String

    '╔═══════════════════ Otimização de consulta CNAE ═══════════════════╗
    Public Property IdCNAE As String
    '╚══════════════════════════════════════════════════════════════════╝

    Public Property CFOP As String

    Public Property ClienteCodigoSIAFI As String
    Public Property ClienteCodigoSIAFIFora As String

    Public Property PrestacaoServicoSIAFI As String

    Public Property ClienteGeraCreditoICMS As String

    Public Property ClienteInscricaoMunicipalPontuado As String

    Public Property FormaPgto As String

    Public Property FormaPgtoDescricao As String

    Public Property SeparaRecibo As Boolean

    Public Property Locacao As Decimal

    Public Property ObsNotaFaturamento As String

    Public Property Art As String

    Public Property CodigoObra As String

    Public Property NumeroOS As String

    Public Property SubstitutoTributario As Boolean

    Public Property BaseOutrasRetencoes As Double

    Public Property ValorOutrasRetencoes As Double

    Public Property AliquotaOutrasRetencoes As Double

    Public Property ListaNotasDeducaoISS As List(Of NotaDeducaoISS)

    ''' <summary>
    ''' Held apart from ListaNotasDeducaoISS and not summed from it, so both must be updated
    ''' together.
    ''' </summary>
    Public Property ValorTotalNotasDeducaoISS As Decimal

    Public Property ListaDuplicatas As List(Of Duplicatas)

    Public Property CodTomNotaFiscal As String

    Public Property CodTomClienteDadosGerais As String

    Public Property CodTomIncidenciaIss As String

    ''' <summary>
    ''' An enum property that is never set holds the underlying value 0, whichever member that is.
    ''' </summary>
    Public Property LocalTributacaoServico As Enumeradores.TipoLocalTributacaoServico

    Public Property LocalPrestacaoServico As Enumeradores.TipoLocalPrestacaoServico

    Public Property ItemListaServicoPersonalizado As String

    Public Property ValorBruto As Decimal

    Public Property CodigoCEI As String


    Public Property AliquotaIbptMunicipal As String
    Public Property AliquotaIbptNacional As String


    ''' <summary>
    ''' Having no As clause, this property is typed Object, so any value can be stored and readers
    ''' must convert it.
    ''' </summary>
    Public Property EnviaCodigoObra

    Public Property plaSubstituta As String
    Public Property plaSubstituida As String
    Public Property rpsSubstituido As String
    Public Property rpsSerieSubstituido As String
    Public Property nfseSubstituida As String
    Public Property nfseSubstituidaDataEmissao As String

    ''' <summary>
    ''' The SIAPPA fields are all strings, so numeric parts such as month and year keep whatever
    ''' padding or format the writer gives.
    ''' </summary>
    Public Property SIAPPA_bloco As String
    Public Property SIAPPA_sequenciaRegistro As String
    Public Property SIAPPA_numeroNfse As String
    Public Property SIAPPA_especie As String
    Public Property SIAPPA_atividade As String
    Public Property SIAPPA_mesApuracao As String
    Public Property SIAPPA_anoApuracao As String
    Public Property SIAPPA_verificador As String

    Public Property AIDFGoverna As AIDFGoverna

End Class

End Namespace
