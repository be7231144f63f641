Namespace Integracoes_BelsavikInformatica
''' <summary>
''' Every field, amounts and rates included, is text that defaults to an empty string, so values
''' must be formatted before they are assigned. Taker and service-location addresses are kept as
''' separate field groups.
''' </summary>
Public Class SetInvoice

    ''' <summary>
    ''' Properties with no access modifier in a class are Public, so callers can read or overwrite
    ''' any field after construction, and an unset field is empty rather than Nothing, so string
    ''' calls on it don't throw.
    ''' </summary>
    Property im As String = ""
    Property NumeroNota As String = ""
    Property DataEmissao As String = ""
    Property NomeTomador As String = ""
    Property tipoDocTomador As String = ""
    Property documentoTomador As String = ""
    Property InscricaoEstadualTomador As String = ""
    Property logradouroTomador As String = ""
    Property numeroTomador As String = ""
    Property complementoTomador As String = ""
    Property bairroTomador As String = ""
    Property cidadeTomador As String = ""
    Property ufTomador As String = ""
    Property PAISTomador As String = ""
    Property emailTomador As String = ""
    Property logradouroServico As String = ""
    ''' <summary>
    ''' CEPTomador is declared among the service-location fields, so member order does not follow
    ''' the address groups.
    ''' </summary>
    Property CEPTomador As String = ""
    Property numeroServico As String = ""
    Property complementoServico As String = ""
    Property bairroServico As String = ""
    Property cidadeServico As String = ""
    Property ufServico As String = ""
    ''' <summary>
    ''' These flags are plain text, and nothing in this class checks their values.
    ''' </summary>
    Property issRetido As String = ""
    Property devidoNoLocal As String = ""
    Property observacao As String = ""
    Property INSS As String = ""
    Property IRPJ As String = ""
    Property CSLL As String = ""
    Property COFINS As String = ""
    Property PISPASEP As String = ""
    ''' <summary>
    ''' The service-location CEP and country come after the tax amounts.
    ''' </summary>
    Property CEPServico As String = ""
    Property PAISServico As String = ""
    Property descricao As String = ""
    Property atividade As String = ""
    ''' <summary>
    ''' Nothing here derives baseCalculo, valorIss or valorTotalNota from the other amounts, so the
    ''' caller must keep them consistent.
    ''' </summary>
    Property valor As String = ""
    Property aliquota As String = ""
    Property deducaoMaterial As String = ""
    Property descontoCondicional As String = ""
    Property descontoIncondicional As String = ""
    Property valorDeducao As String = ""
    Property baseCalculo As String = ""
    Property valorIss As String = ""
    Property valorTotalNota As String = ""
    Property tipoEnquadramento As String = ""
    Property tipoIss As String = ""
    Property hashMd5 As String = ""


End Class
End Namespace
