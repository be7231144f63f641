Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports Newtonsoft.Json
Imports RestSharp
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Softplan: a REST service taking JSON. The requests are kept as XML files (one rps element
    ''' per RPS) and posted as their JSON form, with the company's user and password (Basic). The
    ''' JSON reply is saved as &lt;msg&gt;&lt;json&gt;…&lt;/json&gt;&lt;/msg&gt; together with the
    ''' RPSs of the request, and its notas (ObjAuxiliarSoftplan) are matched to them in order.
    ''' </summary>
    Public Class Softplan

        ''' <summary>
        ''' Every request starts with an XML declaration, then a root named raiz whose first two
        ''' children are the provider's CNPJ and municipal registration from dadosEmpresa.
        ''' </summary>
        Private Shared Function NovoPedido(raiz As String) As XmlDocument
            Dim doc As New XmlDocument
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))
            Dim elemento = doc.AppendChild(doc.CreateElement(raiz))
            Campo(elemento, "cnpjPrestador", Funcoes.dadosEmpresa.CNPJ)
            Campo(elemento, "inscricaoMunicipal", Funcoes.dadosEmpresa.IM)
            Return doc
        End Function

        Private Shared Function Campo(pai As XmlNode, nome As String, valor As String) As XmlElement
            Dim elemento = pai.OwnerDocument.CreateElement(nome)
            ' A Nothing value becomes an empty element rather than an error. InnerText escapes any
            ' markup characters in the text.
            elemento.InnerText = If(valor, "")
            Return pai.AppendChild(elemento)
        End Function

        Private Shared Function Rps(pai As XmlNode, numero As String, serie As String) As XmlElement
            ' Number and series are attributes, not child elements, so they survive the shallow
            ' copy in TransmitirServicos and are read back with GetAttribute in
            ' ProcessarRespostas.
            Dim elemento = pai.OwnerDocument.CreateElement("rps")
            elemento.SetAttribute("numero", numero)
            elemento.SetAttribute("serie", serie)
            Return pai.AppendChild(elemento)
        End Function

        Private Shared Function Salvar(doc As XmlDocument, path As String) As String
            ' Save overwrites a file already at path. Returning path lets callers save and return
            ' in one expression.
            doc.Save(path)
            Return path
        End Function

        Public Shared Function EnvioRps(notas As List(Of NotaDados)) As String
            Try
                Dim doc = NovoPedido("notas")
                ' The rps elements follow the list order, which is the order the reply's notas are
                ' later matched against.
                For Each nota In notas
                    Dim e = Rps(doc.DocumentElement, nota.NumeroRps, nota.SerieRps)
                    ' CDate parses DataEmissao with the current culture, and only the date part is
                    ' written, as yyyy-MM-dd.
                    Campo(e, "dataEmissao", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))
                    ' The "Cpf" or "Cnpj" tag is stripped, leaving only the digits, so "Cpf123"
                    ' becomes "123".
                    Campo(e, "cpfCnpjTomador", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    Campo(e, "razaoSocialTomador", Funcoes.removerCaracteresEspeciais(Left(nota.ClienteRazao, 150)))
                    ' Only the first address of a semicolon list is sent, cut to 80 characters, so
                    ' "a@x;b@y" gives "a@x". A Nothing email gives an empty element.
                    Campo(e, "emailTomador", Left(If(nota.ClienteEmailNotaDigital, "").Split(";"c).First, 80))
                    Campo(e, "itemListaServico", nota.ItemListaServico)
                    Campo(e, "codigoTributacao", nota.CodigoTributacaoMunicipio)
                    Campo(e, "discriminacao", Left(Funcoes.RetornaTextoNota(nota, True, False, True), 2000))
                    Campo(e, "valorServicos", nota.ValorServicos.ToString("0.00", CultureInfo.InvariantCulture))
                    ' AliquotaISS is a fraction, so 0.05 gives "5.00". The invariant culture keeps
                    ' the dot whatever the machine locale.
                    Campo(e, "aliquota", (nota.AliquotaISS * 100).ToString("0.00", CultureInfo.InvariantCulture))
                    Campo(e, "valorIss", nota.ValorISS.ToString("0.00", CultureInfo.InvariantCulture))
                    Campo(e, "issRetido", If(nota.DeduzISS, "true", "false"))
                Next
                ' The file is named from the lot globals. TransmitirServicos reuses this same file
                ' name for the reply.
                Return Salvar(doc, Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False))
            Catch ex As Exception
                ' Any failure shows the message and returns an empty path instead of a file.
                MsgBox(Funcoes.GetExceptionInfo(ex, "Softplan.EnvioRps"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            End Try
        End Function

        ''' <summary>Asks for the NFS-e of every RPS of the lot.</summary>
        Public Shared Function ConsultaNfsePorRps(codEmpresa As Integer, numeroLote As String) As String
            Dim doc = NovoPedido("consulta")
            ' The rps elements come out in NumeroRPS order, the order the reply's notas are
            ' matched against. ExecuteReader needs strConn1 to be open already.
            Using comm As New SqlCommand("SELECT NumeroRPS, SerieRPS FROM RPS WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa ORDER BY NumeroRPS", Funcoes.strConn1)
                comm.Parameters.AddWithValue("@NumeroLote", numeroLote)
                comm.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                Using leitor = comm.ExecuteReader()
                    While leitor.Read()
                        Rps(doc.DocumentElement, leitor("NumeroRPS").ToString(), leitor("SerieRPS").ToString())
                    End While
                End Using
            End Using
            Return Salvar(doc, Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, "", "", Funcoes.vSERIE, codEmpresa, "", False))
        End Function

        Public Shared Function CancelarNfse(numeroNfse As String, cnpjPrestador As String, serieRps As String, motivo As String) As String
            ' A cancellation carries no rps element, so its reply file holds only the json.
            Dim doc = NovoPedido("cancelamento")
            Campo(doc.DocumentElement, "numeroNfse", numeroNfse)
            Campo(doc.DocumentElement, "serieRps", serieRps)
            ' The reason is cut to 255 characters.
            Campo(doc.DocumentElement, "motivo", Left(motivo, 255))
            Return Salvar(doc, Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, "", "", "", "", Funcoes.vCODEMPRESA, numeroNfse, False))
        End Function

        ''' <summary>
        ''' Posts the request to URLWebService + /rps (send), /rps/consulta or /nfse/cancelamento.
        ''' The three texts are the series, RPS and RPS series the by-RPS window names; they travel
        ''' in the request file already.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, path As String, certificado As X509Certificate2, serie As String, numeroRps As String, serieRps As String) As Boolean
            Try
                Dim pedido As New XmlDocument
                pedido.Load(path)
                ' Cancellation posts to /nfse/cancelamento and the by-RPS query to /rps/consulta.
                ' Every other service, the send included, posts to /rps.
                Dim caminho = If(servico = Enumeradores.Servicos.CancelarNfse, "/nfse/cancelamento", If(servico = Enumeradores.Servicos.ConsultarNfsePorRps, "/rps/consulta", "/rps"))
                ' TrimEnd drops a trailing slash from the configured URL, so the path is not
                ' joined with a double slash.
                Dim cliente As New RestClient(Funcoes.dadosConfigurador.UrlWebService.TrimEnd("/"c) & caminho)
                If certificado IsNot Nothing Then cliente.ClientCertificates = New X509CertificateCollection From {certificado}
                Dim requisicao As New RestRequest(Method.POST)
                ' The credentials are user:password in UTF-8, encoded as Base64.
                requisicao.AddHeader("Authorization", "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Funcoes.dadosConfigurador.Usuario & ":" & Funcoes.dadosConfigurador.Senha)))
                ' With omitRootObject set to True, the root's name is dropped and its children
                ' become the body's fields. Attributes appear with an "@" prefix, and two or more
                ' rps elements become an array.
                requisicao.AddParameter("application/json", JsonConvert.SerializeXmlNode(pedido.DocumentElement, Newtonsoft.Json.Formatting.None, True), ParameterType.RequestBody)
                Dim resposta = cliente.Execute(requisicao)
                ' An empty or blank body counts as failure, with RestSharp's error text appended.
                ' The Catch below then shows it and returns False. An HTTP error status that has a
                ' body is still saved.
                If String.IsNullOrWhiteSpace(resposta.Content) Then Throw New Exception("Não houve resposta do web service. " & resposta.ErrorMessage)

                Dim retorno As New XmlDocument
                Dim msg = retorno.AppendChild(retorno.CreateElement("msg"))
                ' The CDATA section lets any reply text, markup included, be stored unchanged.
                msg.AppendChild(retorno.CreateElement("json")).AppendChild(retorno.CreateCDataSection(resposta.Content))
                For Each rpsPedido As XmlElement In pedido.GetElementsByTagName("rps")
                    ' With deep set to False, ImportNode copies each rps with its numero and serie
                    ' attributes but without its child fields.
                    msg.AppendChild(retorno.ImportNode(rpsPedido, False))
                Next
                ' PATHTEMP_Resposta is shared state. It keeps the reply path for whichever caller
                ' processes the reply next.
                Funcoes.PATHTEMP_Resposta = Funcoes.PATH_Respostas & IO.Path.GetFileName(path)
                retorno.Save(Funcoes.PATHTEMP_Resposta)
                Return True
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "Softplan.TransmitirServicos"), MsgBoxStyle.Information, "Atenção")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' notas of the reply become generated NFS-e of the request's RPSs, in order; a reply with
        ''' no notas is an error (its text is shown); a cancellation answered without error marks
        ''' the NFS-e cancelled.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            Dim tabela As New DataTable
            Try
                Dim retorno As New XmlDocument
                retorno.Load(arquivoResposta)
                ' A file with no json element makes this throw. The Catch then returns the empty
                ' table.
                Dim json = retorno.GetElementsByTagName("json")(0).InnerText
                Dim rpsPedido = retorno.GetElementsByTagName("rps")

                ' Any "erro" in the lowercased reply, such as "Erro" or "erros", counts as
                ' failure. Otherwise one row is returned with the NFS-e and the current time, and
                ' the RPS is marked cancelled.
                If servico = Enumeradores.Servicos.CancelarNfse AndAlso Not json.ToLower().Contains("erro") Then
                    tabela.Columns.Add("NumeroNFSe")
                    tabela.Columns.Add("DataHoraCancelamento")
                    tabela.Rows.Add(numeroNfse, Date.Now)
                    Funcoes.AtualizarRpsCancelado(Date.Now, numeroRps, numeroNfse, "", "")
                    Return tabela
                End If

                Dim resultado As ObjAuxiliarSoftplan = Nothing
                ' Only object text that holds a "notas" key is deserialized. An array, plain text
                ' or an object without notas leaves resultado as Nothing.
                If json.TrimStart().StartsWith("{") AndAlso json.Contains("""notas""") Then resultado = JsonConvert.DeserializeObject(Of ObjAuxiliarSoftplan)(json)
                If resultado Is Nothing OrElse resultado.notas Is Nothing OrElse resultado.notas.Count = 0 Then
                    tabela.Columns.Add("Situacao")
                    tabela.Columns.Add("Mensagem")
                    tabela.Rows.Add("Processado com Erro", json)
                    ' The raw JSON becomes the error message. The lot row is updated except for a
                    ' cancellation.
                    If servico <> Enumeradores.Servicos.CancelarNfse Then Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "Processado com Erro", json, False)
                    Return tabela
                End If

                For Each coluna In {"Lote", "Situacao", "NFS-e", "Autenticidade", "Série", "RPS", "Emissão"}
                    tabela.Columns.Add(coluna)
                Next
                ' Notas and rps are paired by position, up to the shorter count. With 3 notas and
                ' 2 rps, only the first two become rows and the third nota is dropped.
                For i = 0 To Math.Min(resultado.notas.Count, rpsPedido.Count) - 1
                    Dim nota = resultado.notas(i)
                    Dim rpsNota = CType(rpsPedido(i), XmlElement)
                    tabela.Rows.Add(Funcoes.vNUMEROLOTE, "NFS-e Gerada", nota.numero, nota.cdVerificacao, rpsNota.GetAttribute("serie"), rpsNota.GetAttribute("numero"), nota.dataProcessamento)
                    ' The competence is dataProcessamento as MM-yyyy.
                    Funcoes.UPDATE_RPS(nota.numero, nota.cdVerificacao, "", nota.dataProcessamento, nota.dataProcessamento.ToString("MM-yyyy"), rpsNota.GetAttribute("numero"), rpsNota.GetAttribute("serie"))
                Next
                ' The last argument is True for every service except the batch send.
                Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "NFS-e Gerada", String.Empty, servico <> Enumeradores.Servicos.EnviarLoteRps)
            Catch ex As Exception
                ' On an exception the table is returned as far as it was built, possibly with
                ' columns and only some rows.
                MsgBox(Funcoes.GetExceptionInfo(ex, "Softplan.ProcessarRespostas"), MsgBoxStyle.Information, "Atenção")
            End Try
            Return tabela
        End Function
    End Class
End Namespace
