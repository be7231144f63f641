' Builds the XML for a list of NotaDados by passing it to Tinus.GerarXml with the fixed arguments
' True, "" and "".
Imports ServiceNFSe.Models

Namespace Integracoes

    Public Class TinusXml

        Shared Function GerarXml(ByVal lista As List(Of NotaDados), Optional ByVal rpsSubstituido As String = "", Optional ByVal numeroRps As String = "") As String
            Return Tinus.GerarXml(lista, True, "", "")
        End Function

    End Class
End Namespace
