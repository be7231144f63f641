' Builds ABRASF 2.04 NFS-e request files for a municipal web service, sends signed requests as
' SOAP, and passes the answers to the shared ABRASF routines. GerarXml writes the synchronous lot
' through MontarXml. It then rebuilds each RPS alone in a temporary file so it can be stored
' through Funcoes.GravarXmlRps. The query and cancel methods only work out a file path with
' Funcoes.RetornaPathPorServico and let PadraoAbrasf write the content. Every method reads shared
' state from Util.Funcoes, such as company data, configurator settings and the current lot number.
' Failures are shown with MsgBox and reported to the caller as an empty string or False.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Util


Namespace Integracoes
''' <summary>
''' Has only Shared members and keeps no state of its own, so each call depends on whatever
''' Util.Funcoes holds at that moment.
''' </summary>
Public Class SmaraPd

    ''' <summary>
    ''' Writes an EnviarLoteRpsSincronoEnvio document for the given notes to path and returns True
    ''' on success. Any exception inside the Try ends the SQL transaction, shows the error and
    ''' returns False, which leaves the file unfinished.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of ServiceNFSe.Models.NotaDados), path As String) As Boolean
        ' For these two cities the series is overwritten on the caller's own NotaDados objects.
        ' GerarXml's temp file names and GravarXmlRps calls therefore also see "00000".
        If Util.Funcoes.dadosEmpresa.Cidade.Equals("ITUIUTABA") OrElse Util.Funcoes.dadosEmpresa.Cidade.Equals("OURINHOS") Then
            For Each n As ServiceNFSe.Models.NotaDados In listaNotas
                n.SerieRps = "00000"
            Next
        End If
        Dim writer As XmlTextWriter = Nothing
        Try
            ' Caso tenha mais de 10 notas na lista de envio, não envia um lote com mais de 10 notas.
            If listaNotas.Count > 10 Then
                MsgBox("A quantidade de RPS por lote deve ser no máximo 10. Por favor, faça a alteração na tela de configurações!", vbInformation, "Informação")
                Return False
            End If

            writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)

            ' Disposing the writer at the end of the block closes the file, so the caller can read
            ' or delete it right after MontarXml returns.
            Using writer

                writer.Formatting = System.Xml.Formatting.Indented

                writer.WriteStartDocument()


                writer.WriteStartElement("EnviarLoteRpsSincronoEnvio", "http://www.abrasf.org.br/nfse.xsd")
                writer.WriteStartElement("LoteRps")
                ' The lot Id is the lot number between fixed text, so lot 15 gives "Id15LOTE".
                writer.WriteAttributeString("Id", String.Format("Id{0}LOTE", Util.Funcoes.vNUMEROLOTE))
                writer.WriteAttributeString("versao", "2.04")
                writer.WriteElementString("NumeroLote", Util.Funcoes.vNUMEROLOTE)
                writer.WriteStartElement("Prestador")
                writer.WriteStartElement("CpfCnpj")
                writer.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                writer.WriteEndElement()
                writer.WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                writer.WriteEndElement()
                writer.WriteElementString("QuantidadeRps", listaNotas.Count)
                writer.WriteStartElement("ListaRps")

                For Each nota As Models.NotaDados In listaNotas
                    writer.WriteStartElement("Rps")
                    writer.WriteStartElement("InfDeclaracaoPrestacaoServico")
                    ' The declaration Id joins number and series with no separator, so RPS 42 with
                    ' series "00000" gives "Id4200000".
                    writer.WriteAttributeString("Id", String.Format("Id{0}{1}", nota.NumeroRps, nota.SerieRps))
                    writer.WriteStartElement("Rps")
                    writer.WriteAttributeString("Id", String.Format("Id{0}", nota.NumeroRps))
                    writer.WriteStartElement("IdentificacaoRps")
                    writer.WriteElementString("Numero", nota.NumeroRps)
                    writer.WriteElementString("Serie", nota.SerieRps)
                    writer.WriteElementString("Tipo", Util.Funcoes.dadosConfigurador.TipoRps)
                    writer.WriteEndElement()
                    writer.WriteElementString("DataEmissao", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))
                    writer.WriteElementString("Status", 1)
                    writer.WriteEndElement()
                    writer.WriteElementString("Competencia", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))
                    writer.WriteStartElement("Servico")
                    writer.WriteStartElement("Valores")
                    ' InvariantCulture makes the decimal separator a point whatever the machine's
                    ' regional settings are, so 1234.5 is written as "1234.50".
                    writer.WriteElementString("ValorServicos", nota.ValorServicos.ToString("0.00", CultureInfo.InvariantCulture))
                    writer.WriteElementString("ValorDeducoes", "0.00")
                    ' Each federal tax is sent only when the note marks it as deducted. Otherwise
                    ' 0.00 is written, even if the stored value is not zero.
                    writer.WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                    writer.WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                    writer.WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                    writer.WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                    writer.WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL, 0.0).ToString("F2", CultureInfo.InvariantCulture))
                    writer.WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))

                    ' An empty incidence IBGE falls back to the company's own IBGE, so the
                    ' comparison below then treats the note as local.
                    Dim ibgeIncidenciaIss = If(String.IsNullOrEmpty(nota.IbgeIncidenciaIss), Util.Funcoes.dadosEmpresa.IBGE, nota.IbgeIncidenciaIss)

                    ' Ituiutaba always gets ValorIss and Aliquota. Other cities get them only when
                    ' ISS is due in another municipality, or when a Simples Nacional company
                    ' withholds ISS.
                    If {"ITUIUTABA"}.Contains(Util.Funcoes.dadosEmpresa.Cidade) Then
                        writer.WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                        ' The rate is multiplied by 100, so an AliquotaISS of 0.05 is written as
                        ' "5.00".
                        writer.WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString("F2", CultureInfo.InvariantCulture))
                    ElseIf ibgeIncidenciaIss <> Util.Funcoes.dadosEmpresa.IBGE OrElse (Util.Funcoes.dadosEmpresa.OptanteSimples And nota.DeduzISS) Then
                        writer.WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                        writer.WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString("F2", CultureInfo.InvariantCulture))
                    End If

                    writer.WriteElementString("DescontoIncondicionado", "0.00")
                    writer.WriteElementString("DescontoCondicionado", "0.00")
                    writer.WriteEndElement()
                    ' Withheld ISS is sent as 1 and not withheld as 2. ResponsavelRetencao appears
                    ' only in the withheld case.
                    writer.WriteElementString("IssRetido", If(nota.DeduzISS, 1, 2))
                    If nota.DeduzISS Then writer.WriteElementString("ResponsavelRetencao", "1")

                    Dim itemListaServico As String = nota.ItemListaServico
                    ' A dot is inserted after the second character, so "0107" becomes "01.07". A
                    ' value shorter than two characters makes Insert throw, and the Catch turns
                    ' that into a False return.
                    itemListaServico = itemListaServico.Insert(2, ".")
                    writer.WriteElementString("ItemListaServico", itemListaServico)

                    If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then
                        writer.WriteElementString("CodigoCnae", nota.CodigoCnae)
                    End If

                    If Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) Then
                        writer.WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)
                    End If

                    ' The note text is cut to its first 2000 characters by Left.
                    writer.WriteElementString("Discriminacao", Left(Util.Funcoes.RetornaTextoNota(nota, True, False, True), 2000))
                    ' The service municipality falls back to the client's IBGE from the general
                    ' data when no place of service is set.
                    writer.WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))

                    ' Nature of operation "4" is the only case that adds a fixed CodigoPais
                    ' element.
                    If nota.ClienteNaturezaOperacao = "4" Then
                        writer.WriteElementString("CodigoPais", "1058")
                    End If

                    ' The nature-of-operation code is sent as ExigibilidadeISS unchanged.
                    ' MunicipioIncidencia is added only for codes 1, 6 and 7.
                    writer.WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                    If nota.ClienteNaturezaOperacao.Equals("1") OrElse nota.ClienteNaturezaOperacao.Equals("6") OrElse nota.ClienteNaturezaOperacao.Equals("7") Then
                        ' The incidence municipality comes from the note's own incidence IBGE, or
                        ' from the invoice IBGE when that field is blank.
                        Dim munIncidencia = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeNotaFiscal)
                        writer.WriteElementString("MunicipioIncidencia", munIncidencia)
                    End If
                    writer.WriteEndElement()
                    writer.WriteStartElement("Prestador")
                    writer.WriteStartElement("CpfCnpj")
                    writer.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    writer.WriteEndElement()
                    ' Inside each RPS the municipal registration is left out when blank, while the
                    ' lot header above always writes it.
                    If Not String.IsNullOrWhiteSpace(Util.Funcoes.dadosEmpresa.IM) Then writer.WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    writer.WriteEndElement()

                    writer.WriteStartElement("TomadorServico")
                    writer.WriteStartElement("IdentificacaoTomador")
                    writer.WriteStartElement("CpfCnpj")
                    ' CnpjCpf carries a "Cnpj" or "Cpf" marker next to the digits. The marker
                    ' picks the element name and is then stripped, so "Cnpj" followed by digits
                    ' yields a Cnpj element holding only the digits.
                    writer.WriteElementString(If(nota.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    writer.WriteEndElement()
                    If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then
                        writer.WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                    End If
                    ' A registration that is only "ISENTO" or blank is skipped. Otherwise the
                    ' original text, cut to 30 characters, is written, including any "ISENTO" it
                    ' contains.
                    If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoEstadual.Replace("ISENTO", "")) Then
                        writer.WriteElementString("InscricaoEstadual", Left(nota.ClienteInscricaoEstadual, 30))
                    End If
                    writer.WriteEndElement()
                    ' Text is truncated before special characters are removed, so the result can
                    ' be shorter than the limit but never longer.
                    writer.WriteElementString("RazaoSocial", Funcoes.removerCaracteresEspeciais(Left(nota.ClienteRazao, 150)))
                    writer.WriteStartElement("Endereco")
                    writer.WriteElementString("Endereco", Funcoes.removerCaracteresEspeciais(Left(nota.Endereco, 125)))
                    ' The street number is left out only when the configurator is set to
                    ' NaoEnviar, and it is cut to 10 characters.
                    If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        writer.WriteElementString("Numero", Left(nota.EnderecoNumero.ToString(), 10))
                    End If
                    If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then
                        writer.WriteElementString("Complemento", Funcoes.removerCaracteresEspeciais(Left(nota.ComplementoEndereco, 60)))
                    End If
                    writer.WriteElementString("Bairro", Funcoes.removerCaracteresEspeciais(Left(nota.Bairro, 60)))
                    writer.WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                    writer.WriteElementString("Uf", nota.Estado)
                    writer.WriteElementString("Cep", nota.Cep)
                    writer.WriteEndElement()

                    ' Contato is opened only when there is a phone or an email, so an empty
                    ' Contato element is never written.
                    If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                        writer.WriteStartElement("Contato")
                        If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then
                            writer.WriteElementString("Telefone", nota.ClienteTelefone)
                        End If

                        If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                            ' Only the first address of a semicolon list is sent, so "a@x;b@y"
                            ' gives "a@x", cut to 80 characters.
                            writer.WriteElementString("Email", Left(nota.ClienteEmailNotaDigital.Split(";"c).First(), 80))
                        End If
                        writer.WriteEndElement()
                    End If
                    writer.WriteEndElement()
                    If Not String.IsNullOrEmpty(Util.Funcoes.dadosConfigurador.RegimeTributacao) AndAlso Util.Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then ' 0 = REGIME NAO ESPECIAL
                        writer.WriteElementString("RegimeEspecialTributacao", Util.Funcoes.dadosConfigurador.RegimeTributacao)
                    End If
                    ' The Simples Nacional and cultural incentive flags use the same 1 for yes, 2
                    ' for no convention as IssRetido.
                    writer.WriteElementString("OptanteSimplesNacional", If(Util.Funcoes.dadosEmpresa.OptanteSimples, 1, 2))
                    writer.WriteElementString("IncentivoFiscal", If(Util.Funcoes.dadosConfigurador.IncentivoCulturalFiscal, 1, 2))


                    ' Closes InfDeclaracaoPrestacaoServico and then the outer Rps, in that order,
                    ' matching the two elements opened at the top of the loop.
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                Next

                ' Closes ListaRps, LoteRps and the root, in that order.
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndElement()

                writer.WriteEndDocument()
            End Using
        Catch ex As Exception
            ' Ends the pending SQL transaction before the message is shown, so a failed build does
            ' not leave it open.
            Funcoes.finalizarSqlTransaction()
            MsgBox(Funcoes.GetExceptionInfo(ex, "MontarXml"), vbInformation, "Informacao")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the path of the lot file ready for signing, or an empty string if any step fails.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of ServiceNFSe.Models.NotaDados)) As String

        ' The file name comes from the service type and the global lot number, first note, last
        ' note, series and company code.
        Dim arquivoXml As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, CStr(Funcoes.vCODEMPRESA), "", False)

        Try
            ' An older file for the same lot is removed first, so a failed build cannot leave a
            ' previous lot in its place.
            If File.Exists(arquivoXml) Then File.Delete(arquivoXml)
            ' When MontarXml fails it has already shown its own message, so this returns quietly.
            If MontarXml(listaNotas, arquivoXml) = False Then Return String.Empty

            ' Each RPS is built again as a one-item lot in a temp file under the application
            ' folder, stored per RPS, and then deleted. The temp name includes the number and
            ' series, so RPS 42 with series "00000" uses TempSmaraPd42_00000.xml.
            listaNotas.ForEach(
                Sub(x)
                    Dim arquivoTemp As String = String.Format("{0}\TempSmaraPd{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                    If Not MontarXml(New List(Of Models.NotaDados) From {x}, arquivoTemp) Then
                        ' The thrown exception leaves the ForEach and reaches the Catch below, so
                        ' any RPS failure makes the whole call return an empty string.
                        Throw New Exception(String.Format("Falha ao montar o XML do RPS {0}.", x.NumeroRps))
                    End If
                    Funcoes.GravarXmlRps(arquivoTemp, CInt(Funcoes.dadosEmpresa.CodEmpresa), CDec(Funcoes.vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                    File.Delete(arquivoTemp)
                End Sub)

        Catch ex As Exception
            ' Clearing the path is how the caller learns of the failure. The lot file written
            ' earlier stays on disk.
            arquivoXml = String.Empty
            Funcoes.finalizarSqlTransaction()
            MsgBox(Funcoes.GetExceptionInfo(ex, "GerarXml"), vbCritical, "Erro")
        End Try

        Return arquivoXml
    End Function

    ''' <summary>
    ''' Returns the path of the RPS query file, or an empty string when building it fails.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(codigoEmpresa As Integer, numeroRps As String, serie As String, numeroLote As String) As String
        ' The path is worked out with the series the caller passed in, before the series is
        ' replaced on the next lines.
        Dim arquivoXmlConsultaNFSeRPS As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, CStr(0), serie, CStr(codigoEmpresa), "", False)

        Try
            ' The query always carries series "00000", whatever the caller passed.
            serie = "00000"

            PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(arquivoXmlConsultaNFSeRPS, numeroRps, serie, "http://www.abrasf.org.br/nfse.xsd", Nothing)

        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarNfsePorRps"), vbCritical, "Erro")
            Return String.Empty
        End Try
        Return arquivoXmlConsultaNFSeRPS
    End Function

    ''' <summary>
    ''' Builds a lot query by protocol. The file name uses the global series and zero for the note
    ''' range.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As String) As String
        Dim arquivoXmlConsultaLote As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, CStr(0), CStr(0), Funcoes.vSERIE, codEmpresa, "", False)

        Try
            PadraoAbrasf.GerarXmlConsultaLoteRpsV200(arquivoXmlConsultaLote, protocolo, "http://www.abrasf.org.br/nfse.xsd", Nothing)
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarLoteRps"), vbCritical, "Erro")
            Return String.Empty
        End Try
        Return arquivoXmlConsultaLote
    End Function

    ''' <summary>
    ''' Builds a range query for one NFS-e number. The file name uses the global lot number and
    ''' series.
    ''' </summary>
    Public Shared Function ConsultarNfseFaixa(codEmpresa As String, numeroNfse As String) As String
        Dim arquivoXmlConsultarFaixa As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfseFaixa, False, Funcoes.vNUMEROLOTE, CStr(0), CStr(0), Funcoes.vSERIE, codEmpresa, numeroNfse, False)
        Try
            PadraoAbrasf.GerarXmlConsultaNfseFaixaV200(arquivoXmlConsultarFaixa, numeroNfse, "http://www.abrasf.org.br/nfse.xsd", Nothing)
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarNfseFaixa"), vbCritical, "Erro")
            Return String.Empty
        End Try
        Return arquivoXmlConsultarFaixa
    End Function

    ''' <summary>
    ''' Builds a cancellation request. The path uses zeros for lot and notes and an empty series, so
    ''' the company code and NFS-e number tell files apart.
    ''' </summary>
    Public Shared Function CancelarNfse(codEmpresa As Integer, nfse As String, codCancelamento As String) As String

        Dim arquivoXmlCancelamento As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, CStr(0), CStr(0), CStr(0), String.Empty, CStr(codEmpresa), nfse, False)

        Try
            PadraoAbrasf.GerarXmlCancelamentoNfseV200(arquivoXmlCancelamento, nfse, codCancelamento, "http://www.abrasf.org.br/nfse.xsd", Nothing, False)
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "CancelarNfse"), vbCritical, "Erro")
            Return String.Empty
        End Try
        Return arquivoXmlCancelamento
    End Function


    ''' <summary>
    ''' Sends an already signed file and saves the answer in the responses folder under the same
    ''' file name. Returns True when an answer was saved or recorded, and False when there was no
    ''' answer or an error with no answer.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2, Optional vMensagem As Boolean = True) As Boolean

        ' The header announces version 2.04, the same version written in the lot's versao
        ' attribute.
        Dim cabecalhoMensagem As String = "<cabecalho xmlns=""http://www.abrasf.org.br/nfse.xsd"" versao=""2.04""><versaoDados>2.04</versaoDados></cabecalho>"

        Dim docAssinado As XmlDocument = New XmlDocument()

        Dim servicoWeb As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)
        Dim RespostaWebService = String.Empty
        Dim nomeArquivoResposta As String = Path.GetFileName(pathArquivoAssinado)
        Dim caminhoArquivoResposta As String = Funcoes.PATH_Respostas() & nomeArquivoResposta

        Dim nomeArquivoRetorno = String.Empty

        Try
            docAssinado.Load(pathArquivoAssinado)

            ' Usa a validação padrão do sistema para o certificado do webservice
            ServicePointManager.ServerCertificateValidationCallback = Nothing

            ' This sets TLS 1.2 for the whole process, not just for this request.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' Header and signed document travel as CDATA text inside nfseCabecMsg and
            ' nfseDadosMsg. The XML declaration is removed only when it matches this exact
            ' spelling.
            Dim body As String = $"<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                          <Body>
                           <{servicoWeb}Request xmlns=""http://nfse.abrasf.org.br"">
                               <nfseCabecMsg xmlns=""""><![CDATA[{cabecalhoMensagem}]]></nfseCabecMsg> 
                               <nfseDadosMsg xmlns=""""><![CDATA[{docAssinado.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", String.Empty)}]]></nfseDadosMsg>
                            </{servicoWeb}Request>
                      </Body>
                  </Envelope>"


            ' The SOAP action is the ABRASF namespace plus the method name, and the endpoint comes
            ' from the configurator. A failed request throws into the Catch below.
            If Not Funcoes.RequisicaoWebServiceRestSharp(servico, $"http://nfse.abrasf.org.br/{servicoWeb}", Funcoes.dadosConfigurador.UrlWebService, body, RespostaWebService, certificado, True, Nothing, True, False, False, False, Nothing, "") Then
                Throw New Exception("Falha ao realizar requisição.")
            End If


            If String.IsNullOrWhiteSpace(RespostaWebService) Then
                MsgBox("Não houve resposta do Web Service, possíveis problemas:" & vbNewLine &
                      "- Bloqueio por Proxy ou Firewall;" & vbNewLine &
                      "- Problemas com a conexão;" & vbNewLine &
                      "- Problemas com o Web Service;", vbCritical, "Informação")
                Return False
            End If

            Dim Response As New XmlDocument
            ' A response that is not valid XML throws here. The Catch then still holds the raw
            ' text and records it through GravarRetornoWsXmlPadrao.
            Response.LoadXml(RespostaWebService)
            Response.Save(caminhoArquivoResposta)

            ' Only the local string is narrowed to the outputXML content. The file saved on the
            ' next line still holds the whole response.
            If RespostaWebService.Contains("outputXML") Then
                RespostaWebService = Response.GetElementsByTagName("outputXML")(0).InnerXml
            End If
            Response.Save(caminhoArquivoResposta)

        Catch ex As Exception
            ' Any non-empty answer counts as handled: it is recorded by its message tags and the
            ' method returns True, even though an exception occurred.
            If Not String.IsNullOrWhiteSpace(RespostaWebService) Then
                Funcoes.GravarRetornoWsXmlPadrao(servico, RespostaWebService, caminhoArquivoResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            End If
            Funcoes.finalizarSqlTransaction()
            MsgBox(Funcoes.GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & servico), vbCritical, "Erro")
            Return False
        End Try


        Return True
    End Function

    ''' <summary>
    ''' Processa o XML de resposta e retorna a tabela de resultados.
    ''' </summary>
    ''' <param name="servico">Serviço executado</param>
    ''' <param name="arquivoResposta">Caminho do arquivo de resposta</param>
    ''' <param name="numeroRps">número do RPS.</param>
    ''' <param name="serieRps">Série do RPS.</param>
    ''' <param name="numeroNfse">Número da NFS-e. Necessário para os serviços NFSE_ENVIADA, NFSE e NFSE_RECEBIDA.</param>
    ''' <returns></returns>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable

        ' Hands every argument to the shared ABRASF parser unchanged, with False as the final
        ' flag.
        Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, False)
    End Function

End Class
End Namespace
