Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Assessor Público's web service, which IssOnline already speaks; only the argument order
    ''' of the queries and the reader's name differ.
    ''' </summary>
    Public Class AcessorPublico
        Inherits IssOnline

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, codEmpresa As Integer) As String
            Return IssOnline.ConsultarLoteRps(codEmpresa, numeroLote)
        End Function

        Public Shared Function ConsultarNfsePorRps(numeroLote As String, numeroRps As String, codEmpresa As Integer) As String
            Return ConsultarRps(numeroLote, numeroRps)
        End Function

        Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "") As DataTable
            Return ProcessarRespostas(servico, arquivoResposta, numeroRps, serieRps)
        End Function
    End Class
End Namespace
