Namespace Integracoes
    ''' <summary>Solução Pública: the ABRASF 2.03 batch file, for upload on the city's site.</summary>
    Public Class SolucaoPublica
        Inherits AbrasfWs(Of SolucaoPublica)

        Public Sub New()
            Versao = "2.03"
        End Sub
    End Class
End Namespace
