Namespace Integracoes
    ''' <summary>
    ''' São José dos Pinhais: ABRASF 1.00, asynchronous batch; a substitution is a batch whose RPS
    ''' names the one it replaces.
    ''' </summary>
    Public Class SaoJoseDosPinhais
        Inherits AbrasfV100
    End Class
End Namespace
