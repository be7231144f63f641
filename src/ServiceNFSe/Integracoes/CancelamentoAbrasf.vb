Imports System.Xml

Namespace Integracoes
    ''' <summary>
    ''' Completes an ABRASF cancellation (or substitution) request written by AbrasfWs for the
    ''' providers that ask for more: the NFS-e named with the municipality of the service instead
    ''' of the company's, and the free-text reason in MotivoCancelamento (up to 255 characters).
    ''' </summary>
    Public Class CancelamentoAbrasf
        Public Shared Function Ajustar(path As String, codigoMunicipio As String, motivo As String) As String
            If String.IsNullOrWhiteSpace(path) OrElse (String.IsNullOrWhiteSpace(codigoMunicipio) AndAlso String.IsNullOrWhiteSpace(motivo)) Then Return path
            Dim xml As New XmlDocument
            xml.Load(path)
            If Not String.IsNullOrWhiteSpace(codigoMunicipio) Then
                For Each municipio As XmlNode In xml.SelectNodes("//*[local-name()='IdentificacaoNfse']/*[local-name()='CodigoMunicipio']")
                    municipio.InnerText = codigoMunicipio
                Next
            End If
            If Not String.IsNullOrWhiteSpace(motivo) Then
                Dim pedido As XmlNode = RespostaNfse.Elementos(xml, "InfPedidoCancelamento")(0)
                Dim elemento As XmlNode = If(RespostaNfse.Elementos(xml, "MotivoCancelamento")(0), pedido.AppendChild(xml.CreateElement("MotivoCancelamento", pedido.NamespaceURI)))
                elemento.InnerText = Left(motivo, 255)
            End If
            xml.Save(path)
            Return path
        End Function
    End Class
End Namespace
