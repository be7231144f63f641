' Holds the numbers, series, dates, competence, verification code and link of an RPS and its
' NFS-e, plus database fields for the batch send code, ISS withholding and value, XML path and
' batch number; it has no logic.
Namespace Models
Public Class DadosNFSe
    Public Property NumeroRps As Integer
    Public Property SerieRps As String

    Public Property DataEmissaoRPS As Date
    Public Property NumeroNFSe As String
    Public Property DataEmissaoNFSe As Date

    Public Property Competencia As String
    Public Property CodigoVerificacao As String

    Public Property CodigoIdentificacao As String
    Public Property UrlNFSe As String


    ''' ' Propriedades adicionais para db ' '
    Public Property CodEnvioLoteRPS As Integer
    Public Property IssRetido As Boolean
    Public Property ValorIss As Double
    Public Property PathXmlNfse As String
    Public Property NumeroLote As Integer
End Class
End Namespace
