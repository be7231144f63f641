Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Libre: ABRASF 2.02, substitution.</summary>
    Public Class Libre
        Inherits AbrasfWs(Of Libre)

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer, codigoCancelamento As String) As String
            Return AbrasfWs(Of Libre).CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento)
        End Function

        Public Shared Shadows Function SubstituirNfse(numeroNfse As String, listaNotas As List(Of NotaDados), codigoCancelamento As String, codigoIbge As String) As String
            Return AbrasfWs(Of Libre).SubstituirNfse(listaNotas, numeroNfse, codigoCancelamento, String.Empty, String.Empty, vSERIE, vCODEMPRESA)
        End Function
    End Class
End Namespace
