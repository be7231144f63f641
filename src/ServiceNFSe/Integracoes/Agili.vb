Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Agili: ABRASF in Agili's namespace; layout 1.00 in Ariquemes (one RPS goes by GerarNfse), 2.02 elsewhere.</summary>
    Public Class Agili
        Inherits AbrasfWs(Of Agili)

        ''' <summary>
        ''' Sets only the namespace the requests are written in; no version is passed here, because
        ''' VersaoAtual below picks it.
        ''' </summary>
        Public Sub New()
            NamespaceXml = "http://www.agili.com.br/nfse_v_1.00.xsd"
        End Sub

        ''' <summary>
        ''' True only when company data is loaded and its city is exactly "ARIQUEMES"; with no
        ''' company data the answer is False, which means 2.02.
        ''' </summary>
        Public Shared Function UtilizaLayoutV100() As Boolean
            Return dadosEmpresa IsNot Nothing AndAlso dadosEmpresa.Cidade = "ARIQUEMES"
        End Function

        Protected Overrides Function VersaoAtual() As String
            Return If(UtilizaLayoutV100(), "1.00", "2.02")
        End Function

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            ' Swaps the order of the lot number and the protocol, since the base call takes the
            ' protocol first.
            Return AbrasfWs(Of Agili).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
