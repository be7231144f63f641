Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Tecnos: ABRASF 2.01 over one asmx per operation (EnvioLoteRPSSincrono.asmx,
    ''' ConsultaLoteRPS.asmx, ..., in the folder of URLWebService), each taking remessa and
    ''' cabecalho; synchronous batch and substitution.
    ''' </summary>
    Public Class Tecnos
        Inherits ProvedorAbrasf(Of PerfilTecnos)

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return Ws().ConsultarLote(protocolo)
        End Function

        Public Shared Overloads Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String, motivo As String) As String
            Return Ws().Cancelar(numeroNfse, codigoCancelamento, "", motivo)
        End Function

        Public Shared Function SubstituirNfse(notas As List(Of NotaDados), rpsSubstituido As String, nfseSubstituida As String, numeroRps As String, codigoCancelamento As String) As String
            Return Ws().Substituir(notas, rpsSubstituido, nfseSubstituida, codigoCancelamento)
        End Function
    End Class

    ''' <summary>The profile of Tecnos.</summary>
    Public Class PerfilTecnos
        Inherits AbrasfWs

        Public Sub New()
            MyBase.New("2.01", True, "http://tempuri.org/", "http://tempuri.org/m{0}")
            Corpo = "<m{0} xmlns=""{1}""><remessa><![CDATA[{3}]]></remessa><cabecalho><![CDATA[{2}]]></cabecalho></m{0}>"
            Metodo = AddressOf NomeOperacao
            Url = Function(servico) Funcoes.dadosConfigurador.UrlWebService.Substring(0, Funcoes.dadosConfigurador.UrlWebService.LastIndexOf("/") + 1) & NomeOperacao(servico) & ".asmx"
        End Sub

        Private Shared Function NomeOperacao(servico As Enumeradores.Servicos) As String
            Select Case servico
                Case Enumeradores.Servicos.ConsultarLoteRps : Return "ConsultaLoteRPS"
                Case Enumeradores.Servicos.ConsultarNfsePorRps : Return "ConsultaNFSePorRPS"
                Case Enumeradores.Servicos.CancelarNfse : Return "CancelamentoNFSe"
                Case Enumeradores.Servicos.SubstituirNfse : Return "SubstituicaoNFSe"
                Case Else : Return "EnvioLoteRPSSincrono"
            End Select
        End Function
    End Class
End Namespace
