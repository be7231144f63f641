Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Tinus: ABRASF 1.00, asynchronous batch with situation query; the same batch serves the file-
    ''' only TINUS_XML, and a substitution is a batch whose RPS names the one it replaces.
    ''' </summary>
    Public Class Tinus
        Inherits AbrasfWs(Of Tinus)

        Public Sub New()
            Versao = "1.00"
        End Sub

        Public Shared Shadows Function GerarXml(listaNotas As List(Of NotaDados), somenteArquivo As Boolean, rpsSubstituido As String, rpsSubstituto As String) As String
            Return AbrasfWs(Of Tinus).GerarXml(listaNotas, rpsSubstituido, rpsSubstituto)
        End Function

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer, codigoCancelamento As String) As String
            Return AbrasfWs(Of Tinus).CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento)
        End Function

        Public Shared Function RetornaUrlAutenticidade(numeroNfse As String, codigoVerificacao As String) As String
            Return MontarUrlNfse(dadosConfigurador.UrlAutenticidade, dadosEmpresa.CNPJ, numeroNfse, codigoVerificacao)
        End Function
    End Class
End Namespace
