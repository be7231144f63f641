Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Gestão ISS: ABRASF 2.04, synchronous lot.</summary>
    Public Class GestaoIss
        Inherits AbrasfWs(Of GestaoIss)

        Public Sub New()
            Versao = "2.04"
            EnvioSincrono = True
        End Sub

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer, codigoCancelamento As String) As String
            Return AbrasfWs(Of GestaoIss).CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento)
        End Function
    End Class
End Namespace
