Imports System.Security.Cryptography.X509Certificates

Namespace Integracoes
    ''' <summary>Megasoft: ABRASF 2.00, synchronous send of one RPS.</summary>
    Public Class Megasoft
        Inherits AbrasfV200Sincrono

        ''' <summary>The name its callers use for TransmitirServicos.</summary>
        Public Shared Function TransmitirServico(servico As Enumeradores.Servicos, pathArquivoAssinado As String, Optional certificado As X509Certificate2 = Nothing) As Boolean
            Return TransmitirServicos(servico, pathArquivoAssinado, certificado)
        End Function
    End Class
End Namespace
