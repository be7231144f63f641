Namespace Integracoes
    ''' <summary>DBSeller: ABRASF 1.00 (situation and period queries; a substitution is a lot whose RPS names the replaced one).</summary>
    Public Class DbSeller
        Inherits AbrasfWs(Of DbSeller)

        Public Sub New()
            MyBase.New("1.00", False)
        End Sub

        Public Shared Function RetornaUrlAutenticidade(url As String, cnpj As String, numeroNfse As String, codigoVerificacao As String) As String
            Return MontarUrlNfse(url, cnpj, numeroNfse, codigoVerificacao)
        End Function
    End Class
End Namespace
