Namespace Integracoes
    ''' <summary>ISS Web's web service: ABRASF 2.01 (synchronous lot) where the configured URL names it, 1.00 otherwise.</summary>
    Public Class IssWebWs
        Inherits AbrasfWs(Of IssWebWs)

        ''' <summary>
        ''' The version and flag are handed to AbrasfWs unchanged; the version the requests carry is
        ''' chosen per call by VersaoAtual below.
        ''' </summary>
        Public Sub New()
            MyBase.New("2.02", True)
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            ' The base call takes the protocol before the lot number, so the two are swapped here.
            Return AbrasfWs(Of IssWebWs).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function

        Public Shared Function UtilizaLayoutPadraoAbrasf201() As Boolean
            Return UrlContem("2.01", "201", "abrasf")
        End Function

        Protected Overrides Function VersaoAtual() As String
            ' Rechecks the configured URL on each call. A URL matching any of the three markers
            ' gives "2.01"; any other URL gives "1.00".
            Return If(UtilizaLayoutPadraoAbrasf201(), "2.01", "1.00")
        End Function
    End Class
End Namespace
