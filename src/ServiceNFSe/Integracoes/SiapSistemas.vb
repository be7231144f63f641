Namespace Integracoes
    ''' <summary>Siap Sistemas: ABRASF 2.03, synchronous batch.</summary>
    Public Class SiapSistemas
        Inherits AbrasfV203Sincrono
    End Class
End Namespace
