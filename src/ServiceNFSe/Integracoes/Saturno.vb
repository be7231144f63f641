Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Saturno: one GerarNfse (ABRASF 2.00, the request Saatri writes) per RPS, no client
    ''' certificate. The service answers with a Nota (numero, or mensagem when refused), which is
    ''' saved alone as the reply.
    ''' </summary>
    Public Class Saturno
        Inherits AbrasfWs(Of Saturno)

        Public Sub New()
            Versao = "2.00"
        End Sub

        Public Shared Shadows Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Return Saatri.GerarXml(listaNotas)
        End Function

        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, path As String) As Boolean
            If Not AbrasfWs(Of Saturno).TransmitirServicos(servico, path) Then Return False
            Dim pathRetorno As String = PATH_Respostas & IO.Path.GetFileName(path)
            Dim xml As New Xml.XmlDocument
            xml.Load(pathRetorno)
            Dim nota = RespostaNfse.Elementos(xml, "Nota")
            If nota.Count > 0 Then
                xml.LoadXml(nota(0).OuterXml)
                xml.Save(pathRetorno)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Reads the Nota: with a numero, the lot's RPS (vNOTAi, one per lot) gets its NFS-e; with
        ''' a mensagem only, the lot is marked as refused.
        ''' </summary>
        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, serie As String, numeroRps As Integer, numeroNfse As Integer) As DataSet
            Dim ds As New DataSet
            Try
                ds.ReadXml(arquivoResposta)
                If Not ds.Tables.Contains("Nota") Then Throw New Exception("Retorno inesperado!")
                Dim numero As String = retornarCampoXml(ds, "Nota", 0, "numero", False)
                If String.IsNullOrWhiteSpace(numero) Then
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "Processado com Erro", retornarCampoXml(ds, "Nota", 0, "mensagem", False), False)
                Else
                    UPDATE_RPS(numero, "", "", Date.Now, Date.Now.ToString("MM-yyyy"), vNOTAi, serie)
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, False)
                End If
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ProcessarRespostas Saturno"), MsgBoxStyle.Information, "Atenção")
            End Try
            Return ds
        End Function
    End Class
End Namespace
