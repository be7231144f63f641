Imports ServiceNFSe.Models

Namespace Integracoes
    ''' <summary>SIGISS: the SIGISSWEB text file SigIssWeb writes.</summary>
    Public Class SigIss
        Public Shared Function GerarArquivo(notas As List(Of NotaDados)) As String
            Return SigIssWeb.GerarXml(notas)
        End Function
    End Class
End Namespace
