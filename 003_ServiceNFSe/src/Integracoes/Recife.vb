Namespace Integracoes
    ''' <summary>Recife: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Recife
        Inherits ProvedorAbrasf(Of AbrasfV100)
    End Class
End Namespace
