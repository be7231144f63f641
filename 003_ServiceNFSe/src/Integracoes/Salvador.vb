Namespace Integracoes
    ''' <summary>Salvador: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Salvador
        Inherits AbrasfV100
    End Class
End Namespace
