Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Tecnos: ABRASF 2.01 over one asmx per operation (EnvioLoteRPSSincrono.asmx,
    ''' ConsultaLoteRPS.asmx, ... in the folder of URLWebService), each taking remessa and
    ''' cabecalho; synchronous batch and substitution.
    ''' </summary>
    Public Class Tecnos
        Inherits AbrasfWs(Of Tecnos)

        Public Sub New()
            Versao = "2.01"
            EnvioSincrono = True
            NamespaceServico = "http://tempuri.org/"
            AcaoSoap = "http://tempuri.org/m{0}"
            ' In CorpoSoap, {0} is the operation name behind "m" and {1} the namespace. {3} fills
            ' remessa and {2} fills cabecalho, both as CDATA, so the SOAP action for a lot query
            ' ends in mConsultaLoteRPS.
            CorpoSoap = "<m{0} xmlns=""{1}""><remessa><![CDATA[{3}]]></remessa><cabecalho><![CDATA[{2}]]></cabecalho></m{0}>"
        End Sub

        Protected Overrides Function NomeOperacao(servico As Enumeradores.Servicos) As String
            Select Case servico
                Case Enumeradores.Servicos.ConsultarLoteRps : Return "ConsultaLoteRPS"
                Case Enumeradores.Servicos.ConsultarNfsePorRps : Return "ConsultaNFSePorRPS"
                Case Enumeradores.Servicos.CancelarNfse : Return "CancelamentoNFSe"
                Case Enumeradores.Servicos.SubstituirNfse : Return "SubstituicaoNFSe"
                ' Every service not listed above, sends included, maps to EnvioLoteRPSSincrono.
                Case Else : Return "EnvioLoteRPSSincrono"
            End Select
        End Function

        ''' <summary>Each operation is its own asmx beside the configured one; the configured URL is restored afterwards.</summary>
        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, path As String, certificado As X509Certificate2, Optional vMensagem As Boolean = True) As Boolean
            Dim url As String = dadosConfigurador.UrlWebService
            Try
                ' Everything up to and including the last "/" is kept, and the operation's asmx
                ' name is appended, so a URL ending in Servico.asmx becomes one ending in
                ' CancelamentoNFSe.asmx for a cancellation. With no "/", LastIndexOf gives -1 and
                ' the URL becomes just the asmx name.
                dadosConfigurador.UrlWebService = url.Substring(0, url.LastIndexOf("/") + 1) & Provedor.NomeOperacao(servico) & ".asmx"
                Return AbrasfWs(Of Tecnos).TransmitirServicos(servico, path, certificado, vMensagem)
            Finally
                ' Finally restores the URL even when the base call throws. While the call runs,
                ' any other reader of dadosConfigurador.UrlWebService sees the operation's URL.
                dadosConfigurador.UrlWebService = url
            End Try
        End Function

        Public Shared Shadows Function SubstituirNfse(listaNotas As List(Of NotaDados), rpsSubstituido As String, numeroNfse As String, rpsSubstituto As String, codigoCancelamento As String) As String
            ' The base takes the NFS-e number and cancellation code before the replaced and
            ' replacing RPS. Series and company come from vSERIE and vCODEMPRESA.
            Return AbrasfWs(Of Tecnos).SubstituirNfse(listaNotas, numeroNfse, codigoCancelamento, rpsSubstituido, rpsSubstituto, vSERIE, vCODEMPRESA)
        End Function
    End Class
End Namespace
