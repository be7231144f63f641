Namespace Integracoes
    ''' <summary>Vila Velha: ABRASF 2.03, synchronous batch (GerarLoteRPS reads its reply as one).</summary>
    Public Class VilaVelhaWs
        Inherits AbrasfV203Sincrono
    End Class
End Namespace
