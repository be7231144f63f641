Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' The members the dispatch in FrmPrincipal calls on a plain ABRASF provider, in the argument
    ''' order most of them share. A provider class inherits it with the profile it speaks as T
    ''' (Public Class X : Inherits ProvedorAbrasf(Of AbrasfV204Sincrono)); a member whose arguments
    ''' come in another order is declared again (Shadows) in the provider class.
    ''' </summary>
    Public Class ProvedorAbrasf(Of T As {AbrasfWs, New})

        Protected Shared Function Ws() As AbrasfWs
            Return New T()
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

        ''' <summary>No reason is asked for: code 1 (error in the issue) is sent.</summary>
        Public Shared Function CancelarNfse(numeroNfse As String, codEmpresa As Integer) As String
            Return Ws().Cancelar(numeroNfse, "1")
        End Function

        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, path As String, Optional certificado As X509Certificate2 = Nothing, Optional exibirMensagem As Boolean = True) As Boolean
            Return Ws().Transmitir(servico, path, certificado, exibirMensagem)
        End Function

        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return Ws().Processar(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function

    End Class

    ''' <summary>ABRASF 1.00, asynchronous batch.</summary>
    Public Class AbrasfV100
        Inherits AbrasfWs
        Public Sub New()
            MyBase.New("1.00")
        End Sub
    End Class

    ''' <summary>ABRASF 2.00, synchronous batch.</summary>
    Public Class AbrasfV200Sincrono
        Inherits AbrasfWs
        Public Sub New()
            MyBase.New("2.00", True)
        End Sub
    End Class

    ''' <summary>ABRASF 2.01, asynchronous batch.</summary>
    Public Class AbrasfV201
        Inherits AbrasfWs
        Public Sub New()
            MyBase.New("2.01")
        End Sub
    End Class

    ''' <summary>ABRASF 2.02, asynchronous batch.</summary>
    Public Class AbrasfV202
        Inherits AbrasfWs
        Public Sub New()
            MyBase.New("2.02")
        End Sub
    End Class

    ''' <summary>ABRASF 2.02, synchronous batch.</summary>
    Public Class AbrasfV202Sincrono
        Inherits AbrasfWs
        Public Sub New()
            MyBase.New("2.02", True)
        End Sub
    End Class

    ''' <summary>ABRASF 2.03, asynchronous batch.</summary>
    Public Class AbrasfV203
        Inherits AbrasfWs
        Public Sub New()
            MyBase.New("2.03")
        End Sub
    End Class

    ''' <summary>ABRASF 2.03, synchronous batch.</summary>
    Public Class AbrasfV203Sincrono
        Inherits AbrasfWs
        Public Sub New()
            MyBase.New("2.03", True)
        End Sub
    End Class

    ''' <summary>ABRASF 2.04, synchronous batch.</summary>
    Public Class AbrasfV204Sincrono
        Inherits AbrasfWs
        Public Sub New()
            MyBase.New("2.04", True)
        End Sub
    End Class
End Namespace
