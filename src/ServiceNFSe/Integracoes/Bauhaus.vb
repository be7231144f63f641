Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports ServiceNFSe.Models.Bauhaus
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Bauhaus' REST service (JSON, the settings' user and password as basic authentication):
    ''' one note at a time, but for the send, which takes the lot's RPS as a list and answers one
    ''' item (note or message) for each. The request files hold, as XML, the JSON the operation
    ''' sends (the send's list as repeated Rps elements); the reply is saved as it comes and read
    ''' into DadosNFSeBauhaus. A cancellation is made by substituting
    ''' the note with another one the user picks (CancelarSubstituirNfse).
    ''' </summary>
    Public Class Bauhaus

        Private Shared Function Gerar(servico As Enumeradores.Servicos, notaI As String, extra As String, dados As Object) As String
            Dim path As String = RetornaPathPorServico(servico, False, vNUMEROLOTE, notaI, 0, vSERIE, vCODEMPRESA, extra, False)
            JsonConvert.DeserializeXmlNode(JsonConvert.SerializeObject(dados), "Bauhaus", True).Save(path)
            Return path
        End Function

        ''' <summary>The lot's RPS, each with what the city needs to issue its note.</summary>
        Public Shared Function GerarXml(listaNotas As List(Of ServiceNFSe.Models.NotaDados)) As String
            Return Gerar(Enumeradores.Servicos.EnviarLoteRpsSincrono, vNOTAi, "", New With {.Rps = listaNotas.Select(
                Function(nota) New With {.InscricaoMunicipal = dadosEmpresa.IM, .NumeroRps = nota.NumeroRps, .SerieRps = nota.SerieRps,
                                         .DataEmissao = CDate(nota.DataEmissao).ToString("yyyy-MM-dd"), .ItemListaServico = nota.ItemListaServico,
                                         .Discriminacao = nota.DiscriminacaoServico, .ValorServicos = nota.ValorServicos.ToString("0.00", CultureInfo.InvariantCulture),
                                         .Aliquota = (nota.AliquotaISS * 100).ToString("0.00", CultureInfo.InvariantCulture), .IssRetido = nota.DeduzISS,
                                         .CpfCnpjTomador = nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""), .RazaoSocialTomador = nota.ClienteRazao,
                                         .EmailTomador = nota.ClienteEmailNotaDigital}).ToList()})
        End Function

        Public Shared Function ConsultarNfsePorRps(numeroRps As String) As String
            Return Gerar(Enumeradores.Servicos.ConsultarNfsePorRps, numeroRps, "", New With {.NumeroRps = numeroRps, .SerieRps = vSERIE})
        End Function

        Public Shared Function ConsultarNfse(inscricaoMunicipal As String, numeroNfse As String) As String
            Return Gerar(Enumeradores.Servicos.ConsultarNfse, 0, numeroNfse, New With {.InscricaoMunicipal = inscricaoMunicipal, .NumeroNfse = numeroNfse})
        End Function

        ''' <summary>servico is the service the picker chose (cancel or substitute), as its number's text.</summary>
        Public Shared Function CancelarSubstituirNfse(numeroNfse As String, motivo As String, servico As String, numeroNfseSubstituta As String) As String
            Return Gerar(CType(Val(servico), Enumeradores.Servicos), 0, numeroNfse, New With {.NumeroNfse = numeroNfse, .Motivo = motivo, .NumeroNfseSubstituta = numeroNfseSubstituta})
        End Function

        ''' <summary>
        ''' GET nfse/rps/{RPS}?serie= (by RPS; numero is the RPS, serie its series), GET nfse/{NFS-e}
        ''' (query; numero is the NFS-e), POST nfse (the send) or POST
        ''' nfse/{NFS-e}/cancelamento|substituicao with the request's JSON (for the send, the list of
        ''' its Rps, IssRetido back as a boolean).
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivo As String, certificado As X509Certificate2, serie As String, numero As String) As Boolean
            Dim xml As New XmlDocument
            xml.Load(pathArquivo)
            Dim pedido As JToken = JObject.Parse(JsonConvert.SerializeXmlNode(xml.DocumentElement, Newtonsoft.Json.Formatting.None, True))
            Dim recurso As String
            Select Case servico
                Case Enumeradores.Servicos.ConsultarNfsePorRps : recurso = $"nfse/rps/{numero}?serie={serie}"
                Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                    recurso = "nfse"
                    pedido = pedido("Rps")
                    For Each rps As JToken In pedido : rps("IssRetido") = CBool(rps("IssRetido")) : Next
                Case Enumeradores.Servicos.ConsultarNfse : recurso = $"nfse/{pedido("NumeroNfse")}?inscricaoMunicipal={pedido("InscricaoMunicipal")}"
                Case Else : recurso = $"nfse/{pedido("NumeroNfse")}/{If(servico = Enumeradores.Servicos.SubstituirNfse, "substituicao", "cancelamento")}"
            End Select
            Try
                Dim client As New RestClient(dadosConfigurador.UrlWebService.TrimEnd("/"c) & "/" & recurso)
                If certificado IsNot Nothing Then client.ClientCertificates = New X509CertificateCollection From {certificado}
                client.Authenticator = New Authenticators.HttpBasicAuthenticator(dadosConfigurador.Usuario, decrypt(dadosConfigurador.Senha))
                Dim consulta As Boolean = servico = Enumeradores.Servicos.ConsultarNfsePorRps OrElse servico = Enumeradores.Servicos.ConsultarNfse
                Dim request As New RestRequest(If(consulta, Method.GET, Method.POST))
                If Not consulta Then request.AddParameter("application/json", pedido.ToString(Newtonsoft.Json.Formatting.None), ParameterType.RequestBody)
                Dim response As IRestResponse = client.Execute(request)
                If String.IsNullOrWhiteSpace(response.Content) Then Throw New Exception(If(response.ErrorMessage, "Não houve resposta do Web Service."))
                File.WriteAllText(PATH_Respostas & Path.GetFileName(pathArquivo), response.Content)
                Return True
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos Bauhaus"), MsgBoxStyle.Information, "Atenção")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Message of kind Error/Fatal is the error; DadosNfse the note, or the cancellation when it
        ''' has DataCancelamento (as the substitution answers). The send's reply is a list of such items.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return RespostaNfse.Ler(servico, arquivoResposta, numeroRps, numeroNfse,
                Sub(xml, resposta)
                    For Each dados As DadosNFSeBauhaus In JsonConvert.DeserializeObject(Of List(Of DadosNFSeBauhaus))(If(resposta.Texto.StartsWith("["), resposta.Texto, $"[{resposta.Texto}]"))
                        If dados.Message IsNot Nothing AndAlso {"Error", "Fatal"}.Contains(dados.Message.Kind) Then
                            resposta.Erros.Add({dados.Message.Code, $"{dados.Message.axf} {dados.Message.Detail} {String.Join(" ", If(dados.Message.DetailError, New List(Of String)))}".Trim()})
                        ElseIf dados.DadosNfse IsNot Nothing Then
                            Dim nota As DadosNfse = dados.DadosNfse
                            resposta.Cancelada = Not String.IsNullOrWhiteSpace(nota.DataCancelamento)
                            If Not resposta.Cancelada Then resposta.Notas.Add({nota.NumeroNfse, nota.CodigoValidacao, If(String.IsNullOrWhiteSpace(nota.Numero), numeroRps, nota.Numero), serieRps, nota.DataEmissao, nota.LinkNfse})
                            resposta.Situacao = nota.SituacaoNfse
                        End If
                    Next
                End Sub)
        End Function
    End Class
End Namespace
