Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Tinus: ABRASF 1.00, asynchronous batch with situation query; the same batch file serves the
    ''' file-only TINUS_XML, and a substitution is a batch whose RPS names the one it replaces.
    ''' </summary>
    Public Class Tinus
        Inherits ProvedorAbrasf(Of AbrasfV100)

        Public Shared Shadows Function GerarXml(notas As List(Of NotaDados), somenteArquivo As Boolean, rpsSubstituido As String, numeroRps As String) As String
            Return Ws().GerarLote(notas, rpsSubstituido, numeroRps)
        End Function

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String, Optional exibirMensagem As Boolean = True) As String
            Return Ws().ConsultarSituacao(protocolo)
        End Function

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer, codigoCancelamento As String) As String
            Return Ws().Cancelar(numeroNfse, codigoCancelamento)
        End Function

        ''' <summary>The company's authenticity address with {CNPJ}, {IM}, {NFSE} and {CV} filled in.</summary>
        Public Shared Function RetornaUrlAutenticidade(numeroNfse As String, codigoVerificacao As String) As String
            Return Funcoes.dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", Funcoes.dadosEmpresa.CNPJ).Replace("{IM}", Funcoes.dadosEmpresa.IM).Replace("{NFSE}", numeroNfse).Replace("{CV}", codigoVerificacao)
        End Function
    End Class
End Namespace
