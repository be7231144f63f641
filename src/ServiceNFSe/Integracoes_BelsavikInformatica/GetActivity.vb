' Holds one activity's code, description and ISS type as plain text.
Namespace Integracoes_BelsavikInformatica
Public Class GetActivity
    Property intCodigoAtividade As String
    Property strDescricaoAtividade As String
    Property tipoIss As String

End Class
End Namespace
