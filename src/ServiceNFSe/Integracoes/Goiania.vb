' Builds the Goiânia NFS-e request XML, sends signed files to the municipal web service, and turns
' the saved reply into a DataTable while updating the lot and RPS rows in SQL Server. GerarXml
' writes the lot file through MontarXml, then writes one temporary file per note for GravarXmlRps
' to store. ConsultarNfsePorRps writes the query request. TransmitirServicos saves the reply under
' PATH_Respostas with the signed file's name, and ProcessarRespostas then reads that file. State
' is shared through module-level values such as dadosConfigurador, dadosEmpresa, vNUMEROLOTE,
' vSERIE and vCODEMPRESA, so these must be set before any call.
Imports System.IO
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports System.Data.SqlClient

Namespace Integracoes
Public Class Goiania

#Region "Gerar Xml"

    ''' <summary>
    ''' Writes a GerarNfseEnvio document for lista(0) only, so callers pass a one-item list when
    ''' each note needs its own file. An empty list makes lista(0) throw inside the Try, which ends
    ''' in a message box and False. It also rewrites nota.DiscriminacaoServico on the caller's
    ''' object.
    ''' </summary>
    Private Shared Function MontarXml(lista As List(Of NotaDados), path As String) As Boolean
        ' The writer is created before the Try, so a path that cannot be opened throws to the
        ' caller instead of returning False.
        Dim writer As XmlTextWriter = New XmlTextWriter(path, System.Text.Encoding.UTF8)
        writer.Formatting = Formatting.Indented

        Try
            writer.WriteStartDocument()
            writer.WriteStartElement("GerarNfseEnvio", "http://nfse.goiania.go.gov.br/xsd/nfse_gyn_v02.xsd")
            ' This outer Rps wraps InfDeclaracaoPrestacaoServico, which holds a second, inner Rps.
            ' The four WriteEndElement calls at the end close Tomador,
            ' InfDeclaracaoPrestacaoServico, this Rps and the root, in that order.
            writer.WriteStartElement("Rps")

            Dim nota As NotaDados = lista(0)

            With writer
                .WriteStartElement("InfDeclaracaoPrestacaoServico")

                .WriteStartElement("Rps")

                .WriteStartElement("IdentificacaoRps")
                .WriteElementString("Numero", nota.NumeroRps)
                .WriteElementString("Serie", nota.SerieRps)
                .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                .WriteEndElement()

                .WriteElementString("DataEmissao", nota.DataEmissao)
                .WriteElementString("Status", nota.Status)

                ' The substituted-RPS block is written only when a replaced RPS number is present,
                ' and it reuses the configured TipoRps.
                If Not String.IsNullOrEmpty(nota.rpsSubstituido) Then
                    .WriteStartElement("RpsSubstituido")
                    .WriteElementString("Numero", nota.rpsSubstituido)
                    .WriteElementString("Serie", nota.rpsSerieSubstituido)
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement()
                End If

                ' Closes the inner Rps before Servico starts, because Servico is its sibling.
                .WriteEndElement()

                .WriteStartElement("Servico")

                .WriteStartElement("Valores")
                ' InvariantCulture with F2 always uses a dot separator, for example 1234.5 becomes
                ' "1234.50".
                .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                ' Each withholding amount is sent only when its Deduz flag is set. Otherwise the
                ' literal "0.00" is written, whatever amount the note holds.
                .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))

                If (dadosEmpresa.OptanteSimples) OrElse (dadosConfigurador.EnviarAliquotaISSGeracaoLote) Then
                    ' AliquotaISS is held as a fraction. With a comma culture, 0.05 becomes 5, is
                    ' formatted as "5,00" and then becomes "5.00". The element appears only for
                    ' Simples companies or when the configuration asks for it.
                    .WriteElementString("Aliquota", Format(nota.AliquotaISS * 100, "0.00").Replace(",", "."))
                End If
                .WriteElementString("DescontoIncondicionado", "0.00")
                .WriteEndElement()


                .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)

                ' With SeparaServicos the existing description is thrown away and rebuilt from the
                ' note's items.
                If dadosConfigurador.SeparaServicos Then
                    If nota.Operacao.Contains("OS") Then
                        nota.DiscriminacaoServico = ""

                        Dim itemOS As New ItemOS

                        'LÓGICA NOVA PARA RODAR PELAS OS FILHAS DO CUPOM/ORÇAMENTO (ITENSOS)
                        For i As Integer = 0 To nota.ListaItensOS.Count - 1
                            itemOS = nota.ListaItensOS(i)
                            ' "\s\n" is a literal four-character marker here, because Visual Basic
                            ' strings have no backslash escapes. Each OS item adds, for example,
                            ' "Troca - R$: 12,50" plus that marker. Format uses the current
                            ' culture.
                            nota.DiscriminacaoServico += itemOS.Descricao & " - R$: " & Format(itemOS.ValorTotal, "0.00") & "\s\n"
                        Next

                    ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                        nota.DiscriminacaoServico = ""

                        Dim itemAdicional As New ItemServicosAdicionais

                        For i As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                            itemAdicional = nota.ListaItensServicosAdicionais(i)

                            ' Count - 1 = 0 means the list has exactly one item. That single item
                            ' is written without its price, while lists of two or more show each
                            ' unit price.
                            If nota.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                nota.DiscriminacaoServico += itemAdicional.Descricao & "\s\n"
                            Else
                                nota.DiscriminacaoServico += itemAdicional.Descricao & " - R$: " & Format(itemAdicional.ValorUnitario, "0.00") & "\s\n"
                            End If
                        Next
                    End If
                End If

                ' With SeparaServicos the text already ends in a marker, so no extra separator is
                ' added. Otherwise a marker goes in front of the due date.
                If dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then
                    If dadosConfigurador.SeparaServicos Then
                        nota.DiscriminacaoServico += "VENCIMENTO: " & nota.DataVencimento
                    Else
                        nota.DiscriminacaoServico += "\s\nVENCIMENTO: " & nota.DataVencimento
                    End If
                End If

                ' Removes one trailing marker, which is four characters long. For example, "A -
                ' R$: 10,00\s\n" becomes "A - R$: 10,00". Mid is 1-based, so it keeps Length - 4
                ' characters from the start.
                nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith("\s\n"), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 4), nota.DiscriminacaoServico)

                If dadosConfigurador.EnviarTextoDadosRPS Then
                    ' Added after the trim, so this reference keeps its leading marker. For
                    ' example, NumeroRps "123" is padded to "0000000123". The "para fins de
                    ' retencoes" text appears only when ISS is withheld.
                    nota.DiscriminacaoServico += String.Format("\s\nRef. RPS: {0} - ISSRetido: {1} -  AliquotaISS: {2}% {3} -  ValorISS: R$ {4}",
                                                               nota.NumeroRps.PadLeft(10, "0"),
                                                               If(nota.DeduzISS, "SIM", "NAO"),
                                                               (nota.AliquotaISS * 100).ToString("F2", Util.Funcoes.CultureInfoBr),
                                                               If(nota.DeduzISS, "para fins de retencoes ", String.Empty),
                                                               nota.ValorISS.ToString("F2", Util.Funcoes.CultureInfoBr))
                End If

                ' Special characters, tabs and square brackets are removed first, and then Left
                ' cuts the result to at most 1920 characters.
                .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(nota.DiscriminacaoServico).Replace(vbTab, "").Replace("[", "").Replace("]", ""), 1920))
                'É preciso usar o código do município de prestação, não o do cliente
                Dim cidadePJ As String = If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), Models.Municipio.ObtemCodigoGOIANIA(nota.IbgePrestacaoServico), String.Empty)
                ' Falls back to the client's IBGE code when the Goiânia conversion gives nothing.
                ' The result is padded with zeros to seven characters.
                .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(cidadePJ), cidadePJ, nota.IbgeClienteDadosGerais).PadLeft(7, "0"))

                .WriteEndElement()

                .WriteStartElement("Prestador")

                .WriteStartElement("CpfCnpj")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                .WriteEndElement()

                ' InscricaoMunicipal is left out when the company has none.
                If dadosEmpresa.IM <> String.Empty Then
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                End If

                .WriteEndElement()

                .WriteStartElement("Tomador")

                .WriteStartElement("IdentificacaoTomador")
                .WriteStartElement("CpfCnpj")

                ' CnpjCpf carries its type as a text tag. For example, "Cpf12345678901" gives a
                ' Cpf element holding 12345678901, and any value without "Cpf" is written as Cnpj.
                .WriteElementString(If(nota.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))

                .WriteEndElement()

                If nota.ClienteInscricaoMunicipal <> String.Empty Then
                    .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                End If

                .WriteEndElement()

                .WriteElementString("RazaoSocial", nota.ClienteRazao)

                .WriteStartElement("Endereco")
                .WriteElementString("Endereco", nota.Endereco)

                ' The number element is skipped only for the NaoEnviar setting. Any other setting
                ' sends nota.EnderecoNumero as it is.
                If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    .WriteElementString("Numero", nota.EnderecoNumero)
                End If

                If nota.ComplementoEndereco <> String.Empty Then
                    .WriteElementString("Complemento", nota.ComplementoEndereco)
                End If

                .WriteElementString("Bairro", nota.Bairro)
                ' The client address uses IbgeNotaFiscal, which differs from the service
                ' CodigoMunicipio written above.
                .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal.PadLeft(7, "0"))
                .WriteElementString("Uf", nota.Estado)
                .WriteElementString("Cep", nota.Cep)
                .WriteEndElement()

                ' Contato is written only when a phone or an e-mail exists, and each child element
                ' only when its own value is non-empty.
                If (nota.ClienteTelefone <> String.Empty) Or (nota.ClienteEmailNotaDigital <> String.Empty) Then
                    .WriteStartElement("Contato")
                    If nota.ClienteTelefone <> String.Empty Then
                        .WriteElementString("Telefone", nota.ClienteTelefone)
                    End If
                    If nota.ClienteEmailNotaDigital <> String.Empty Then
                        .WriteElementString("Email", nota.ClienteEmailNotaDigital)
                    End If
                    .WriteEndElement()
                End If

                .WriteEndElement() ' FIM TOMADOR
                .WriteEndElement() ' Finaliza InfDeclaracaoPrestacaoServico
                .WriteEndElement() ' Finaliza Rps
                .WriteEndElement() ' Finaliza GerarNfseEnvio
            End With

            writer.Close()
        Catch ex As Exception
            ' On failure the partly written file is closed and the shared SQL transaction helper
            ' is called. False then tells GerarXml to stop.
            If writer IsNot Nothing Then writer.Close()

            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try

        Return True
    End Function

#End Region

#Region "Gerar Xml"

    ''' <summary>
    ''' Returns the lot file path, or String.Empty on failure. The lot file holds only the first
    ''' note. Each note is then rebuilt into its own temporary file, stored with GravarXmlRps and
    ''' deleted. Notes stored before a failure stay stored.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
        ' The file name comes from the global lot number, the note range, the series and the
        ' company.
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, vNOTAf, Util.Funcoes.vSERIE, vCODEMPRESA, "", False)

        Try
            If File.Exists(path) Then File.Delete(path)

            ' MontarXml appends to the first note's description, so that text is restored before
            ' the per-note pass writes it again.
            Dim discriminacaoOriginal As String = If(listaNotas.Count > 0, listaNotas(0).DiscriminacaoServico, String.Empty)
            ' ForEach cannot break out of the loop, so this captured flag makes the remaining
            ' iterations return at once after the first failure.
            Dim falhaNota As Boolean = False

            If Not MontarXml(listaNotas, path) Then
                Return String.Empty
            End If

            listaNotas(0).DiscriminacaoServico = discriminacaoOriginal

            listaNotas.ForEach(
            Sub(x)
                Dim pathRps As String

                If falhaNota Then Return
                ' For example, RPS "15" with series "A" gives TempGoiania15_A.xml in the startup
                ' folder. Each file is deleted as soon as it has been stored.
                pathRps = String.Format("{0}\TempGoiania{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                If Not MontarXml(New List(Of NotaDados) From {x}, pathRps) Then
                    falhaNota = True
                    Return
                End If
                ' GravarXmlRps must finish with the file before this call returns, because the
                ' next line deletes it.
                GravarXmlRps(pathRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                File.Delete(pathRps)
            End Sub)

            ' A failure on any single note returns String.Empty even though the lot file is still
            ' on disk.
            If falhaNota Then Return String.Empty
        Catch ex As Exception
            ' Any exception also clears the returned path, so callers only need to check for an
            ' empty string.
            path = String.Empty
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return path
    End Function

#End Region

#Region "Consultar Nfse por RPS"

    ''' <summary>
    ''' Writes a ConsultarNfseRpsEnvio request that identifies one RPS and the provider, and returns
    ''' its path, or String.Empty when writing fails. The 0 passed here is the final-note argument
    ''' of the path builder.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(codigoEmpresa As Integer, numeroLote As String,
                                           numeroNota As String, serie As String) As String
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroNota, 0, serie, codigoEmpresa, "", False)

        Try
            Dim writer As XmlTextWriter = New XmlTextWriter(path, System.Text.Encoding.UTF8) With {.Formatting = Formatting.Indented}

            writer.WriteStartDocument()
            ' Uses the same XSD namespace as the generation request.
            writer.WriteStartElement("ConsultarNfseRpsEnvio", "http://nfse.goiania.go.gov.br/xsd/nfse_gyn_v02.xsd")
            writer.WriteStartElement("IdentificacaoRps")
            writer.WriteElementString("Numero", numeroNota)
            writer.WriteElementString("Serie", serie)
            writer.WriteElementString("Tipo", dadosConfigurador.TipoRps)
            writer.WriteEndElement()

            writer.WriteStartElement("Prestador")

            writer.WriteStartElement("CpfCnpj")
            writer.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
            writer.WriteEndElement()

            If dadosEmpresa.IM <> String.Empty Then
                writer.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
            End If

            ' Closes Prestador. The root element is left for writer.Close to end.
            writer.WriteEndElement()

            writer.Close()
            writer = Nothing
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return path
    End Function

#End Region

#Region "Transmitir RPS"


    ''' <summary>
    ''' Loads the signed file and sends it to GerarNfse or ConsultarNfseRps, depending on servico,
    ''' then saves the reply. Any other servico leaves the reply empty, which ends in the
    ''' no-response message and False.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
        Dim urlWS As String = dadosConfigurador.UrlWebService
        Dim xmlRetorno As String = String.Empty
        Dim nomeArquivoAssinado As String = Path.GetFileName(pathArquivoAssinado)
        ' The folder and the file name are joined directly, so PATH_Respostas must already end
        ' with a path separator.
        Dim pathArquivoResposta As String = Util.Funcoes.PATH_Respostas & nomeArquivoAssinado
        Dim wsGoiania As Global.ServiceNFSe.GOIANIA.NFSe = Nothing

        Try
            wsGoiania = New Global.ServiceNFSe.GOIANIA.NFSe
            wsGoiania.Url = urlWS
            wsGoiania.Timeout = dadosConfigurador.Timeout

            ' Lets the form repaint before the blocking web service call.
            Application.DoEvents()
            ConfigurarPROXY(wsGoiania)

            ' The certificate goes with the request as the client certificate for the HTTPS
            ' connection.
            wsGoiania.ClientCertificates.Add(certificado) ' Passa o certificado para o objeto

            Dim doc As New XmlDocument()
            doc.Load(pathArquivoAssinado)

            Select Case servico
                Case Enumeradores.Servicos.GerarNfse
                    xmlRetorno = wsGoiania.GerarNfse(doc.OuterXml)
                Case Enumeradores.Servicos.ConsultarNfsePorRps
                    xmlRetorno = wsGoiania.ConsultarNfseRps(doc.OuterXml)
            End Select

            If wsGoiania IsNot Nothing Then wsGoiania = Nothing

            ' An empty or blank reply is treated as no response: possible causes are listed and
            ' False is returned.
            If String.IsNullOrWhiteSpace(xmlRetorno) Then
                MsgBox("Não Houve Resposta do WebService, Possíveis Problemas:" & vbNewLine &
                       "- Nome da Cidade da Empresa incorreta;" & vbNewLine &
                       "- Bloqueio por Proxy ou FireWall ;" & vbNewLine &
                       "- Problemas com a Conexão da Internet;" & vbNewLine &
                       "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")

                Return False
            End If

            Dim docResposta As New XmlDocument()
            ' If the reply is not well-formed XML, LoadXml throws. The Catch then still has
            ' xmlRetorno and stores it through GravarRetornoWsXmlPadrao.
            docResposta.LoadXml(xmlRetorno)

            docResposta.Save(pathArquivoResposta)

            Return True
        Catch ex As Exception
            If wsGoiania IsNot Nothing Then wsGoiania = Nothing
            ' A reply that was received but not saved normally is written using the standard
            ' message tags, and the call still counts as success.
            If Not String.IsNullOrWhiteSpace(xmlRetorno) Then
                GravarRetornoWsXmlPadrao(servico, xmlRetorno, pathArquivoResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            End If

            ' Only a failure with no reply at all returns False. The message includes the numeric
            ' service code.
            MsgBox(GetExceptionInfo(ex, "TransmitirServiços. Serviço: " & CInt(servico)), MsgBoxStyle.Critical, "Erro")
            Return False
        End Try
    End Function

#End Region

#Region "Processar Respostas"

    ''' <summary>
    ''' Reads a saved reply and returns a table for display. An error list with no InfNfse gives one
    ''' error row per MensagemRetorno and marks the lot as failed. InfNfse gives one row for the
    ''' first note and updates the lot, the RPS, any OS link and any substitution, then sends the
    ''' e-mail. A reply with neither, or a reply that throws, returns whatever rows were built so
    ''' far.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRpsSubstituir As String = "", Optional serieRpsSubstituir As String = "", Optional numeroNfseSubstituir As String = "", Optional nfseSubstituida As String = "") As DataTable
        'Declara váriaves
        Dim dtResposta As New DataTable()
        Dim dsLote As New DataSet()
        Dim drLote As DataRow = Nothing
        Dim NumeroNFSe As String = String.Empty
        Dim CodigoDeVerificacao As String = String.Empty
        Dim DataEmissaoNfse As String = String.Empty
        Dim NumeroRPS As String = String.Empty
        Dim SerieRPS As String = String.Empty
        Dim razaoSocialTomador As String = String.Empty
        Dim Codigo As String = String.Empty
        Dim Mensagem As String = String.Empty
        Dim Correcao As String = String.Empty
        Dim ListaMensagemRetorno As String = String.Empty

        Try
            ' ReadXml creates one table per repeated element name, so whether ListaMensagemRetorno
            ' and InfNfse tables exist decides which branch runs.
            dsLote.ReadXml(arquivoResposta)

            If dsLote.Tables.Contains("ListaMensagemRetorno") And Not dsLote.Tables.Contains("InfNfse") Then
                If Not dtResposta.Columns.Contains("NumeroLote") Then dtResposta.Columns.Add("NumeroLote", GetType(String))
                If Not dtResposta.Columns.Contains("Situacao") Then dtResposta.Columns.Add("Situacao", GetType(String))
                If Not dtResposta.Columns.Contains("Codigo") Then dtResposta.Columns.Add("Codigo", GetType(String))
                If Not dtResposta.Columns.Contains("Mensagem") Then dtResposta.Columns.Add("Mensagem", GetType(String))
                If Not dtResposta.Columns.Contains("Correcao") Then dtResposta.Columns.Add("Correcao", GetType(String))

                Codigo = String.Empty
                Mensagem = String.Empty
                Correcao = String.Empty

                ' Each field is read only if its column exists in MensagemRetorno, so a reply that
                ' omits Correcao leaves it empty.
                For i As Integer = 0 To dsLote.Tables("MensagemRetorno").Rows.Count - 1
                    If dsLote.Tables("MensagemRetorno").Columns.Contains("Codigo") Then
                        Codigo = retornarCampoXml(dsLote, "MensagemRetorno", i, "Codigo", False)
                    End If
                    If dsLote.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then
                        Mensagem = retornarCampoXml(dsLote, "MensagemRetorno", i, "Mensagem", False)
                    End If

                    If dsLote.Tables("MensagemRetorno").Columns.Contains("Correcao") Then
                        Correcao = retornarCampoXml(dsLote, "MensagemRetorno", i, "Correcao", False)
                    End If

                    ' For example, Codigo "E10", Mensagem "RPS ja informado" and no Correcao give
                    ' "E10: RPS ja informado-;". Missing parts drop out along with their
                    ' separators, but ";" always closes each entry.
                    ListaMensagemRetorno &= If(String.IsNullOrEmpty(Codigo), "", Codigo & ": ") & If(String.IsNullOrEmpty(Mensagem), "", Mensagem & "-") & If(String.IsNullOrEmpty(Correcao), ";", Correcao & ";")

                    drLote = dtResposta.NewRow()
                    ' The lot number comes from the global vNUMEROLOTE, not from the reply.
                    drLote("NumeroLote") = vNUMEROLOTE
                    drLote("Situacao") = "Processado com Erro"
                    drLote("Codigo") = Codigo
                    drLote("Mensagem") = Mensagem
                    drLote("Correcao") = Correcao
                    dtResposta.Rows.Add(drLote)

                Next

                'Atualiza o status do lote 
                UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, "Processado com Erro", ListaMensagemRetorno)

            ElseIf dsLote.Tables.Contains("InfNfse") Then

                ' UPDATE_RPS reads these exact column names, including the spaces and accents, so
                ' renaming one breaks the update.
                If Not dtResposta.Columns.Contains("Lote") Then dtResposta.Columns.Add("Lote", GetType(String))
                If Not dtResposta.Columns.Contains("NFS-e") Then dtResposta.Columns.Add("NFS-e", GetType(String))
                If Not dtResposta.Columns.Contains("Autenticidade") Then dtResposta.Columns.Add("Autenticidade", GetType(String))
                If Not dtResposta.Columns.Contains("Data Emissão NFS-e") Then dtResposta.Columns.Add("Data Emissão NFS-e", GetType(String))
                If Not dtResposta.Columns.Contains("Número RPS") Then dtResposta.Columns.Add("Número RPS", GetType(String))
                If Not dtResposta.Columns.Contains("Série RPS") Then dtResposta.Columns.Add("Série RPS", GetType(String))
                If Not dtResposta.Columns.Contains("URL NFS-e") Then dtResposta.Columns.Add("URL NFS-e", GetType(String))
                If Not dtResposta.Columns.Contains("Tomador") Then dtResposta.Columns.Add("Tomador", GetType(String))

                'Pega os valores da nota
                NumeroNFSe = retornarCampoXml(dsLote, "InfNfse", 0, "Numero", False)
                ' Only row 0 is read, so only the first InfNfse in the reply becomes a table row.
                CodigoDeVerificacao = retornarCampoXml(dsLote, "InfNfse", 0, "CodigoVerificacao", False)
                DataEmissaoNfse = retornarCampoXml(dsLote, "InfNfse", 0, "DataEmissao", False)

                NumeroRPS = retornarCampoXml(dsLote, "IdentificacaoRps", 0, "Numero", False)
                SerieRPS = retornarCampoXml(dsLote, "IdentificacaoRps", 0, "Serie", False)

                razaoSocialTomador = retornarCampoXml(dsLote, "DadosTomador", 0, "RazaoSocial", False)


                drLote = dtResposta.NewRow()
                drLote("Lote") = vNUMEROLOTE
                drLote("NFS-e") = NumeroNFSe
                drLote("Autenticidade") = CodigoDeVerificacao
                drLote("Data Emissão NFS-e") = DataEmissaoNfse
                drLote("Número RPS") = NumeroRPS
                ' The series comes from the global vSERIE, not from SerieRPS in the reply, and
                ' UPDATE_RPS matches on this value.
                drLote("Série RPS") = vSERIE
                If Not String.IsNullOrWhiteSpace(dadosConfigurador.UrlAutenticidade) Then
                    ' The template's {IM}, {NFSE} and {CV} placeholders are replaced with the
                    ' company IM, the note number and the verification code.
                    drLote("URL NFS-e") = dadosConfigurador.UrlAutenticidade.Replace("{IM}", dadosEmpresa.IM).Replace("{NFSE}", NumeroNFSe).Replace("{CV}", CodigoDeVerificacao)
                Else
                    drLote("URL NFS-e") = String.Empty
                End If
                dtResposta.Rows.Add(drLote)

                'Atualiza o status do lote 
                If dtResposta.Rows.Count > 0 Then
                    ' The emission date is passed as text. UPDATE_EnviosLoteRps converts it with
                    ' CDate, or stores NULL when it is empty.
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, DataEmissaoNfse, "NFS-e Gerada", String.Empty)

                    UPDATE_RPS(dtResposta)

                    'Update emissão nota de OS
                    Dim numeroOrcamento As String = String.Empty
                    ' When VerificaRPSgeradaOS reports that this RPS came from an OS, the emission
                    ' event is recorded with numeroOrcamento.
                    If Util.Funcoes.VerificaRPSgeradaOS(drLote("Número RPS"), vSERIE, numeroOrcamento) Then
                        Util.Funcoes.RegistraEventoEmissaoNFSeOS(drLote("NFS-e"), vSERIE, drLote("Número RPS"), numeroOrcamento)
                    End If

                    If Not String.IsNullOrWhiteSpace(retornarCampoXml(dsLote, "InfNfse", 0, "NfseSubstituida", False)) Then
                        'Nota Substituida: pode ser o código de OS
                        NumeroNFSe = retornarCampoXml(dsLote, "InfNfse", 0, "Numero", False)
                        Dim numeroNfseSubstituidaXml As Long
                        ' TryParse makes sure only a numeric value is formatted into the pesquisa
                        ' filter text, and a non-numeric value skips the update.
                        If Long.TryParse(retornarCampoXml(dsLote, "InfNfse", 0, "NfseSubstituida", False), numeroNfseSubstituidaXml) Then
                            ' The replaced note's RPS is kept apart, so NumeroRPS still holds the
                            ' new note's RPS for the e-mail call below.
                            Dim numeroRpsSubstituido As String = pesquisa("TOP 1 NumeroRps", "Rps", String.Format("NumeroNfse = {0} AND CodEmpresa = {1}", numeroNfseSubstituidaXml, dadosEmpresa.CodEmpresa))
                            AtualizarStatusRpsSubstituido(numeroRpsSubstituido, NumeroNFSe)
                        End If
                    End If

                End If

                ' The e-mail is sent only for GerarNfse and only when dadosEmpresa.Unidade is not
                ' "498". The status label is shown in red before the send.
                If Not dadosConfigurador.NaoEnviarEmailEmissaoNota Then
                    'Disparar o email
                    If servico = Enumeradores.Servicos.GerarNfse AndAlso dadosEmpresa.Unidade <> "498" Then
                        My.Forms.FrmPrincipal.lbMensagem.Text = "Aguarde, enviando e-mail..."
                        My.Forms.FrmPrincipal.lbMensagem.ForeColor = System.Drawing.Color.Red
                        My.Forms.FrmPrincipal.Refresh()

                        System.Threading.Thread.Sleep(2000)

                        ' .Result blocks the UI thread until the e-mail task finishes.
                        If EncaminharEmailNfse(String.Empty, NumeroNFSe, NumeroRPS, vSERIE, CodigoDeVerificacao, False).Result Then
                            My.Forms.FrmPrincipal.lbMensagem.Text = "E-mail da NFS-e " & NumeroNFSe & "  enviado com sucesso!"
                            My.Forms.FrmPrincipal.lbMensagem.ForeColor = Drawing.Color.Blue
                        Else
                            My.Forms.FrmPrincipal.lbMensagem.Text = "Não foi possível enviar e-mail da NFS-e " & NumeroNFSe & "."
                            My.Forms.FrmPrincipal.lbMensagem.ForeColor = Drawing.Color.Red
                        End If

                        My.Forms.FrmPrincipal.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            ' After an exception the table is still returned with any rows added before the
            ' failure.
            MsgBox(GetExceptionInfo(ex, "processarRespostas. Serviço: " & CInt(servico)), MsgBoxStyle.Critical, "Erro")
        End Try

        Return dtResposta
    End Function
#End Region

#Region "Atualizações após resposta"

    ''' <summary>
    ''' Updates the lot row that matches the lot number, environment and company. Empty text for the
    ''' date or for the message is stored as NULL. A Date passed by a caller is turned into text and
    ''' parsed back by CDate.
    ''' </summary>
    Public Shared Sub UPDATE_EnviosLoteRps(numeroLote As String, dataRecebimento As String, situacaoLote As String, mensagemErro As String)
        Try
            ' strConn1 is used as it is, so it must already be open for ExecuteNonQuery to work.
            Using sqlComm As New SqlCommand() With {.CommandText = "UPDATE EnviosLoteRPS SET DataRecebimento=@DataRecebimento, Status=@SituacaoLote, NomeUsuario=@Usuario, MensagemErro=@MensagemErro WHERE NumeroLote=@NumeroLote AND LoteProducao=@Ambiente AND CodEmpresa=@CodEmpresa", .Connection = strConn1}
                sqlComm.Parameters.AddWithValue("@NumeroLote", numeroLote)
                sqlComm.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                sqlComm.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                sqlComm.Parameters.AddWithValue("@DataRecebimento", If(dataRecebimento <> String.Empty, CDate(dataRecebimento), DBNull.Value))
                sqlComm.Parameters.AddWithValue("@SituacaoLote", situacaoLote)
                sqlComm.Parameters.AddWithValue("@Usuario", vNOMEUsuario)
                sqlComm.Parameters.AddWithValue("@MensagemErro", If(mensagemErro = String.Empty, DBNull.Value, mensagemErro))
                sqlComm.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "UPDATE_EnviosLoteRPS"), MsgBoxStyle.Critical, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' Runs one UPDATE per row, reading the columns that the InfNfse branch of ProcessarRespostas
    ''' creates. The lot, company and environment come from globals.
    ''' </summary>
    Public Shared Sub UPDATE_RPS(dt As DataTable)
        Try
            For Each row In dt.Rows
                Using sqlComm As New SqlCommand() With {.CommandText = "UPDATE RPS SET NumeroNFSe=@NumeroNFSe, CodigoVerificacao=@CodigoVerificacao, DataEmissaoNFSe=@DataEmissaoNFSe, DataCompetencia=@DataCompetencia, UrlNFSe=@UrlNFSe " &
                        "WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente AND NumeroRPS=@NumeroRPS AND SerieRPS=@Serie", .Connection = strConn1}
                    sqlComm.Parameters.AddWithValue("@NumeroNFSe", row("NFS-e"))
                    sqlComm.Parameters.AddWithValue("@CodigoVerificacao", row("Autenticidade"))
                    sqlComm.Parameters.AddWithValue("@DataEmissaoNFSe", CDate(row("Data Emissão NFS-e")))
                    ' The date is formatted as dd-MM-yyyy and then Right keeps the last seven
                    ' characters, which leaves MM-yyyy as the competence.
                    sqlComm.Parameters.AddWithValue("@DataCompetencia", Right(Format(CDate(row("Data Emissão NFS-e")), "dd-MM-yyyy"), 7))
                    sqlComm.Parameters.AddWithValue("@UrlNFSe", row("URL NFS-e"))
                    sqlComm.Parameters.AddWithValue("@NumeroLote", vNUMEROLOTE)
                    sqlComm.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                    sqlComm.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                    sqlComm.Parameters.AddWithValue("@NumeroRPS", row("Número RPS"))
                    sqlComm.Parameters.AddWithValue("@Serie", row("Série RPS"))
                    sqlComm.ExecuteNonQuery()
                End Using
            Next

        Catch ex As Exception
            ' An exception stops the loop, so rows updated before it stay updated.
            MsgBox(GetExceptionInfo(ex, "UPDATE_RPS"), MsgBoxStyle.Critical, "Erro")
        End Try
    End Sub

#End Region

End Class
End Namespace
