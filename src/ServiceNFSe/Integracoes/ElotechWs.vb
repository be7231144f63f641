Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Elotech's web service: ABRASF 2.03 (synchronous lot, substitution) where the configured URL names 2.03; 2.02 (synchronous lot) otherwise, as the window sends and reads it.</summary>
    Public Class ElotechWs
        Inherits AbrasfWs(Of ElotechWs)

        ''' <summary>
        ''' The base is built with version "2.02" and the synchronous-lot flag set to True.
        ''' VersaoAtual below can still report "2.03" at run time.
        ''' </summary>
        Public Sub New()
            MyBase.New("2.02", True)
        End Sub

        ''' <summary>
        ''' Passes three text markers to UrlContem. A True result switches VersaoAtual to "2.03" and
        ''' also turns on PermiteSubstituicao.
        ''' </summary>
        Public Shared Function UtilizaLayout203() As Boolean
            Return UrlContem("2.03", "203", "v2")
        End Function

        ''' <summary>
        ''' Substitution follows the layout exactly: it is allowed only while UtilizaLayout203 is
        ''' True.
        ''' </summary>
        Public Shared Function PermiteSubstituicao() As Boolean
            Return UtilizaLayout203()
        End Function

        ''' <summary>
        ''' Without layout 2.03, the version comes from the base's Versao.
        ''' </summary>
        Protected Overrides Function VersaoAtual() As String
            Return If(UtilizaLayout203(), "2.03", Versao)
        End Function

        ''' <summary>
        ''' The protocol comes from the shared vPROTOCOLO rather than a parameter, so it must be set
        ''' before this call.
        ''' </summary>
        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String) As String
            Return AbrasfWs(Of ElotechWs).ConsultarLoteRps(codEmpresa, vPROTOCOLO, numeroLote)
        End Function

        ''' <summary>
        ''' The company code handed to the base is the shared vCODEMPRESA.
        ''' </summary>
        Public Shared Shadows Function CancelarNfse(cpfCnpjPrestador As String, numeroNfse As String, codigoCancelamento As String) As String
            Return AbrasfWs(Of ElotechWs).CancelarNfse(vCODEMPRESA, numeroNfse, codigoCancelamento)
        End Function

        Public Shared Shadows Function ConsultarNfse(codEmpresa As Integer, dataInicial As String, dataFinal As String, serie As String, cpfCnpjPrestador As String, numeroNfse As String) As String
            Return AbrasfWs(Of ElotechWs).ConsultarNfse(codEmpresa, dataInicial, dataFinal, cpfCnpjPrestador, numeroNfse)
        End Function

        ''' <summary>
        ''' Arguments are reordered for the base: the NFS-e number and cancellation code come before
        ''' the two RPS values, and the series and company come from vSERIE and vCODEMPRESA.
        ''' </summary>
        Public Shared Shadows Function SubstituirNfse(listaNotas As List(Of NotaDados), rpsSubstituido As String, numeroNfse As String, rpsSubstituto As String, codigoCancelamento As String) As String
            Return AbrasfWs(Of ElotechWs).SubstituirNfse(listaNotas, numeroNfse, codigoCancelamento, rpsSubstituido, rpsSubstituto, vSERIE, vCODEMPRESA)
        End Function
    End Class
End Namespace
