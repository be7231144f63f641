Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Memory: ABRASF 2.01.</summary>
    Public Class Memory
        Inherits AbrasfWs(Of Memory)

        Public Sub New()
            MyBase.New("2.01", False)
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, serie As String, numeroLote As String, protocolo As String) As String
            ' The series is kept in the signature for callers but not passed on. The base call
            ' takes the protocol before the lot number.
            Return AbrasfWs(Of Memory).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function

        Public Shared Shadows Function ConsultarNfsePorRps(codEmpresa As Integer, serie As String, numeroLote As String, numeroRps As String) As String
            ' Reorders the arguments to the base order: RPS number, then series, then lot.
            Return AbrasfWs(Of Memory).ConsultarNfsePorRps(codEmpresa, numeroRps, serie, numeroLote)
        End Function

        Public Shared Function RetornaUrlNfse(numeroNfse As String) As String
            ' Builds the link from the configured authenticity URL, the company's CNPJ and the
            ' NFS-e number. The configuration and company data must be loaded before this is
            ' called.
            Return MontarUrlNfse(dadosConfigurador.UrlAutenticidade, dadosEmpresa.CNPJ, numeroNfse, String.Empty)
        End Function
    End Class
End Namespace
