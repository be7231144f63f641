Namespace Integracoes
    ''' <summary>Metropolis Web: ABRASF 1.00 (situation query).</summary>
    Public Class MetropolisWeb
        Inherits AbrasfV100SerieNumero
    End Class
End Namespace
