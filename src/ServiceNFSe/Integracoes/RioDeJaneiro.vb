Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Rio de Janeiro (Nota Carioca): ABRASF 1.00 under the city's SOAP namespace, asynchronous
    ''' batch with situation query.
    ''' </summary>
    Public Class RioDeJaneiro
        Inherits AbrasfWs(Of RioDeJaneiro)

        Public Sub New()
            Versao = "1.00"
            NamespaceServico = "http://notacarioca.rio.gov.br/"
            AcaoSoap = "http://notacarioca.rio.gov.br/{0}"
        End Sub

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String) As String
            Return AbrasfWs(Of RioDeJaneiro).ConsultarSituacaoLoteRps(codEmpresa, numeroLote, protocolo)
        End Function
    End Class
End Namespace
