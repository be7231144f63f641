Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Fiss-Lex: ABRASF 1.00. Some callers hand over the request object they got from the
    ''' builder, and some cities read replies through ProcessarRespostas1 with Fiss-Lex's own
    ''' service numbers.
    ''' </summary>
    Public Class Fisslex
        Inherits AbrasfWs(Of Fisslex)

        Public Sub New()
            MyBase.New("1.00", False)
        End Sub

        ''' <summary>The builder's result (dados) is the request's path, which pathArquivoAssinado already names.</summary>
        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2, dados As Object) As Boolean
            Return AbrasfWs(Of Fisslex).TransmitirServicos(servico, pathArquivoAssinado, certificado)
        End Function

        ''' <summary>0 send, 3 situation, 4 lot, 5 by RPS, 6 NFS-e query, 8 cancel; the RPS's series comes before its number.</summary>
        Public Shared Function ProcessarRespostas1(servicoFisslex As Integer, arquivoResposta As String, serieRps As String, numeroRps As String, numeroNfse As String) As DataTable
            Dim servicos = New Dictionary(Of Integer, Enumeradores.Servicos) From {
                {0, Enumeradores.Servicos.EnviarLoteRps}, {3, Enumeradores.Servicos.ConsultarSituacao}, {4, Enumeradores.Servicos.ConsultarLoteRps},
                {5, Enumeradores.Servicos.ConsultarNfsePorRps}, {6, Enumeradores.Servicos.ConsultarNfse}, {8, Enumeradores.Servicos.CancelarNfse}}
            Return ProcessarRespostas(servicos(servicoFisslex), arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class
End Namespace
