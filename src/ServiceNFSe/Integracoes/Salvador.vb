Namespace Integracoes
    ''' <summary>Salvador: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Salvador
        Inherits AbrasfV100SerieNumero
    End Class
End Namespace
