' Holds a file listing, each entry carrying a name and modification value.
Namespace Models.BuscarArquivosBucket
Public Class Base
    Public Property Arquivos As List(Of Arquivos)
End Class
Public Class Arquivos
    Public Property NomeArquivo As String
    ''' <summary>
    ''' With no As clause, this property is typed Object.
    ''' </summary>
    Public Property DataModificacao
End Class
End Namespace
