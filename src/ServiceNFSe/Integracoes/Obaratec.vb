Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Obaratec: ABRASF 2.04, synchronous batch.</summary>
    Public Class Obaratec
        Inherits AbrasfV204Sincrono

        ''' <summary>The cancellation passes the NFS-e number first and the RPS second.</summary>
        Public Shared Shadows Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, numeroNfse As String, numeroRps As String) As DataTable
            Return AbrasfV204Sincrono.ProcessarRespostas(servico, arquivoResposta, numeroRps, "", numeroNfse)
        End Function
    End Class
End Namespace
