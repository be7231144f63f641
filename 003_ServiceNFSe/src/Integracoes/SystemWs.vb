Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' System: ABRASF 2.02, synchronous batch and substitution. The send reply is read as a
    ''' synchronous one, whatever service the caller names.
    ''' </summary>
    Public Class SystemWs
        Inherits ProvedorAbrasf(Of AbrasfV202Sincrono)

        Public Shared Shadows Function ConsultarNfse(codEmpresa As Integer, numeroNfse As String) As String
            Return Ws().ConsultarNfse(numeroNfse)
        End Function

        Public Shared Function SubstituirNfse(notas As List(Of NotaDados), rpsSubstituido As String, nfseSubstituida As String, numeroRps As String) As String
            Return Ws().Substituir(notas, rpsSubstituido, nfseSubstituida, "1")
        End Function

        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            If servico = Enumeradores.Servicos.EnviarLoteRps Then servico = Enumeradores.Servicos.EnviarLoteRpsSincrono
            Return Ws().Processar(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class
End Namespace
