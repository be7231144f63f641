Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
''' <summary>
''' Builds request XML files for a municipal NFS-e web service, posts them, and turns the saved
''' replies into DataTables for display and database updates. GerarXml writes the issue document to
''' the path chosen by RetornaPathPorServico and records it with GravarXmlRps. CancelarNfse reuses
''' GerarXml with an NFS-e number and a reason, so the same layout carries a cancellation.
''' ConsultarNfse writes a small query keyed by an authenticity code. TransmitirServicos loads any
''' of these files, sends it as a multipart form with login, password and the company's TOM city
''' code, and saves the cleaned reply under PATH_Respostas with the request's file name, which
''' ProcessarRespostas then reads. Every step relies on shared state set beforehand, such as
''' vNUMEROLOTE, vSERIE, vCODEMPRESA, dadosConfigurador and dadosEmpresa.
''' </summary>
Public Class Ipm

#Region "Gerar XML"

    ''' <summary>
    ''' Returns the written file path, or an empty string if a step inside the Try fails. When
    ''' numeroNfseCancelamento is blank, the document is an issue request and its path comes from
    ''' the batch globals. Otherwise it is a cancellation file named after that NFS-e number, and
    ''' motivoCancelamento replaces the generated observation text.
    ''' </summary>
    Public Shared Function GerarXml(nota As Models.NotaDados, Optional numeroNfseCancelamento As String = "", Optional motivoCancelamento As String = "") As String
        Dim nomeArquivo As String = String.Empty

        If String.IsNullOrWhiteSpace(numeroNfseCancelamento) Then
            nomeArquivo = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
        Else
            nomeArquivo = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, vCODEMPRESA, numeroNfseCancelamento, False)
        End If

        ' Removes a leftover file from an earlier run, so the writer starts from an empty file at
        ' the same path.
        If IO.File.Exists(nomeArquivo) Then IO.File.Delete(nomeArquivo)

        ' UTF8Encoding(False) writes no byte-order mark. TransmitirServicos later re-reads this
        ' file and re-encodes it before sending.
        Dim xmlTextWriter As Xml.XmlTextWriter = New Xml.XmlTextWriter(nomeArquivo, New System.Text.UTF8Encoding(False)) With {
            .Formatting = Xml.Formatting.Indented
        }

        Try
            With xmlTextWriter

                'Inicio do Arquivo XML
                .WriteStartDocument()

                .WriteStartElement("nfse")

                ' The nfse_teste element with value 1 is only written when the configurator is not
                ' set to production.
                If Not dadosConfigurador.AmbienteProducao Then
                    .WriteElementString("nfse_teste", "1")
                End If

                ' Example: RPS 123 with series A gives the identifier id123_A.
                .WriteElementString("identificador", "id" & nota.NumeroRps & "_" & nota.SerieRps)

                .WriteStartElement("nf")

                ' Either a note whose Status is "2" or an explicit cancellation number makes the
                ' nf block carry numero plus situacao C. Val keeps only the leading number, so
                ' "000457" is written as 457. Without a cancellation number, the RPS number itself
                ' is used.
                If nota.Status = "2" OrElse Not String.IsNullOrWhiteSpace(numeroNfseCancelamento) Then
                    Dim numeroNFSeCancelada As String = If(Not String.IsNullOrWhiteSpace(numeroNfseCancelamento), Val(numeroNfseCancelamento), Val(nota.NumeroRps))
                    .WriteElementString("numero", numeroNFSeCancelada) 'Numero da NFS-e a ser cancelada
                    .WriteElementString("situacao", "C")
                End If

                ' Amounts are formatted with CultureInfoBr to two decimals. A retention field
                ' falls back to the literal "0,00" when the note does not deduct that tax, so a
                ' non-deducted IR value is still sent as zero.
                .WriteElementString("valor_total", nota.ValorServicos.ToString("F2", CultureInfoBr))
                .WriteElementString("valor_desconto", "0,00")
                .WriteElementString("valor_ir", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfoBr), "0,00"))
                .WriteElementString("valor_inss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfoBr), "0,00"))
                .WriteElementString("valor_contribuicao_social", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfoBr), "0,00"))
                .WriteElementString("valor_rps", "0,00")
                .WriteElementString("valor_pis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfoBr), "0,00"))
                .WriteElementString("valor_cofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfoBr), "0,00"))

                ' A cancellation reason, when given, is the whole observation. Otherwise the text
                ' is assembled from the service notes, the RPS reference, and the optional net
                ' value and due date.
                If Not String.IsNullOrWhiteSpace(motivoCancelamento) Then
                    .WriteElementString("observacao", motivoCancelamento)
                Else
                    Dim observacao As String = String.Empty
                    If Not String.IsNullOrWhiteSpace(nota.ObservacoesServico) Then
                        ' Service notes are cut to 975 characters before the RPS suffix is
                        ' appended. The RPS number is zero-padded to ten digits, e.g. RPS 42 with
                        ' series 1 gives "RPS: 0000000042 SERIE: 1".
                        observacao = Left(nota.ObservacoesServico, 975) & " RPS: " & nota.NumeroRps.PadLeft(10, "0"c) & " SERIE: " & nota.SerieRps
                    Else
                        observacao = "RPS: " & nota.NumeroRps.PadLeft(10, "0"c) & " SERIE: " & nota.SerieRps
                    End If

                    If dadosConfigurador.EnviarValorLiquidoObservacaoNota Then
                        ' The observation already holds the RPS reference at this point. So the
                        ' net value follows a comma, e.g. "... SERIE: 1, Valor Liquido: R$ " and
                        ' then the amount in two-decimal CultureInfoBr form.
                        observacao += If(Not String.IsNullOrWhiteSpace(observacao), ", ", String.Empty) & String.Format("Valor Liquido: R$ {0}", nota.ValorLiquido.ToString("F2", CultureInfoBr))
                    End If

                    ' The due date string is appended as stored, without parsing or reformatting.
                    If dadosConfigurador.ExibeVencimentoNota AndAlso Not String.IsNullOrWhiteSpace(nota.DataVencimento) Then
                        observacao += " VENCIMENTO: " & nota.DataVencimento
                    End If

                    .WriteElementString("observacao", observacao)
                End If

                .WriteEndElement() 'Nf

                .WriteStartElement("prestador")
                ' The provider block sends the company's TOM code as cidade, not its IBGE code.
                .WriteElementString("cpfcnpj", dadosEmpresa.CNPJ)
                .WriteElementString("cidade", dadosEmpresa.CodigoTOM)
                .WriteEndElement() 'prestador

                .WriteStartElement("tomador")
                'Validar campo conforme as configurações do usuário
                If dadosConfigurador.PrefeituraAcataEnderecoXml AndAlso String.IsNullOrWhiteSpace(numeroNfseCancelamento) Then
                    .WriteElementString("endereco_informado", "1")
                End If

                ' CnpjCpf carries a "Cpf" or "Cnpj" marker inside the text. The marker picks
                ' person type F or J and is then stripped, e.g. "Cpf" followed by eleven digits
                ' gives tipo F and just those digits as cpfcnpj.
                .WriteElementString("tipo", If(nota.CnpjCpf.Contains("Cpf"), "F", "J"))     'F para Fisico ou J para Juridico
                .WriteElementString("cpfcnpj", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                ' An IE that is empty or consists only of the word ISENTO is left out. Any other
                ' value is sent unchanged, including one that contains ISENTO alongside other
                ' text.
                If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoEstadual.Replace("ISENTO", String.Empty)) Then
                    .WriteElementString("ie", nota.ClienteInscricaoEstadual)
                End If
                ' Text fields are cut with Strings.Left to fixed maximum lengths (100, 70, 50, 30,
                ' 4). Shorter values pass through as they are.
                .WriteElementString("nome_razao_social", Strings.Left(nota.ClienteRazao, 100))
                .WriteElementString("sobrenome_nome_fantasia", Strings.Left(nota.ClienteFantasia, 100))
                .WriteElementString("logradouro", Strings.Left(nota.Endereco, 70))
                If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                    .WriteElementString("email", Strings.Left(nota.ClienteEmailNotaDigital, 100))
                End If
                ' The house number is omitted only for NaoEnviar. Every other
                ' FormaEnvioNumeroEndereco value sends EnderecoNumero unchanged.
                If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    .WriteElementString("numero_residencia", nota.EnderecoNumero)
                End If
                .WriteElementString("complemento", Strings.Left(nota.ComplementoEndereco, 50))
                .WriteElementString("ponto_referencia", "")
                .WriteElementString("bairro", Strings.Left(nota.Bairro, 30))
                ' Only the first four characters of the client's TOM code are sent.
                .WriteElementString("cidade", Strings.Left(nota.CodTomNotaFiscal, 4)) 'Aqui deve ser o código do TOM conforme tabela disponibilizada pelo Webservice
                .WriteElementString("cep", nota.Cep)
                ' A phone is sent only when it is non-blank and Val reads a non-zero leading
                ' number; otherwise DDD and number are both written empty. The first three
                ' characters become the DDD and the rest the number, e.g. "04733334444" gives DDD
                ' 047 and number 33334444.
                If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) AndAlso Val(nota.ClienteTelefone) <> 0 Then
                    'Aqui se atentar que o campo do retaguarda pode ficar somente com o DDD
                    .WriteElementString("ddd_fone_comercial", Strings.Left(nota.ClienteTelefone, 3))
                    ' For a value of exactly three characters, Right gets length 0 and the number
                    ' is empty. Values of two characters or fewer skip Right, which would
                    ' otherwise receive a negative length and throw.
                    If nota.ClienteTelefone.Length > 2 Then
                        .WriteElementString("fone_comercial", Strings.Right(nota.ClienteTelefone, nota.ClienteTelefone.Length - 3))
                    Else
                        .WriteElementString("fone_comercial", "")
                    End If
                Else
                    .WriteElementString("ddd_fone_comercial", "")
                    .WriteElementString("fone_comercial", "")
                End If

                ' The residential phone and then the fax follow the same DDD and number split and
                ' the same empty fallbacks as the commercial phone.
                If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone2) AndAlso Val(nota.ClienteTelefone2) <> 0 Then
                    'Aqui se atentar que o campo do retaguarda pode ficar somente com o DDD
                    .WriteElementString("ddd_fone_residencial", Strings.Left(nota.ClienteTelefone2, 3))
                    If nota.ClienteTelefone2.Length > 2 Then
                        .WriteElementString("fone_residencial", Strings.Right(nota.ClienteTelefone2, nota.ClienteTelefone2.Length - 3))
                    Else
                        .WriteElementString("fone_residencial", "")
                    End If
                Else
                    .WriteElementString("ddd_fone_residencial", "")
                    .WriteElementString("fone_residencial", "")
                End If

                If Not String.IsNullOrWhiteSpace(nota.ClienteFax) AndAlso Val(nota.ClienteFax) <> 0 Then
                    'Aqui se atentar que o campo do retaguarda pode ficar somente com o DDD
                    .WriteElementString("ddd_fax", Strings.Left(nota.ClienteFax, 3))
                    If nota.ClienteFax.Length > 2 Then
                        .WriteElementString("fone_fax", Strings.Right(nota.ClienteFax, nota.ClienteFax.Length - 3))
                    Else
                        .WriteElementString("fone_fax", "")
                    End If
                Else
                    .WriteElementString("ddd_fax", "")
                    .WriteElementString("fone_fax", "")
                End If

                .WriteEndElement() 'Tomador

                .WriteStartElement("itens")
                .WriteStartElement("lista")

                'Identificador de incidência do ISSQN para o prestador emissor 
                'da nota (S) e para qualquer outro local (N) (desprezar na retenção)
                Dim tributaMunicipioPrestador As String = String.Empty
                ' For NaoSeAplica, the flag is N only when an ISS incidence IBGE code is given and
                ' differs from the company's IBGE; a blank code or the company's own gives S.
                ' MunicipioPrestador forces S, and every other value gives N.
                Select Case nota.LocalTributacaoServico

                    Case Enumeradores.TipoLocalTributacaoServico.NaoSeAplica
                        If Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss) AndAlso nota.IbgeIncidenciaIss <> dadosEmpresa.IBGE Then
                            tributaMunicipioPrestador = "N"
                        Else
                            tributaMunicipioPrestador = "S"
                        End If

                    Case Enumeradores.TipoLocalTributacaoServico.MunicipioPrestador
                        tributaMunicipioPrestador = "S"

                    Case Else 'Enumeradores.TipoLocalTributacaoServico.MunicipioTomador
                        tributaMunicipioPrestador = "N"

                End Select
                .WriteElementString("tributa_municipio_prestador", tributaMunicipioPrestador)
                ' The service-location TOM code is resolved by RetornaCodTomLocalPrestacao from
                ' the whole note.
                Dim CodigoLocalPrestacaoServico As String = RetornaCodTomLocalPrestacao(nota)
                .WriteElementString("codigo_local_prestacao_servico", CodigoLocalPrestacaoServico)
                ' With pre-registered unit codes, the whole service is sent as one unit of code 1
                ' priced at the full ValorServicos.
                If dadosConfigurador.UtilizaCodigoUnidadeServicoPreCadastrada Then
                    .WriteElementString("unidade_codigo", "1")
                    .WriteElementString("unidade_quantidade", "1")
                    .WriteElementString("unidade_valor_unitario", nota.ValorServicos.ToString("F2", CultureInfoBr))
                End If

                ' The two five-digit item codes 11021 and 11022 are rewritten on the note to the
                ' six-digit values 110201 and 110202 before being written. Every other code is
                ' sent as is.
                If nota.ItemListaServico = 11021 Then
                    nota.ItemListaServico = 110201
                ElseIf nota.ItemListaServico = 11022 Then
                    nota.ItemListaServico = 110202
                End If

                .WriteElementString("codigo_item_lista_servico", nota.ItemListaServico)
                ' DiscriminacaoServico is overwritten on every call and rebuilt from
                ' ListaServicos. Blank entries are skipped, and each kept entry ends with a
                ' newline. RemoveAcentos and removerCaracteresEspeciais then clean the joined
                ' text.
                nota.DiscriminacaoServico = ""
                For i = 0 To nota.ListaServicos.Count - 1
                    If Not String.IsNullOrWhiteSpace(nota.ListaServicos(i)) Then
                        nota.DiscriminacaoServico += nota.ListaServicos(i) & ControlChars.NewLine
                    End If
                Next
                nota.DiscriminacaoServico = RemoveAcentos(removerCaracteresEspeciais(nota.DiscriminacaoServico))

                ' With tax transparency on, an approximate-tax suffix is appended.
                ' tipoIndiceUtilizado "0" uses percentualPadrao; any other value uses
                ' percentualServico plus the source note. These numbers use plain ToString rather
                ' than the CultureInfoBr format used for the other amounts.
                If nota.usaTransparenciaImpostos = "1" Then
                    If nota.tipoIndiceUtilizado = "0" Then
                        .WriteElementString("descritivo", nota.DiscriminacaoServico & " Valor aproximado dos tributos: R$ " & nota.percentualPadrao.ToString)
                    Else
                        .WriteElementString("descritivo", nota.DiscriminacaoServico & " Valor aproximado dos tributos: R$ " & nota.percentualServico.ToString & " Fonte IBPT")
                    End If
                Else
                    .WriteElementString("descritivo", nota.DiscriminacaoServico)
                End If

                ' AliquotaISS is multiplied by 100 before formatting, e.g. 0.025 is sent as 2.5
                ' with four decimals in CultureInfoBr form.
                .WriteElementString("aliquota_item_lista_servico", (nota.AliquotaISS * 100).ToString("F4", CultureInfoBr))
                'Código da situação tributária do serviço. Deve usar 1, exceto nos seguintes casos:
                '2 – isento
                '3 – imune
                '4 – exigibilidade suspensa por decisão judicial
                '5 – exigibilidade suspensa por procedimento administrativo.
                '6 - Não Tributada
                Dim naturezaOperacao = If(Not String.IsNullOrEmpty(nota.ClienteNaturezaOperacao), nota.ClienteNaturezaOperacao, dadosConfigurador.NaturezaOperacao)
                ' The client's own nature of operation takes precedence over the configurator
                ' default. CInt needs a numeric value; anything else throws and ends in the catch
                ' block with an empty path returned.
                .WriteElementString("situacao_tributaria", CInt(naturezaOperacao))
                .WriteElementString("valor_tributavel", nota.BaseISS.ToString("F2", CultureInfoBr))
                .WriteElementString("valor_deducao", "0,00")
                ' Withheld ISS is reported only when DeduzISS is set; valor_deducao is always
                ' zero.
                .WriteElementString("valor_issrf", If(nota.DeduzISS, nota.ValorISS.ToString("F2", CultureInfoBr), "0,00"))

                .WriteEndElement() 'Lista
                .WriteEndElement() 'Itens

                ' Payment terms are only written when there is no cancellation reason, the option
                ' is enabled and ListaDuplicatas exists. tipo_pagamento is 1 when there is no due
                ' date or the due date equals the emission day, otherwise 2. Both dates must
                ' convert with CDate, or the whole generation fails.
                If String.IsNullOrWhiteSpace(motivoCancelamento) AndAlso dadosConfigurador.EnviarFormaPagamento AndAlso nota.ListaDuplicatas IsNot Nothing Then
                    .WriteStartElement("forma_pagamento")
                    .WriteElementString("tipo_pagamento", If(String.IsNullOrWhiteSpace(nota.DataVencimento) OrElse CDate(nota.DataEmissao).Date = CDate(nota.DataVencimento).Date, "1", "2"))
                    .WriteStartElement("parcelas")
                    ' SeparaRecibo sends one installment for the full service value with the
                    ' note's due date string. Otherwise each duplicata becomes an installment with
                    ' its own number, value and dd/MM/yyyy date, and an empty list yields an empty
                    ' parcelas element.
                    If nota.SeparaRecibo Then
                        .WriteStartElement("parcela")
                        .WriteElementString("numero", "1")
                        .WriteElementString("valor", nota.ValorServicos.ToString("F2", CultureInfoBr))
                        .WriteElementString("data_vencimento", nota.DataVencimento)
                        .WriteEndElement()
                    Else
                        For Each duplicata In nota.ListaDuplicatas
                            .WriteStartElement("parcela")
                            .WriteElementString("numero", duplicata.Numero)
                            .WriteElementString("valor", duplicata.Valor.ToString("F2", CultureInfoBr))
                            .WriteElementString("data_vencimento", duplicata.Vencimento.ToString("dd/MM/yyyy"))
                            .WriteEndElement() 'parcela
                        Next
                    End If
                    .WriteEndElement() 'parcelas
                    .WriteEndElement() 'forma_pagamento
                End If

                ' WriteFullEndElement closes nfse, and Close then writes the file out. Setting the
                ' writer to Nothing keeps the catch block from closing it a second time if
                ' GravarXmlRps fails.
                .WriteFullEndElement() 'NFSe

            End With

            'Grava o arquivo XML no disco
            xmlTextWriter.Close()
            xmlTextWriter = Nothing

            ' Only issue files are stored in the database, keyed by company, batch, RPS number and
            ' series. Cancellation files are not recorded here.
            If String.IsNullOrWhiteSpace(numeroNfseCancelamento) Then
                'Grava o XML do RPS Gerado no Banco de Dados
                GravarXmlRps(nomeArquivo, CInt(vCODEMPRESA), CDec(vNUMEROLOTE), CDec(nota.NumeroRps), nota.SerieRps)
            End If

        Catch excecao As Exception
            ' On failure, any partial file stays on disk but the returned path is empty. The open
            ' SQL transaction is ended through finalizarSqlTransaction, and the error is shown to
            ' the user.
            If xmlTextWriter IsNot Nothing Then xmlTextWriter.Close()
            nomeArquivo = ""
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(excecao, "GerarXml."), MsgBoxStyle.Critical, "Informação")
        End Try

        Return nomeArquivo
    End Function

#End Region

#Region "Consultar NFSe"

    ''' <summary>
    ''' Writes a query that holds only the authenticity code; the NFS-e number only shapes the file
    ''' name through RetornaPathPorServico. Returns the path, or an empty string if writing fails.
    ''' </summary>
    Public Shared Function ConsultarNfse(codigoEmpresa As Integer, numeroNfse As String, codigoAutenticidade As String) As String
        Dim nomeArquivo As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, vNUMEROLOTE, 0, 0, vSERIE, codigoEmpresa, numeroNfse, False)

        Try

            Dim xmlTextWriter As Xml.XmlTextWriter = New Xml.XmlTextWriter(nomeArquivo, System.Text.Encoding.UTF8) With {
                .Formatting = Xml.Formatting.Indented
            }

            With xmlTextWriter
                .WriteStartDocument()
                .WriteStartElement("nfse")
                .WriteStartElement("pesquisa")
                .WriteElementString("codigo_autenticidade", codigoAutenticidade)
                .WriteEndElement() 'pesquisa
                .WriteEndElement() 'nfse
            End With

            xmlTextWriter.Close()

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ConsultarNfse"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try

        Return nomeArquivo
    End Function

#End Region

#Region "Cancelar NFSe"

    ''' <summary>
    ''' GerarXml already catches errors inside its own Try and returns an empty path. This handler
    ''' therefore only sees exceptions raised before that Try, such as during the path lookup, file
    ''' deletion or writer creation.
    ''' </summary>
    Public Shared Function CancelarNfse(nota As Models.NotaDados, numeroNfse As String, motivoCancelamento As String) As String
        Dim nomeArquivo As String

        Try
            nomeArquivo = GerarXml(nota, numeroNfse, motivoCancelamento)
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Critical, "Erro")
            nomeArquivo = String.Empty
        End Try

        Return nomeArquivo
    End Function

#End Region

#Region "Transmitir XML"

    ''' <summary>
    ''' Returns True only when a non-empty reply parsed as XML and was saved. Every failure path
    ''' shows a message and returns False.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivo As String, ByRef retorno As String) As Boolean

        ' The request file name serves as the upload part name and as the reply file name. A later
        ' reply for the same request path therefore overwrites the earlier one.
        Dim versao As String = Path.GetFileName(pathArquivo)
        Dim arquivoRetorno As String = PATH_Respostas & versao
        Dim xmlRetorno As String = ""
        Dim xmlEnvio As String = ""

        Dim XmlDoc As New Xml.XmlDocument

        ' The password is decrypted from configuration. Blank credentials or a missing company TOM
        ' code stop the call before any network activity.
        Dim usuario = LimpaCaracteres(NZ(dadosConfigurador.Usuario, ""))
        Dim senha = decrypt(NZ(dadosConfigurador.Senha, ""))

        Dim codTOM As String = Municipio.ObtemCodigoTOM(dadosEmpresa.IBGE)

        If String.IsNullOrWhiteSpace(usuario) OrElse String.IsNullOrWhiteSpace(senha) Then
            MsgBox("Por favor, informe o usuário e senha de acesso na tela de configurações!", MsgBoxStyle.Information, "Informação")
            Return False
        End If

        If String.IsNullOrWhiteSpace(codTOM) Then
            MsgBox("O código TOM da cidade da empresa não foi localizado. Por favor, verifique no arquivo CodigoMunicipios.ods!", MsgBoxStyle.Information, "Informação")
            Return False
        End If

        Try

            ' These ServicePointManager settings are process-wide and stay in effect for later
            ' HTTP calls made by the application.
            ServicePointManager.Expect100Continue = False
            ServicePointManager.ServerCertificateValidationCallback = Nothing
            ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Ssl3 Or System.Net.SecurityProtocolType.Tls12

            XmlDoc.Load(pathArquivo)
            ' XmlDocument re-serialises the file, CodificarText_Em_ISO88591 converts the text, and
            ' the result becomes bytes through the ASCII encoding.
            xmlEnvio = CodificarText_Em_ISO88591(XmlDoc.OuterXml)
            Dim valueTosend() As Byte = Text.Encoding.ASCII.GetBytes(xmlEnvio)

            ' login, senha and cidade go as form fields, and the document goes as file part f1
            ' named after the request file. Only Content is read from the response, so an error
            ' page from the server arrives here as ordinary text.
            Dim Client As New RestSharp.RestClient(dadosConfigurador.UrlWebService)
            Dim request As New RestSharp.RestRequest(RestSharp.Method.POST)
            Client.Timeout = dadosConfigurador.Timeout
            request.RequestFormat = RestSharp.DataFormat.Xml
            request.AddHeader("content-type", "multipart/form-data")
            request.AddParameter("login", usuario)
            request.AddParameter("senha", senha)
            request.AddParameter("cidade", codTOM)
            request.AddFile("f1", valueTosend, versao)
            ConfigurarPROXY(Client)
            xmlRetorno = Client.Execute(request).Content

            ' A codigo_html span is cut out together with its tags before parsing. Its text is
            ' located from the first occurrence, but Replace removes every identical copy of it.
            If xmlRetorno.Contains("<codigo_html>") AndAlso xmlRetorno.Contains("</codigo_html>") Then
                'Neste tipo de erro, o HTML é retornado dentro do XML e gera quebra de linha ao tratar o XML, neste caso 
                'é removido o HTML e salvo o XML de resposta.
                Dim indiceInicial As Integer = xmlRetorno.IndexOf("<codigo_html>")
                Dim indiceFinal As Integer = xmlRetorno.IndexOf("</codigo_html>") + "</codigo_html>".Length
                Dim textoRemover As String = xmlRetorno.Substring(indiceInicial, indiceFinal - indiceInicial)
                xmlRetorno = xmlRetorno.Replace(textoRemover, "").Trim
            End If

            'Remove os comentários do XML de retorno
            Dim pattern As String = "(<!--.*?--\>\s+)"
            ' The non-greedy pattern removes each XML comment together with the whitespace that
            ' follows it. A comment at the very end with no trailing whitespace is kept.
            xmlRetorno = CodificarText_Em_ISO88591(Text.RegularExpressions.Regex.Replace(xmlRetorno, pattern, String.Empty, RegexOptions.Singleline))
            xmlRetorno = NormalizaXml(xmlRetorno, False, False)

            If String.IsNullOrWhiteSpace(xmlRetorno) Then
                MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbNewLine &
                       "- Bloqueio por Proxy ou FireWall;" & vbNewLine &
                       "- Problemas com a conexão;" & vbNewLine &
                       "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")

                Return False
            End If

            ' If the cleaned reply is not well-formed XML, it is written raw to the same reply
            ' path and shown to the user, and the call counts as failed.
            Try

                Dim xd As New Xml.XmlDocument
                xd.LoadXml(xmlRetorno)
                xd.Save(arquivoRetorno)

            Catch ex As Exception
                IO.File.WriteAllText(arquivoRetorno, xmlRetorno)
                MsgBox(String.Format("Retorno do WebService da Prefeitura:{0}{1}{2}", vbNewLine, vbNewLine, xmlRetorno.Trim), vbInformation, "Atenção")

                Return False
            End Try

        Catch ex As Exception
            ' The SQL transaction is ended first, and the message is then chosen by matching the
            ' English exception text.
            finalizarSqlTransaction()
            If ex.Message.Contains("The request failed with HTTP status 403: Forbidden.") Then
                MsgBox(ex.Message & vbNewLine & "Não autorizado: Acesso negado!" & vbNewLine & "O certificado utilizado não foi aceito pelo WebService!", MsgBoxStyle.Critical, "Informação")
            ElseIf ex.Message.Contains("Unable to connect to the remote server") Then
                MsgBox("Não foi possível conectar ao servidor remoto!", MsgBoxStyle.Information, "Atenção")
            Else
                MsgBox(ex.Message, MsgBoxStyle.Information, "Atenção")
            End If

            Return False
        End Try

        Return True
    End Function

#End Region

#Region "Processar Respostas"

    ''' <summary>
    ''' Builds the table shown to the user from either retornoErro or the saved reply file. A
    ''' non-empty retornoErro becomes one message row and marks the batch as processed with error,
    ''' without reading the file. Otherwise each returned code becomes a message row. For GerarNfse
    ''' or ConsultarNfse, a code containing 00001 replaces the table with the issued-note data and
    ''' updates the RPS. For CancelarNfse it adds cancellation data and marks the RPS as cancelled.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, retornoErro As String,
                                              serie As String, numeroRPS As String, codTomLocalPrestacao As String, Optional NumeroNfseCancel As String = "") As DataTable

        Dim dr As DataRow = Nothing
        Dim ds As New DataSet
        Dim dt As New DataTable

        Try

            ' Mensagem holds one line per error text or per returned code.
            If Not dt.Columns.Contains("Mensagem") Then dt.Columns.Add("Mensagem", GetType(System.String))

            If Not String.IsNullOrWhiteSpace(retornoErro) Then

                dr = dt.NewRow()
                dr("Mensagem") = retornoErro
                dt.Rows.Add(dr)

                UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, "", "Processado com Erro", retornoErro, True)

            Else

                ds.ReadXml(arquivoResposta)

                Dim arquivoVersao = New List(Of String)()
                ' The reply layout varies. When ReadXml produced a codigo table, codes are read
                ' from its codigo_text column; otherwise they come from the codigo column of the
                ' mensagem table.
                Dim tableName As String = If(ds.Tables.Contains("codigo"), "codigo", "mensagem")
                Dim columnName As String = If(ds.Tables.Contains("codigo"), "codigo_text", "codigo")

                For i = 0 To ds.Tables(tableName).Rows.Count - 1

                    Dim versaoStr As String = ds.Tables(tableName).Rows(i)(columnName).ToString

                    arquivoVersao.Add(versaoStr)

                    dr = dt.NewRow()
                    dr("Mensagem") = versaoStr
                    dt.Rows.Add(dr)
                Next

                If servico.Equals(Enumeradores.Servicos.GerarNfse) OrElse servico.Equals(Enumeradores.Servicos.ConsultarNfse) Then

                    ' Success is detected by substring, so any returned code containing 00001
                    ' qualifies. The message rows collected above are then dropped in favour of a
                    ' fresh table.
                    If arquivoVersao.Any(Function(x) x.Contains("00001")) Then

                        dt = New DataTable

                        If Not dt.Columns.Contains("NFS-e") Then dt.Columns.Add("NFS-e", GetType(System.String))
                        If Not dt.Columns.Contains("Série NFS-e") Then dt.Columns.Add("Série NFS-e", GetType(System.String))
                        If Not dt.Columns.Contains("Data NFS-e") Then dt.Columns.Add("Data NFS-e", GetType(System.String))
                        If Not dt.Columns.Contains("URL NFS-e") Then dt.Columns.Add("URL NFS-e", GetType(System.String))
                        If Not dt.Columns.Contains("Autenticidade") Then dt.Columns.Add("Autenticidade", GetType(System.String))

                        ' Fields come from the first row of the retorno table via
                        ' retornarCampoXml. Date and time are joined with one space so the result
                        ' can be parsed below.
                        Dim numeroNota As String = retornarCampoXml(ds, "retorno", 0, "numero_nfse", False)
                        Dim dataNota As String = retornarCampoXml(ds, "retorno", 0, "data_nfse", False)
                        Dim horaNota As String = retornarCampoXml(ds, "retorno", 0, "hora_nfse", False)
                        Dim autenticidade As String = retornarCampoXml(ds, "retorno", 0, "cod_verificador_autenticidade", False).Trim()

                        Dim data As String = $"{dataNota} {horaNota}"

                        dr = dt.NewRow()
                        dr("NFS-e") = numeroNota
                        dr("Série NFS-e") = serie
                        dr("Data NFS-e") = data
                        dr("Autenticidade") = autenticidade
                        ' UrlAutenticidade is a configured template: {CV} becomes the trimmed
                        ' authenticity code and {TOM} the company's TOM code.
                        dr("URL NFS-e") = dadosConfigurador.UrlAutenticidade.
                                          Replace("{CV}", autenticidade).
                                          Replace("{TOM}", Municipio.ObtemCodigoTOM(dadosEmpresa.IBGE))
                        dt.Rows.Add(dr)

                        'Atualiza as informações do RPS
                        Dim data_emissao As Date
                        ' If the joined text does not match dd/MM/yyyy HH:mm:ss, TryParseExact
                        ' leaves Date.MinValue, which equals Nothing, and the current time is used
                        ' instead. competencia then takes the MM-yyyy form of that date.
                        Date.TryParseExact(data, "dd/MM/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, data_emissao)
                        data_emissao = If(data_emissao = Nothing, Date.Now, data_emissao)
                        Dim competencia As String = data_emissao.ToString("MM-yyyy")

                        ' The reply file is compressed once. UPDATE_RPS receives both the
                        ' compressed bytes and the text obtained by decompressing them again.
                        Dim bytesArquivoRetorno As Byte() = ZipUtil.CompactarArquivoXML(arquivoResposta)
                        Dim xmlArquivoResposta = ZipUtil.DescompactarString(bytesArquivoRetorno)

                        UPDATE_RPS(numeroNota, autenticidade, dr("URL NFS-e"), data_emissao, competencia, numeroRPS, serie, CInt(vNUMEROLOTE), codTomLocalPrestacao, xmlArquivoResposta, bytesArquivoRetorno)
                        ' The last argument is True only for ConsultarNfse. The OS event is
                        ' recorded only when VerificaRPSgeradaOS finds an OS for this RPS, and the
                        ' lookup uses the global vSERIE rather than the serie parameter.
                        UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, "", "NFS-e Gerada", "", servico = Enumeradores.Servicos.ConsultarNfse)
                        Dim numeroOS As String = String.Empty

                        If VerificaRPSgeradaOS(numeroRPS, vSERIE, numeroOS) = True Then
                            RegistraEventoEmissaoNFSeOS(numeroNota, vSERIE, numeroRPS, numeroOS)
                        End If

                    Else
                        ' Without a success code, all returned codes are joined with semicolons to
                        ' form the batch error text.
                        UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, "", "Processado com Erro", String.Join(";", arquivoVersao), True)
                    End If

                ElseIf servico.Equals(Enumeradores.Servicos.CancelarNfse) Then

                    ' Cancellation keeps the message rows and adds four columns to the same table.
                    ' The result is the codes followed by one row with the batch, RPS, cancelled
                    ' NFS-e number and cancellation time.
                    If arquivoVersao.Any(Function(x) x.Contains("00001")) Then

                        If Not dt.Columns.Contains("Lote") Then dt.Columns.Add("Lote", GetType(System.String))
                        If Not dt.Columns.Contains("Número RPS") Then dt.Columns.Add("Número RPS", GetType(System.String))
                        If Not dt.Columns.Contains("NFS-e") Then dt.Columns.Add("NFS-e", GetType(System.String))
                        If Not dt.Columns.Contains("Data Hora Cancelamento") Then dt.Columns.Add("Data Hora Cancelamento", GetType(System.String))

                        Dim datahoraCancelamento As Date = Date.Now

                        dr = dt.NewRow()
                        dr("Lote") = vNUMEROLOTE
                        dr("Número RPS") = numeroRPS
                        dr("NFS-e") = NumeroNfseCancel
                        dr("Data Hora Cancelamento") = datahoraCancelamento.ToString("dd-MM-yyyy HH:mm:ss")
                        dt.Rows.Add(dr)

                        ' The recorded cancellation time is the local clock at processing time,
                        ' not a value read from the reply.
                        AtualizarRpsCancelado(datahoraCancelamento, numeroRPS, NumeroNfseCancel, String.Empty, String.Empty)

                    End If
                End If

                Return dt

            End If

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ProcessarRespostas"), MsgBoxStyle.Information, "Atenção")

        End Try

        ' After an exception, the message is shown and the table built so far is returned,
        ' possibly with only some of its rows.
        Return dt
    End Function

#End Region

End Class
End Namespace
