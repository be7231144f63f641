Namespace Integracoes
    ''' <summary>IPM Sistemas on ABRASF 2.04 (synchronous lot); the IPM file service is IpmSistemas.</summary>
    Public Class IpmSistemasAbrasf
        Inherits AbrasfWs(Of IpmSistemasAbrasf)

        Public Sub New()
            MyBase.New("2.04", True)
        End Sub

        Public Shared Function ConsultarNfseFaixaEnvio(codEmpresa As Integer, numeroNfse As String) As String
            Return ConsultarNfseFaixa(codEmpresa, numeroNfse)
        End Function
    End Class
End Namespace
