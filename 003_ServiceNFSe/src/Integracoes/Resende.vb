Namespace Integracoes
    ''' <summary>Resende: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Resende
        Inherits ProvedorAbrasf(Of AbrasfV100)
    End Class
End Namespace
