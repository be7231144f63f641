' Holds one service invoice's data as plain strings with no parsing or checks, so dates,
' competence period and the ISS-withheld flag keep whatever text format the caller assigns.
Namespace Models.Bauhaus

    Public Class DadosNfse
        Public Property CodigoValidacao As String
        Public Property LinkNfse As String
        Public Property SituacaoNfse As String
        Public Property MunicipioPrestacao As String
        Public Property IssRetido As String
        Public Property NumeroNfse As String
        Public Property DataEmissao As String
        Public Property Competencia As String
        Public Property Mensagem As String
        Public Property Numero As String
        Public Property DataCancelamento As String

    End Class
End Namespace
