Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Digifred: ABRASF 2.00, synchronous lot.</summary>
    Public Class Digifred
        Inherits AbrasfWs(Of Digifred)

        Public Sub New()
            ' Layout "2.00" with the synchronous-lot flag set.
            MyBase.New("2.00", True)
        End Sub

        Public Shared Shadows Function SubstituirNfse(nota As NotaDados, rpsSubstituido As String, rpsSubstituto As String, numeroNfse As String, codigoCancelamento As String) As String
            ' Wraps the single note in a list and adds the shared series and company. It passes
            ' the NFS-e number and cancellation code ahead of the replaced and replacing RPS, in
            ' the order the base call takes them.
            Return AbrasfWs(Of Digifred).SubstituirNfse(New List(Of NotaDados) From {nota}, numeroNfse, codigoCancelamento, rpsSubstituido, rpsSubstituto, vSERIE, vCODEMPRESA)
        End Function
    End Class
End Namespace
