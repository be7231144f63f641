Namespace Integracoes
    ''' <summary>DBSeller: ABRASF 1.00 (situation and period queries; a substitution is a lot whose RPS names the replaced one).</summary>
    Public Class DbSeller
        Inherits AbrasfWs(Of DbSeller)

        Public Sub New()
            MyBase.New("1.00", False)
        End Sub

        ''' <summary>Its callers pass the RPS's series first, then its number and the NFS-e's.</summary>
        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return AbrasfWs(Of DbSeller).ProcessarRespostas(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function

        Public Shared Function RetornaUrlAutenticidade(url As String, cnpj As String, numeroNfse As String, codigoVerificacao As String) As String
            Return MontarUrlNfse(url, cnpj, numeroNfse, codigoVerificacao)
        End Function
    End Class
End Namespace
