Namespace Integracoes
    ''' <summary>SIL Tecnologia, ABRASF 2.04 layout: synchronous batch and substitution.</summary>
    Public Class SilTecnologiaV204
        Inherits AbrasfV204Sincrono
    End Class
End Namespace
