Imports ServiceNFSe.Models

Namespace Integracoes
    ''' <summary>SIAPNET: the batch SiapNetWS sends, written as a file for upload on the city's site.</summary>
    Public Class SiapNet
        Public Shared Function MontarXml(notas As List(Of NotaDados)) As String
            Return SiapNetWS.GerarXml(notas)
        End Function
    End Class
End Namespace
