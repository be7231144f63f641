Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>e-ISS NF-e: ABRASF 2.02 with the company's authentication key (ChaveAutenticacao) in the request; only the cancellation is used (code 1, error in the issue).</summary>
    Public Class EIssNfe
        Inherits AbrasfWs(Of EIssNfe)

        Protected Overrides Function Corpo() As String
            Return CorpoSoap.Replace("<nfseCabecMsg>", $"<ChaveAutenticacao>{Security.SecurityElement.Escape(dadosConfigurador.ChaveAutenticacao)}</ChaveAutenticacao><nfseCabecMsg>")
        End Function
    End Class
End Namespace
