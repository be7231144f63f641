Namespace Integracoes
    ''' <summary>Sinsoft: ABRASF 2.03 queries and cancellation, no client certificate.</summary>
    Public Class Sinsoft
        Inherits AbrasfV203Sincrono
    End Class
End Namespace
