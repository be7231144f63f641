Namespace Integracoes
    ''' <summary>IIBrasil: ABRASF 2.04, synchronous send of one RPS.</summary>
    Public Class IIBrasil
        Inherits AbrasfV204Sincrono
    End Class
End Namespace
