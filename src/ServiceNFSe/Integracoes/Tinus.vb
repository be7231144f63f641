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

        ''' <summary>
        ''' The send's reply (a lot's, or a substitution's) carries the lot's NFS-e with its protocol (the
        ''' window runs no lot query after a Tinus send): once the protocol is kept, the reply is read as the
        ''' lot query's. The situation is given as "Situação", the column the window's lot query reads.
        ''' </summary>
        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            Dim tabela As DataTable = AbrasfV100.ProcessarRespostas(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
            If servico = Enumeradores.Servicos.ConsultarSituacao AndAlso tabela.Columns.Contains("Situacao") Then tabela.Columns("Situacao").ColumnName = "Situação"
            If (servico <> Enumeradores.Servicos.EnviarLoteRps AndAlso servico <> Enumeradores.Servicos.SubstituirNfse) OrElse Not IO.File.ReadAllText(arquivoResposta).Contains("CompNfse") Then Return tabela
            Return AbrasfV100.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function

        Public Shared Function RetornaUrlAutenticidade(numeroNfse As String, codigoVerificacao As String) As String
            Return MontarUrlNfse(dadosConfigurador.UrlAutenticidade, dadosEmpresa.CNPJ, numeroNfse, codigoVerificacao)
        End Function
    End Class
End Namespace
