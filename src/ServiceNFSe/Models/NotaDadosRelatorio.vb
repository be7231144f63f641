' A mutable data holder made only of auto-implemented properties, with no logic, validation or
' derived values, so whatever code fills an instance decides every value. Because the class is
' Partial, other declarations may add members to it. Unset members keep .NET defaults: strings and
' lists stay Nothing, Decimal and Double stay 0, Boolean stays False and Date stays Date.MinValue
' (1/1/0001).
Namespace Models

	Partial Public Class NotaDadosRelatorio

#Region " Dados da Nota "

		Public Property PTXT10 As String
		Public Property ClienteTipoISS As String
		Public Property Operacao As String
		Public Property ItemListaServico As String
		Public Property NumeroNota As String
		Public Property Serie As String
		''' <summary>
		''' These are value-type Dates and can never be Nothing, so a date that was never set reads
		''' as 1/1/0001 and should be checked before it is formatted or compared.
		''' </summary>
		Public Property DataEmissao As Date
		Public Property DataMovimento As Date
		Public Property ClienteOptanteSimples As Boolean
		Public Property OptanteSimples As Boolean
		Public Property ClienteRazao As String
		''' <summary>
		''' Held as a String, not a Date, so no parsing or range check happens here.
		''' </summary>
		Public Property VencimentoNota As String

		Public Property NotaCGCCPF As String
		Public Property NotaInscricaoMunicipal As String
		Public Property NotaEndereco As String
		Public Property NotaEstado As String
		Public Property NotaBairro As String
		Public Property NotaCidade As String
		Public Property NotaCEP As String
		Public Property NotaEnderecoNumero As String
		Public Property NotaEnderecoLogradouroNumero As String
		Public Property NotaTelefone As String

		Public Property ValorBaseISS As Decimal
		Public Property Locacao As Decimal
		Public Property TextoReciboLocacaoNota As String
		Public Property TextoReciboLocacaoCliente As String
		Public Property NumeroReciboLocacao As String

		''' <summary>
		''' Each percentage and its value are independent properties: nothing here computes ValorISS
		''' from PercentualISS and ValorBaseISS, so the caller must keep them consistent. The same
		''' holds for the PIS, COFINS, CSLL, INSS and IRPF groups below.
		''' </summary>
		Public Property PercentualISS As Decimal
		Public Property ValorISS As Decimal
		Public Property ValorISSRetido As Decimal
		Public Property ValorDeducaoTotal As Decimal
		''' <summary>
		''' DeduzISS and DeduzIssEscrito are not linked here, so setting one leaves the other
		''' unchanged.
		''' </summary>
		Public Property DeduzISS As Boolean
		Public Property DeduzIssEscrito As String

		Public Property PercentualPIS As Decimal
		Public Property ValorPIS As Decimal
		Public Property DeduzPIS As Boolean

		Public Property PercentualCOFINS As Decimal
		Public Property ValorCOFINS As Decimal
		Public Property DeduzCOFINS As Boolean

		Public Property PercentualCSLL As Decimal
		Public Property ValorCSLL As Decimal
		Public Property DeduzCSLL As Boolean

		Public Property PercentualINSS As Decimal
		Public Property ValorINSS As Decimal
		Public Property DeduzINSS As Boolean

		Public Property PercentualIRPF As Decimal
		Public Property ValorIRPF As Decimal
		Public Property DeduzIRPF As Boolean

		''' <summary>
		''' ValorTotalLiquido is not derived from ValorTotalNota and the deduction flags in this
		''' class; it holds whatever value was assigned.
		''' </summary>
		Public Property ValorTotalNota As Decimal
		Public Property ValorTotalLiquido As Decimal
		Public Property Planilha As String
		Public Property NotaTipoISS As String
		Public Property CodInterno As String

		Public Property Observ1 As String
		Public Property Observ2 As String
		Public Property Observ3 As String
		Public Property Observ4 As String
		Public Property Observ5 As String

		Public Property TextoNF1 As String
		Public Property TextoNF2 As String
		Public Property TextoNF3 As String
		Public Property TextoNF4 As String
		Public Property TextoNF5 As String
		Public Property TextoNF6 As String
		Public Property TextoNF7 As String
		Public Property TextoNF8 As String
		Public Property TextoNF9 As String
		Public Property TextoNF10 As String

		Public Property NumeroRPS As String
		Public Property SerieRPS As String

		Public Property CodigoVerificacao As String
		Public Property NumeroNFSe As String
		''' <summary>
		''' Like the other Date members, this stays 1/1/0001 until it is assigned.
		''' </summary>
		Public Property DataEmissaoNFSe As Date
		Public Property NumeroLote As String
		Public Property StatusRps As String
		Public Property XmlNfse As String
		Public Property XmlNfsePrefZip As String
		Public Property UrlNFSe As String
		Public Property NFSeSubstituida As String

		Public Property ClienteEnderecoNotaFiscal As String
		Public Property ClienteCidadeNotaFiscal As String
		Public Property ClienteEstadoNotaFiscal As String
		Public Property ClienteBairroNotaFiscal As String
		Public Property ClienteCepNotaFiscal As String
		Public Property ClienteEnderecoNumeroNotaFiscal As String
		Public Property ClienteEnderecoNumeroDadosGerais As String
		Public Property ClienteBairroDadosGerais As String
		Public Property ClienteCEPDadosGerais As String

		Public Property DiscriminacaoServicos As String
		Public Property DiscriminacaoServicosSemTributacao As String
		Public Property MensagemTransparenciaFiscal As String
		Public Property MunicipioIncidencia As String
		Public Property EstadoIncidencia As String
		Public Property MunicipioPrestacao As String
		Public Property EstadoPrestacao As String
		Public Property RegimeEspecial As String

		Public Property NaturezaOperacao As String
		Public Property NaturezaOperacaoTributacao As String
		Public Property NaturezaOperacaoExigibilidade As String
		Public Property NaturezaOperacaoDescricao As String
		Public Property ItemListaServicoDescricao As String

		Public Property Protocolo As String
		Public Property CodigoTributacaoMunicipio As String
		Public Property CodigoTributacaoMunicipioDescricao As String
		Public Property IbgeIncidencia As String
		Public Property NotaIbge As String
		Public Property FaturasDescritas As String

		Public Property ObservacaoReciboLocacao As String
		''' <summary>
		''' These three use Double while the other amounts use Decimal, so adding them to a Decimal
		''' yields a Double. That result can carry binary rounding error: 0.1 + 0.2 as Double is not
		''' exactly 0.3.
		''' </summary>
		Public Property BaseOutrasRetencoes As Double
		Public Property ValorOutrasRetencoes As Double
		Public Property AliquotaOutrasRetencoes As Double

		''' <summary>
		''' Never initialized here, so it is Nothing until assigned, and a For Each over it would
		''' throw NullReferenceException.
		''' </summary>
		Public Property ListaFaturas As List(Of FaturasNota)
		Public Property CodigoCnae As String

		Public Property EmailEnviado As Boolean

		Public Property ChaveSigma As String
		Public Property DataEmissaoDuplicata As Date
		''' <summary>
		''' Like ListaFaturas, this stays Nothing until a list is assigned.
		''' </summary>
		Public Property ListaItensServicosAdicionais As List(Of ItemServicosAdicionais)

#End Region

	End Class
End Namespace
