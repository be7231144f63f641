' Holds the service part of the report data for one note, as private fields behind read/write
' properties, and gives the class a one-line text label. Each property stores and returns its own
' field with no validation, conversion or change notification, so later readers see exactly what a
' caller assigned. Amounts such as ValorServicos, ValorLiquido, ValorDesconto and ValorBruto are
' Double, while dates, codes, per-item breakdowns and the IBPT figures are kept as strings.
' ToString builds its label from other members of the same class, not from any field declared
' here.
Imports ServiceNFSe.Rps

Namespace Models
Partial Public Class NotaDadosRelatorio

    ''' <summary>
    ''' Each String field starts as Nothing until its property is set, so readers must handle
    ''' Nothing as well as empty text.
    ''' </summary>
    Private _ObservacoesServico As String
    Private _DataVencimento As String
    ''' <summary>
    ''' The list starts as Nothing; nothing here creates it, so code that adds items must assign a
    ''' list first.
    ''' </summary>
    Private _ListaItensOS As List(Of ItemOS)
    ''' <summary>
    ''' Double fields start at 0, so an amount never set reads the same as a real zero.
    ''' </summary>
    Private _ValorServicos As Double
    Private _ValorLiquido As Double
    Private _TotalAcrescimo As Double

    Private _DSFDescricaoRPS As String
    Private _DSFTributacao As String
    Private _DSFDescricaoTributacao As String
    ''' <summary>
    ''' NumeroOS and PlanilhaOS are typed Object, so any value or Nothing can be stored and readers
    ''' must cast or convert it themselves.
    ''' </summary>
    Private _NumeroOS As Object
    Private _PlanilhaOS As Object
    Private _ClienteCodTOMNota As String
    Private _ItemListaServicoPersonalizado As String
    Private _IbgeLocalPrestacaoServico As String
    Private _MunicipioPrestacaoServico As String
    Private _EstadoPrestacaoServico As String
    Private _ValorDesconto As Double
    Private _ValorBruto As Double
    Private _DataCompetencia As String
    Private _CodigoCEI As String
    ''' <summary>
    ''' These "Separado" values are stored as strings, so no numeric check or formatting is applied
    ''' to them here.
    ''' </summary>
    Private _ValorServicosSeparado As String
    Private _QuantidadeServicosSeparado As String
    Private _ValorTotalSeparado As String
    Private _TributacaoDescricaoSeparada As String
    Private _DescricaoServicoSeparada As String
    Private _RpsCodigoTributacaoMunicipio As String
    Private _RpsCnaeServico As String
    Private _ValorNotaExtenso As String
    Private _ValorLiquidoExtenso As String
    Private _FormaPagamento As String
    Private _FormaPagamentoDescricao As String

    ''' <summary>
    ''' The IBPT percentage and amounts are strings, unlike the Double amounts above, so no
    ''' arithmetic is done on them in this class.
    ''' </summary>
    Private _PercentualIbpt As String
    Private _ValorServicosIbpt As String
    Private _ValorTributoFederalIbpt As String
    Private _ValorTributoMunicipalIbpt As String

    Private _discriminacaoXml As String

    Public Property ObservacoesServico As String
        Get
            Return _ObservacoesServico
        End Get
        Set(value As String)
            _ObservacoesServico = value
        End Set
    End Property

    Public Property DataVencimento As String
        Get
            Return _DataVencimento
        End Get
        Set(value As String)
            _DataVencimento = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored list reference itself, so items added through it change the
    ''' list this object holds.
    ''' </summary>
    Public Property ListaItensOS As List(Of ItemOS)
        Get
            Return _ListaItensOS
        End Get
        Set(value As List(Of ItemOS))
            _ListaItensOS = value
        End Set
    End Property

    ''' <summary>
    ''' Double is binary floating point, so a value such as 0.1 is not exact and summed amounts can
    ''' differ slightly in the last digits.
    ''' </summary>
    Public Property ValorServicos As Double
        Get
            Return _ValorServicos
        End Get
        Set(value As Double)
            _ValorServicos = value
        End Set
    End Property

    ''' <summary>
    ''' ValorLiquido is stored as given; nothing here derives it from ValorServicos, ValorDesconto
    ''' or TotalAcrescimo.
    ''' </summary>
    Public Property ValorLiquido As Double
        Get
            Return _ValorLiquido
        End Get
        Set(value As Double)
            _ValorLiquido = value
        End Set
    End Property

    Public Property TotalAcrescimo As Double
        Get
            Return _TotalAcrescimo
        End Get
        Set(value As Double)
            _TotalAcrescimo = value
        End Set
    End Property

    Public Property DSFDescricaoRPS As String
        Get
            Return _DSFDescricaoRPS
        End Get
        Set(value As String)
            _DSFDescricaoRPS = value
        End Set
    End Property

    Public Property DSFTributacao As String
        Get
            Return _DSFTributacao
        End Get
        Set(value As String)
            _DSFTributacao = value
        End Set
    End Property

    Public Property DSFDescricaoTributacao As String
        Get
            Return _DSFDescricaoTributacao
        End Get
        Set(value As String)
            _DSFDescricaoTributacao = value
        End Set
    End Property

    ''' <summary>
    ''' Because the type is Object, a number and its string form are different stored values, and
    ''' comparing them needs a conversion first.
    ''' </summary>
    Public Property NumeroOS As Object
        Get
            Return _NumeroOS
        End Get
        Set(value As Object)
            _NumeroOS = value
        End Set
    End Property

    Public Property PlanilhaOS As Object
        Get
            Return _PlanilhaOS
        End Get
        Set(value As Object)
            _PlanilhaOS = value
        End Set
    End Property

    Public Property ClienteCodTOMNota As String
        Get
            Return _ClienteCodTOMNota
        End Get
        Set(value As String)
            _ClienteCodTOMNota = value
        End Set
    End Property

    Public Property ItemListaServicoPersonalizado As String
        Get
            Return _ItemListaServicoPersonalizado
        End Get
        Set(value As String)
            _ItemListaServicoPersonalizado = value
        End Set
    End Property

    Public Property IbgeLocalPrestacaoServico As String
        Get
            Return _IbgeLocalPrestacaoServico
        End Get
        Set(value As String)
            _IbgeLocalPrestacaoServico = value
        End Set
    End Property

    Public Property MunicipioPrestacaoServico As String
        Get
            Return _MunicipioPrestacaoServico
        End Get
        Set(value As String)
            _MunicipioPrestacaoServico = value
        End Set
    End Property

    Public Property EstadoPrestacaoServico As String
        Get
            Return _EstadoPrestacaoServico
        End Get
        Set(value As String)
            _EstadoPrestacaoServico = value
        End Set
    End Property

    Public Property ValorDesconto As Double
        Get
            Return _ValorDesconto
        End Get
        Set(value As Double)
            _ValorDesconto = value
        End Set
    End Property

    ''' <summary>
    ''' ValorBruto is independent of ValorServicos here; setting one leaves the other unchanged.
    ''' </summary>
    Public Property ValorBruto As Double
        Get
            Return _ValorBruto
        End Get
        Set(value As Double)
            _ValorBruto = value
        End Set
    End Property

    ''' <summary>
    ''' The competence date is kept as text, so its format is whatever the caller supplied and is
    ''' never parsed here.
    ''' </summary>
    Public Property DataCompetencia As String
        Get
            Return _DataCompetencia
        End Get
        Set(value As String)
            _DataCompetencia = value
        End Set
    End Property

    ''' <summary>
    ''' The CEI code is stored as text, which keeps any leading zeros a numeric type would drop.
    ''' </summary>
    Public Property CodigoCEI As String
        Get
            Return _CodigoCEI
        End Get
        Set(value As String)
            _CodigoCEI = value
        End Set
    End Property

    Public Property ValorServicosSeparado As String
        Get
            Return _ValorServicosSeparado
        End Get
        Set(value As String)
            _ValorServicosSeparado = value
        End Set
    End Property

    Public Property QuantidadeServicosSeparado As String
        Get
            Return _QuantidadeServicosSeparado
        End Get
        Set(value As String)
            _QuantidadeServicosSeparado = value
        End Set
    End Property

    Public Property ValorTotalSeparado As String
        Get
            Return _ValorTotalSeparado
        End Get
        Set(value As String)
            _ValorTotalSeparado = value
        End Set
    End Property

    Public Property TributacaoDescricaoSeparada As String
        Get
            Return _TributacaoDescricaoSeparada
        End Get
        Set(value As String)
            _TributacaoDescricaoSeparada = value
        End Set
    End Property

    Public Property DescricaoServicoSeparada As String
        Get
            Return _DescricaoServicoSeparada
        End Get
        Set(value As String)
            _DescricaoServicoSeparada = value
        End Set
    End Property

    Public Property RpsCodigoTributacaoMunicipio As String
        Get
            Return _RpsCodigoTributacaoMunicipio
        End Get
        Set(value As String)
            _RpsCodigoTributacaoMunicipio = value
        End Set
    End Property

    Public Property RpsCnaeServico As String
        Get
            Return _RpsCnaeServico
        End Get
        Set(value As String)
            _RpsCnaeServico = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class keeps the written-out value in step with the numeric amounts; changing
    ''' ValorLiquido or ValorServicos does not update either Extenso string.
    ''' </summary>
    Public Property ValorNotaExtenso As String
        Get
            Return _ValorNotaExtenso
        End Get
        Set(value As String)
            _ValorNotaExtenso = value
        End Set
    End Property

    Public Property ValorLiquidoExtenso As String
        Get
            Return _ValorLiquidoExtenso
        End Get
        Set(value As String)
            _ValorLiquidoExtenso = value
        End Set
    End Property

    ''' <summary>
    ''' FormaPagamento and FormaPagamentoDescricao are set separately, so nothing here keeps the
    ''' code and its description consistent.
    ''' </summary>
    Public Property FormaPagamento As String
        Get
            Return _FormaPagamento
        End Get
        Set(value As String)
            _FormaPagamento = value
        End Set
    End Property

    Public Property FormaPagamentoDescricao As String
        Get
            Return _FormaPagamentoDescricao
        End Get
        Set(value As String)
            _FormaPagamentoDescricao = value
        End Set
    End Property


    Public Property PercentualIbpt As String
        Get
            Return _PercentualIbpt
        End Get
        Set(value As String)
            _PercentualIbpt = value
        End Set
    End Property

    Public Property ValorServicosIbpt As String
        Get
            Return _ValorServicosIbpt
        End Get
        Set(value As String)
            _ValorServicosIbpt = value
        End Set
    End Property

    Public Property ValorTributoFederalIbpt As String
        Get
            Return _ValorTributoFederalIbpt
        End Get
        Set(value As String)
            _ValorTributoFederalIbpt = value
        End Set
    End Property

    Public Property ValorTributoMunicipalIbpt As String
        Get
            Return _ValorTributoMunicipalIbpt
        End Get
        Set(value As String)
            _ValorTributoMunicipalIbpt = value
        End Set
    End Property

    ''' <summary>
    ''' The property name starts with a lowercase letter like its field; since VB names ignore case,
    ''' callers may write it either way.
    ''' </summary>
    Public Property discriminacaoXml As String
        Get
            Return _discriminacaoXml
        End Get
        Set(value As String)
            _discriminacaoXml = value
        End Set
    End Property


    ''' <summary>
    ''' Gives a short label made of the NFSe number, the RPS number, the client name and the
    ''' emission date.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' "dd/MM/yyyy" pads day and month to two digits, so day 5 of month 3 shows as 05/03
        ' followed by a four-digit year; "/" stands for the current culture's date separator, so
        ' some cultures print another character there. String.Format turns a Nothing argument into
        ' empty text, giving for example "NFSe: RPS:..." when NumeroNFSe is Nothing.
        Return String.Format("NFSe:{0} RPS:{1} - {2} - {3}", NumeroNFSe, NumeroRPS, ClienteRazao, DataEmissaoNFSe.ToString("dd/MM/yyyy"))
    End Function

End Class
End Namespace
