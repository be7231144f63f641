Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Saturno: one GerarNfse (ABRASF 2.00) per RPS, no client certificate. The service answers
    ''' with a Nota (numero, or mensagem when refused), which is saved alone as the reply.
    ''' </summary>
    Public Class Saturno
        Private Shared ReadOnly Ws As New AbrasfWs("2.00")

        Public Shared Function GerarXml(notas As List(Of NotaDados)) As String
            Return Ws.GerarNfse(notas)
        End Function

        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, path As String) As Boolean
            If Not Ws.Transmitir(servico, path, Nothing) Then Return False
            Dim doc As New Xml.XmlDocument
            doc.Load(Funcoes.PATHTEMP_Resposta)
            Dim nota = doc.GetElementsByTagName("Nota")
            If nota.Count > 0 Then
                doc.LoadXml(nota(0).OuterXml)
                doc.Save(Funcoes.PATHTEMP_Resposta)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Reads the Nota: with a numero, the lot's RPS (Funcoes.vNOTAi, one per lot) gets its
        ''' NFS-e; with a mensagem only, the lot is marked as refused.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, serie As String, numeroRps As Integer, numeroNfse As Integer) As DataSet
            Dim ds As New DataSet
            Try
                ds.ReadXml(arquivoResposta)
                If Not ds.Tables.Contains("Nota") Then Throw New Exception("Retorno inesperado!")
                Dim numero = Funcoes.retornarCampoXml(ds, "Nota", 0, "numero", False)
                If String.IsNullOrWhiteSpace(numero) Then
                    Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "Processado com Erro", Funcoes.retornarCampoXml(ds, "Nota", 0, "mensagem", False), False)
                Else
                    Funcoes.UPDATE_RPS(numero, "", "", Date.Now, Date.Now.ToString("MM-yyyy"), Funcoes.vNOTAi, serie)
                    Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "NFS-e Gerada", String.Empty, False)
                End If
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "Saturno.ProcessarRespostas"), MsgBoxStyle.Information, "Atenção")
            End Try
            Return ds
        End Function
    End Class
End Namespace
