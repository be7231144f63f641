Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Ginfes: ABRASF 1.00 documents in Ginfes' v03 namespaces (cancellation v02), sent as
    ''' arg0 (header) and arg1 (request) of the operation's V3 method; its callers read the
    ''' reply from PATHTEMP_Resposta.
    ''' </summary>
    Public Class Ginfes
        Inherits AbrasfWs(Of Ginfes)

        ''' <summary>
        ''' Sets the inherited Versao and AcaoSoap directly instead of passing arguments to a base
        ''' constructor; the empty AcaoSoap leaves the SOAP action blank.
        ''' </summary>
        Public Sub New()
            Versao = "1.00"
            AcaoSoap = String.Empty
        End Sub

        Protected Overrides Function NamespaceDe(servico As Enumeradores.Servicos) As String
            ' Each query and the cancellation get their own Ginfes namespace; every other service,
            ' the lot send included, falls to the send namespace.
            Select Case servico
                Case Enumeradores.Servicos.ConsultarLoteRps : Return "http://www.ginfes.com.br/servico_consultar_lote_rps_envio_v03.xsd"
                Case Enumeradores.Servicos.ConsultarSituacao : Return "http://www.ginfes.com.br/servico_consultar_situacao_lote_rps_envio_v03.xsd"
                Case Enumeradores.Servicos.ConsultarNfsePorRps : Return "http://www.ginfes.com.br/servico_consultar_nfse_rps_envio_v03.xsd"
                Case Enumeradores.Servicos.ConsultarNfse : Return "http://www.ginfes.com.br/servico_consultar_nfse_envio_v03.xsd"
                Case Enumeradores.Servicos.CancelarNfse : Return "http://www.ginfes.com.br/servico_cancelar_nfse_envio"
                Case Else : Return "http://www.ginfes.com.br/servico_enviar_lote_rps_envio_v03.xsd"
            End Select
        End Function

        Protected Overrides Function NomeOperacao(servico As Enumeradores.Servicos) As String
            ' The cancellation keeps the base operation name; every other service gets V3
            ' appended, so a base name X becomes XV3.
            Return MyBase.NomeOperacao(servico) & If(servico = Enumeradores.Servicos.CancelarNfse, String.Empty, "V3")
        End Function

        Protected Overrides Function Corpo() As String
            ' The wrapper's namespace follows the configured environment: the production host when
            ' AmbienteProducao is true, otherwise the homologation host.
            Dim ns As String = If(dadosConfigurador.AmbienteProducao, "http://producao.ginfes.com.br", "http://homologacao.ginfes.com.br")
            ' {0} is the operation name; {2} and {3} sit inside CDATA, so the header and the
            ' request reach the service as text rather than as nested XML.
            Return "<ns1:{0} xmlns:ns1=""" & ns & """><arg0><![CDATA[{2}]]></arg0><arg1><![CDATA[{3}]]></arg1></ns1:{0}>"
        End Function

        Protected Overrides Function Cabecalho() As String
            ' A fixed header in which both the versao attribute and versaoDados say 3, matching
            ' the v03 namespaces.
            Return "<ns2:cabecalho versao=""3"" xmlns:ns2=""http://www.ginfes.com.br/cabecalho_v03.xsd""><versaoDados>3</versaoDados></ns2:cabecalho>"
        End Function

        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean
            Dim enviado As Boolean = AbrasfWs(Of Ginfes).TransmitirServicos(servico, pathArquivoAssinado, certificado)
            ' Set after the send whether or not it succeeded: the reply path reuses the signed
            ' file's name under PATH_Respostas, so a signed file ending in lote12.xml gives
            ' PATH_Respostas followed by lote12.xml.
            PATHTEMP_Resposta = PATH_Respostas & Path.GetFileName(pathArquivoAssinado)
            Return enviado
        End Function

        ''' <summary>The signed cancellation needs the certificate; without it the city hall cancels.</summary>
        Public Shared Function CancelamentoAdministrativo() As Boolean
            ' True exactly when the settings say no certificate is used.
            Return Not dadosConfigurador.UsaCertificado
        End Function

        Public Shared Function ObtemUrlNfse(numeroNfse As String, codigoVerificacao As String) As String
            ' Builds the link from the configured authenticity URL, the company's CNPJ, the NFS-e
            ' number and its verification code.
            Return MontarUrlNfse(dadosConfigurador.UrlAutenticidade, dadosEmpresa.CNPJ, numeroNfse, codigoVerificacao)
        End Function
    End Class
End Namespace
