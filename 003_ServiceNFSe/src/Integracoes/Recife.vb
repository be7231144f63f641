Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Recife: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Recife
        Inherits AbrasfWs(Of Recife)

        Public Sub New()
            Versao = "1.00"
        End Sub

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String) As String
            Return AbrasfWs(Of Recife).ConsultarSituacaoLoteRps(codEmpresa, numeroLote, protocolo)
        End Function

        ''' <summary>The dispatch reads these replies from PATHTEMP_Resposta.</summary>
        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, path As String, Optional certificado As X509Certificate2 = Nothing) As Boolean
            PATHTEMP_Resposta = PATH_Respostas & IO.Path.GetFileName(path)
            Return AbrasfWs(Of Recife).TransmitirServicos(servico, path, certificado)
        End Function
    End Class
End Namespace
