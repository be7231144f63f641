' Receives the JSON reply; property names must match its keys to deserialize.
Namespace Models.Aspec
Public Class DadosNFSeAspec
    Public Property msg As String
    Public Property RPS_NUM As String
    Public Property NumeroNfse As String
    Public Property Competencia As String
    Public Property codigoVerificacao As String
End Class
End Namespace
