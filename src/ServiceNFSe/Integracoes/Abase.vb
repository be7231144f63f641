' Builds the XML messages of one municipal NFS-e web service, sends them and reads back the
' replies. GerarXml writes the batch request (EnviarLoteRps) through MontarXml, while
' ConsultarLoteRps, ConsultarNfsePorRps and CancelarNfseEnvio write the other request files.
' TransmitirServicos loads a request file from disk, posts it to the production or homologation
' client, and saves the reply under the same file name in the responses folder. ProcessarRespostas
' then loads that reply into a DataSet, turns it into a DataTable and updates the lot and RPS
' records. All methods share global state such as vNUMEROLOTE, vPROTOCOLO, vSERIE, dadosEmpresa
' and dadosConfigurador, so the lot number and protocol must be set before the calls that read
' them.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel.Channels
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports Empreendimento.SPEDNFSE.Classes
Imports Empreendimento.SPEDNFSE.SubstuicaoTributaria.Enumeradores
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes


Namespace Integracoes
''' <summary>
''' Shared-only class with no instance state; what carries over between calls lives in the global
''' variables it reads and writes.
''' </summary>
Public Class Abase
    ''' <summary>
    ''' Writes an EnviarLoteRpsEnvio document for the given notes to path, one Rps per note, and
    ''' returns False after showing the error when writing fails. It appends service items and the
    ''' due date to each note's own DiscriminacaoServico, so calling it twice on the same note
    ''' repeats that text; GerarXml restores the description before its second pass.
    ''' </summary>
    Private Shared Function MontarXml(ByVal lista As List(Of NotaDados),
                                      ByVal path As String) As Boolean
        Dim xtw As XmlTextWriter = Nothing
        Try
            ' XmlTextWriter creates or overwrites the file at path, and UTF-8 and indentation
            ' apply to everything written below.
            xtw = New XmlTextWriter(path, System.Text.Encoding.UTF8)
            xtw.Formatting = System.Xml.Formatting.Indented

            With xtw
                .WriteStartDocument()
                .WriteStartElement("EnviarLoteRpsEnvio")
                .WriteAttributeString("xmlns", "http://nfse.abase.com.br/nfse.xsd")
                .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                .WriteStartElement("LoteRps")
                ' The lot Id is "Id" plus the lot number, so lot 15 gives Id15, and NumeroLote
                ' repeats the plain number; TransmitirServicos sends a header with the same 2.01
                ' version.
                .WriteAttributeString("Id", "Id" & vNUMEROLOTE)
                .WriteAttributeString("versao", "2.01")
                .WriteElementString("NumeroLote", vNUMEROLOTE)
                .WriteStartElement("CpfCnpj")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                .WriteEndElement()
                ' InscricaoMunicipal is optional and left out when the company has none.
                If dadosEmpresa.IM <> String.Empty Then
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                End If
                ' QuantidadeRps is the size of the list, so the single-note copies made by
                ' GerarXml say 1.
                .WriteElementString("QuantidadeRps", lista.Count.ToString())
                .WriteStartElement("ListaRps")

                For Each nota As NotaDados In lista
                    .WriteStartElement("Rps")
                    .WriteStartElement("InfDeclaracaoPrestacaoServico")
                    ' The declaration Id is "Id" plus the RPS number, so RPS 120 gives Id120.
                    .WriteAttributeString("Id", "Id" & nota.NumeroRps)
                    .WriteStartElement("Rps")
                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", nota.NumeroRps)
                    ' The series is always sent as "1", whatever SerieRps the note carries;
                    ' ConsultarNfsePorRps queries with the same fixed series.
                    .WriteElementString("Serie", "1")
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement()
                    ' DataEmissao and Competencia both take the first ten characters of the note's
                    ' emission text, which drops anything after them.
                    .WriteElementString("DataEmissao", Left(nota.DataEmissao, 10))
                    .WriteElementString("Status", nota.Status)
                    ' This closes the inner Rps, so Competencia and Servico below belong to
                    ' InfDeclaracaoPrestacaoServico, not to Rps.
                    .WriteEndElement()
                    .WriteElementString("Competencia", Left(nota.DataEmissao, 10))
                    .WriteStartElement("Servico")
                    .WriteStartElement("Valores")
                    ' F2 with the invariant culture always gives two decimals and a dot, so 1234.5
                    ' becomes "1234.50" on any machine culture.
                    .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorDeducoes", "0.00")
                    ' A federal retention amount is sent only when its Deduz flag is set;
                    ' otherwise the element carries "0.00" even if a value is stored.
                    .WriteElementString("ValorPis", If(Not nota.DeduzPIS, "0.00", nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture)))
                    .WriteElementString("ValorCofins", If(Not nota.DeduzCOFINS, "0.00", nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture)))
                    .WriteElementString("ValorInss", If(Not nota.DeduzINSS, "0.00", nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture)))
                    .WriteElementString("ValorIr", If(Not nota.DeduzIR, "0.00", nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture)))
                    .WriteElementString("ValorCsll", If(Not nota.DeduzCSLL, "0.00", nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture)))
                    .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    ' The rate is stored as a fraction and sent as a percentage with four
                    ' decimals: 0.05 gives "5.0000", and under a comma-decimal culture "5,0000" is
                    ' turned into the dot form.
                    .WriteElementString("Aliquota", Format(nota.AliquotaISS * 100, "0.0000").Replace(",", "."))
                    .WriteElementString("DescontoIncondicionado", "0.00")
                    .WriteElementString("DescontoCondicionado", "0.00")
                    .WriteEndElement()
                    ' "1" is sent when DeduzISS is True; any other value sends "2".
                    .WriteElementString("IssRetido", If(nota.DeduzISS = True, "1", "2"))
                    ' Service item codes are stored without a separator and sent as their first
                    ' two and last two characters joined by a dot: "1401" becomes "14.01", and a
                    ' one-character code such as "7" becomes "7.7".
                    .WriteElementString("ItemListaServico", Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2))

                    ' Stays empty unless tax transparency is enabled for the note, in which case
                    ' Discriminacao carries only the service description.
                    Dim textoIbpt As String = ""

                    If nota.usaTransparenciaImpostos = "1" Then 'Se deverá utilizar dados da transparencia de impostos 
                        ' Three sources for the tax text: with index type "0", a fixed per-company
                        ' rate looked up in dadosEntidades plus the note's percentualPadrao
                        ' amount; otherwise a ready-made textoIbpt from the note; failing that,
                        ' one assembled from percentualServico and percentualIbpt.
                        If nota.tipoIndiceUtilizado = "0" Then 'Se for utilizar o percentualPadrao
                            ' The company code goes through Val, so "007" is matched as 7;
                            ' pesquisa returns the stored rate as text, which the next lines
                            ' normalise.
                            Dim percentual As String = pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'")
                            ' The stored rate is turned into dot form and parsed with the invariant
                            ' culture. Under a comma-decimal culture, "16.5" becomes "16,50".
                            percentual = Format(Decimal.Parse(percentual.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture), "0.00")
                            textoIbpt = " Valor aproximado dos tributos R$ " & nota.percentualPadrao.ToString() & " (" & percentual & "%) - Lei N. 12.741/2012"
                        ElseIf nota.textoIbpt <> String.Empty Then
                            textoIbpt = nota.textoIbpt
                        Else
                            textoIbpt = " Valor aproximado dos tributos R$ " & nota.percentualServico.ToString() & " (" & nota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"
                        End If
                    End If

                    ' With SeparaServicos, the item lists are written line by line into the
                    ' description: an operation containing "OS" uses the service-order items, and
                    ' only when it does not do lot or single billing use the additional-services
                    ' items.
                    If dadosConfigurador.SeparaServicos Then
                        If nota.Operacao.Contains("OS") Then
                            Dim itemOS As New ItemOS()

                            For x As Integer = 0 To nota.ListaItensOS.Count - 1
                                itemOS = nota.ListaItensOS(x)
                                ' Each item line ends in a newline and is appended to the note
                                ' object itself, which is why GerarXml keeps a copy of the
                                ' original descriptions.
                                nota.DiscriminacaoServico += "Descricao: " & itemOS.Descricao & ". Quantidade: " & itemOS.Quantidade & ". Valor Unitario: " & itemOS.ValorUnitario.ToString() & ". Valor Total: " & itemOS.ValorTotal.ToString() & vbNewLine
                            Next


                        ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then

                            Dim itemServAdicional As New ItemServicosAdicionais
                            For x As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                itemServAdicional = nota.ListaItensServicosAdicionais(x)
                                ' Additional-service lines carry no total, unlike the
                                ' service-order lines above.
                                nota.DiscriminacaoServico += "Descricao: " & itemServAdicional.Descricao & ". Quantidade: " & itemServAdicional.Quantidade & ". Valor Unitario: " & itemServAdicional.ValorUnitario.ToString() & vbNewLine
                            Next

                        End If
                    End If


                    ' The due date is added only when the option is on and a date is present; with
                    ' SeparaServicos the item lines already end in a newline, so none is inserted
                    ' before it.
                    If dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then
                        If dadosConfigurador.SeparaServicos Then
                            nota.DiscriminacaoServico += "VENCIMENTO: " & nota.DataVencimento
                        Else
                            nota.DiscriminacaoServico += vbNewLine & "VENCIMENTO: " & nota.DataVencimento
                        End If
                    End If

                    ' The tax text is joined only here, so it reaches the XML without being stored
                    ' in the note's description.
                    .WriteElementString("Discriminacao", nota.DiscriminacaoServico & textoIbpt)

                    ' The service location falls back to the company's own IBGE code when the note
                    ' has none or only whitespace.
                    If Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico) Then
                        .WriteElementString("CodigoMunicipio", nota.IbgePrestacaoServico)
                    Else
                        .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                    End If
                    ' ExigibilidadeISS takes the client's nature-of-operation value as it is, with
                    ' no mapping.
                    .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                    ' The incidence municipality falls back to the client's general IBGE code only
                    ' when the incidence code is an empty string; whitespace is sent as is.
                    .WriteElementString("MunicipioIncidencia", If(nota.IbgeIncidenciaIss = String.Empty, nota.IbgeClienteDadosGerais, nota.IbgeIncidenciaIss))

                    ' Closes Servico; Prestador and Tomador follow as siblings inside
                    ' InfDeclaracaoPrestacaoServico.
                    .WriteEndElement()
                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    If dadosEmpresa.IM <> "" Then
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    End If

                    .WriteEndElement()
                    .WriteStartElement("Tomador")
                    .WriteStartElement("IdentificacaoTomador")
                    .WriteStartElement("CpfCnpj")
                    ' CnpjCpf carries a "Cpf" or "Cnpj" tag inside the text. The tag picks the
                    ' element name and is stripped from the value, so "Cpf123" is written as a Cpf
                    ' element holding 123, and any value without "Cpf" is sent as Cnpj.
                    .WriteElementString(If(nota.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    .WriteEndElement()

                    If nota.ClienteInscricaoMunicipal <> "" Then
                        ' Free-text client fields are cut with Left to the lengths used here (15,
                        ' 150, 125, 10, 60 and 80 characters); shorter strings pass unchanged.
                        .WriteElementString("InscricaoMunicipal", Left(nota.ClienteInscricaoMunicipal, 15))
                    End If
                    .WriteEndElement()
                    .WriteElementString("RazaoSocial", Left(nota.ClienteRazao, 150))

                    .WriteStartElement("Endereco")
                    .WriteElementString("Endereco", Left(nota.Endereco, 125))
                    ' The street number is left out only when the setting says not to send it;
                    ' every other setting writes it.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("Numero", Left(nota.EnderecoNumero, 10))
                    End If
                    If nota.ComplementoEndereco <> String.Empty Then
                        .WriteElementString("Complemento", Left(nota.ComplementoEndereco, 60))
                    End If
                    .WriteElementString("Bairro", Left(nota.Bairro, 60))
                    .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                    .WriteElementString("Uf", nota.Estado)
                    .WriteElementString("Cep", nota.Cep)
                    .WriteEndElement()


                    ' Contato is opened only when there is a phone or an e-mail, so no empty
                    ' contact element is written.
                    If nota.ClienteTelefone <> "" Or nota.ClienteEmailNotaDigital <> "" Then
                        .WriteStartElement("Contato")
                        If nota.ClienteTelefone <> "" Then
                            .WriteElementString("Telefone", nota.ClienteTelefone)
                        End If
                        If nota.ClienteEmailNotaDigital <> "" Then
                            .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital, 80))
                        End If
                        .WriteEndElement()
                    End If

                    .WriteEndElement() 'fechar tomador

                    ' Both flags use "1" for yes and "2" for no, the same convention as IssRetido.
                    .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples = True, "1", "2"))
                    .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

                    .WriteEndElement() 'fechar informacao declaracao prestacao servico
                    .WriteEndElement() 'fechar rps
                Next

                ' These three close ListaRps, LoteRps and the root element, in that order, and
                ' Close then flushes and releases the file.
                .WriteEndElement()
                .WriteEndElement()
                .WriteEndElement()
                .Close()
            End With
            xtw = Nothing
        Catch ex As Exception
            ' Closing on failure releases the file handle; the partly written file stays on disk.
            If xtw IsNot Nothing Then xtw.Close()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Writes the lot request at the path kept for EnviarLoteRps, then stores a single-note copy of
    ''' each RPS through GravarXmlRps. Returns that path, or an empty string on failure.
    ''' </summary>
    Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
        Dim pathArquivo As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps,
                                                          False, vNUMEROLOTE, vNOTAi, vNOTAf,
                                                          vSERIE, vCODEMPRESA, "", False)

        Try
            ' The old file is removed first, so a run that fails before the writer opens the path
            ' does not leave the previous lot file there.
            If File.Exists(pathArquivo) Then File.Delete(pathArquivo)
            ' The descriptions are copied before MontarXml appends items and due dates to them.
            ' Each copy is put back before its note is written again, so the per-note XML matches
            ' the lot instead of holding the extras twice.
            Dim descricoes As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)
            If Not MontarXml(listaNotas, pathArquivo) Then Return String.Empty

            'Se salvou o XML dentro do pathNota, vamos criar o XML de cada nota para ser salvo na pasta de cada nota

            listaNotas.ForEach(Sub(x)
                                   ' The single-note copy goes to a temporary file in the startup
                                   ' folder named from the RPS number and series; it is handed to
                                   ' GravarXmlRps and then deleted.
                                   Dim pathArquivoNota As String = String.Format("{0}\TempAbase{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                   ' IndexOf gives the note's position in listaNotas, the same
                                   ' position its description was copied from.
                                   x.DiscriminacaoServico = descricoes(listaNotas.IndexOf(x))
                                   ' The result of this call is not checked; MontarXml shows its
                                   ' own errors.
                                   MontarXml(New List(Of NotaDados) From {x}, pathArquivoNota)
                                   GravarXmlRps(pathArquivoNota, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(pathArquivoNota)
                               End Sub)

        Catch ex As Exception
            ' Any failure here ends the open SQL transaction before the message, and the caller
            ' gets an empty path.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try

        Return pathArquivo
    End Function

    ''' <summary>
    ''' Loads the request file, calls the web service method that matches servico, and saves the
    ''' reply XML under the request's file name in the responses folder. Returns False when there is
    ''' no reply or the call fails. Returns True when a reply was saved, including a reply that
    ''' could not be parsed as XML and was stored by GravarRetornoWsXmlPadrao instead.
    ''' </summary>
    Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, _
                                              ByVal pathArquivoAssinado As String, _
                                              ByVal certificado As X509Certificate2) As Boolean

        Dim respostaWs As String = String.Empty
        ' The reply keeps the request's file name, so each request and its reply share a name
        ' across the two folders.
        Dim pathArquivoRetorno As String = PATH_Respostas & System.IO.Path.GetFileName(pathArquivoAssinado)

        ' Fixed message header sent with every document call; it carries the same 2.01 version
        ' that MontarXml writes into the lot.
        Dim cabecMsg As String = "<?xml version=""1.0"" encoding=""UTF-8""?><cabecalho xmlns=""http://nfse.abase.com.br/nfse.xsd"" versao=""2.01""><versaoDados>2.01</versaoDados></cabecalho>"

        Dim usuario As String = dadosConfigurador.Usuario
        ' The stored password is decrypted here, but only the contribuinte lookup sends it,
        ' together with the user name.
        Dim senha As String = decrypt(dadosConfigurador.Senha)

        '-- pega informações do dado assinado
        Dim doc As New XmlDocument
        ' A file that cannot be loaded leaves doc empty without an error. The services that send
        ' no document (contribuinte, protocol, signature test) still work, while the others post
        ' an empty string.
        Try
            doc.Load(pathArquivoAssinado)
        Catch
        End Try

        Try



            If dadosConfigurador.AmbienteProducao Then
                ' In production the client is chosen first by the company's city name and then by
                ' its IBGE code; a company matching neither calls nothing, leaves the reply empty
                ' and so ends with the no-reply message.
                If dadosEmpresa.Cidade = "SANTO ANGELO" Then


                    Dim sa As New ABASE_SantoAngelo_P.NFSeWS
                    sa.Url = dadosConfigurador.UrlWebService
                    sa.Timeout = dadosConfigurador.Timeout
                    ' The certificate is attached to the client only when one is given; Consultas
                    ' passes Nothing.
                    If certificado IsNot Nothing Then sa.ClientCertificates.Add(certificado)
                    ConfigurarPROXY(sa)

                    If servico = Enumeradores.Servicos.ConsultarContribuinte Then
                        ' Contribuinte data is read as inner text rather than XML, and here the
                        ' current series is sent where homologation sends "1".
                        respostaWs = sa.BuscaDadosContribuinte(usuario, senha, dadosEmpresa.Cidade, vSERIE).InnerText
                    ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                        respostaWs = sa.CancelaNfse(cabecMsg, doc.OuterXml).OuterXml
                    ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                        respostaWs = sa.ConsultaLoteRps(cabecMsg, doc.OuterXml).OuterXml
                    ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                        ' ConsultaNfseRps already returns a string, so no OuterXml is taken.
                        respostaWs = sa.ConsultaNfseRps(cabecMsg, doc.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.EnviarLoteRps Then
                        respostaWs = sa.RecepcionarLoteRps(cabecMsg, doc.OuterXml).OuterXml
                    ElseIf servico = Enumeradores.Servicos.ConsultarProtocolo Then
                        ' The protocol query sends only the CNPJ, with an empty string and zero as
                        ' the other arguments.
                        respostaWs = sa.retornaProtocoloco(dadosEmpresa.CNPJ, "", 0)
                    ElseIf servico = Enumeradores.Servicos.TestarAssinatura Then

                        respostaWs = sa.TestSignature().OuterXml
                    End If

                ElseIf {"4318903"}.Contains(dadosEmpresa.IBGE) Then

                    Dim abase As New ABASE_WebserviceV2_P.NFSeWS
                    abase.Url = dadosConfigurador.UrlWebService
                    abase.Timeout = dadosConfigurador.Timeout
                    If certificado IsNot Nothing Then abase.ClientCertificates.Add(certificado)
                    ConfigurarPROXY(abase)

                    Select Case servico

                        Case Enumeradores.Servicos.CancelarNfse
                            respostaWs = abase.CancelaNfse(cabecMsg, doc.OuterXml).OuterXml
                        Case Enumeradores.Servicos.ConsultarLoteRps
                            respostaWs = abase.ConsultaLoteRps(cabecMsg, doc.OuterXml).OuterXml
                        Case Enumeradores.Servicos.ConsultarNfsePorRps
                            respostaWs = abase.ConsultaNfseRps(cabecMsg, doc.OuterXml)
                        Case Enumeradores.Servicos.EnviarLoteRps
                            respostaWs = abase.RecepcionarLoteRps(cabecMsg, doc.OuterXml).OuterXml

                    End Select

                End If

            Else

                '-- Wsdl Homologacao 
                Dim wsHom As New ABASE_Homologacao.NFSeWS
                ' Homologation uses one client for every city, with the same service dispatch as
                ' the first production client.
                wsHom.Url = dadosConfigurador.UrlWebService
                wsHom.Timeout = dadosConfigurador.Timeout
                If certificado IsNot Nothing Then wsHom.ClientCertificates.Add(certificado)
                ConfigurarPROXY(wsHom)

                If servico = Enumeradores.Servicos.ConsultarContribuinte Then
                    respostaWs = wsHom.BuscaDadosContribuinte(usuario, senha, dadosEmpresa.Cidade, "1").InnerText

                ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                    respostaWs = wsHom.CancelaNfse(cabecMsg, doc.OuterXml).OuterXml
                ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                    respostaWs = wsHom.ConsultaLoteRps(cabecMsg, doc.OuterXml).OuterXml
                ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                    respostaWs = wsHom.ConsultaNfseRps(cabecMsg, doc.OuterXml)
                ElseIf servico = Enumeradores.Servicos.EnviarLoteRps Then
                    respostaWs = wsHom.RecepcionarLoteRps(cabecMsg, doc.OuterXml).OuterXml
                ElseIf servico = Enumeradores.Servicos.ConsultarProtocolo Then
                    respostaWs = wsHom.retornaProtocoloco(dadosEmpresa.CNPJ, "", 0)
                ElseIf servico = Enumeradores.Servicos.TestarAssinatura Then

                    respostaWs = wsHom.TestSignature().OuterXml
                End If
            End If

            ' An empty reply means no branch matched or the service returned nothing; the listed
            ' causes are shown and no file is written.
            If String.IsNullOrWhiteSpace(respostaWs) Then
                MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbNewLine &
                    "- Bloqueio por Proxy ou FireWall;" & vbNewLine &
                    "- Problemas com a conexão;" & vbNewLine &
                    "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")

                Return False
            Else
                Dim retornoWs As New XmlDocument
                ' LoadXml throws on text that is not XML, which sends control to the Catch with
                ' respostaWs already filled.
                retornoWs.LoadXml(respostaWs)
                retornoWs.Save(pathArquivoRetorno)
            End If

        Catch ex As Exception
            ' A reply that arrived but failed to parse or save is still stored through
            ' GravarRetornoWsXmlPadrao with the standard message element names, and it counts as a
            ' success.
            If Not String.IsNullOrWhiteSpace(respostaWs) Then
                GravarRetornoWsXmlPadrao(servico, respostaWs, pathArquivoRetorno, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            Else
                ' With no reply at all, the SQL transaction is ended and the error is shown with
                ' the service's numeric value.
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & CInt(servico)), MsgBoxStyle.Critical, "Erro")
                Return False
            End If

        End Try

        Return True
    End Function
    ''' <summary>
    ''' Reads a saved reply into a DataSet, where each XML element becomes a table, and builds a
    ''' result table whose columns depend on the outcome. An error list takes precedence over the
    ''' service type; otherwise the branch for servico sets the columns, fills the rows and updates
    ''' the lot or RPS records. On an exception, the table built so far is returned after a message.
    ''' </summary>
    Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos,
                                               ByVal arquivoResposta As String,
                                              Optional ByVal numeroRps As String = "",
                                              Optional ByVal serieRps As String = "",
                                              Optional ByVal numeroNfse As String = "") As DataTable

        Dim dt As New DataTable()
        Dim ds As New DataSet()
        Dim dr As DataRow = Nothing
        Try

            ds.ReadXml(arquivoResposta)

            ' AndAlso binds tighter than OrElse, so this reads: a lot message list, or a message
            ' list in a reply with no cancellation time. A cancellation reply that has both
            ' messages and DataHoraCancelamento therefore falls through to the service branches.
            If ds.Tables.Contains("ListaMensagemRetornoLote") OrElse
                ds.Tables.Contains("ListaMensagemRetorno") AndAlso
                String.IsNullOrWhiteSpace(retornarCampoXml(ds, "Confirmacao", 0, "DataHoraCancelamento", False)) Then

                Dim codigoMensagem As String = ""
                Dim mensagem As String = ""
                Dim correcao As String = ""

                If Not dt.Columns.Contains("NumeroLote") Then : dt.Columns.Add("NumeroLote", GetType(String)) : End If
                If Not dt.Columns.Contains("Situacao") Then : dt.Columns.Add("Situacao", GetType(String)) : End If
                If Not dt.Columns.Contains("Codigo") Then : dt.Columns.Add("Codigo", GetType(String)) : End If
                If Not dt.Columns.Contains("Mensagem") Then : dt.Columns.Add("Mensagem", GetType(String)) : End If
                If Not dt.Columns.Contains("Correcao") Then : dt.Columns.Add("Correcao", GetType(String)) : End If

                ' Each row of MensagemRetorno is one error, and the loop runs once per message.
                Dim cont As Integer = ds.Tables("MensagemRetorno").Rows.Count - 1

                Dim textoLogMensagem As String = ""
                For x As Integer = 0 To cont
                    ' A field is read only when its column exists; if the column is absent, the
                    ' variable keeps its previous value, which is empty before the first row.
                    If ds.Tables("MensagemRetorno").Columns.Contains("Codigo") Then
                        codigoMensagem = retornarCampoXml(ds, "MensagemRetorno", x, "Codigo", False)
                    End If

                    If ds.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then
                        mensagem = retornarCampoXml(ds, "MensagemRetorno", x, "Mensagem", False)
                    End If
                    If ds.Tables("MensagemRetorno").Columns.Contains("Correcao") Then
                        correcao = retornarCampoXml(ds, "MensagemRetorno", x, "Correcao", False)
                    End If

                    ' Builds the log text per message: code "E1", message "X" and no correction
                    ' give "E1: X-;", and a message with all three fields empty adds only ";".
                    textoLogMensagem += If(String.IsNullOrEmpty(codigoMensagem), "", codigoMensagem & ": ") &
                                        If(String.IsNullOrEmpty(mensagem), "", mensagem & "-") &
                                        If(String.IsNullOrEmpty(correcao), ";", correcao & ";")



                    dr = dt.NewRow
                    dr("NumeroLote") = vNUMEROLOTE
                    dr("Situacao") = "Processado com Erro"
                    dr("Codigo") = codigoMensagem
                    dr("Mensagem") = mensagem
                    dr("Correcao") = correcao
                    dt.Rows.Add(dr)
                Next

                ' Cancellation errors are returned in the table but do not change the lot record.
                If servico <> Enumeradores.Servicos.CancelarNfse Then

                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO,
                                                    "Processado com Erro", textoLogMensagem, False)
                End If
            ElseIf servico = Enumeradores.Servicos.EnviarLoteRps Then
                If Not dt.Columns.Contains("NumeroLote") Then : dt.Columns.Add("NumeroLote", GetType(String)) : End If
                If Not dt.Columns.Contains("Situacao") Then : dt.Columns.Add("Situacao", GetType(String)) : End If
                If Not dt.Columns.Contains("Protocolo") Then : dt.Columns.Add("Protocolo", GetType(String)) : End If
                If Not dt.Columns.Contains("DataRecebimento") Then : dt.Columns.Add("DataRecebimento", GetType(String)) : End If

                ' The protocol goes into the shared vPROTOCOLO, which later lot and RPS updates
                ' reuse.
                vPROTOCOLO = retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "Protocolo", False)
                Dim dataRecebimento As String = retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "DataRecebimento", False)
                ' An accepted lot is recorded as "Enviado", with the returned protocol and receipt
                ' time and an empty log.
                Dim situacao As String = "Enviado"

                dr = dt.NewRow
                dr("NumeroLote") = vNUMEROLOTE
                dr("Situacao") = situacao
                dr("Protocolo") = vPROTOCOLO
                dr("DataRecebimento") = dataRecebimento
                dt.Rows.Add(dr)

                UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, situacao, String.Empty, False)
            ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                Dim situacao As String = ""

                If Not dt.Columns.Contains("NumeroLote") Then : dt.Columns.Add("NumeroLote", GetType(String)) : End If
                If Not dt.Columns.Contains("Situacao") Then : dt.Columns.Add("Situacao", GetType(String)) : End If

                situacao = retornarCampoXml(ds, "ConsultarLoteRpsResposta", 0, "Situacao", False)

                ' Situation codes 1 to 4 are turned into text; any other value, including empty,
                ' is shown and stored unchanged.
                If situacao = "1" Then : situacao = "Não Recebido"
                End If
                If situacao = "2" Then : situacao = "Não Processado"
                End If
                If situacao = "3" Then : situacao = "Processado com Erro"
                End If
                If situacao = "4" Then : situacao = "NFS-e Gerada"
                End If

                dr = dt.NewRow
                dr("NumeroLote") = vNUMEROLOTE
                dr("Situacao") = situacao
                dt.Rows.Add(dr)

                ' The lot record is updated with the protocol already held in vPROTOCOLO, not one
                ' read from this reply.
                UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, situacao, String.Empty, False)
            ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                If Not dt.Columns.Contains("NumeroLote") Then : dt.Columns.Add("NumeroLote", GetType(String)) : End If
                If Not dt.Columns.Contains("NFS-e") Then : dt.Columns.Add("NFS-e", GetType(String)) : End If
                If Not dt.Columns.Contains("Autenticidade") Then : dt.Columns.Add("Autenticidade", GetType(String)) : End If
                If Not dt.Columns.Contains("SerieRPS") Then : dt.Columns.Add("SerieRPS", GetType(String)) : End If
                If Not dt.Columns.Contains("RPS") Then : dt.Columns.Add("RPS", GetType(String)) : End If
                If Not dt.Columns.Contains("Emissão") Then : dt.Columns.Add("Emissão", GetType(String)) : End If
                If Not dt.Columns.Contains("Tomador") Then : dt.Columns.Add("Tomador", GetType(String)) : End If
                If Not dt.Columns.Contains("URL NFS-e") Then : dt.Columns.Add("URL NFS-e", GetType(String)) : End If

                ' One row per CompNfse, with fields read from row x of InfNfse, IdentificacaoRps
                ' and TomadorServico, so the code relies on those tables lining up with CompNfse
                ' by position.
                For x As Integer = 0 To ds.Tables("CompNfse").Rows.Count - 1
                    dr = dt.NewRow()
                    dr("NumeroLote") = vNUMEROLOTE
                    dr("NFS-e") = retornarCampoXml(ds, "InfNfse", x, "Numero", False)
                    dr("Autenticidade") = retornarCampoXml(ds, "InfNfse", x, "CodigoVerificacao", False)
                    dr("RPS") = retornarCampoXml(ds, "IdentificacaoRps", x, "Numero", False)
                    dr("SerieRPS") = retornarCampoXml(ds, "IdentificacaoRps", x, "Serie", False)
                    ' The emission time is shown with a space in place of "T", and the same text
                    ' is converted to a date again below.
                    dr("Emissão") = retornarCampoXml(ds, "InfNfse", x, "DataEmissao", False).Replace("T", " ")
                    dr("Tomador") = retornarCampoXml(ds, "TomadorServico", x, "RazaoSocial", False)
                    dr("URL NFS-e") = retornarCampoXml(ds, "InfNfse", x, "Link", False)
                    dt.Rows.Add(dr)
                Next

                If dt.Rows.Count > 0 Then
                    For Each row As DataRow In dt.Rows
                        Dim nfse As Object = row("NFS-e")
                        Dim codigoVerificacao As Object = row("Autenticidade")
                        Dim dataEmissao As Date = row("Emissão")
                        ' Competence is month and year: the date is formatted "dd-MM-yyyy" and its
                        ' right seven characters, "MM-yyyy", are kept.
                        Dim competencia As String = Right(Format(CDate(row("Emissão")), "dd-MM-yyyy"), 7)
                        Dim rps As Object = row("RPS")
                        Dim detalheNota As Object = row("URL NFS-e")
                        Dim arquivoConteudoCompactado() As Byte = Nothing

                        ' Inside this branch the test always holds, so every row stores the
                        ' compressed reply file.
                        If servico = Enumeradores.Servicos.ConsultarNfsePorRps OrElse
                            servico = Enumeradores.Servicos.ConsultarNfse Then

                            arquivoConteudoCompactado = ZipUtil.CompactarArquivoXML(arquivoResposta)
                        End If

                        UPDATE_RPS(nfse, codigoVerificacao, detalheNota, dataEmissao, competencia, rps, vSERIE, CInt(vNUMEROLOTE), String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, arquivoConteudoCompactado, "")

                        Dim serieNota As String = String.Empty

                        ' When VerificaRPSgeradaOS returns True, an emission event is registered
                        ' with serieNota passed after the RPS number.
                        If VerificaRPSgeradaOS(rps, vSERIE, serieNota) Then
                            RegistraEventoEmissaoNFSeOS(nfse, vSERIE, rps, serieNota)
                        End If
                    Next

                    ' Only this branch passes True as the last argument, and only when at least
                    ' one note was found; a reply with no CompNfse leaves the lot unchanged.
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, True)
                End If
            ElseIf servico = Enumeradores.Servicos.CancelarNfse Then

                If Not dt.Columns.Contains("Numero do Lote") Then : dt.Columns.Add("Numero do Lote", GetType(String)) : End If
                If Not dt.Columns.Contains("Numero do RPS") Then : dt.Columns.Add("Numero do RPS", GetType(String)) : End If
                If Not dt.Columns.Contains("Numero da NFSe") Then : dt.Columns.Add("Numero da NFSe", GetType(String)) : End If
                If Not dt.Columns.Contains("Codigo de cancelamento") Then : dt.Columns.Add("Codigo de cancelamento", GetType(String)) : End If
                If Not dt.Columns.Contains("Data de cancelamento") Then : dt.Columns.Add("Data de cancelamento", GetType(String)) : End If

                dr = dt.NewRow()
                dr("Numero do Lote") = vNUMEROLOTE
                dr("Numero do RPS") = numeroRps
                dr("Numero da NFSe") = retornarCampoXml(ds, "IdentificacaoNfse", 0, "Numero", False)
                dr("Codigo de cancelamento") = retornarCampoXml(ds, "InfPedidoCancelamento", 0, "CodigoCancelamento", False)
                ' CDate parses the time with the current culture, and the result is reformatted as
                ' day/month/year with a 24-hour clock. An empty or unparsable value throws, and
                ' the Catch then returns the table with its columns but no row.
                dr("Data de cancelamento") = CDate(retornarCampoXml(ds, "Confirmacao", 0, "DataHoraCancelamento", False)).ToString("dd/MM/yyyy HH:mm:ss")
                dt.Rows.Add(dr)

                ' The cancellation is recorded with the formatted time, the RPS number passed in
                ' and the NFS-e number from the reply.
                AtualizarRpsCancelado(dr("Data de cancelamento"), numeroRps, dr("Numero da NFSe"), "", "")

            End If

        Catch ex As Exception
            ' Errors are shown but not rethrown; the caller gets whatever rows were added before
            ' the failure.
            MsgBox(GetExceptionInfo(ex, "ProcessarRespostas. Serviço: " & CInt(servico)), MsgBoxStyle.Critical, "Erro")
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Writes a lot status query holding the provider's CNPJ, an optional municipal registration
    ''' and the protocol, and returns its path or an empty string on failure. The file path comes
    ''' from the lot number, the shared series and the shared company code.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(ByVal codigoEmpresa As String, ByVal protocolo As String, ByVal numeroLote As String) As String
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, vCODEMPRESA, "", False)
        Dim xtw As XmlTextWriter = Nothing
        Try
            xtw = New XmlTextWriter(path, System.Text.Encoding.UTF8)

            With xtw

                .WriteStartDocument()
                .WriteStartElement("ConsultarLoteRpsEnvio")
                .WriteAttributeString("xmlns", "http://nfse.abase.com.br/nfse.xsd")
                .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")

                .WriteStartElement("Prestador")
                .WriteStartElement("CpfCnpj")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                .WriteEndElement()
                If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                End If
                .WriteEndElement()
                ' Protocolo sits after Prestador as a direct child of the root.
                .WriteElementString("Protocolo", protocolo)

                .WriteEndElement()
                .Close()
            End With
            xtw = Nothing

        Catch ex As Exception
            If xtw IsNot Nothing Then xtw.Close()
            If Not xtw Is Nothing Then xtw = Nothing
            MsgBox(GetExceptionInfo(ex, "ConsultarLoteRps"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try

        Return path
    End Function
    ''' <summary>
    ''' Writes an NFS-e-by-RPS query for one RPS number and returns the file path, or an empty
    ''' string on failure.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(ByVal codEmpresa As String, ByVal numeroNota As String,
                                              ByVal serie As String, ByVal numeroLote As String) As String
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroNota, 0, serie, codEmpresa, "", False)
        Dim xtw As XmlTextWriter = Nothing

        Try

            xtw = New XmlTextWriter(path, System.Text.Encoding.UTF8)

            With xtw
                .WriteStartDocument()
                .WriteStartElement("ConsultarNfseRpsEnvio")
                .WriteAttributeString("xmlns", "http://nfse.abase.com.br/nfse.xsd")
                .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")

                .WriteStartElement("IdentificacaoRps")     '1 ou N - COLOCAR 1 SOMENTE ENTAO PODE SER EXCLUIDA A TAG
                .WriteElementString("Numero", numeroNota)
                ' Series and type match what MontarXml sends (the fixed "1" and the configured
                ' type), so the query identifies the RPS as it was sent.
                .WriteElementString("Serie", "1")
                .WriteElementString("Tipo", dadosConfigurador.TipoRps)

                .WriteEndElement()

                .WriteStartElement("Prestador")


                .WriteStartElement("CpfCnpj")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                .WriteEndElement()

                ' Unlike the lot and status queries, InscricaoMunicipal is written here even when
                ' it is empty.
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)

                .WriteEndElement()

                .WriteEndElement()
                .Close()
            End With
            xtw = Nothing


        Catch ex As Exception
            If xtw IsNot Nothing Then xtw.Close()
            If Not xtw Is Nothing Then xtw = Nothing
            MsgBox(GetExceptionInfo(ex, "ConsultarNfseRpsEnvio"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try

        Return path
    End Function
    ''' <summary>
    ''' Builds the cancellation request for one NFS-e through the shared PadraoAbrasf 2.00
    ''' generator, passing this service's namespace, and returns its path or an empty string. The
    ''' path is keyed by the NFS-e number instead of a lot.
    ''' </summary>
    Public Shared Function CancelarNfseEnvio(ByVal codEmpresa As String, ByVal numeroNfse As String,
                                        ByVal codigoCancelamento As String) As String

        Dim pathArquivo As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, numeroNfse, False)

        Try
            PadraoAbrasf.GerarXmlCancelamentoNfseV200(pathArquivo, numeroNfse, codigoCancelamento, "http://nfse.abase.com.br/nfse.xsd", Nothing, False)
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "CancelarNfse."), MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return pathArquivo
    End Function

    ''' <summary>
    ''' The provider's own queries of the operation list ("Consultar Contribuinte", "Consultar
    ''' Protocolo", "Testar Assinatura"): sent by TransmitirServicos, which needs no request file for
    ''' them, only the name the reply is saved under; the reply comes back as a table.
    ''' </summary>
    Public Shared Function Consultas(ByVal servico As String) As DataTable
        ' Any text other than the first two names maps to the signature test.
        Dim consulta As Enumeradores.Servicos = If(servico = "Consultar Contribuinte", Enumeradores.Servicos.ConsultarContribuinte,
                                                   If(servico = "Consultar Protocolo", Enumeradores.Servicos.ConsultarProtocolo, Enumeradores.Servicos.TestarAssinatura))
        Dim path As String = RetornaPathPorServico(consulta, False, vNUMEROLOTE, 0, 0, vSERIE, vCODEMPRESA, "", False)
        ' Consultas writes no request to this path, so it serves as the reply's name. The Boolean
        ' that TransmitirServicos returns is passed to RespostaNfse.Registros together with the
        ' path.
        Return RespostaNfse.Registros(path, TransmitirServicos(consulta, path, Nothing))
    End Function

End Class
End Namespace
