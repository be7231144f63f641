Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' ISSNet: ABRASF 1.00 in ISSNet's namespaces (one per request, the XML sent in its xml
    ''' parameter), or ABRASF 2.04 with a synchronous lot where the configured URL names 204.
    ''' </summary>
    Public Class IssNet
        Inherits AbrasfWs(Of IssNet)

        ''' <summary>
        ''' Base of every 1.00 request namespace; each service appends its own schema file name.
        ''' </summary>
        Private Const NamespaceIssNet As String = "http://www.issnetonline.com.br/webserviceabrasf/vsd/"

        Public Shared Function UltilizaEnvioSincrono() As Boolean
            ' One configuration test drives everything: when the configured URL contains 204, the
            ' version, the synchronous flag, the body and the SOAP action all switch to the 2.04
            ' form together.
            Return UrlContem("204")
        End Function

        Protected Overrides Function VersaoAtual() As String
            Return If(UltilizaEnvioSincrono(), "2.04", "1.00")
        End Function

        Protected Overrides Function Sincrono() As Boolean
            Return UltilizaEnvioSincrono()
        End Function

        Protected Overrides Function NamespaceDe(servico As Enumeradores.Servicos) As String
            Select Case servico
                Case Enumeradores.Servicos.ConsultarLoteRps : Return NamespaceIssNet & "servico_consultar_lote_rps_envio.xsd"
                Case Enumeradores.Servicos.ConsultarSituacao : Return NamespaceIssNet & "servico_consultar_situacao_lote_rps_envio.xsd"
                Case Enumeradores.Servicos.ConsultarNfsePorRps : Return NamespaceIssNet & "servico_consultar_nfse_rps_envio.xsd"
                Case Enumeradores.Servicos.ConsultarNfse : Return NamespaceIssNet & "servico_consultar_nfse_envio.xsd"
                Case Enumeradores.Servicos.CancelarNfse : Return NamespaceIssNet & "servico_cancelar_nfse_envio.xsd"
                ' Any other service, the lot send included, uses the send schema.
                Case Else : Return NamespaceIssNet & "servico_enviar_lote_rps_envio.xsd"
            End Select
        End Function

        Protected Overrides Function Corpo() As String
            ' 2.04 uses the base SOAP body; 1.00 wraps the request ({3}) in CDATA inside the xml
            ' parameter of operation {0} in the nfd namespace.
            Return If(UltilizaEnvioSincrono(), CorpoSoap, "<{0} xmlns=""http://www.issnetonline.com.br/webservice/nfd""><xml><![CDATA[{3}]]></xml></{0}>")
        End Function

        Protected Overrides Function Acao() As String
            ' In 1.00 the action is the nfd namespace plus the operation name.
            Return If(UltilizaEnvioSincrono(), AcaoSoap, "http://www.issnetonline.com.br/webservice/nfd/{0}")
        End Function

        Public Shared Shadows Function CancelarNfseEnvio(numeroNfse As String, codEmpresa As Integer, codigoCancelamento As String, descricaoCancelamento As String) As String
            ' Only reorders the arguments: here the NFS-e number comes first and the company
            ' second.
            Return CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento, descricaoCancelamento)
        End Function

        ''' <summary>The callers pass the RPS and the NFS-e, no series.</summary>
        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            ' The series slot of the base call is always empty.
            Return AbrasfWs(Of IssNet).ProcessarRespostas(servico, arquivoResposta, numeroRps, String.Empty, numeroNfse)
        End Function
    End Class
End Namespace
