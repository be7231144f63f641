Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>System: ABRASF 2.02, synchronous batch and substitution.</summary>
    Public Class SystemWs
        Inherits AbrasfV202Sincrono

        Public Shared Shadows Function ConsultarNfse(codEmpresa As Integer, numeroNfse As String) As String
            ' A query by NFS-e number goes to the range query, ConsultarNfseFaixa.
            Return ConsultarNfseFaixa(codEmpresa, numeroNfse)
        End Function

        Public Shared Shadows Function SubstituirNfse(listaNotas As List(Of NotaDados), rpsSubstituido As String, numeroNfse As String, rpsSubstituto As String) As String
            ' The cancellation code is fixed at "1". Series and company come from the globals
            ' vSERIE and vCODEMPRESA.
            Return AbrasfV202Sincrono.SubstituirNfse(listaNotas, numeroNfse, "1", rpsSubstituido, rpsSubstituto, vSERIE, vCODEMPRESA)
        End Function

        ''' <summary>The batch is synchronous, whichever send the caller names.</summary>
        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            ' Only EnviarLoteRps is remapped. Every other service is passed on unchanged.
            If servico = Enumeradores.Servicos.EnviarLoteRps Then servico = Enumeradores.Servicos.EnviarLoteRpsSincrono
            Return AbrasfV202Sincrono.ProcessarRespostas(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class
End Namespace
