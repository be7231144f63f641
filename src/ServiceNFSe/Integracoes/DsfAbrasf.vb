Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>DSF on ABRASF: 2.03 (synchronous lot, substitution), or 1.00 where the configured URL names it.</summary>
    Public Class DsfAbrasf
        Inherits AbrasfWs(Of DsfAbrasf)

        Public Sub New()
            ' Passes "2.02" and True to the AbrasfWs constructor, while VersaoAtual below reports
            ' "1.00" or "2.03" instead.
            MyBase.New("2.02", True)
        End Sub

        Public Shared Function UtilizaVersao100() As Boolean
            ' Each of the three markers goes to UrlContem, and a True result makes VersaoAtual
            ' report "1.00".
            Return UrlContem("v1", "1.00", "abrasf10")
        End Function

        Protected Overrides Function VersaoAtual() As String
            ' UtilizaVersao100 is evaluated on every call, so the reported version follows the
            ' configuration at that moment.
            Return If(UtilizaVersao100(), "1.00", "2.03")
        End Function

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String, serie As String) As String
            ' The base method receives protocolo before numeroLote, the reverse of this signature,
            ' and serie is not passed on.
            Return AbrasfWs(Of DsfAbrasf).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function

        Public Shared Function TransmitirServico(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
            Return TransmitirServicos(servico, pathArquivoAssinado, certificado)
        End Function

        ''' <summary>Its callers pass the lot's globals again; the lot is the same.</summary>
        Public Shared Shadows Function GerarXml(listaNotas As List(Of NotaDados), codEmpresa As Integer, numeroLote As String, serie As String, notaInicial As String, notaFinal As String) As String
            ' Only listaNotas reaches the base builder.
            Return AbrasfWs(Of DsfAbrasf).GerarXml(listaNotas)
        End Function
    End Class
End Namespace
