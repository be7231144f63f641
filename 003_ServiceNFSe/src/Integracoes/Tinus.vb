Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Tinus: ABRASF 1.00, asynchronous batch with situation query; the same batch serves the file-
    ''' only TINUS_XML, and a substitution is a batch whose RPS names the one it replaces.
    ''' </summary>
    Public Class Tinus
        Inherits AbrasfV100

        Public Shared Shadows Function GerarXml(listaNotas As List(Of NotaDados), somenteArquivo As Boolean, rpsSubstituido As String, rpsSubstituto As String) As String
            Return AbrasfV100.GerarXml(listaNotas, rpsSubstituido, rpsSubstituto)
        End Function

        Public Shared Function RetornaUrlAutenticidade(numeroNfse As String, codigoVerificacao As String) As String
            Return MontarUrlNfse(dadosConfigurador.UrlAutenticidade, dadosEmpresa.CNPJ, numeroNfse, codigoVerificacao)
        End Function
    End Class
End Namespace
