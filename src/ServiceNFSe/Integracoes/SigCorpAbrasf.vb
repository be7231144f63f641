Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' SIGCORP in its ABRASF layout: 2.03, or 2.04 when the company's layout version says so;
    ''' synchronous batch.
    ''' </summary>
    Public Class SigCorpAbrasf
        Inherits AbrasfWs(Of SigCorpAbrasf)

        Public Sub New()
            ' Set in the constructor, so the batch is sent synchronously.
            EnvioSincrono = True
        End Sub

        ''' <summary>Layout 2.04 when the company's layout version (ParametrosNFSe.VersaoLayout) says so.</summary>
        Public Shared Function UtilizaLayout204() As Boolean
            ' Returns False when no configuration is loaded, so 2.03 is the default. Only the
            ' exact string "2.04" selects the newer layout.
            Return dadosConfigurador IsNot Nothing AndAlso dadosConfigurador.VersaoLayout = "2.04"
        End Function

        Protected Overrides Function VersaoAtual() As String
            ' This result replaces a fixed Versao; it is read from the configuration each time the
            ' method is called.
            Return If(UtilizaLayout204(), "2.04", "2.03")
        End Function

        Public Shared Shadows Function ConsultarNfsePorRps(numeroLote As String, numeroRps As String, serie As String, codEmpresa As Integer) As String
            ' Reorders to the base's order (company, RPS, series, lot).
            Return AbrasfWs(Of SigCorpAbrasf).ConsultarNfsePorRps(codEmpresa, numeroRps, serie, numeroLote)
        End Function

        Public Shared Shadows Function SubstituirNfse(nota As NotaDados, rpsSubstituido As String, rpsSubstituto As String, numeroNfse As String, codigoCancelamento As String) As String
            ' Wraps the single note in a list and takes the series and company from the globals
            ' vSERIE and vCODEMPRESA, not from the note.
            Return AbrasfWs(Of SigCorpAbrasf).SubstituirNfse(New List(Of NotaDados) From {nota}, numeroNfse, codigoCancelamento, rpsSubstituido, rpsSubstituto, vSERIE, vCODEMPRESA)
        End Function
    End Class
End Namespace
