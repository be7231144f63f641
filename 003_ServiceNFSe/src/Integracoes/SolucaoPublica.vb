Imports ServiceNFSe.Models

Namespace Integracoes
    ''' <summary>Solução Pública: the ABRASF 2.03 batch file, for upload on the city's site.</summary>
    Public Class SolucaoPublica
        Public Shared Function GerarXml(notas As List(Of NotaDados)) As String
            Return New AbrasfWs("2.03").GerarLote(notas)
        End Function
    End Class
End Namespace
