Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>The ABRASF profile (AbrasfWs) a provider class speaks.</summary>
    Public Interface IPerfilAbrasf
        Function Perfil() As AbrasfWs
    End Interface

    ''' <summary>
    ''' The members the dispatch in FrmPrincipal calls on a plain ABRASF provider, in the argument
    ''' order most of them share. A provider class inherits it with itself as T (Public Class X :
    ''' Inherits ProvedorAbrasf(Of X)) and gives its profile; a member whose arguments come in
    ''' another order is declared again (Shadows) in the provider class.
    ''' </summary>
    Public Class ProvedorAbrasf(Of T As {IPerfilAbrasf, New})

        Protected Shared Function Ws() As AbrasfWs
            Return New T().Perfil()
        End Function

        Public Shared Function GerarXml(notas As List(Of NotaDados)) As String
            Return Ws().GerarLote(notas)
        End Function

        Public Shared Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, Optional numeroLote As String = "") As String
            Return Ws().ConsultarSituacao(protocolo)
        End Function

        Public Shared Function ConsultarLoteRps(codEmpresa As Integer, protocolo As String, Optional numeroLote As String = "") As String
            Return Ws().ConsultarLote(protocolo)
        End Function

        Public Shared Function ConsultarNfsePorRps(codEmpresa As Integer, numeroRps As String, serie As String, Optional numeroLote As String = "") As String
            Return Ws().ConsultarPorRps(numeroRps, serie)
        End Function

        Public Shared Function ConsultarNfse(codEmpresa As Integer, dataInicial As String, dataFinal As String, cnpjPrestador As String, numeroNfse As String) As String
            Return Ws().ConsultarNfse(numeroNfse, dataInicial, dataFinal)
        End Function

        Public Shared Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String) As String
            Return Ws().Cancelar(numeroNfse, codigoCancelamento)
        End Function

        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, path As String, Optional certificado As X509Certificate2 = Nothing, Optional exibirMensagem As Boolean = True) As Boolean
            Return Ws().Transmitir(servico, path, certificado, exibirMensagem)
        End Function

        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return Ws().Processar(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function

    End Class
End Namespace
