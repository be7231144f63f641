Imports ServiceNFSe.Models

Namespace Integracoes
    ''' <summary>e-Receita: ABRASF 2.02, synchronous lot, substitution.</summary>
    Public Class EReceita
        Inherits AbrasfWs(Of EReceita)

        ''' <summary>
        ''' Passes the layout version "2.02" and a True flag to the AbrasfWs(Of EReceita) base; what
        ''' the flag switches on is decided inside the base class.
        ''' </summary>
        Public Sub New()
            MyBase.New("2.02", True)
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, serie As String, protocolo As String) As String
            ' Callers give the lot, then the series, then the protocol, but the base takes the
            ' protocol before the lot, so the two are swapped here and the series is dropped.
            Return AbrasfWs(Of EReceita).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function

        Public Shared Shadows Function ConsultarNfsePorRps(codEmpresa As Integer, numeroLote As String, serie As String, numeroRps As String) As String
            ' The base takes the RPS number first, then the series, then the lot, which is the
            ' reverse of this signature's order.
            Return AbrasfWs(Of EReceita).ConsultarNfsePorRps(codEmpresa, numeroRps, serie, numeroLote)
        End Function

        Public Shared Shadows Function SubstituirNfse(listaNotas As List(Of NotaDados), codEmpresa As Integer, serie As String, numeroNfse As String, rpsSubstituto As String, codigoCancelamento As String) As String
            ' The arguments are reordered for the base, and String.Empty fills its fourth slot.
            Return AbrasfWs(Of EReceita).SubstituirNfse(listaNotas, numeroNfse, codigoCancelamento, String.Empty, rpsSubstituto, serie, codEmpresa)
        End Function

        ''' <summary>Its callers pass the lot first, then the RPS's number and the NFS-e's; the series is the one in use.</summary>
        Public Shared Shadows Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroLote As String = "", Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            ' numeroLote is not forwarded; only the RPS and NFS-e numbers reach
            ' ProcessarRespostas.
            Return ProcessarRespostas(servico, arquivoResposta, numeroRps, Util.Funcoes.vSERIE, numeroNfse)
        End Function

        ''' <summary>Its callers pass the lot's globals again; the lot is the same.</summary>
        Public Shared Shadows Function GerarXml(listaNotas As List(Of NotaDados), numeroLote As String, notaInicial As String, notaFinal As String, serie As String, codEmpresa As Integer) As String
            ' Only listaNotas is used; the lot, note range, series and company arguments are
            ' dropped.
            Return AbrasfWs(Of EReceita).GerarXml(listaNotas)
        End Function
    End Class
End Namespace
