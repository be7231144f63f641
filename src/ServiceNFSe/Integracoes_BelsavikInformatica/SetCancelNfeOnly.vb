' Carries the fields of a single-note cancellation, each defaulting to empty.
Namespace Integracoes_BelsavikInformatica
Public Class SetCancelNfeOnly

    Property im As String = ""
    Property numeroNota As String = ""
    Property motivoCancelamento As String = ""

End Class
End Namespace
