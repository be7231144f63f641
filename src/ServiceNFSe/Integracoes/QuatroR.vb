Namespace Integracoes
    ''' <summary>4R Sistemas: ABRASF 2.00, synchronous batch.</summary>
    Public Class QuatroR
        Inherits AbrasfV200Sincrono
    End Class
End Namespace
