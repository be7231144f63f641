Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' SIGCORP in its ABRASF layout: 2.03, or 2.04 when the company's layout version
    ''' (ParametrosNFSe.VersaoLayout) says so; synchronous batch.
    ''' </summary>
    Public Class SigCorpAbrasf
        Inherits ProvedorAbrasf(Of PerfilSigCorpAbrasf)

        Public Shared Function UtilizaLayout204() As Boolean
            Return Funcoes.dadosConfigurador.VersaoLayout = "2.04"
        End Function

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return Ws().ConsultarLote(protocolo)
        End Function

        Public Shared Shadows Function ConsultarNfsePorRps(numeroLote As String, numeroRps As String, serie As String, codEmpresa As Integer) As String
            Return Ws().ConsultarPorRps(numeroRps, serie)
        End Function

        Public Shared Function ConsultarNfseFaixa(codEmpresa As Integer, numeroNfse As String) As String
            Return Ws().ConsultarNfse(numeroNfse)
        End Function

        Public Shared Function SubstituirNfse(nota As NotaDados, rpsSubstituido As String, numeroRps As String, nfseSubstituida As String, codigoCancelamento As String) As String
            Return Ws().Substituir(New List(Of NotaDados) From {nota}, rpsSubstituido, nfseSubstituida, codigoCancelamento)
        End Function

        Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, numeroRps As String, serieRps As String, numeroNfse As String) As DataTable
            Return Ws().Processar(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class

    ''' <summary>The profile of SigCorpAbrasf.</summary>
    Public Class PerfilSigCorpAbrasf
        Inherits AbrasfWs

        Public Sub New()
            MyBase.New(If(SigCorpAbrasf.UtilizaLayout204(), "2.04", "2.03"), True)
        End Sub
    End Class
End Namespace
