Namespace Integracoes
    ''' <summary>Coplan on ABRASF 2.02 (the cities whose configured URL names 202); otherwise the callers use Coplan.</summary>
    Public Class CoplanV202
        Inherits AbrasfWs(Of CoplanV202)

        Public Sub New()
            MyBase.New("2.02", True)
        End Sub

        Public Shared Function UtilizaLayoutV202() As Boolean
            Return UrlContem("202")
        End Function

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return AbrasfWs(Of CoplanV202).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
