Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' SimplISS: ABRASF 1.00 with situation query, or 2.03 when the company's layout version
    ''' (ParametrosNFSe.VersaoLayout) is 2.03; asynchronous batch.
    ''' </summary>
    Public Class SimplIss
        Inherits ProvedorAbrasf(Of PerfilSimplIss)

        Public Shared Function UtilizaLayoutV203() As Boolean
            Return Funcoes.dadosConfigurador.VersaoLayout = "2.03"
        End Function

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return Ws().ConsultarLote(protocolo)
        End Function

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return Ws().ConsultarSituacao(protocolo)
        End Function

        ''' <summary>The cancellation passes the RPS series before the RPS number.</summary>
        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, serieRps As String, numeroRps As String, numeroNfse As String) As DataTable
            Return Ws().Processar(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class

    ''' <summary>The profile of SimplIss.</summary>
    Public Class PerfilSimplIss
        Inherits AbrasfWs

        Public Sub New()
            MyBase.New(If(SimplIss.UtilizaLayoutV203(), "2.03", "1.00"))
        End Sub
    End Class
End Namespace
