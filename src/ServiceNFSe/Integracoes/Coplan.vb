Namespace Integracoes
    ''' <summary>Coplan: ABRASF 2.01, lot sent synchronously.</summary>
    Public Class Coplan
        Inherits AbrasfWs(Of Coplan)

        Public Sub New()
            ' Layout "2.01" with the synchronous-lot flag set.
            MyBase.New("2.01", True)
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            ' Swaps the lot number and protocol into the base call's order, protocol first.
            Return AbrasfWs(Of Coplan).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
