Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Acessor Público: ABRASF 2.02, synchronous lot.</summary>
    Public Class AcessorPublico
        Inherits AbrasfWs(Of AcessorPublico)

        Public Sub New()
            EnvioSincrono = True
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, codEmpresa As Integer) As String
            Return AbrasfWs(Of AcessorPublico).ConsultarLoteRps(codEmpresa, vPROTOCOLO, numeroLote)
        End Function

        Public Shared Shadows Function ConsultarNfsePorRps(numeroLote As String, numeroRps As String, codEmpresa As Integer) As String
            Return AbrasfWs(Of AcessorPublico).ConsultarNfsePorRps(codEmpresa, numeroRps, vSERIE, numeroLote)
        End Function
    End Class
End Namespace
