Namespace Integracoes
    ''' <summary>Solução Pública: the ABRASF 2.03 batch file, for upload on the city's site.</summary>
    Public Class SolucaoPublica
        Inherits AbrasfV203
    End Class
End Namespace
