Namespace Integracoes
    ''' <summary>Modernização Pública: ABRASF 2.02, synchronous batch.</summary>
    Public Class ModernizacaoPublica
        Inherits AbrasfV202Sincrono
    End Class
End Namespace
