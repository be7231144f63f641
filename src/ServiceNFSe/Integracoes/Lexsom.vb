Namespace Integracoes
    ''' <summary>Lexsom: ABRASF 1.00 (situation and period queries).</summary>
    Public Class Lexsom
        Inherits AbrasfV100SerieNumero
    End Class
End Namespace
