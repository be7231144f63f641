' Builds the XML request files for the Curitiba NFS-e web service, sends one of those files to it
' and hands the saved reply to a shared parser. Each builder writes an indented UTF-8 document to
' a path from Util.Funcoes.RetornaPathPorServico and returns that path. On an exception it instead
' shows the error, calls finalizarSqlTransaction and returns an empty string. TransmitirServicos
' loads a file, posts its full text under an operation name chosen from the service value and
' saves the reply under PATH_Respostas with the same file name, for ProcessarRespostas to read.
' Company data, configurator settings and the batch number come from shared state on Util.Funcoes,
' so that state must be loaded before any builder runs.
Namespace Integracoes
Public Class Curitiba

    ''' <summary>
    ''' Returns the path of the batch file holding every note in listaNotas, or an empty string if
    ''' building any file fails. The path comes from the shared batch number, first and last note
    ''' numbers, series and company code.
    ''' </summary>
    Public Shared Function GerarXml(ByVal listaNotas As List(Of Models.NotaDados)) As String
        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False,
                                                                Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, "", False)

        Try
            ' The batch file is written first, so it can already exist on disk even when a later
            ' individual file fails and the method returns an empty string.
            MontarXml(listaNotas, path)
            listaNotas.ForEach(Sub(x)
                                   ' One temporary file per note is named from its RPS number and
                                   ' series, so RPS 125 in series A becomes TempCuritiba125_A.xml
                                   ' in the application folder. It is a single-note batch under
                                   ' the same batch number.
                                   Dim pathIndividual As String = $"{Application.StartupPath}\TempCuritiba{x.NumeroRps}_{x.SerieRps}.xml"
                                   MontarXml(New List(Of Models.NotaDados) From {x}, pathIndividual)
                                   ' The individual XML is stored per RPS through GravarXmlRps
                                   ' before the temporary file is removed, so the delete must stay
                                   ' after this call.
                                   Util.Funcoes.GravarXmlRps(pathIndividual, Util.Funcoes.dadosEmpresa.CodEmpresa, Util.Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   System.IO.File.Delete(pathIndividual)
                               End Sub)

            Return path
        Catch ex As Exception
            ' Any failure here, including one from MontarXml after it closed its writer, ends the
            ' open SQL transaction and is only reported in a message box.
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Writes one EnviarLoteRpsEnvio document to path, with a LoteRps header and one Rps block per
    ''' note in list order. It reads the shared batch number, company and configurator data. It also
    ''' changes the note passed in, turning NaturezaOperacao 4 into 3.
    ''' </summary>
    Private Shared Sub MontarXml(listaNota As List(Of Models.NotaDados), ByVal path As String)
        ' The writer is created outside the Try, so a failure to open the file is thrown straight
        ' to the caller with nothing to close.
        Dim objGravar As New System.Xml.XmlTextWriter(path, System.Text.Encoding.UTF8) ' Cria arquivo
        Try

        ' Define bloco de identação
        objGravar.Formatting = System.Xml.Formatting.Indented

        objGravar.WriteStartDocument()

        objGravar.WriteStartElement("EnviarLoteRpsEnvio", "http://isscuritiba.curitiba.pr.gov.br/iss/nfse.xsd")
        objGravar.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
        objGravar.WriteAttributeString("xsi:schemaLocation", "http://isscuritiba.curitiba.pr.gov.br/iss/nfse.xsd")

        objGravar.WriteStartElement("LoteRps")
        ' The batch Id joins the shared batch number with fixed text, so batch 37 gives Id37LOTE.
        objGravar.WriteAttributeString("Id", $"Id{Util.Funcoes.vNUMEROLOTE}LOTE")

        objGravar.WriteElementString("NumeroLote", Util.Funcoes.vNUMEROLOTE)
        objGravar.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
        objGravar.WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
        ' The count is converted to text, so a list of three notes writes 3. The individual files
        ' written by GerarXml therefore always carry 1.
        objGravar.WriteElementString("QuantidadeRps", listaNota.Count)

        objGravar.WriteStartElement("ListaRps")

        For Each nota As Models.NotaDados In listaNota
            objGravar.WriteStartElement("Rps")
            objGravar.WriteStartElement("InfRps")
            ' The RPS Id joins number and series with no separator, so number 125 in series A
            ' gives Id125A.
            objGravar.WriteAttributeString("Id", $"Id{nota.NumeroRps}{nota.SerieRps}")

            objGravar.WriteStartElement("IdentificacaoRps")
            objGravar.WriteElementString("Numero", nota.NumeroRps)
            objGravar.WriteElementString("Serie", nota.SerieRps)
            objGravar.WriteElementString("Tipo", Util.Funcoes.dadosConfigurador.TipoRps)
            objGravar.WriteEndElement()

            objGravar.WriteElementString("DataEmissao", nota.DataEmissao)

            'NaturezaOperacao:	Valores possíveis: 1 - Tributação no município de Curitiba;2 - Tributação fora do município de Curitiba;3 – Isenção; 4 – Imune	Obrigatório	Elemento, 1 ocorrência por nota	C(1)
            If (nota.ClienteNaturezaOperacao = "4") Then nota.ClienteNaturezaOperacao = "3"
            objGravar.WriteElementString("NaturezaOperacao", nota.ClienteNaturezaOperacao)

            'Alíquota = 0,00 , Simples Nacional partir de 01/01/2018 e situação cadastral OK, Neste caso OptanteSimplesNacional = 1 e RegimeEspecialTributacao = 6.
            'Nos casos de não optante pelo simples nacional informar RegimeEspecialTributacao = 1
            If Util.Funcoes.dadosEmpresa.OptanteSimples AndAlso Util.Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then
                objGravar.WriteElementString("RegimeEspecialTributacao", Util.Funcoes.dadosConfigurador.RegimeTributacao)
            End If

            ' The Simples flag maps true to 1 and false to 2, the same 1/2 coding used for
            ' IncentivadorCultural and IssRetido.
            objGravar.WriteElementString("OptanteSimplesNacional", If(Util.Funcoes.dadosEmpresa.OptanteSimples, "1", "2"))

            'IncentivadorCultural:  Se IncentivadorCultural = 1, exige-se Cliente.CPF	Obrigatório	Elemento, 1 ocorrência por nota	C(1)
            objGravar.WriteElementString("IncentivadorCultural", If(Util.Funcoes.dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

            'Status:    1 – normal , 2 - cancelada	Obrigatório	Elemento, 1 ocorrência por nota	C(1)
            objGravar.WriteElementString("Status", nota.Status)

            objGravar.WriteStartElement("Servico")
            objGravar.WriteStartElement("Valores")
            ' Invariant culture with F2 always gives a dot and two decimals whatever the machine
            ' locale, so 1234.5 is written as 1234.50.
            objGravar.WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture))
            objGravar.WriteElementString("ValorDeducoes", "0.00")
            'Se Situação do cliente = Retém e Valor do imposto estiver preenchido será enviado no current ValorPis, ValorCofins, ValorCsll, ValorInss e ValorIr
            objGravar.WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS, 0D).ToString("F2", Globalization.CultureInfo.InvariantCulture))
            objGravar.WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS, 0D).ToString("F2", Globalization.CultureInfo.InvariantCulture))
            objGravar.WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS, 0D).ToString("F2", Globalization.CultureInfo.InvariantCulture))
            'ValorIR
            objGravar.WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR, 0D).ToString("F2", Globalization.CultureInfo.InvariantCulture))
            objGravar.WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL, 0D).ToString("F2", Globalization.CultureInfo.InvariantCulture))

            objGravar.WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))

            'ValorIss: só enviar quando Cliente.Situação = 2(Reter) -> Só enviar na tag ValorIssRentido, como não tem tag de valor, Só descontar.
            'A Tag valorIss sempre vai preenchida, quando vai ValorIssRetido só demonstra que o valor foi descontado
            objGravar.WriteElementString("ValorIss", nota.ValorISS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
            ' ValorIss is always the computed ISS. ValorIssRetido repeats it only when DeduzISS is
            ' true, otherwise 0.00, so ISS 25.00 not withheld is sent as ValorIss 25.00 and
            ' ValorIssRetido 0.00.
            objGravar.WriteElementString("ValorIssRetido", If(nota.DeduzISS, nota.ValorISS, 0D).ToString("F2", Globalization.CultureInfo.InvariantCulture))

            'Enviar o valor de nota com campo “OutrasRetencoes”,porém será descontado e será também lançado a informação na tag “Discriminacao”
            '“(-) Desconto de nota anterior RPS 12583”
            objGravar.WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", Globalization.CultureInfo.InvariantCulture))

            objGravar.WriteElementString("BaseCalculo", nota.BaseISS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
            ' The rate uses four decimals, so an AliquotaISS of 0.05 is written as 0.0500.
            objGravar.WriteElementString("Aliquota", nota.AliquotaISS.ToString("F4", Globalization.CultureInfo.InvariantCulture))

            ' The net value is taken as already computed on the note and is not checked against
            ' the values written above.
            objGravar.WriteElementString("ValorLiquidoNfse", nota.ValorLiquido.ToString("F2", Globalization.CultureInfo.InvariantCulture))

            objGravar.WriteElementString("DescontoIncondicionado", "0.00")
            objGravar.WriteElementString("DescontoCondicionado", "0.00")
            objGravar.WriteEndElement()

            objGravar.WriteElementString("ItemListaServico", nota.ItemListaServico)

            ' CNAE and municipal tax code are optional and left out when blank or whitespace.
            If (Not String.IsNullOrWhiteSpace(nota.CodigoCnae)) Then objGravar.WriteElementString("CodigoCnae", nota.CodigoCnae)
            If (Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio)) Then objGravar.WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)
            ' The description text comes from RetornaTextoNota with all three flags true, and the
            ' XML writer escapes any special characters in it.
            objGravar.WriteElementString("Discriminacao", Util.Funcoes.RetornaTextoNota(nota, True, True, True))

            'Se IbgePrestacaoServico for preenchido devemos sobreescrever o IbgeNotaFiscal
            If (Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico)) Then
                objGravar.WriteElementString("CodigoMunicipio", nota.IbgePrestacaoServico)

            ElseIf nota.ClienteNaturezaOperacao = "2" Then
                objGravar.WriteElementString("CodigoMunicipio", nota.IbgeClienteDadosGerais)

            Else
                objGravar.WriteElementString("CodigoMunicipio", Util.Funcoes.dadosEmpresa.IBGE)

            End If
            objGravar.WriteEndElement()

            objGravar.WriteStartElement("Prestador")
            objGravar.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
            ' The provider's municipal registration is optional here and in every query and
            ' cancellation builder below.
            If (Not String.IsNullOrWhiteSpace(Util.Funcoes.dadosEmpresa.IM)) Then objGravar.WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
            objGravar.WriteEndElement()

            objGravar.WriteStartElement("Tomador")
            objGravar.WriteStartElement("IdentificacaoTomador")

            objGravar.WriteStartElement("CpfCnpj")
            ' CnpjCpf carries a text prefix marking the document type, so Cpf12345678901 becomes a
            ' Cpf element with 12345678901. The Cpf check runs first, and a value with neither
            ' prefix leaves CpfCnpj empty.
            If nota.CnpjCpf.Contains("Cpf") Then
                objGravar.WriteElementString("Cpf", nota.CnpjCpf.Replace("Cpf", String.Empty))
            ElseIf nota.CnpjCpf.Contains("Cnpj") Then
                objGravar.WriteElementString("Cnpj", nota.CnpjCpf.Replace("Cnpj", String.Empty))
            End If
            objGravar.WriteEndElement()

            If (Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal)) Then objGravar.WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
            objGravar.WriteEndElement()

            objGravar.WriteElementString("RazaoSocial", nota.ClienteRazao)

            objGravar.WriteStartElement("Endereco")
            objGravar.WriteElementString("Endereco", nota.Endereco)

            ' The street number is omitted only when the configurator says NaoEnviar. Any other
            ' setting sends nota.EnderecoNumero as it is.
            If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                objGravar.WriteElementString("Numero", nota.EnderecoNumero)
            End If

            If (Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco)) Then objGravar.WriteElementString("Complemento", nota.ComplementoEndereco)
            objGravar.WriteElementString("Bairro", nota.Bairro)

            ' The client address always uses IbgeNotaFiscal, even when the service block above
            ' took a different municipality code.
            objGravar.WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)

            objGravar.WriteElementString("Uf", nota.Estado)
            objGravar.WriteElementString("Cep", nota.Cep)

            objGravar.WriteEndElement()

            ' Contato is opened only if at least one of phone or e-mail is filled, which keeps an
            ' empty Contato element out of the file.
            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                objGravar.WriteStartElement("Contato")
                If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then objGravar.WriteElementString("Telefone", nota.ClienteTelefone)
                If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then objGravar.WriteElementString("Email", nota.ClienteEmailNotaDigital)
                objGravar.WriteEndElement()
            End If

            objGravar.WriteEndElement() 'TOMADOR
            objGravar.WriteEndElement() 'InfRps
            objGravar.WriteEndElement() 'RPS
        Next

        objGravar.WriteEndElement() 'ListaRPS
        objGravar.WriteEndElement() 'LoteRps

        ' This closes the root EnviarLoteRpsEnvio element. WriteFullEndElement writes an explicit
        ' end tag instead of a self-closing one.
        objGravar.WriteFullEndElement() 'Final do arquivo

        Finally
            ' Closing in Finally releases the file even when writing fails, so GerarXml can still
            ' delete or overwrite files after an exception.
            objGravar.Close()
        End Try
        objGravar = Nothing
    End Sub

    ''' <summary>
    ''' Writes the batch-status query for a protocol and returns its path, or an empty string on
    ''' failure. numLote and codEmpresa only decide the file path and are not written into the XML.
    ''' </summary>
    Public Shared Function ConsultarSituacaoLoteRps(codEmpresa As String, protocolo As String, numLote As String, Optional verifyRpsExists As Boolean = False) As String
        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarSituacao, False, numLote, 0, 0, Util.Funcoes.vSERIE, codEmpresa, "", False)
        Dim objGravar As System.Xml.XmlTextWriter = Nothing

        Try
            ' From here on each builder creates its writer inside the Try, so the Catch checks for
            ' Nothing before closing it.
            objGravar = New System.Xml.XmlTextWriter(path, System.Text.Encoding.UTF8) ' Cria arquivo

            ' Define bloco de identação
            objGravar.Formatting = System.Xml.Formatting.Indented

            objGravar.WriteStartDocument()

            objGravar.WriteStartElement("ConsultarSituacaoLoteRpsEnvio", "http://isscuritiba.curitiba.pr.gov.br/iss/nfse.xsd")

            objGravar.WriteStartElement("Prestador")
            objGravar.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
            If (Not String.IsNullOrWhiteSpace(Util.Funcoes.dadosEmpresa.IM)) Then objGravar.WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
            objGravar.WriteEndElement()

            ' The protocol is written exactly as given, with no trim or check for blank values.
            objGravar.WriteElementString("Protocolo", protocolo)

            objGravar.WriteEndElement()

            objGravar.Close()
            objGravar = Nothing

            Return path
        Catch ex As Exception
            ' The writer is closed before the message box so the half-written file is not left
            ' locked while the user reads the error.
            If objGravar IsNot Nothing Then objGravar.Close()
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarSituacaoLoteRps"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Same request shape as the status query, a provider block plus protocol, but with the
    ''' ConsultarLoteRpsEnvio root and an Integer company code passed on to the path helper.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(codEmpresa As Integer, protocolo As String, numLote As String) As String
        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numLote, 0, 0, Util.Funcoes.vSERIE, codEmpresa, "", False)
        Dim objGravar As System.Xml.XmlTextWriter = Nothing

        Try
            objGravar = New System.Xml.XmlTextWriter(path, System.Text.Encoding.UTF8) ' Cria arquivo

            ' Define bloco de identação
            objGravar.Formatting = System.Xml.Formatting.Indented

            objGravar.WriteStartDocument()

            objGravar.WriteStartElement("ConsultarLoteRpsEnvio", "http://isscuritiba.curitiba.pr.gov.br/iss/nfse.xsd")

            objGravar.WriteStartElement("Prestador")
            objGravar.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
            If (Not String.IsNullOrWhiteSpace(Util.Funcoes.dadosEmpresa.IM)) Then objGravar.WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
            objGravar.WriteEndElement()

            objGravar.WriteElementString("Protocolo", protocolo)

            objGravar.WriteEndElement()

            objGravar.Close()
            objGravar = Nothing

            Return path
        Catch ex As Exception
            If objGravar IsNot Nothing Then objGravar.Close()
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarLoteRps"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds the query for one note by its RPS identification. numeroNota is sent as the RPS
    ''' number and also keys the file path together with the batch and series.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(codEmpresa As String, numeroNota As String, serie As String, numLote As String) As String
        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numLote, numeroNota, 0, serie, codEmpresa, "", False)
        Dim objGravar As System.Xml.XmlTextWriter = Nothing

        Try
            objGravar = New System.Xml.XmlTextWriter(path, System.Text.Encoding.UTF8) ' Cria arquivo

            ' Define bloco de identação
            objGravar.Formatting = System.Xml.Formatting.Indented

            objGravar.WriteStartDocument()

            objGravar.WriteStartElement("ConsultarNfseRpsEnvio", "http://isscuritiba.curitiba.pr.gov.br/iss/nfse.xsd")

            objGravar.WriteStartElement("IdentificacaoRps")
            objGravar.WriteElementString("Numero", numeroNota)
            objGravar.WriteElementString("Serie", serie)
            ' The RPS type comes from the configurator, the same value MontarXml wrote, so the
            ' query matches how the RPS was sent.
            objGravar.WriteElementString("Tipo", Util.Funcoes.dadosConfigurador.TipoRps)
            objGravar.WriteEndElement()

            objGravar.WriteStartElement("Prestador")
            objGravar.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
            If (Not String.IsNullOrWhiteSpace(Util.Funcoes.dadosEmpresa.IM)) Then objGravar.WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
            objGravar.WriteEndElement()

            objGravar.Close()
            objGravar = Nothing

            Return path
        Catch ex As Exception
            If objGravar IsNot Nothing Then objGravar.Close()
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarNfsePorRps"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds a cancellation request for an issued note number with a reason code. The path is
    ''' keyed by company and note number only, with zeros and an empty series for the batch fields.
    ''' </summary>
    Public Shared Function CancelarNfse(ByVal numeroNota As String, ByVal codEmpresa As String, ByVal codMotivoCancelamento As String) As String
        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, numeroNota, False)
        Dim objGravar As System.Xml.XmlTextWriter = Nothing

        Try
            objGravar = New System.Xml.XmlTextWriter(path, System.Text.Encoding.UTF8)

            ' Define bloco de identação
            objGravar.Formatting = System.Xml.Formatting.Indented

            objGravar.WriteStartDocument()

            objGravar.WriteStartElement("CancelarNfseEnvio", "http://isscuritiba.curitiba.pr.gov.br/iss/nfse.xsd")

            objGravar.WriteStartElement("Pedido")
            objGravar.WriteStartElement("InfPedidoCancelamento")

            objGravar.WriteStartElement("IdentificacaoNfse")
            objGravar.WriteElementString("Numero", numeroNota)
            objGravar.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
            If (Not String.IsNullOrWhiteSpace(Util.Funcoes.dadosEmpresa.IM)) Then objGravar.WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
            ' In production the company's IBGE code is sent. Outside production the literal 999 is
            ' written in its place.
            objGravar.WriteElementString("CodigoMunicipio", If(Util.Funcoes.dadosConfigurador.AmbienteProducao, Util.Funcoes.dadosEmpresa.IBGE, "999"))
            objGravar.WriteEndElement()

            ' The reason code is trimmed, so " 1 " is sent as 1.
            objGravar.WriteElementString("CodigoCancelamento", codMotivoCancelamento.Trim)

            objGravar.WriteEndElement()
            objGravar.WriteEndElement()

            objGravar.WriteEndElement()

            objGravar.Close()
            objGravar = Nothing

            Return path
        Catch ex As Exception
            If objGravar IsNot Nothing Then objGravar.Close()
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Posts a file's XML to the web service and saves the reply under PATH_Respostas with the same
    ''' file name. Returns True when a reply was saved or handed to GravarRetornoWsXmlPadrao, and
    ''' False otherwise.
    ''' </summary>
    Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal pathArquivoAssinado As String,
                                              Optional ByVal certificado As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing) As Boolean

        Dim resposta As String = String.Empty

        ' The reply file mirrors the request file name, so ProcessarRespostas can be given this
        ' path for the same request.
        Dim arquivoResposta As String = (Util.Funcoes.PATH_Respostas & IO.Path.GetFileName(pathArquivoAssinado))

        Try
            Dim xmlAssinado As New Xml.XmlDocument
            ' Loading the file first also rejects unreadable XML before any network call, through
            ' the Catch with an empty resposta.
            xmlAssinado.Load(pathArquivoAssinado)

            ' A call is made only when AmbienteProducao is true. Otherwise resposta stays empty
            ' and the no-response message below is shown.
            If Util.Funcoes.dadosConfigurador.AmbienteProducao Then
                Dim ws As New CURITIBA_P.WSNFSeV1001
                ws.Url = Util.Funcoes.dadosConfigurador.UrlWebService
                ws.ClientCertificates.Add(certificado)
                ws.Timeout = Util.Funcoes.dadosConfigurador.Timeout
                Util.Funcoes.ConfigurarPROXY(ws)
                ' Each service value maps to one operation name on the same RecepcionarXml method.
                ' A service value not listed leaves resposta empty.
                Select Case servico
                    Case Enumeradores.Servicos.EnviarLoteRps : resposta = ws.RecepcionarXml("RecepcionarLoteRps", xmlAssinado.OuterXml)
                    Case Enumeradores.Servicos.ConsultarSituacao : resposta = ws.RecepcionarXml("ConsultarSituacaoLoteRps", xmlAssinado.OuterXml)
                    Case Enumeradores.Servicos.ConsultarLoteRps : resposta = ws.RecepcionarXml("ConsultarLoteRps", xmlAssinado.OuterXml)
                    Case Enumeradores.Servicos.ConsultarNfsePorRps : resposta = ws.RecepcionarXml("ConsultarNfsePorRps", xmlAssinado.OuterXml)
                    Case Enumeradores.Servicos.ConsultarNfse : resposta = ws.RecepcionarXml("ConsultarNfse", xmlAssinado.OuterXml)
                    Case Enumeradores.Servicos.CancelarNfse : resposta = ws.RecepcionarXml("CancelarNfse", xmlAssinado.OuterXml)
                End Select

            End If

            ' An empty or whitespace reply is reported as a connection problem and the method
            ' falls through to return False.
            If String.IsNullOrWhiteSpace(resposta) Then
                MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbNewLine &
                       "- Bloqueio por Proxy ou FireWall;" & vbNewLine &
                       "- Problemas com a Conexão;" & vbNewLine &
                       "- Problemas com o WebService;", MsgBoxStyle.Information, "Atenção")
            Else
                ' The same XmlDocument is reused to parse the reply. If the reply is not
                ' well-formed XML, LoadXml throws and the Catch takes over with resposta already
                ' filled.
                xmlAssinado.LoadXml(resposta)
                xmlAssinado.Save(arquivoResposta)
                Return True
            End If
        Catch ex As Exception
            ' A reply that arrived but could not be parsed or saved is still recorded through
            ' GravarRetornoWsXmlPadrao, using the MensagemRetorno, Mensagem and
            ' ListaMensagemRetorno tag names, and counts as success.
            If (Not String.IsNullOrWhiteSpace(resposta)) Then
                Util.Funcoes.GravarRetornoWsXmlPadrao(servico, resposta, arquivoResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            Else
                Util.Funcoes.finalizarSqlTransaction()
                MsgBox(Util.Funcoes.GetExceptionInfo(ex, "TransmitirServicos"), MsgBoxStyle.Information, "Atenção")
            End If
        End Try
        ' Reached after an empty reply or a failure before any reply, such as a load or connection
        ' error.
        Return False
    End Function

    Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos, ByVal arquivoResposta As String,
                                               Optional ByVal numeroRps As String = "",
                                               Optional ByVal serieRps As String = "",
                                               Optional ByVal numeroNfSe As String = "") As DataTable

        ' All reply parsing is delegated to the shared ProcessarRespostaCompleta, with this
        ' integration's fixed False, False and Nothing arguments.
        Return Util.Funcoes.ProcessarRespostaCompleta(servico, arquivoResposta, numeroRps, serieRps, numeroNfSe, False, False, Nothing)

    End Function

End Class
End Namespace
