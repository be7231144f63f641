' Holds the data for one service invoice (customer, RPS, taxes, IBPT transparency text and
' service-post address) as plain properties and public fields with no logic of its own, so any
' validation or formatting is up to the code that fills and reads it. Members with an initializer
' start as an empty string, while string members without one start as Nothing.
Imports ConsultasSQL
Imports NFe_Util_2G

Namespace Models
Partial Public Class NotaDados
    ''' <summary>
    ''' Integer, so a customer that was never assigned reads as 0 rather than Nothing.
    ''' </summary>
    Public Property CodCliente As Integer
    Public Property ClienteAtividade As String
    Public Property ClienteRazao As String
    Public Property ClienteFantasia As String
    Public Property ClienteNaturezaOperacao As String
    Public Property ClienteEndereco As String
    Public Property ClienteEnderecoNumero As String
    Public Property ClienteBairro As String
    Public Property ClienteCEP As String
    Public Property ClienteCidade As String
    Public Property ClienteEstado As String
    Public Property ClienteTelefone As String
    Public Property ClienteTelefone2 As String
    Public Property ClienteFax As String
    Public Property ClienteComplementoEndereco As String
    Public Property ClienteInscricaoMunicipal As String
    Public Property ClienteInscricaoEstadual As String
    ''' <summary>
    ''' Unlike the three IBGE properties after it, this one has no initializer, so readers must
    ''' allow for Nothing here.
    ''' </summary>
    Public Property IbgeNotaFiscal As String
    Public Property IbgeClienteDadosGerais As String = ""
    Public Property IbgeIncidenciaIss As String = ""
    Public Property IbgePrestacaoServico As String = ""
    Public Property MunicipioIss As String = ""
    Public Property EstadoIss As String = ""
    Public Property MunicipioPrestacao As String = ""
    Public Property EstadoPrestacao As String = ""
    Public Property ClienteEmailNotaDigital As String = ""
    Public Property ClienteObservacoes As String
    Public Property DiscriminacaoServico As String
    Public Property ObservacoesServico As String
    Public Property NumeroRps As String
    Public Property SerieRps As String
    Public Property Status As String
    ''' <summary>
    ''' Both dates are kept as strings, so this class imposes no date format.
    ''' </summary>
    Public Property DataEmissao As String
    Public Property DataMovimento As String
    Public Property CnpjCpf As String
    ''' <summary>
    ''' Two separate service totals are held side by side, and nothing here keeps them in step.
    ''' </summary>
    Public Property ValorServicos As Double
    Public Property ValorServicosDSF As Double
    Public Property ValorPIS As Double
    Public Property ValorCOFINS As Double
    Public Property ValorINSS As Double
    Public Property ValorIR As Double
    Public Property ValorCSLL As Double
    Public Property ValorISS As Double
    ''' <summary>
    ''' VISS is a string alongside the Double ValorISS, and the class does not link the two values.
    ''' </summary>
    Public Property VISS As String
    Public Property ValorDesconto As Double
    Public Property ValorDescontosImpostos As Double
    ''' <summary>
    ''' These deduction flags default to False, so a tax is deducted only when a caller sets its
    ''' flag.
    ''' </summary>
    Public Property DeduzISS As Boolean
    Public Property DeduzPIS As Boolean
    Public Property DeduzCOFINS As Boolean

    ''' <summary>
    ''' Transparency settings, including the percentages, are stored as strings defaulting to "", so
    ''' consumers must parse them and treat "" as unset.
    ''' </summary>
    Public usaTransparenciaImpostos As String = ""
    Public tipoIndiceUtilizado As String = ""
    Public percentualPadrao As String = ""
    Public percentualServico As String = ""
    Public percentualIbpt As String = ""
    Public textoIbpt As String = ""


    ''' <summary>
    ''' Service-post data comes in three groups: place of service, place of tax incidence, then the
    ''' post's own contact and address, all defaulting to "".
    ''' </summary>
    Public CodPostoServico As String = ""
    Public PostoServicoClienteCidadePrestacao As String = ""
    Public PostoServicoClienteEstadoPrestacao As String = ""
    Public PostoServicoClienteIBGEPrestacao As String = ""

    Public PostoServicoClienteCidadeIncidencia As String = ""
    Public PostoServicoClienteEstadoIncidencia As String = ""
    Public PostoServicoClienteIBGEIncidencia As String = ""

    Public PostoServicoClienteCEP As String = ""
    Public PostoServicoClienteEndereco As String = ""
    Public PostoServicoClienteNumCasa As String = ""
    Public PostoServicoClienteBairro As String = ""
    Public PostoServicoClienteComplementoEndereco As String = ""
    Public PostoServicoClienteCidade As String = ""
    Public PostoServicoClienteEstado As String = ""
    Public PostoServicoClienteTelefone As String = ""
    Public PostoServicoClienteEmail As String = ""
    Public PostoServicoClienteIBGE As String = ""

End Class
End Namespace
