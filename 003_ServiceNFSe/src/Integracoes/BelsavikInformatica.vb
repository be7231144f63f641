Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ServiceNFSe.Integracoes_BelsavikInformatica
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Belsavik Informática's NFS-e service: each operation takes the settings' user and password
    ''' and one of the JSON documents of Integracoes_BelsavikInformatica (SetCancelNfeOnly for the
    ''' cancellation), and answers with a JSON status and message.
    ''' </summary>
    Public Class BelsavikInformatica

        ''' <summary>The company's tax regime as the service's tipoEnquadramento expects it.</summary>
        Public Shared Function ObtemTipoEnquadramento() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {
                {"1", "1 - Simples Nacional"},
                {"2", "2 - Normal"},
                {"3", "3 - MEI"}
            }
        End Function

        ''' <summary>Who pays the ISS (tipoIss).</summary>
        Public Shared Function ObtemTipoRecolhimentoISS() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {
                {"1", "1 - ISS a recolher pelo prestador"},
                {"2", "2 - ISS retido pelo tomador"}
            }
        End Function

        Public Shared Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, motivoCancelamento As String) As String
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, numeroNfse, False)
            File.WriteAllText(path, JsonConvert.SerializeObject(New SetCancelNfeOnly With {.im = dadosEmpresa.IM, .numeroNota = numeroNfse, .motivoCancelamento = motivoCancelamento}))
            Return path
        End Function

        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivo As String) As Boolean
            Return RespostaNfse.EnviarSoap(servico, pathArquivo, Nothing, True,
                                           Function(json) $"<SetCancelNfeOnly xmlns=""http://tempuri.org/""><login>{Security.SecurityElement.Escape(dadosConfigurador.Usuario)}</login><senha>{Security.SecurityElement.Escape(dadosConfigurador.Senha)}</senha><json><![CDATA[{json}]]></json></SetCancelNfeOnly>",
                                           Function() "http://tempuri.org/SetCancelNfeOnly")
        End Function

        ''' <summary>The reply's JSON (inside the SOAP result): status "ok"/true is the cancellation, otherwise its message is the error.</summary>
        Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional mes As String = "", Optional numeroNfse As String = "") As DataTable
            Return RespostaNfse.Ler(servico, arquivoResposta, numeroRps, numeroNfse,
                Sub(xml, resposta)
                    Dim retorno As JObject = JObject.Parse(xml.DocumentElement.InnerText.Trim())
                    Dim status As String = If(retorno("status"), retorno("sucesso"))?.ToString().ToLower()
                    If status = "ok" OrElse status = "true" OrElse status = "1" Then
                        resposta.Cancelada = True
                    Else
                        resposta.Erros.Add({status, If(retorno("mensagem"), retorno("message"))?.ToString()})
                    End If
                End Sub)
        End Function
    End Class
End Namespace
