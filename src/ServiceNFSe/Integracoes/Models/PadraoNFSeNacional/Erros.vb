Namespace Models.PadraoNFSeNacional
''' <summary>
''' One item of the reply's "erros" list. Parametros is kept as it comes (text or a JSON array).
''' </summary>
Public Class Erros
    Public Property Parametros As Object
    Public Property Codigo As String
    Public Property Descricao As String
    Public Property Complemento As String
End Class

''' <summary>
''' The reply's single "erro" object.
''' </summary>
Public Class Erro
    Public Property codigo As String
    Public Property descricao As String
    Public Property complemento As String
End Class
End Namespace
