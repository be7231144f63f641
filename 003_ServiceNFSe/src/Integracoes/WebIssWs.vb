Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' WebISS: ABRASF 1.00 with situation query, or 2.02 (synchronous batch, substitution) when the
    ''' company's layout version (ParametrosNFSe.VersaoLayout) is 2.02.
    ''' </summary>
    Public Class WebIssWs
        Inherits ProvedorAbrasf(Of PerfilWebIssWs)

        Public Shared Function UtilizaLayoutV202() As Boolean
            Return Funcoes.dadosConfigurador.VersaoLayout = "2.02"
        End Function

        ''' <summary>
        ''' Under 2.02 a company that does not sign its cancellations cannot cancel through the web
        ''' service: the city hall cancels on request, and the program substitutes instead (code 4).
        ''' </summary>
        Public Shared Function UtilizaCancelamentoAdministrativo() As Boolean
            Return UtilizaLayoutV202() AndAlso Not Funcoes.dadosConfigurador.AssinarXmlCancelamento
        End Function

        Public Shared Shadows Function GerarXml(notas As List(Of NotaDados), Optional rpsSubstituido As String = "", Optional numeroRps As String = "") As String
            Return Ws().GerarLote(notas, rpsSubstituido, numeroRps)
        End Function

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return Ws().ConsultarSituacao(protocolo)
        End Function

        Public Shared Function SubstituirNfse202(notas As List(Of NotaDados), rpsSubstituido As String, nfseSubstituida As String, numeroRps As String, codigoCancelamento As String) As String
            Return Ws().Substituir(notas, rpsSubstituido, nfseSubstituida, codigoCancelamento)
        End Function
    End Class

    ''' <summary>The profile of WebIssWs.</summary>
    Public Class PerfilWebIssWs
        Inherits AbrasfWs

        Public Sub New()
            MyBase.New(If(WebIssWs.UtilizaLayoutV202(), "2.02", "1.00"), WebIssWs.UtilizaLayoutV202())
        End Sub
    End Class
End Namespace
