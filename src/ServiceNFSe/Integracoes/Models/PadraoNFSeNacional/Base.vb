' Reply shape with plain string fields and a nested simples object. Error data can arrive either
' as the erros list or as a single erro.
Namespace Models.PadraoNFSeNacional
Public Class Base
    Public Property tipoAmbiente As String
    Public Property versaoAplicativo As String
    Public Property dataHoraProcessamento As String
    Public Property chaveAcesso As String
    Public Property nfseXmlGZipB64 As String
    Public Property eventoXmlGZipB64 As String
    Public Property erros As List(Of Erros)
    Public Property erro As Erro
    Public Property simples As simples
End Class

Public Class simples
    Public Property mei As String
End Class
End Namespace
