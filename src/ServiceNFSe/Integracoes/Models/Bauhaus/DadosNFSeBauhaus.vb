' Groups a DadosNfse value and a Message value as one reply.
Namespace Models.Bauhaus
Public Class DadosNFSeBauhaus
    Public Property DadosNfse As DadosNfse
    Public Property Message As Message
End Class
End Namespace
