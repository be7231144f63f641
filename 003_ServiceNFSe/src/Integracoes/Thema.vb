Namespace Integracoes
    ''' <summary>Thema: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Thema
        Inherits ProvedorAbrasf(Of AbrasfV100)
    End Class
End Namespace
