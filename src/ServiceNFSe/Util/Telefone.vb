Namespace Util
''' <summary>
''' Phone number split into area code (DDD) and number, see Funcoes.SepararNumeroTelefone.
''' </summary>
Public Class Telefone
    Public Property DDD As String
    Public Property Numero As String
End Class
End Namespace
