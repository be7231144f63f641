Namespace Integracoes
    ''' <summary>Portal Tributário: ABRASF 2.04, synchronous batch.</summary>
    Public Class PortalTributario
        Inherits AbrasfV204Sincrono
    End Class
End Namespace
