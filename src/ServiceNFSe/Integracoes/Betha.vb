Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Betha: ABRASF 1.00 (e-Nota contribuinte) or 2.02, as the configured URL says.
    ''' </summary>
    Public Class Betha
        Inherits AbrasfWs(Of Betha)

        Public Sub New()
            NamespaceXml = "http://www.betha.com.br/e-nota-contribuinte-ws"
            NamespaceServico = "http://www.betha.com.br/e-nota-contribuinte-ws"
            AcaoSoap = "{0}"
        End Sub

        ''' <summary>The 2.02 service is the one whose URL does not name the 1.00 e-Nota service.</summary>
        Public Shared Function UtilizaLayout202() As Boolean
            Return dadosConfigurador IsNot Nothing AndAlso Not If(dadosConfigurador.UrlWebService, "").ToLower().Contains("e-nota-contribuinte-ws")
        End Function

        Protected Overrides Function VersaoAtual() As String
            Return If(UtilizaLayout202(), "2.02", "1.00")
        End Function

        ''' <summary>GerarLoteRPS sends the 2.02 lot to RecepcionarLoteRpsSincrono, so it is written as one.</summary>
        Protected Overrides Function Sincrono() As Boolean
            Return UtilizaLayout202()
        End Function
    End Class
End Namespace
