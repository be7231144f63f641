Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' SimplISS: ABRASF 1.00 with situation query, or 2.03 when the company's layout version says
    ''' so; asynchronous batch.
    ''' </summary>
    Public Class SimplIss
        Inherits AbrasfWs(Of SimplIss)

        ''' <summary>Layout 2.03 when the company's layout version (ParametrosNFSe.VersaoLayout) says so.</summary>
        Public Shared Function UtilizaLayoutV203() As Boolean
            Return dadosConfigurador IsNot Nothing AndAlso dadosConfigurador.VersaoLayout = "2.03"
        End Function

        Protected Overrides Function VersaoAtual() As String
            Return If(UtilizaLayoutV203(), "2.03", "1.00")
        End Function

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return AbrasfWs(Of SimplIss).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function

        ''' <summary>The cancellation passes the RPS series before the RPS number.</summary>
        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, serieRps As String, numeroRps As String, numeroNfse As String) As DataTable
            Return AbrasfWs(Of SimplIss).ProcessarRespostas(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class
End Namespace
