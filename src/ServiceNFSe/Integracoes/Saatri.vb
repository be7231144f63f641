Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Saatri: ABRASF 2.01, one GerarNfse per RPS (the first of the list), no client certificate.
    ''' </summary>
    Public Class Saatri
        Inherits AbrasfWs(Of Saatri)

        Public Sub New()
            Versao = "2.01"
        End Sub

        Public Shared Shadows Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.GerarNfse, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
            Try
                PadraoAbrasf.GerarXmlGerarNfseV200(listaNotas(0), path)
                GravarXmlRps(path, dadosEmpresa.CodEmpresa, vNUMEROLOTE, listaNotas(0).NumeroRps, listaNotas(0).SerieRps)
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "GerarXml Saatri"), vbCritical + vbOKOnly, "Erro")
                Return String.Empty
            End Try
            Return path
        End Function

        ''' <summary>The argument order (and the number as Integer) of its one caller.</summary>
        Public Shared Shadows Function CancelarNfse(codEmpresa As Integer, numeroNfse As Integer, codigoCancelamento As String) As String
            Return AbrasfWs(Of Saatri).CancelarNfse(codEmpresa, numeroNfse.ToString, codigoCancelamento)
        End Function
    End Class
End Namespace
