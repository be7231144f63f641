Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Recife: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Recife
        Inherits AbrasfV100

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String) As String
            ' Callers give the protocol first, but the base expects the lot number first, so the
            ' two are swapped.
            Return AbrasfV100.ConsultarSituacaoLoteRps(codEmpresa, numeroLote, protocolo)
        End Function

        ''' <summary>The dispatch reads these replies from PATHTEMP_Resposta.</summary>
        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, path As String, Optional certificado As X509Certificate2 = Nothing) As Boolean
            ' The reply path is set before sending and keeps the request's file name. For example,
            ' a request saved as lote12.xml is answered in PATH_Respostas & "lote12.xml".
            PATHTEMP_Resposta = PATH_Respostas & IO.Path.GetFileName(path)
            ' A missing certificate is passed on as Nothing.
            Return AbrasfV100.TransmitirServicos(servico, path, certificado)
        End Function
    End Class
End Namespace
