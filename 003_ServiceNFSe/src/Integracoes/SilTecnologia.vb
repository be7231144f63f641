Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' SIL Tecnologia: ABRASF 1.00, or 2.03 (synchronous batch) when the company's layout version
    ''' (ParametrosNFSe.VersaoLayout) is 2.03. The transmit call hands back the reply's error
    ''' messages.
    ''' </summary>
    Public Class SilTecnologia
        Inherits ProvedorAbrasf(Of PerfilSilTecnologia)

        Public Shared Function UtilizaVersao203() As Boolean
            Return Funcoes.dadosConfigurador.VersaoLayout = "2.03"
        End Function

        ''' <summary>mensagem receives the reply's Mensagem texts, or why nothing came back.</summary>
        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, path As String, certificado As X509Certificate2, ByRef mensagem As String, protocolo As String, numeroLote As String) As Boolean
            If Not Ws().Transmitir(servico, path, certificado, False) Then
                mensagem = "Não houve resposta do web service."
                Return False
            End If
            Dim doc As New Xml.XmlDocument
            doc.Load(Funcoes.PATHTEMP_Resposta)
            mensagem = String.Join("; ", doc.GetElementsByTagName("Mensagem").Cast(Of Xml.XmlNode).Select(Function(x) x.InnerText))
            Return True
        End Function

        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, mensagem As String, serieRps As String, numeroNfse As String, numeroRps As String) As DataTable
            Return Ws().Processar(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class

    ''' <summary>The profile of SilTecnologia.</summary>
    Public Class PerfilSilTecnologia
        Inherits AbrasfWs

        Public Sub New()
            MyBase.New(If(SilTecnologia.UtilizaVersao203(), "2.03", "1.00"), SilTecnologia.UtilizaVersao203())
        End Sub
    End Class
End Namespace
