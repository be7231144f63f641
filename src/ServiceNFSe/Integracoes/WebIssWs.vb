Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' WebISS: ABRASF 1.00 with situation query, or 2.02 with a synchronous batch and substitution
    ''' when the company's layout version says so.
    ''' </summary>
    Public Class WebIssWs
        Inherits AbrasfWs(Of WebIssWs)

        ''' <summary>Layout 2.02 when the company's layout version (ParametrosNFSe.VersaoLayout) says so.</summary>
        Public Shared Function UtilizaLayoutV202() As Boolean
            Return dadosConfigurador IsNot Nothing AndAlso dadosConfigurador.VersaoLayout = "2.02"
        End Function

        ''' <summary>
        ''' Under 2.02 a company that does not sign its cancellations cannot cancel through the web
        ''' service: the city hall cancels on request, and the program substitutes instead (code 4).
        ''' </summary>
        Public Shared Function UtilizaCancelamentoAdministrativo() As Boolean
            Return UtilizaLayoutV202() AndAlso Not dadosConfigurador.AssinarXmlCancelamento
        End Function

        Protected Overrides Function VersaoAtual() As String
            Return If(UtilizaLayoutV202(), "2.02", "1.00")
        End Function

        Protected Overrides Function Sincrono() As Boolean
            Return UtilizaLayoutV202()
        End Function

        Public Shared Function SubstituirNfse202(listaNotas As List(Of NotaDados), rpsSubstituido As String, numeroNfse As String, rpsSubstituto As String, codigoCancelamento As String) As String
            Return SubstituirNfse(listaNotas, numeroNfse, codigoCancelamento, rpsSubstituido, rpsSubstituto, vSERIE, vCODEMPRESA)
        End Function
    End Class
End Namespace
