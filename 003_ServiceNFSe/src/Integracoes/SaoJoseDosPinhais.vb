Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' São José dos Pinhais: ABRASF 1.00, asynchronous batch; a substitution is a batch whose RPS
    ''' names the one it replaces.
    ''' </summary>
    Public Class SaoJoseDosPinhais
        Inherits AbrasfWs(Of SaoJoseDosPinhais)

        Public Sub New()
            Versao = "1.00"
        End Sub
    End Class
End Namespace
