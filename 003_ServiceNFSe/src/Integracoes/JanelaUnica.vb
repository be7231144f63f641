Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Janela Única: ABRASF 2.02.</summary>
    Public Class JanelaUnica
        Inherits AbrasfWs(Of JanelaUnica)

        Public Shared Shadows Function ConsultarLoteRps(protocolo As String) As String
            Return AbrasfWs(Of JanelaUnica).ConsultarLoteRps(vCODEMPRESA, protocolo, vNUMEROLOTE)
        End Function

        Public Shared Shadows Function ConsultarNfsePorRps(numeroRps As String) As String
            Return AbrasfWs(Of JanelaUnica).ConsultarNfsePorRps(vCODEMPRESA, numeroRps, vSERIE, vNUMEROLOTE)
        End Function
    End Class
End Namespace
