Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Tchê Informática: ABRASF 2.04, synchronous batch.</summary>
    Public Class TcheInformatica
        Inherits ProvedorAbrasf(Of AbrasfV204Sincrono)

        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, numeroRps As String, serieRps As String, numeroNfse As String, chaveAcesso As String) As DataTable
            Return Ws().Processar(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class
End Namespace
