Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Janela Única: ABRASF 2.02.</summary>
    Public Class JanelaUnica
        Inherits AbrasfWs(Of JanelaUnica)

        Public Shared Shadows Function ConsultarNfsePorRps(numeroRps As String) As String
            ' Only the RPS number comes from the caller. The company, series and lot come from
            ' shared globals, which must hold the current lot.
            Return AbrasfWs(Of JanelaUnica).ConsultarNfsePorRps(vCODEMPRESA, numeroRps, vSERIE, vNUMEROLOTE)
        End Function
    End Class
End Namespace
