Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' The BH-ISS web service (ABRASF 1.00, ws.bhiss.pbh.gov.br), which PortoAlegre already
    ''' speaks; only the lot query's argument order and the reply reader's text arguments differ.
    ''' </summary>
    Public Class BhWs
        Inherits PortoAlegre

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As String, numeroLote As String, protocolo As String) As String
            Return PortoAlegre.ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function

        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return PortoAlegre.ProcessarRespostas(servico, arquivoResposta, serieRps, CInt(Val(numeroRps)), numeroNfse)
        End Function
    End Class
End Namespace
