Namespace Integracoes
    ''' <summary>Tchê Informática: ABRASF 2.04, synchronous batch.</summary>
    Public Class TcheInformatica
        Inherits AbrasfV204Sincrono
    End Class
End Namespace
