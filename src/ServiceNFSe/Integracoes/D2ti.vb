' Builds the XML documents for the municipal NFS-e web service, posts them, and turns the replies
' into DataTables while updating the lot and RPS rows in the database. GerarXml writes the lot
' file through MontarXml and then writes a one-note file per RPS that GravarXmlRps receives and
' that is deleted right after. TransmitirServicos posts a prepared file with the certificate and
' saves the reply, and ProcessarRespostas reads a saved reply file into lot, protocol, status and
' NFS-e data. CancelarNfse builds the cancellation document on the same pattern, and both builders
' take their token from ObterToken. Shared state comes from dadosConfigurador, dadosEmpresa, the
' connection strConn1 and the globals vNUMEROLOTE, vCODEMPRESA and vPROTOCOLO, and failure paths
' call finalizarSqlTransaction.
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes

    ''' <summary>
    ''' Holds only Shared members and no instance fields, so every call depends on the module-level
    ''' configuration, company data and lot globals set before it.
    ''' </summary>
    Public Class D2ti

#Region "Montar Xml"

        ''' <summary>
        ''' Writes one nfseLote document to path using only the first NotaDados of the list. Returns
        ''' True once the writer is closed, or False after closing it and calling
        ''' finalizarSqlTransaction on any exception. An empty list throws at Item(0) and gives
        ''' False.
        ''' </summary>
        Private Shared Function MontarXml(ByVal lista As List(Of NotaDados), path As String) As Boolean
            ' The writer is created before the Try so the Catch can close it; an invalid path
            ' throws here and leaves MontarXml uncaught, reaching the caller's handler.
            Dim w As New XmlTextWriter(path, System.Text.Encoding.UTF8)
            Dim usuario As String = dadosConfigurador.Usuario


            Try
                Dim nota = lista.Item(0)

                Dim ibgeEmpresa As String = Municipio.ObtemCodigoTOM(dadosEmpresa.IBGE)
                Dim ibgeNota As String = Municipio.ObtemCodigoTOM(nota.IbgeNotaFiscal)

                Dim ibgePrestacao As String = String.Empty
                Dim municipioPrestacao As String = String.Empty
                Dim estadoPrestacao As String = String.Empty

                ' The place of service is chosen in order: an explicit IbgePrestacaoServico first,
                ' then the ISS incidence municipality, then the note's own municipality. Code,
                ' city name and state always come from the same source. Example: empty
                ' IbgePrestacaoServico with IbgeIncidenciaIss set gives MunicipioIss and
                ' EstadoIss.
                If Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico) Then
                    ibgePrestacao = Municipio.ObtemCodigoTOM(nota.IbgePrestacaoServico)
                    municipioPrestacao = nota.MunicipioPrestacao
                    estadoPrestacao = nota.EstadoPrestacao
                Else
                    ibgePrestacao = Municipio.ObtemCodigoTOM(If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeNotaFiscal))

                    municipioPrestacao = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.MunicipioIss, nota.Cidade)
                    estadoPrestacao = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.EstadoIss, nota.Estado)
                End If

                With w
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()

                    ' The p1 prefix is written literally into each element name and bound by the
                    ' xmlns:p1 attribute that follows, so every child name must carry the same
                    ' prefix to stay in that namespace.
                    .WriteStartElement("p1:nfseLote")
                    .WriteAttributeString("xmlns:p1", "http://www.ctaconsult.com/nfse")
                    .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")

                    .WriteElementString("p1:codigoMunicipio", ibgeEmpresa)
                    ' Only the calendar part of DataEmissao is meant to be used, with the current
                    ' time of day added. A DataEmissao at midnight sent at 14:05:09 goes out as
                    ' that day with T14:05:09.
                    .WriteElementString("p1:dtEmissao", CDate(nota.DataEmissao).Add(Now.TimeOfDay).ToString("yyyy-MM-ddTHH:mm:ss"))
                    .WriteElementString("p1:notaIntermediada", "2")

                    .WriteStartElement("p1:autenticacao")
                    ' The token in the authentication block is the only credential in the document
                    ' itself.
                    .WriteElementString("p1:token", ObterToken())
                    .WriteEndElement()

                    .WriteStartElement("p1:prestador")
                    .WriteElementString("p1:tipoPessoa", "2")
                    .WriteElementString("p1:cnpj", dadosEmpresa.CNPJ)
                    ' A blank municipal registration is replaced by a string of eleven zeros, so
                    ' the element is always present for the provider.
                    .WriteElementString("p1:inscricaoMunicipal", If(Not String.IsNullOrWhiteSpace(dadosEmpresa.IM), dadosEmpresa.IM, "00000000000"))
                    .WriteElementString("p1:razaoSocial", dadosEmpresa.RazaoSocial)
                    .WriteStartElement("p1:endereco")
                    .WriteElementString("p1:logradouro", dadosEmpresa.Endereco)
                    .WriteElementString("p1:complemento", "")
                    .WriteElementString("p1:bairro", dadosEmpresa.Bairro)
                    .WriteElementString("p1:cep", dadosEmpresa.CEP)
                    .WriteElementString("p1:codigoMunipio", ibgeEmpresa)
                    .WriteElementString("p1:descricaoMunicipio", dadosEmpresa.Cidade)
                    .WriteElementString("p1:codigoEstado", dadosEmpresa.UF)
                    .WriteElementString("p1:descricaoEstado", retornarNomeEstado(dadosEmpresa.Estado))
                    .WriteEndElement()

                    .WriteElementString("p1:email", dadosEmpresa.Email)
                    ' The phone is split by position: the first two characters go out as the area
                    ' code and the rest as the number. "4433221100" gives "44" and "33221100". A
                    ' Nothing phone throws on .Length and ends in the Catch.
                    .WriteElementString("p1:telefoneDdd", Left(dadosEmpresa.Telefone, 2))
                    .WriteElementString("p1:telefoneNumero", Mid(dadosEmpresa.Telefone, 3, dadosEmpresa.Telefone.Length))
                    .WriteEndElement()

                    .WriteStartElement("p1:tomador")
                    .WriteElementString("p1:tomadorIdentificado", "1")
                    ' CnpjCpf carries a "Cpf" or "Cnpj" marker next to the digits.
                    ' "Cpf12345678901" gives tipoPessoa 1 and a p1:cpf element with the digits
                    ' only; any value without "Cpf" is treated as a company.
                    .WriteElementString("p1:tipoPessoa", If(nota.CnpjCpf.Contains("Cpf"), "1", "2"))
                    .WriteElementString(If(nota.CnpjCpf.Contains("Cpf"), "p1:cpf", "p1:cnpj"), nota.CnpjCpf.Replace("Cpf", String.Empty).Replace("Cnpj", String.Empty))
                    ' This changes the caller's NotaDados, removing "ISENTO" so an exempt
                    ' registration becomes blank and the element is left out. The later one-note
                    ' call in GerarXml sees the cleaned value and produces the same result.
                    nota.ClienteInscricaoMunicipal = nota.ClienteInscricaoMunicipal.Replace("ISENTO", "")
                    If (Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal)) Then .WriteElementString("p1:inscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                    .WriteElementString("p1:razaoSocial", nota.ClienteRazao)
                    .WriteElementString("p1:exterior", "2")

                    .WriteStartElement("p1:endereco")
                    Dim numeroEndereco As String = ""
                    ' The house number is added after a comma unless the configuration says
                    ' NaoEnviar. "Rua A" with number "10" becomes "Rua A, 10".
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then numeroEndereco = $", {nota.EnderecoNumero}"
                    .WriteElementString("p1:logradouro", nota.Endereco & numeroEndereco)
                    .WriteElementString("p1:complemento", nota.ComplementoEndereco)
                    .WriteElementString("p1:bairro", nota.Bairro)
                    .WriteElementString("p1:cep", nota.Cep)
                    .WriteElementString("p1:codigoMunipio", ibgeNota)
                    .WriteElementString("p1:descricaoMunicipio", nota.Cidade)
                    .WriteElementString("p1:codigoEstado", nota.Estado)
                    .WriteElementString("p1:descricaoEstado", retornarNomeEstado(nota.Estado))
                    .WriteEndElement()

                    .WriteElementString("p1:email", nota.ClienteEmailNotaDigital)
                    .WriteElementString("p1:telefoneDdd", Left(nota.ClienteTelefone, 2))
                    .WriteElementString("p1:telefoneNumero", Mid(nota.ClienteTelefone, 3, nota.ClienteTelefone.Length))
                    .WriteElementString("p1:apelido", nota.ClienteFantasia)
                    .WriteEndElement()

                    .WriteStartElement("p1:atividadeExecutada")
                    .WriteElementString("p1:codigoServico", nota.ItemListaServico)
                    .WriteElementString("p1:descricaoServico", nota.DescricaoCodServico)
                    .WriteElementString("p1:codigoAtividade", nota.CodigoTributacaoMunicipio)
                    .WriteElementString("p1:descricaoAtividade", String.Empty)
                    .WriteStartElement("p1:localPrestacao")
                    .WriteElementString("p1:codigoEstado", estadoPrestacao)
                    .WriteElementString("p1:descricaoEstado", retornarNomeEstado(estadoPrestacao))
                    .WriteElementString("p1:codigoMunipio", ibgePrestacao)
                    .WriteElementString("p1:descricaoMunicipio", municipioPrestacao)
                    .WriteEndElement()
                    'Tipo 1 = A recolher
                    'Tipo 2 = Não tributavel
                    'Tipo 3= Isento
                    .WriteElementString("p1:tipoTributacao", nota.ClienteNaturezaOperacao)

                    ' DeduzISS true gives tipoRecolhimento "2", otherwise "1"; the tributavel flag
                    ' in the item below uses the opposite mapping.
                    .WriteElementString("p1:tipoRecolhimento", If(nota.DeduzISS, "2", "1"))

                    ' AliquotaISS is a fraction turned into a percentage. Format uses the current
                    ' culture, so the comma is replaced to force a dot: 0.05 gives "5,00" under a
                    ' comma culture, then "5.00".
                    .WriteElementString("p1:aliquota", Format(nota.AliquotaISS * 100, "0.00").Replace(",", "."))
                    .WriteEndElement()

                    ' The deductions block is fixed: type 4 with one map item of zero amounts. The
                    ' cpf and cnpj elements both appear, and the one that does not match the
                    ' customer's marker is filled with zeros (11 for cpf, 14 for cnpj).
                    .WriteStartElement("p1:deducoes")
                    .WriteElementString("p1:tipo", "4")
                    .WriteStartElement("p1:mapa")
                    .WriteStartElement("p1:itemMapa")
                    .WriteAttributeString("nItem", "0")
                    .WriteElementString("p1:tipoPessoa", If(nota.CnpjCpf.Contains("Cpf"), "1", "2"))
                    .WriteElementString("p1:cpf", If(nota.CnpjCpf.Contains("Cpf"), nota.CnpjCpf.Replace("Cpf", ""), "00000000000"))
                    .WriteElementString("p1:cnpj", If(nota.CnpjCpf.Contains("Cnpj"), nota.CnpjCpf.Replace("Cnpj", ""), "00000000000000"))
                    .WriteElementString("p1:numeroNota", "1")
                    .WriteElementString("p1:codigoTipo", "4")
                    .WriteElementString("p1:descricaoTipo", String.Empty)
                    .WriteElementString("p1:tipoValor", "1")
                    .WriteElementString("p1:valorNota", "0.00")
                    .WriteElementString("p1:valorDecucao", "0.00")
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteElementString("p1:percentual", "0.00")
                    .WriteElementString("p1:valor", "0.00")
                    .WriteEndElement()

                    .WriteStartElement("p1:detalhamentoNota")
                    ' The RPS number and series are added to the description text so the issued
                    ' note can be traced back to its RPS.
                    .WriteElementString("p1:descricaoNota", nota.DiscriminacaoServico & String.Format(" - RPS/Série: {0}/{1}", nota.NumeroRps, nota.SerieRps))
                    .WriteStartElement("p1:itensServico")                     'Descritivo da Descrição do Serviço "SE FOR 101" ou "Quantidade de Filmes Locados"
                    .WriteStartElement("p1:item")
                    .WriteAttributeString("nItem", "0")
                    .WriteElementString("p1:tributavel", If(nota.DeduzISS, "1", "2"))
                    .WriteElementString("p1:descricao", "")
                    .WriteElementString("p1:quantidade", "1")
                    ' Quantity is always 1, so the unit value equals the total. F2 with the
                    ' invariant culture gives a dot separator: 1234.5 becomes "1234.50".
                    .WriteElementString("p1:valorUnitario", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)) 'Valor total da Nota    
                    .WriteElementString("p1:valorTotal", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteStartElement("p1:totais")
                    .WriteElementString("p1:valotTotalNota", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("p1:valorTotalServico", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("p1:valorTotalDeducao", "0.00")
                    .WriteElementString("p1:valorTotalISS", nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("p1:valorReducaoBC", "0.00")
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Closes the root nfseLote element. Close then flushes the writer and releases
                    ' the file, and only after that is the file complete for the caller.
                    .WriteFullEndElement()
                    .Close()
                End With
            Catch ex As Exception
                If w IsNot Nothing Then
                    w.Close()
                End If

                ' Every failure path in this class calls finalizarSqlTransaction before reporting
                ' failure to the caller.
                finalizarSqlTransaction()
                Return False
            End Try

            Return True
        End Function

#End Region


        ''' <summary>
        ''' Loads the signed file and posts its XML with the certificate.
        ''' RequisicaoWebServiceRestSharp fills resposta by reference. The reply is saved under
        ''' PATH_Respostas with the same file name as the sent file. Returns False for an empty
        ''' reply, or for an exception with no reply, and True otherwise.
        ''' </summary>
        Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos,
                                                  ByVal pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean
            Dim url As String = dadosConfigurador.UrlWebService
            Dim resposta As String = ""
            ' The reply path is built by plain concatenation, so PATH_Respostas must already end
            ' with a path separator.
            Dim pathResposta As String = PATH_Respostas & System.IO.Path.GetFileName(pathArquivoAssinado)

            Dim xml As New XmlDocument

            Try
                ' A missing or malformed signed file throws here while resposta is still empty, so
                ' the Catch shows the error and returns False.
                xml.Load(pathArquivoAssinado)
                ' The document is posted as it is (its token authenticates it); the reply is the retorno document.
                RequisicaoWebServiceRestSharp(servico, Nothing, url, xml.OuterXml, resposta, certificado)

                'Tratamento para resposta null ou vazio
                If String.IsNullOrWhiteSpace(resposta) Then
                    ' The message box blocks until the user closes it, which makes this path for
                    ' interactive use only.
                    MsgBox("Não Houve Resposta do WebService, Possíveis Problemas:" & vbCrLf &
                           "- Nome da Cidade da Empresa Incorreto;" & vbCrLf &
                           "- Bloqueio por Proxy ou FireWall ;" & vbCrLf &
                           "- Problemas com Conexão" & vbCrLf &
                           "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")
                    Return False
                Else
                    Dim retorno As New XmlDocument
                    ' LoadXml makes sure the reply is well-formed before it is saved. A non-XML
                    ' reply throws and is handled by the Catch below.
                    retorno.LoadXml(resposta)
                    retorno.Save(pathResposta)
                End If
            Catch ex As Exception
                ' A reply that could not be parsed or saved is still written through
                ' GravarRetornoWsXmlPadrao, using the erro, descricao and erros names, and True is
                ' returned so response processing can go on.
                If Not String.IsNullOrWhiteSpace(resposta) Then
                    GravarRetornoWsXmlPadrao(servico, resposta, pathResposta, "erro", "descricao", "erros")
                    Return True
                End If

                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & servico), MsgBoxStyle.Critical, "Erro")
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' DataSet.ReadXml turns the reply's repeated elements into tables named after them. The
        ''' erros and erro tables lead to the error path, and anything else leads to the lot or
        ''' cancellation result. Returns a DataTable whose columns depend on the path taken. On an
        ''' exception it shows a message and returns whatever rows were built.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String,
                                                  Optional numeroRps As String = "", Optional serieRps As String = "",
                                                  Optional numeroNfse As String = "") As DataTable
            Dim listaErros As New DataTable
            Dim data As New DataSet
            Dim row As DataRow = Nothing
            Dim metodo As String = ""
            Try
                data.ReadXml(arquivoResposta)

                ' Both tables must exist: erros as the container and erro as the rows read below.
                If data.Tables.Contains("erros") AndAlso data.Tables.Contains("erro") Then 'SE TIER ERROS
                    If Not listaErros.Columns.Contains("Lote") Then listaErros.Columns.Add("Lote", GetType(String))
                    If Not listaErros.Columns.Contains("Situacao") Then listaErros.Columns.Add("Situacao", GetType(String))
                    If Not listaErros.Columns.Contains("Codigo") Then listaErros.Columns.Add("Codigo", GetType(String))
                    If Not listaErros.Columns.Contains("Mensagem") Then listaErros.Columns.Add("Mensagem", GetType(String))

                    Dim codigoErro As String = ""
                    Dim descricaoErro As String = ""
                    Dim MensagemErro As String = ""

                    For e = 0 To data.Tables("erro").Rows.Count - 1
                        If data.Tables("erro").Columns.Contains("codigo") Then
                            codigoErro = retornarCampoXml(data, "erro", e, "codigo", False)
                        End If

                        If data.Tables("erro").Columns.Contains("descricao") Then
                            descricaoErro = retornarCampoXml(data, "erro", e, "descricao", False)
                        End If

                        ' MensagemErro builds up across all erro rows for the single lot update.
                        ' Code E1 "X" then E2 "Y" give "E1: X;E2: Y;", and a missing code drops
                        ' the "code: " part.
                        MensagemErro = MensagemErro & If(String.IsNullOrEmpty(codigoErro), "", codigoErro & ": ") & If(String.IsNullOrEmpty(descricaoErro), "", descricaoErro & ";")
                        row = listaErros.NewRow
                        row.Item("Lote") = vNUMEROLOTE
                        row.Item("Situacao") = "Processado com Erro"
                        row.Item("Codigo") = codigoErro
                        row.Item("Mensagem") = descricaoErro
                        listaErros.Rows.Add(row)
                    Next

                    'SALVA STATUS COM ERRO
                    Using cmd As New SqlClient.SqlCommand
                        ' The lot row is marked with the error status and the combined message,
                        ' keyed by the global lot number and company code.
                        cmd.CommandText = "UPDATE EnviosLoteRps " &
                                          "SET Status='Processado com Erro', DataRecebimento=@DataRecebimento, " &
                                          "MensagemErro=@MensagemErro " &
                                          "WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa;"
                        cmd.Connection = strConn1
                        ' CommandTimeout is in seconds, so 10000 lets the update wait a long time
                        ' on a busy table.
                        cmd.CommandTimeout = 10000
                        cmd.Parameters.AddWithValue("@DataRecebimento", Format(Date.Now, "yyyy/MM/dd HH:mm:ss"))
                        ' Quotes are removed from the message before it is stored, even though it
                        ' is passed as a parameter.
                        cmd.Parameters.AddWithValue("@MensagemErro", MensagemErro.Replace("'", "").Replace("""", ""))
                        cmd.Parameters.AddWithValue("@NumeroLote", vNUMEROLOTE)
                        cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                        cmd.ExecuteNonQuery()
                    End Using
                    Return listaErros
                Else 'SE NÃO TIVER ERROS
                    ' Without a retornoNfseLote table the reply is taken as a cancellation. If
                    ' neither table exists, Tables(metodo) is Nothing and the Columns access
                    ' throws into the Catch.
                    If data.Tables.Contains("retornoNfseLote") Then
                        metodo = "retornoNfseLote"
                    Else
                        metodo = "retornoCancelamentoNfseLote"
                    End If

                    If Not listaErros.Columns.Contains("Lote") Then listaErros.Columns.Add("Lote", GetType(String))
                    If Not listaErros.Columns.Contains("Protocolo") Then listaErros.Columns.Add("Protocolo", GetType(String))
                    If Not listaErros.Columns.Contains("Status") Then listaErros.Columns.Add("Status", GetType(String))
                    If Not listaErros.Columns.Contains("NFS-e") Then listaErros.Columns.Add("NFS-e", GetType(String))
                    If Not listaErros.Columns.Contains("Autenticidade") Then listaErros.Columns.Add("Autenticidade", GetType(String))
                    If Not listaErros.Columns.Contains("URL NFS-e") Then listaErros.Columns.Add("URL NFS-e", GetType(String))

                    Dim statusretornoNfseLote As String = ""
                    Dim nfse As String = ""
                    Dim autenticidade As String = ""
                    Dim urlNfse As String = ""

                    'ADQUIRO OS DADOS DA NOTA 
                    If data.Tables(metodo).Columns.Contains("protocolo") Then
                        ' vPROTOCOLO is a shared global and is overwritten from the first row
                        ' only; other code that reads it sees this reply's protocol.
                        vPROTOCOLO = retornarCampoXml(data, metodo, 0, "protocolo", False)
                    End If

                    If data.Tables(metodo).Columns.Contains("codigoStatus") Then
                        statusretornoNfseLote = retornarCampoXml(data, metodo, 0, "codigoStatus", False)
                    End If

                    If data.Tables(metodo).Columns.Contains("numeroNota") Then
                        nfse = retornarCampoXml(data, metodo, 0, "numeroNota", False)
                    End If

                    If data.Tables(metodo).Columns.Contains("chaveSeguranca") Then
                        autenticidade = retornarCampoXml(data, metodo, 0, "chaveSeguranca", False)
                    End If

                    If data.Tables(metodo).Columns.Contains("linkPdfNota") Then
                        urlNfse = retornarCampoXml(data, metodo, 0, "linkPdfNota", False)
                    End If

                    If Not String.IsNullOrWhiteSpace(urlNfse) AndAlso Not urlNfse.Contains("http://") AndAlso Not urlNfse.Contains("https://") Then urlNfse = $"http://{urlNfse}"

                    'GERA DATATABLE
                    row = listaErros.NewRow
                    row.Item("Lote") = vNUMEROLOTE
                    row.Item("Protocolo") = vPROTOCOLO
                    row.Item("Status") = statusretornoNfseLote
                    row.Item("NFS-e") = nfse
                    row.Item("Autenticidade") = autenticidade
                    row.Item("URL NFS-e") = urlNfse
                    listaErros.Rows.Add(row)

                    ' For a cancellation, the RPS row is set to status "C" only when lot, RPS
                    ' number, NFS-e number from the reply, company and environment all match.
                    ' numeroRps comes from the caller.
                    If metodo = "retornoCancelamentoNfseLote" Then
                        Using cmd As New SqlClient.SqlCommand
                            cmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status " &
                                              "WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente"
                            cmd.Connection = strConn1
                            cmd.Parameters.AddWithValue("@DataCancelamento", Format(Date.Now, "yyyy/MM/dd HH:mm:ss"))
                            cmd.Parameters.AddWithValue("@Status", "C")
                            cmd.Parameters.AddWithValue("@NumeroLote", vNUMEROLOTE)
                            cmd.Parameters.AddWithValue("@NumeroRPS", numeroRps)
                            cmd.Parameters.AddWithValue("@NumeroNFSe", nfse)
                            cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                            cmd.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                            cmd.ExecuteNonQuery()
                        End Using
                    ElseIf metodo = "retornoNfseLote" AndAlso (Not nfse.Equals("") And Not autenticidade.Equals("")) Then
                        Using cmd As New SqlClient.SqlCommand
                            cmd.CommandText = "UPDATE EnviosLoteRps " &
                                              "SET Status='NFS-e Gerada', DataRecebimento=@DataRecebimento, " &
                                              "MensagemErro='' " &
                                              "WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa;"
                            cmd.Connection = strConn1
                            cmd.CommandTimeout = 10000
                            cmd.Parameters.AddWithValue("@DataRecebimento", Format(Date.Now, "yyyy/MM/dd HH:mm:ss"))
                            cmd.Parameters.AddWithValue("@NumeroLote", vNUMEROLOTE)
                            cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                            cmd.ExecuteNonQuery()
                        End Using

                        Using cmd As New SqlClient.SqlCommand
                            ' Every RPS row of the lot for this company gets the same NFS-e
                            ' number, key, link and emission time, and the security key is stored
                            ' as CodigoVerificacao.
                            cmd.CommandText = "UPDATE RPS SET NumeroNFSe=@NumeroNFSe, CodigoVerificacao=@CodigoVerificacao, UrlNFSe=@UrlNFSe, " &
                                                  "DataEmissaoNFSe=@DataEmissaoNFSe " &
                                                  "WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa;"
                            cmd.Connection = strConn1
                            cmd.CommandTimeout = 10000
                            cmd.Parameters.AddWithValue("@NumeroNFSe", nfse)
                            cmd.Parameters.AddWithValue("@CodigoVerificacao", autenticidade)
                            cmd.Parameters.AddWithValue("@UrlNFSe", urlNfse)
                            cmd.Parameters.AddWithValue("@DataEmissaoNFSe", Format(Date.Now, "yyyy/MM/dd HH:mm:ss"))
                            cmd.Parameters.AddWithValue("@NumeroLote", vNUMEROLOTE)
                            cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                End If
            Catch ex As Exception
                ' Errors are only shown here, not thrown, so the caller receives the table as
                ' built up to the failure point.
                MsgBox(GetExceptionInfo(ex, "processarRespostas. Serviço: " & servico), MsgBoxStyle.Critical, "Erro")
            End Try

            Return listaErros
        End Function

        ''' <summary>
        ''' Writes the cancellation document to the path chosen by RetornaPathPorServico for this
        ''' company and note. Returns that path, or an empty string after showing the error.
        ''' </summary>
        Public Shared Function CancelarNfse(codEmpresa As Integer, nfse As String,
                                                 codigoVerificacao As String, dataEmissao As Date) As String
            Dim Path As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, nfse, False)
            Dim w As New XmlTextWriter(Path, System.Text.Encoding.UTF8)
            Dim usuario As String = dadosConfigurador.Usuario

            Try
                With w
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()

                    ' Unlike MontarXml, the namespace is passed through the overload here.
                    ' Children written without a namespace argument stay unprefixed and inherit it
                    ' as the default namespace.
                    .WriteStartElement("cancelamentoNfseLote", "http://www.ctaconsult.com/nfse")
                    .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")

                    .WriteElementString("codigoMunicipio", Municipio.ObtemCodigoTOM(dadosEmpresa.IBGE))
                    ' dataEmissao is written with its own time part; the current time is not added
                    ' as it is in MontarXml.
                    .WriteElementString("dtEmissao", dataEmissao.ToString("yyyy-MM-ddTHH:mm:ss"))

                    .WriteStartElement("autenticacao")
                    .WriteElementString("token", ObterToken())
                    .WriteEndElement()

                    .WriteElementString("numeroNota", nfse)
                    ' The security key sent here is the same value that ProcessarRespostas stores
                    ' as CodigoVerificacao from chaveSeguranca.
                    .WriteElementString("chaveSeguranca", codigoVerificacao)

                    .WriteFullEndElement()
                    .Close()
                End With
                ' The writer is cleared after a successful Close, so the Catch's IsNot Nothing
                ' check only closes a writer that is still open.
                w = Nothing
            Catch ex As Exception
                If w IsNot Nothing Then
                    w.Close()
                End If

                MsgBox(GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Critical, "Erro")
                Return String.Empty
            End Try

            Return Path
        End Function

        ''' <summary>
        ''' In production this returns the configured TokenEmissaoNFSe; in any other environment it
        ''' returns the fixed literal below.
        ''' </summary>
        Private Shared Function ObterToken() As String
            If dadosConfigurador.AmbienteProducao Then
                Return dadosConfigurador.TokenEmissaoNFSe
            End If

            Return "TOKEN_HOMOLOGACAO"
        End Function

        ''' <summary>
        ''' Builds the lot file at the path taken from the lot globals, then registers one
        ''' single-note XML per RPS through GravarXmlRps. Returns the lot path, or an empty string
        ''' if any step fails.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Dim pathLote As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
            ' A previous lot file with the same name is removed before writing.
            If System.IO.File.Exists(pathLote) Then System.IO.File.Delete(pathLote)

            Try
                If Not MontarXml(listaNotas, pathLote) Then
                    Return String.Empty
                End If

                Dim falhou As Boolean = False
                listaNotas.ForEach(
                    Sub(x)
                        ' List.ForEach cannot be exited early, so the flag skips the remaining
                        ' notes after the first failure.
                        If falhou Then Return
                        ' The temporary file sits in the application folder and is named by RPS
                        ' and series. RPS 15 with series A gives TempD2ti15_A.xml.
                        Dim pathRps As String = $"{Application.StartupPath}\TempD2ti{x.NumeroRps}_{x.SerieRps}.xml"
                        If Not MontarXml(New List(Of NotaDados) From {x}, pathRps) Then
                            falhou = True
                            ' MontarXml has already closed its writer and called
                            ' finalizarSqlTransaction. Only the partial temporary file is left to
                            ' remove here.
                            If System.IO.File.Exists(pathRps) Then System.IO.File.Delete(pathRps)
                            Return
                        End If
                        ' The temporary file is deleted right after this call, so GravarXmlRps
                        ' must finish with it before returning.
                        GravarXmlRps(pathRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                        System.IO.File.Delete(pathRps)
                    End Sub)
                If falhou Then Return String.Empty
            Catch ex As Exception
                ' Clearing the path makes the exception case return an empty string, the same as
                ' the other failure returns.
                pathLote = ""
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return pathLote
        End Function

        ''' <summary>
        ''' Builds the final service description: it rebuilds DiscriminacaoServico from the note's
        ''' items when SeparaServicos is on, cleans the text, and appends the tax-transparency
        ''' sentence. It changes the passed NotaDados as it goes.
        ''' </summary>
        Private Shared Function FormatarDescricaoServicos(nota As NotaDados) As String
            Dim texto As String = ""

            If dadosConfigurador.SeparaServicos Then
                If nota.Operacao.Contains("OS") Then 'BUSCA DOS ITENS DE SERVIÇO
                    nota.DiscriminacaoServico = ""
                    Dim itemOS As New ItemOS

                    For x = 0 To nota.ListaItensOS.Count - 1
                        itemOS = nota.ListaItensOS.Item(x)

                        ' Each OS item adds its description, the amount in the 0.00 pattern of the
                        ' current culture, and a "#BR#" marker. An item "Troca" of 50 gives "Troca
                        ' - R$: 50,00#BR#" under a comma culture.
                        nota.DiscriminacaoServico += itemOS.Descricao & " - R$: " & Format(itemOS.ValorTotal, "0.00") & "#BR#"
                    Next
                ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                    nota.DiscriminacaoServico = ""
                    Dim itemAdds As New ItemServicosAdicionais

                    For x = 0 To nota.ListaItensServicosAdicionais.Count - 1 'Adiciono pontinho para descritivo 101
                        itemAdds = nota.ListaItensServicosAdicionais.Item(x)

                        ' With exactly one additional-service item, only its description is
                        ' written and the price is left out.
                        If nota.ListaItensServicosAdicionais.Count - 1 = 0 Then
                            nota.DiscriminacaoServico += itemAdds.Descricao & "#BR#"
                        Else
                            nota.DiscriminacaoServico += itemAdds.Descricao & " - R$: " & Format(itemAdds.ValorUnitario, "0.00") & "#BR#"
                        End If
                    Next
                End If
            End If

            ' One trailing CRLF (two characters) is cut from the end. Text built above ends in
            ' "#BR#" and is unaffected.
            nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith(vbCrLf), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 2), nota.DiscriminacaoServico)
            nota.DiscriminacaoServico = RemoveAcentos(removerCaracteresEspeciais(nota.DiscriminacaoServico))

            ' Transparency text is added only when usaTransparenciaImpostos is "1". A
            ' tipoIndiceUtilizado of "0" uses a fixed rate stored for the company, which pesquisa
            ' finds in dadosEntidades.
            If nota.usaTransparenciaImpostos = "1" Then
                If nota.tipoIndiceUtilizado = "0" Then 'Retorna percentual fixo de 0%
                    Dim percentualFixo As String = CStr(pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'"))

                    ' The stored rate is read in dot form with the invariant culture.
                    ' "12.5" becomes "12,50".
                    percentualFixo = Format(Decimal.Parse(percentualFixo.Replace(",", "."), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture), "0.00")
                    ' percentualPadrao is printed as the currency amount, next to the fixed rate
                    ' in parentheses.
                    texto = " Valor aproximado dos tributos R$ " + nota.percentualPadrao.ToString + " (" + percentualFixo + "%) - Lei N. 12.741/2012"
                ElseIf Not nota.textoIbpt = String.Empty Then
                    texto = nota.textoIbpt
                Else
                    texto = " Valor aproximado dos tributos R$ " + nota.percentualServico.ToString + " (" + nota.percentualIbpt + "%) - Lei N. 12.741/2012 - Fonte IBPT"
                End If
            End If

            ' With transparency off, texto is empty and the result ends in one trailing space.
            Return nota.DiscriminacaoServico & " " & texto
        End Function

    End Class

End Namespace
