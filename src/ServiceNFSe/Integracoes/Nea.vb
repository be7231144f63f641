' Builds ABRASF-layout XML requests for a municipal NFS-e web service, sends them over SOAP and
' turns the XML replies into DataTables, recording the results through shared helpers. GerarXml,
' ConsultarLoteRps, ConsultarNfsePorRps and CancelarNfse each write one request to a path from
' funcoes.RetornaPathPorServico. Each returns that path, or an empty string when no file exists
' afterwards. TransmitirServicos posts a file given as pathArquivoAssinado and saves the reply
' under funcoes.PATH_Respostas with the same file name, and ProcessarRespostas reads such a reply.
' Lot number, protocol, company and configurator data come from shared state, and a successful
' EnviarLoteRps reply stores its protocol in vPROTOCOLO for later lot-status updates.
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.Util
Imports ServiceNFSe.Models
Imports System.Globalization
Imports Inside.Service.Arquivos
Imports System.IO

Namespace Integracoes
    ''' <summary>
    ''' Every member is Shared, so the class keeps no instance state; each call reads the shared
    ''' dadosEmpresa, dadosConfigurador and funcoes lot variables, which therefore have to be filled
    ''' before these methods run.
    ''' </summary>
    Public Class Nea

        'Configuração DEFINITIVA de Padrão e Encode
        Private Shared Property EncodePadrao As Encoding = New UTF8Encoding(False)

        ''' <summary>
        ''' Writes one EnviarLoteRpsEnvio document to path with one Rps block per item of
        ''' listaNotas. GerarXml calls it once for the whole batch and again for each note alone, so
        ''' every single-note file repeats the lot header. It also overwrites each note's
        ''' DiscriminacaoServico with the text written.
        ''' </summary>
        Private Shared Sub MontarXml(listaNotas As List(Of NotaDados), path As String)
            Using writer As New XmlTextWriter(path, EncodePadrao)
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()

                    .WriteStartElement("EnviarLoteRpsEnvio", "http://www.abrasf.org.br/nfse.xsd")
                    .WriteStartElement("LoteRps")

                    ' The lot Id attribute is Id followed by the lot number, e.g. lot 42 gives
                    ' Id42.
                    .WriteAttributeString("Id", String.Format("Id{0}", funcoes.vNUMEROLOTE))
                    .WriteAttributeString("versao", "2.01")
                    .WriteElementString("NumeroLote", funcoes.vNUMEROLOTE)
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    ' Counts only the list passed in, so the batch file carries N and each
                    ' single-note file carries 1.
                    .WriteElementString("QuantidadeRps", listaNotas.Count.ToString())
                    .WriteStartElement("ListaRps")

                    For Each nota As NotaDados In listaNotas
                        .WriteStartElement("Rps")
                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        ' The Id joins RPS number and series, e.g. number 10 and series A give
                        ' Id10_A, so Ids within a lot stay distinct as long as the number and
                        ' series pairs differ.
                        .WriteAttributeString("Id", String.Format("Id{0}_{1}", nota.NumeroRps, nota.SerieRps))
                        .WriteStartElement("Rps")
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", nota.NumeroRps)
                        .WriteElementString("Serie", nota.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()
                        ' Only the first ten characters of DataEmissao are written, and the same
                        ' cut is reused as Competencia below.
                        .WriteElementString("DataEmissao", Left(nota.DataEmissao, 10))
                        .WriteElementString("Status", nota.Status)
                        ' Closes the inner Rps; the outer Rps and InfDeclaracaoPrestacaoServico
                        ' stay open until the end of the note.
                        .WriteEndElement()
                        .WriteElementString("Competencia", Left(nota.DataEmissao, 10))
                        .WriteStartElement("Servico")
                        .WriteStartElement("Valores")
                        ' All amounts use F2 with InvariantCulture, so the decimal separator is a
                        ' point whatever the machine locale, e.g. 1500.5 becomes 1500.50.
                        .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducoes", "0.00")
                        ' Federal retentions are sent only when the matching Deduz flag is True,
                        ' otherwise 0.00 is written, e.g. ValorPIS 6.50 with DeduzPIS False goes
                        ' out as 0.00.
                        .WriteElementString("ValorPis", If(nota.DeduzPIS = True, nota.ValorPIS, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCofins", If(nota.DeduzCOFINS = True, nota.ValorCOFINS, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorInss", If(nota.DeduzINSS = True, nota.ValorINSS, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIr", If(nota.DeduzIR = True, nota.ValorIR, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCsll", If(nota.DeduzCSLL = True, nota.ValorCSLL, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                        ' AliquotaISS is held as a fraction and sent as a percentage: 0.05 times
                        ' 100 gives 5.00.
                        .WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("DescontoIncondicionado", "0.00")
                        .WriteElementString("DescontoCondicionado", "0.00")
                        .WriteEndElement()

                        ' IssRetido is 1 when the note deducts ISS and 2 otherwise;
                        ' ResponsavelRetencao is 1 in both cases.
                        .WriteElementString("IssRetido", If(nota.DeduzISS = True, "1", "2"))
                        .WriteElementString("ResponsavelRetencao", "1")
                        ' Rebuilds the item code from its first two and last two characters joined
                        ' by a dot, e.g. 0107 becomes 01.07, and a value already written as 01.07
                        ' also yields 01.07.
                        .WriteElementString("ItemListaServico", Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2))

                        If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then
                            .WriteElementString("CodigoCnae", nota.CodigoCnae)
                        End If

                        ' Discriminação comes from RetornaTextoNota, has backslashes and spaces
                        ' trimmed from both ends, passes through removerCaracteresEspeciais and is
                        ' cut to 2000 characters. The result is stored back on the caller's note
                        ' and rebuilt each time MontarXml runs.
                        nota.DiscriminacaoServico = Left(removerCaracteresEspeciais(RetornaTextoNota(nota, True, True, True).Trim("\ ".ToCharArray)), 2000)
                        .WriteElementString("Discriminacao", nota.DiscriminacaoServico)
                        ' The service municipality falls back to the client's general IBGE code
                        ' when no service-location code is set; MunicipioIncidencia below uses the
                        ' same fallback.
                        .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))
                        .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                        .WriteElementString("MunicipioIncidencia", If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeClienteDadosGerais))

                        .WriteEndElement() 'Servico
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement() 'CpfCnpj
                        ' Inside Prestador the inscrição municipal is skipped when blank, while
                        ' the lot header above writes it in every case.
                        If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                            .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        End If
                        .WriteEndElement() 'Prestador
                        .WriteStartElement("Tomador")
                        .WriteStartElement("IdentificacaoTomador")
                        .WriteStartElement("CpfCnpj")
                        ' CnpjCpf carries a type marker in its text. A value containing Cpf is
                        ' written as a Cpf element with the marker removed, e.g. Cpf12345678901
                        ' gives 12345678901; anything else is written as Cnpj after removing Cnpj.
                        If nota.CnpjCpf.Contains("Cpf") Then
                            .WriteElementString("Cpf", nota.CnpjCpf.Replace("Cpf", ""))
                        Else
                            .WriteElementString("Cnpj", nota.CnpjCpf.Replace("Cnpj", ""))
                        End If
                        .WriteEndElement() 'CpfCnpj
                        If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then
                            .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                        End If
                        .WriteEndElement() 'IdentificacaoTomador
                        .WriteElementString("RazaoSocial", nota.ClienteRazao)
                        .WriteStartElement("Endereco")

                        .WriteElementString("Endereco", nota.Endereco)

                        ' The house number is left out only when the configurator says NaoEnviar;
                        ' any other setting writes EnderecoNumero as it is.
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("Numero", nota.EnderecoNumero)
                        End If

                        If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then
                            .WriteElementString("Complemento", nota.ComplementoEndereco)
                        End If

                        .WriteElementString("Bairro", nota.Bairro)
                        ' The address municipality uses IbgeNotaFiscal, a different field from the
                        ' service and incidence municipalities above.
                        .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                        .WriteElementString("Uf", nota.Estado)
                        .WriteElementString("CodigoPais", "1058")
                        .WriteElementString("Cep", nota.Cep)
                        .WriteEndElement() 'Endereco
                        ' Contato is opened only when a phone or an email exists, so no empty
                        ' Contato element is written; each child is then added only if it is
                        ' non-blank.
                        If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                            .WriteStartElement("Contato")
                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then
                                .WriteElementString("Telefone", nota.ClienteTelefone)
                            End If
                            If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                .WriteElementString("Email", nota.ClienteEmailNotaDigital)
                            End If
                            .WriteEndElement()
                        End If
                        .WriteEndElement() 'Tomador
                        ' A RegimeTributacao of 0 means no special regime, and the element is
                        ' omitted.
                        If dadosConfigurador.RegimeTributacao <> "0" Then
                            .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)
                        End If
                        ' Boolean flags map True to 1 and False to 2.
                        .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples = True, "1", "2"))
                        .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal = True, "1", "2"))
                        ' Closes InfDeclaracaoPrestacaoServico and then the outer Rps; these pairs
                        ' must stay balanced or the next note would nest inside this one.
                        .WriteEndElement()
                        .WriteEndElement() 'Rps

                    Next

                    .WriteEndElement() 'ListaRps
                    .WriteEndElement() 'LoteRps
                    ' Closes the root EnviarLoteRpsEnvio with an explicit end tag; Close then
                    ' flushes the file before the Using disposes the writer.
                    .WriteFullEndElement()

                    .Close()
                End With
            End Using
        End Sub

        ''' <summary>
        ''' Writes the batch request for the current lot and also hands a single-note copy of each
        ''' RPS to GravarXmlRps. Returns the batch path, or an empty string when that file is absent
        ''' at the end.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            ' The path depends on the shared lot number, first and last note, series and company
            ' code held in funcoes.
            Dim pathSalvar As String = funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

            Try

                'Deletar o arquivo se ele já existir
                If System.IO.File.Exists(pathSalvar) Then
                    ' Removing an old file first makes the final existence check reflect this run:
                    ' if MontarXml fails before creating the file, the method returns an empty
                    ' string instead of a stale path.
                    System.IO.File.Delete(pathSalvar)
                End If

                MontarXml(listaNotas, pathSalvar)

                'INTEGRADOCS
                listaNotas.ForEach(
                    Sub(x)
                        ' Each note gets its own temporary file under the application folder, e.g.
                        ' RPS 10 series A uses TempNea10_A.xml. The file is written, passed to
                        ' GravarXmlRps with the lot and company data, and then deleted.
                        Dim pathTemp As String = String.Format("{0}\TempNea{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                        MontarXml(New List(Of NotaDados) From {x}, pathTemp)
                        GravarXmlRps(pathTemp, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                        System.IO.File.Delete(pathTemp)
                    End Sub)

            Catch ex As Exception
                ' A failure in the batch file or in any per-note copy ends the SQL transaction and
                ' shows the error. The batch path is still returned if that file had already been
                ' written.
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Information, "Atenção")
            End Try

            If Not IO.File.Exists(pathSalvar) Then Return String.Empty

            Return pathSalvar
        End Function

        ''' <summary>
        ''' Writes a ConsultarLoteRpsEnvio request that identifies the provider by CNPJ and
        ''' inscrição municipal and the lot by protocol; numeroLote and codEmpresa only shape the
        ''' file path.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(codEmpresa As String, numeroLote As String, protocolo As String) As String
            Dim pathConsultarLoteRPS As String = funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, codEmpresa, "", False)

            Using writer As New XmlTextWriter(pathConsultarLoteRPS, EncodePadrao)

                Try
                    writer.Formatting = Formatting.Indented
                    With writer
                        .WriteStartDocument()
                        .WriteStartElement("ConsultarLoteRpsEnvio", "http://www.abrasf.org.br/nfse.xsd")
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement() 'CpfCnpj
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement() 'Prestador
                        .WriteElementString("Protocolo", protocolo)
                        .WriteEndElement() 'ConsultarLoteRpsEnvio
                        .Close()
                    End With
                Catch ex As Exception
                    ' The writer is closed before the message box so the file is released. The
                    ' return value below depends only on whether the file exists, not on whether
                    ' writing finished.
                    writer.Close()
                    finalizarSqlTransaction()
                    MsgBox(GetExceptionInfo(ex, "ConsultarLoteRps"), MsgBoxStyle.Information, "Atenção")
                End Try
            End Using

            If Not IO.File.Exists(pathConsultarLoteRPS) Then Return String.Empty

            Return pathConsultarLoteRPS
        End Function

        ''' <summary>
        ''' Builds a ConsultarNfseRpsEnvio request for one RPS. The RPS is identified by number,
        ''' series and the configured RPS type, and the provider by CNPJ and inscrição municipal.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(codEmpresa As String, numeroRps As String, serie As String, numeroLote As String) As String

            Dim pathconsultarNFSeRPS As String = funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codEmpresa, "", False)

            Using writer As New XmlTextWriter(pathconsultarNFSeRPS, EncodePadrao)

                Try
                    writer.Formatting = Formatting.Indented
                    With writer
                        .WriteStartDocument()
                        .WriteStartElement("ConsultarNfseRpsEnvio", "http://www.abrasf.org.br/nfse.xsd")
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", numeroRps)
                        .WriteElementString("Serie", serie)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement() 'CpfCnpj
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement() 'Prestador
                        .WriteEndElement() 'ConsultarNfseRpsEnvio
                        .Close()
                    End With
                Catch ex As Exception
                    writer.Close()
                    finalizarSqlTransaction()
                    MsgBox(GetExceptionInfo(ex, "ConsultarNfsePorRps"), MsgBoxStyle.Information, "Atenção")
                End Try
            End Using


            If Not IO.File.Exists(pathconsultarNFSeRPS) Then Return String.Empty

            Return pathconsultarNFSeRPS
        End Function

        ''' <summary>
        ''' Builds a CancelarNfseEnvio request for one NFS-e with the given cancellation code; when
        ''' choosing the file path, the RPS number is passed as both the first and the last note.
        ''' </summary>
        Public Shared Function CancelarNfse(codEmpresa As String, numeroLote As String, numeroRPS As String, serieRPS As String, numeroNfse As String, codigoCancelamento As String) As String
            Dim pathCancelarNfse As String = funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, numeroLote, numeroRPS, numeroRPS, serieRPS, codEmpresa, numeroNfse, False)

            Using writer As New XmlTextWriter(pathCancelarNfse, EncodePadrao)

                Try
                    writer.Formatting = Formatting.Indented
                    With writer
                        .WriteStartDocument()
                        .WriteStartElement("CancelarNfseEnvio", "http://www.abrasf.org.br/nfse.xsd")

                        .WriteStartElement("Pedido")

                        .WriteStartElement("InfPedidoCancelamento")
                        ' The Id attribute is Id followed by the NFS-e number, e.g. NFS-e 123
                        ' gives Id123.
                        .WriteAttributeString("Id", String.Format("Id{0}", numeroNfse))

                        .WriteStartElement("IdentificacaoNfse")
                        .WriteElementString("Numero", numeroNfse)
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        ' The municipality here is the company's IBGE code, not a per-note value.
                        .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                        .WriteEndElement()

                        .WriteElementString("CodigoCancelamento", codigoCancelamento)

                        ' Closes InfPedidoCancelamento, and Pedido is closed next; the root is
                        ' still open when Close runs and completes the document.
                        .WriteEndElement()


                        .WriteEndElement()
                        .Close()

                    End With
                Catch ex As Exception
                    writer.Close()
                    finalizarSqlTransaction()
                    MsgBox(GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Information, "Atenção")
                End Try
            End Using

            If Not IO.File.Exists(pathCancelarNfse) Then Return String.Empty

            Return pathCancelarNfse
        End Function

        ''' <summary>
        ''' Wraps the root element of the given file in a SOAP envelope for the operation named by
        ''' PadraoAbrasf.ObtemNomeMetodoWebServiceV200 and posts it with the certificate through
        ''' funcoes.RequisicaoWebServiceRestSharp. Returns True when a reply was saved, and False
        ''' when there was no reply or the request failed without one.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As System.Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
            Dim respostaXml As String = String.Empty
            Dim nomeArquivo As String = Path.GetFileName(pathArquivoAssinado)
            ' The reply keeps the request's file name, so a later reply for the same request file
            ' replaces the earlier one.
            Dim pathSalvarResposta As String = funcoes.PATH_Respostas & nomeArquivo
            Dim URL As String
            Dim usuario As String
            Dim senha As String

            URL = funcoes.dadosConfigurador.UrlWebService

            usuario = funcoes.dadosConfigurador.Usuario
            ' The user name is cleaned by LimpaCaracteres and the stored password goes through
            ' decrypt before both are placed in the Basic header.
            usuario = funcoes.LimpaCaracteres(usuario)

            senha = funcoes.dadosConfigurador.Senha
            senha = funcoes.decrypt(senha) 'Funcao Para decifrar a senha

            Dim xmlDoc As New System.Xml.XmlDocument

            Try
                xmlDoc.Load(pathArquivoAssinado)
                ' ABRASF 2.01 SOAP: the document in nfseDadosMsg, the user and password as HTTP Basic authorization.
                Dim operacao As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)
                ' The document is embedded as text inside CDATA next to a 2.01 header from
                ' RetornarCabecalho. Using DocumentElement.OuterXml leaves out the XML
                ' declaration, and the SOAP action below is the same operation name under the
                ' nfse.abrasf.org.br namespace.
                Dim envelope As String = $"<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><{operacao}Request xmlns=""http://nfse.abrasf.org.br""><nfseCabecMsg><![CDATA[{PadraoAbrasf.RetornarCabecalho("2.01")}]]></nfseCabecMsg><nfseDadosMsg><![CDATA[{xmlDoc.DocumentElement.OuterXml}]]></nfseDadosMsg></{operacao}Request></soap:Body></soap:Envelope>"
                ' Credentials are sent as user:password, turned into UTF-8 bytes and then Base64,
                ' e.g. user a and password b become Basic YTpi.
                funcoes.RequisicaoWebServiceRestSharp(servico, $"http://nfse.abrasf.org.br/{operacao}", URL, envelope, respostaXml, certificado,
                                                      cabecalhos:=New Dictionary(Of String, String) From {{"Authorization", "Basic " & Convert.ToBase64String(EncodePadrao.GetBytes($"{usuario}:{senha}"))}})

                ' An empty reply lists possible network causes and falls through to return False.
                If String.IsNullOrWhiteSpace(respostaXml) Then
                    MsgBox("Não houve resposta do Web Service, possíveis problemas:" & vbCrLf &
                           "- Bloqueio por Proxy ou Firewall;" & vbCrLf &
                           "- Problemas com a conexão;" & vbCrLf &
                           "- Problemas com o Web Service;", MsgBoxStyle.Information, "Atenção")
                Else
                    ' Parsing the reply before saving means a non-XML body throws; the Catch then
                    ' still stores the raw text and reports True.
                    xmlDoc.LoadXml(respostaXml)
                    xmlDoc.Save(pathSalvarResposta)
                    Return True
                End If
            Catch ex As Exception
                ' Whenever any reply text came back, it is written through
                ' GravarRetornoWsXmlPadrao and treated as received, so a later error doesn't hide
                ' the server's answer.
                If Not String.IsNullOrWhiteSpace(respostaXml) Then
                    funcoes.GravarRetornoWsXmlPadrao(servico, respostaXml, pathSalvarResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                    Return True
                Else
                    finalizarSqlTransaction()
                    ' Errors are sorted only when there is no reply, by matching message text. An
                    ' HTTP 403 is explained as a refused certificate, a failed connection gets its
                    ' own message, and anything else shows the full exception info; the SQL
                    ' transaction is ended in all three cases.
                    If ex.Message.Contains("The request failed with HTTP status 403: Forbidden.") Then
                        MsgBox(ex.Message & vbCrLf & "Não autorizado: acesso negado." & vbCrLf & "O certificado utilizado não foi aceito pelo WebService!",
                               MsgBoxStyle.Information, "Atenção")
                    ElseIf ex.Message.Contains("Unable to connect to the remote server") Then
                        MsgBox("Não foi possível conectar ao servidor remoto!", MsgBoxStyle.Information, "Atenção")
                    Else
                        MsgBox(funcoes.GetExceptionInfo(ex, "TransmitirServicos"), MsgBoxStyle.Information, "Atenção")
                    End If
                End If
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Reads a saved reply and returns a DataTable whose columns depend on the service and on
        ''' whether the reply holds errors. Along the way it updates lot, RPS and cancellation
        ''' records through shared helpers.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRPS As String = "") As DataTable
            Dim dtRetorno As New DataTable
            Dim dsResposta As New DataSet

            ' The file is read before the Try, so a missing or unreadable reply throws to the
            ' caller instead of showing a message box.
            dsResposta.ReadXml(arquivoResposta)

            Try
                ' An error reply is normally recognised by the presence of a MensagemRetorno
                ' table.
                Dim TemMensagemRetorno As Boolean = dsResposta.Tables.Contains("MensagemRetorno")

                If servico = Enumeradores.Servicos.CancelarNfse Then
                    ' For cancellation the rule is inverted: any reply without a Confirmacao table
                    ' counts as an error reply.
                    TemMensagemRetorno = Not dsResposta.Tables.Contains("Confirmacao")
                ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                    ' Situacao is read from the first ConsultarLoteRpsResposta row.
                    Dim codSituacaoLoteRps As String = funcoes.retornarCampoXml(dsResposta, "ConsultarLoteRpsResposta", 0, "Situacao", False)

                    ' Situations 1 and 2 return early with a two-column table holding the lot
                    ' number and a text status, e.g. 2 gives Não Processado. That status is also
                    ' recorded for the lot with the shared protocol; any other situation continues
                    ' to the general handling below.
                    If (codSituacaoLoteRps = "2") OrElse (codSituacaoLoteRps = "1") Then
                        Dim situacaoCodigo As String = String.Empty

                        Select Case codSituacaoLoteRps
                            Case "1"
                                situacaoCodigo = "Não Recebido"
                            Case "2"
                                situacaoCodigo = "Não Processado"
                            Case "3"
                                situacaoCodigo = "Processado com Erro"
                            Case "4"
                                situacaoCodigo = "NFS-e Gerada"
                        End Select

                        Dim colunas As List(Of String) = {"NumeroLote", "Situacao"}.ToList

                        CriarColunasDataTable(dtRetorno, colunas)

                        Dim retorno = dtRetorno.NewRow

                        retorno("NumeroLote") = vNUMEROLOTE
                        retorno("Situacao") = situacaoCodigo
                        dtRetorno.Rows.Add(retorno)

                        UPDATE_EnviosLoteRps(retorno("NumeroLote"), Now, vPROTOCOLO, retorno("Situacao"), String.Empty, True)

                        Return dtRetorno
                    End If
                End If

                ' The column set comes from RetornarColunasDataTable, so the column names assigned
                ' below must match what it returns for this service and error flag.
                CriarColunasDataTable(dtRetorno, RetornarColunasDataTable(servico, TemMensagemRetorno, False))

                If TemMensagemRetorno Then
                    Dim codigo As String = String.Empty
                    Dim mensagem As String = String.Empty
                    Dim correcao As String = String.Empty
                    Dim listaErros As String = String.Empty

                    ' contQtd is the last index, so a table with no rows skips the loop.
                    Dim contQtd As Integer = dsResposta.Tables("MensagemRetorno").Rows.Count - 1
                    For index As Integer = 0 To contQtd
                        codigo = funcoes.retornarCampoXml(dsResposta, "MensagemRetorno", index, "Codigo", False)
                        mensagem = funcoes.retornarCampoXml(dsResposta, "MensagemRetorno", index, "Mensagem", False)
                        correcao = funcoes.retornarCampoXml(dsResposta, "MensagemRetorno", index, "Correcao", False)

                        ' listaErros accumulates code|message|correction; entries and is trimmed
                        ' of pipes and spaces at both ends after each append, e.g. an empty first
                        ' code turns |X|; into X|;.
                        listaErros &= String.Format("{0}|{1}|{2};", codigo, mensagem, correcao)
                        listaErros = listaErros.Trim("| ".ToCharArray)

                        Dim retorno As DataRow = dtRetorno.NewRow
                        retorno("NumeroLote") = vNUMEROLOTE
                        retorno("Situacao") = "Processado com Erro"
                        retorno("Protocolo") = ""
                        retorno("Codigo") = codigo
                        retorno("Mensagem") = mensagem
                        retorno("Correcao") = correcao
                        dtRetorno.Rows.Add(retorno)

                        ' The lot record is updated once, on the last message, with the whole
                        ' error list and an empty protocol.
                        If index = contQtd Then
                            UPDATE_EnviosLoteRps(retorno("NumeroLote"), Now, retorno("Protocolo"), retorno("Situacao"), listaErros, False)
                        End If
                    Next
                Else
                    Select Case servico

                        Case Enumeradores.Servicos.EnviarLoteRps
                            Dim retorno As DataRow = dtRetorno.NewRow

                            ' The lot number and protocol come from the reply itself rather than
                            ' from the shared lot number.
                            retorno("NumeroLote") = funcoes.retornarCampoXml(dsResposta, "EnviarLoteRpsResposta", 0, "NumeroLote", False)
                            retorno("Situacao") = "Enviado"
                            retorno("Protocolo") = funcoes.retornarCampoXml(dsResposta, "EnviarLoteRpsResposta", 0, "Protocolo", False)

                            ' The protocol is kept in funcoes.vPROTOCOLO, which the later
                            ' consultation updates pass on when they mark the lot.
                            funcoes.vPROTOCOLO = retorno("Protocolo")
                            dtRetorno.Rows.Add(retorno)

                            UPDATE_EnviosLoteRps(retorno("NumeroLote"), Now, retorno("Protocolo"), retorno("Situacao"), String.Empty, False)

                        Case Enumeradores.Servicos.ConsultarLoteRps,
                             Enumeradores.Servicos.ConsultarNfsePorRps

                            ' Adds one row per InfNfse entry. Index i0 is also used for the
                            ' IdentificacaoRps and Servico tables, so their rows must appear in
                            ' the same order as InfNfse.
                            Dim geradas As Integer = dsResposta.Tables("InfNfse").Rows.Count - 1

                            For i0 = 0 To geradas
                                Dim retorno As DataRow = dtRetorno.NewRow

                                retorno("NumeroLote") = vNUMEROLOTE
                                retorno("NumeroRPS") = funcoes.retornarCampoXml(dsResposta, "IdentificacaoRps", i0, "Numero", False)
                                retorno("SerieRPS") = funcoes.retornarCampoXml(dsResposta, "IdentificacaoRps", i0, "Serie", False)
                                retorno("NumeroNFSe") = funcoes.retornarCampoXml(dsResposta, "InfNfse", i0, "Numero", False)


                                ' The text value is converted implicitly to Date; a value that
                                ' doesn't parse throws and ends processing in the Catch, keeping
                                ' the rows added so far.
                                Dim dataEmissaoNfse As Date = funcoes.retornarCampoXml(dsResposta, "InfNfse", i0, "DataEmissao", False)

                                retorno("DataEmissaoNFSe") = dataEmissaoNfse.ToString("dd/MM/yyyy HH:mm:ss")
                                ' Competência is the month and year of the emission date,
                                ' formatted as MM/yyyy.
                                retorno("Competencia") = dataEmissaoNfse.ToString("MM/yyyy")
                                retorno("CodigoVerificacao") = funcoes.retornarCampoXml(dsResposta, "InfNfse", i0, "CodigoVerificacao", False)
                                ' The authenticity URL template has {NFSE} and {CV} replaced, e.g.
                                ' number 15 and code ABC turn n={NFSE}&c={CV} into n=15&c=ABC.
                                retorno("URL NFS-e") = dadosConfigurador.UrlAutenticidade.Replace("{NFSE}", retorno("NumeroNFSe")).Replace("{CV}", retorno("CodigoVerificacao"))

                                dtRetorno.Rows.Add(retorno)

                                Dim cnae As String = funcoes.retornarCampoXml(dsResposta, "Servico", i0, "CodigoCnae", False)
                                Dim exigibilidadeISS As String = funcoes.retornarCampoXml(dsResposta, "Servico", i0, "ExigibilidadeISS", False)
                                Dim itemListaServico As String = funcoes.retornarCampoXml(dsResposta, "Servico", i0, "ItemListaServico", False)
                                Dim CodMunicipio As String = funcoes.retornarCampoXml(dsResposta, "Servico", i0, "CodigoMunicipio", False)
                                ' The whole reply file, which may hold several NFS-e, is passed to
                                ' ZipUtil.CompactarArquivoXML, and the result is stored with each
                                ' RPS.
                                Dim pdfZipado As Byte() = ZipUtil.CompactarArquivoXML(arquivoResposta)

                                UPDATE_RPS(retorno("NumeroNFSe"), retorno("CodigoVerificacao"), retorno("URL NFS-e"), retorno("DataEmissaoNFSe"), retorno("Competencia"), retorno("NumeroRPS"), retorno("SerieRPS"), retorno("NumeroLote"), String.Empty, cnae, exigibilidadeISS, itemListaServico, CodMunicipio, pdfZipado, "")
                                Dim codError As String = String.Empty
                                ' When VerificaRPSgeradaOS accepts the RPS under the shared
                                ' series, the emission is registered through
                                ' RegistraEventoEmissaoNFSeOS, passing codError along.
                                If VerificaRPSgeradaOS(retorno("NumeroRPS"), vSERIE, codError) Then
                                    funcoes.RegistraEventoEmissaoNFSeOS(retorno("NumeroNFSe"), vSERIE, retorno("NumeroRPS"), codError)
                                End If

                                ' The lot is marked NFS-e Gerada only after the last NFS-e, using
                                ' the protocol held in vPROTOCOLO.
                                If i0 = geradas Then
                                    UPDATE_EnviosLoteRps(retorno("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, True)
                                End If
                            Next

                        Case Enumeradores.Servicos.CancelarNfse

                            Dim retorno As DataRow = dtRetorno.NewRow
                            ' The cancellation time comes from Confirmacao DataHora and is
                            ' reformatted below. numeroRPS, which defaults to an empty string, is
                            ' used only in this branch.
                            Dim dataCancelamento As Date = funcoes.retornarCampoXml(dsResposta, "Confirmacao", 0, "DataHora", False)

                            retorno("NumeroNfse") = funcoes.retornarCampoXml(dsResposta, "IdentificacaoNfse", 0, "Numero", False)
                            retorno("Status") = "Cancelada com sucesso"
                            retorno("DataCancelamento") = dataCancelamento.ToString("dd/MM/yyyy HH:mm:ss")

                            dtRetorno.Rows.Add(retorno)

                            AtualizarRpsCancelado(retorno("DataCancelamento"), numeroRPS, retorno("NumeroNfse"), vNOMEUsuario, "")

                    End Select
                End If
            Catch ex As Exception
                ' The error is shown, and any rows already added are still returned.
                MsgBox(GetExceptionInfo(ex, "ProcessarRespostas"), MsgBoxStyle.Information, "Atenção")
            End Try

            Return dtRetorno
        End Function

    End Class
End Namespace
