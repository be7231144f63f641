Namespace Integracoes
    ''' <summary>Libre: ABRASF 2.02, substitution.</summary>
    Public Class Libre
        Inherits AbrasfWs(Of Libre)
    End Class
End Namespace
