' Builds the nfse-namespace XML request files for the João Pessoa NFS-e web service. It sends a
' request file to the production or homologation service stub, saves the reply, and reads a reply
' file into a DataTable while recording results in the database through Funcoes. A lot runs
' through GerarXml, which calls MontarXml once for the whole lot and once more per RPS;
' TransmitirServicos then sends a file and saves the reply under Funcoes.PATH_Respostas with the
' same file name. The methods share state only through Funcoes globals such as vNUMEROLOTE,
' vSERIE, vPROTOCOLO, dadosEmpresa and dadosConfigurador. Failures are shown in a message box and
' signalled by an empty path, False or a partly filled table, not thrown.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.JOAOPESSOA_P
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Every member is Shared and the class holds no fields, so company, configuration, lot and
    ''' series data must already be loaded into the Funcoes globals before any method here is
    ''' called.
    ''' </summary>
    Public Class JoaoPessoa

        ''' <summary>
        ''' Writes an EnviarLoteRpsEnvio document for listaNotas to path and returns True; on any
        ''' exception it closes the writer, ends the SQL transaction through Funcoes, shows the
        ''' error and returns False. It rewrites each note's DiscriminacaoServico in place (item
        ''' lines, due date, character cleanup), so building the same notes twice without restoring
        ''' that text would append the due date again. enviarValorIss and enviarAliquotaIss force
        ''' ValorIss and Aliquota out when no zeroing rule applies.
        ''' </summary>
        Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String, enviarValorIss As Boolean, enviarAliquotaIss As Boolean) As Boolean
            ' UTF8Encoding(False) writes the file without a byte order mark, unlike the
            ' Encoding.UTF8 writers used by several consult builders further down.
            Dim encoding As New System.Text.UTF8Encoding(False)
            Dim xmlTextWriter As New XmlTextWriter(path, encoding)
            xmlTextWriter.Formatting = Formatting.Indented
            Try
                With xmlTextWriter
                    .WriteStartDocument()
                    .WriteStartElement("nfse:EnviarLoteRpsEnvio")
                    .WriteAttributeString("xmlns:nfse", "http://www.abrasf.org.br/nfse.xsd")
                    .WriteStartElement("nfse:LoteRps")
                    ' The lot version here matches the versao attribute of the header that
                    ' TransmitirServicos sends with every operation.
                    .WriteAttributeString("versao", "2.02")
                    .WriteElementString("nfse:NumeroLote", Funcoes.vNUMEROLOTE)
                    .WriteStartElement("nfse:CpfCnpj")
                    .WriteElementString("nfse:Cnpj", Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    ' QuantidadeRps is the list size, so the per-note rebuilds in GerarXml, which
                    ' pass one-element lists, each declare 1.
                    .WriteElementString("nfse:QuantidadeRps", listaNotas.Count.ToString)
                    .WriteStartElement("nfse:ListaRps")

                    For Each nota In listaNotas

                        ' The competence date comes from the movement date when the configurator
                        ' says so, otherwise from the emission date; both are cut to ten
                        ' characters when written.
                        Dim dataCompetencia As String = If(Funcoes.dadosConfigurador.UtilizaDataMovimentoParaEmissao, nota.DataMovimento, nota.DataEmissao)

                        ' The outer Rps wraps InfDeclaracaoPrestacaoServico, which holds a second,
                        ' inner Rps with the identification, so two elements share the name Rps at
                        ' different depths.
                        .WriteStartElement("nfse:Rps")
                        .WriteStartElement("nfse:InfDeclaracaoPrestacaoServico")
                        .WriteStartElement("nfse:Rps")
                        .WriteStartElement("nfse:IdentificacaoRps")
                        .WriteElementString("nfse:Numero", nota.NumeroRps)
                        .WriteElementString("nfse:Serie", nota.SerieRps)
                        .WriteElementString("nfse:Tipo", Funcoes.dadosConfigurador.TipoRps)
                        .WriteEndElement()

                        ' Only the first ten characters of DataEmissao are sent, which drops any
                        ' time part that follows a ten-character date.
                        .WriteElementString("nfse:DataEmissao", Left(nota.DataEmissao, 10))
                        .WriteElementString("nfse:Status", nota.Status)
                        ' Closes the inner Rps so Competencia and Servico belong to
                        ' InfDeclaracaoPrestacaoServico.
                        .WriteEndElement()
                        .WriteElementString("nfse:Competencia", Left(dataCompetencia, 10))
                        .WriteStartElement("nfse:Servico")
                        .WriteStartElement("nfse:Valores")
                        .WriteElementString("nfse:ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        ' Each federal retention is sent with its value only when the note deducts
                        ' it, otherwise as "0.00"; F2 with the invariant culture gives a dot and
                        ' two decimals, so 12.5 becomes "12.50".
                        .WriteElementString("nfse:ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("nfse:ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("nfse:ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("nfse:ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("nfse:ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                        ' Other retentions have no deduction flag and are sent as stored.
                        .WriteElementString("nfse:OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))


                        ' Municipality used by the ISS rules below and by Servico/CodigoMunicipio:
                        ' the incidence code when it has text, otherwise the note's own code. The
                        ' tomador address keeps IbgeNotaFiscal.
                        Dim ibgeTmp As String = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeNotaFiscal)

                        ' And binds tighter than OrElse, so this reads as (item 1401 and (tomador
                        ' by CPF, or tomador by CNPJ outside the company's municipality while the
                        ' company is a Simples optant)) or exigibility 3, 4 or 5, and any of these
                        ' sends ValorIss as 0.00. Example: item "1401" with CnpjCpf starting "Cpf"
                        ' gives 0.00 whatever the caller's flags are.
                        If nota.ItemListaServico.Equals("1401") And (nota.CnpjCpf.Contains("Cpf") OrElse (nota.CnpjCpf.Contains("Cnpj") And Not ibgeTmp.Equals(Funcoes.dadosEmpresa.IBGE) And Funcoes.dadosEmpresa.OptanteSimples)) OrElse {"3", "4", "5"}.Contains(nota.ClienteNaturezaOperacao) Then
                            .WriteElementString("nfse:ValorIss", "0.00")
                        ElseIf enviarValorIss OrElse nota.DeduzISS OrElse (nota.CnpjCpf.Contains("Cpf") And ibgeTmp.Equals(Funcoes.dadosEmpresa.IBGE)) OrElse (nota.ClienteNaturezaOperacao = 1 And Not ibgeTmp.Equals(Funcoes.dadosEmpresa.IBGE)) Then
                            .WriteElementString("nfse:ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                        End If

                        ' Same item-1401 test as for ValorIss but without the exigibility clause,
                        ' so a note with exigibility 3 gets ValorIss 0.00 yet can still carry a
                        ' real Aliquota.
                        If nota.ItemListaServico.Equals("1401") And (nota.CnpjCpf.Contains("Cpf") OrElse (nota.CnpjCpf.Contains("Cnpj") And Not ibgeTmp.Equals(Funcoes.dadosEmpresa.IBGE) And Funcoes.dadosEmpresa.OptanteSimples)) Then
                            .WriteElementString("nfse:Aliquota", "0.00")
                        ElseIf enviarAliquotaIss OrElse nota.DeduzISS OrElse (nota.CnpjCpf.Contains("Cpf") And ibgeTmp.Equals(Funcoes.dadosEmpresa.IBGE)) OrElse Not ibgeTmp.Equals(Funcoes.dadosEmpresa.IBGE) Then
                            ' AliquotaISS is scaled by 100 before formatting, so a stored 0.05 is
                            ' sent as "5.00".
                            .WriteElementString("nfse:Aliquota", (nota.AliquotaISS * 100).ToString("F2", CultureInfo.InvariantCulture))
                        End If
                        ' Closes Valores; IssRetido and the following service fields are siblings
                        ' of it inside Servico.
                        .WriteEndElement()

                        ' Withheld ISS is coded 1 and non-withheld 2, driven by the same DeduzISS
                        ' flag used in the value rules.
                        .WriteElementString("nfse:IssRetido", If(nota.DeduzISS, "1", "2"))
                        ' CInt drops leading zeros, so "0107" is sent as 107 while "1401" stays
                        ' 1401; text that is not a number throws and MontarXml returns False.
                        .WriteElementString("nfse:ItemListaServico", CInt(nota.ItemListaServico))

                        ' With SeparaServicos the description is rebuilt from the attached item
                        ' lists, replacing whatever text the note carried.
                        If Funcoes.dadosConfigurador.SeparaServicos Then
                            ' Operacao is tested with Contains, so any operation text that
                            ' includes "OS" takes this branch before the billing branch is
                            ' considered.
                            If nota.Operacao.Contains("OS") Then
                                '***Caso haja serviço de OS em anexo, retirando a descrição presente em nota para separá-las
                                nota.DiscriminacaoServico = ""

                                Dim item As New ItemOS
                                For i As Integer = 0 To nota.ListaItensOS.Count - 1
                                    item = nota.ListaItensOS.Item(i)
                                    ' Each OS item becomes one line "description - R$: total";
                                    ' Format with "0.00" uses the current culture's decimal
                                    ' separator, unlike the invariant values in Valores.
                                    nota.DiscriminacaoServico += item.Descricao & " - R$: " & Format(item.ValorTotal, "0.00") & vbNewLine
                                Next
                            ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                                nota.DiscriminacaoServico = ""
                                Dim item As New ItemServicosAdicionais()
                                For i As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                    item = nota.ListaItensServicosAdicionais.Item(i)
                                    ' Count - 1 = 0 means exactly one item, which is listed by
                                    ' description alone; with two or more items every line also
                                    ' carries its unit value.
                                    If nota.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                        nota.DiscriminacaoServico += item.Descricao & vbNewLine
                                    Else
                                        nota.DiscriminacaoServico += item.Descricao & " - R$: " & Format(item.ValorUnitario, "0.00") & vbNewLine
                                    End If
                                Next
                            End If
                        End If

                        ' The due date is appended only when the configurator enables it and the
                        ' note has a non-empty DataVencimento.
                        If Funcoes.dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then
                            ' The rebuilt item lines end in a line break, so with SeparaServicos
                            ' the due date follows directly; without it a break is inserted first.
                            If Funcoes.dadosConfigurador.SeparaServicos Then
                                nota.DiscriminacaoServico += "VENCIMENTO: " & nota.DataVencimento
                            Else
                                nota.DiscriminacaoServico += vbNewLine & "VENCIMENTO: " & nota.DataVencimento
                            End If
                        End If

                        ' Removes one trailing vbNewLine (two characters) with the 1-based Mid, so
                        ' "A" followed by a line break, length 3, becomes "A"; a second trailing
                        ' break would stay.
                        nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith(vbNewLine), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 2), nota.DiscriminacaoServico)
                        ' Special characters are removed first and accents stripped afterwards,
                        ' and the cleaned text is stored back in the note, which is why GerarXml
                        ' restores the original before each rebuild.
                        nota.DiscriminacaoServico = Funcoes.RemoveAcentos(Funcoes.removerCaracteresEspeciais(nota.DiscriminacaoServico))
                        Dim textoImposto As String = ""
                        ' The tax transparency sentence is built only when the note's flag is the
                        ' text "1" and is appended only to the XML, never stored in the note or
                        ' passed through the character cleanup.
                        If nota.usaTransparenciaImpostos = "1" Then
                            ' Index type "0" takes the percentage from the dadosEntidades row with
                            ' entity code 227 for the current company and pairs it with
                            ' percentualPadrao; any other type uses the note's IBPT text or builds
                            ' a sentence from percentualServico and percentualIbpt.
                            If nota.tipoIndiceUtilizado = "0" Then
                                'Valor de cadastro da Primeira linha do campo "Outros" de Cadastro de Entidades----------------------------
                                Dim ValorAproximado As String = Funcoes.pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(Funcoes.vCODEMPRESA) & "'")
                                ' The stored value is read in dot form with the invariant culture,
                                ' so "13.45" is read as 13,45 in any culture.
                                ValorAproximado = Format(Decimal.Parse(ValorAproximado.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture), "0.00")
                                ' percentualPadrao goes in through its default ToString, so its
                                ' decimal separator follows the current culture, as does the
                                ' Format result beside it.
                                textoImposto = " Valor aproximado dos tributos R$ " & nota.percentualPadrao.ToString() & " (" & ValorAproximado & "%) - Lei N. 12.741/2012"
                            Else
                                If nota.textoIbpt <> String.Empty Then
                                    ' A stored IBPT text replaces the built sentence entirely,
                                    ' including its percentage figures.
                                    textoImposto = nota.textoIbpt
                                Else
                                    textoImposto = " Valor aproximado dos tributos R$ " & nota.percentualServico.ToString() & " (" & nota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"
                                End If

                            End If
                        End If
                        ' Discriminacao joins the cleaned description with the transparency text,
                        ' which begins with a space when built here.
                        .WriteElementString("nfse:Discriminacao", (nota.DiscriminacaoServico & textoImposto))
                        .WriteElementString("nfse:CodigoMunicipio", ibgeTmp)
                        ' ExigibilidadeISS repeats ClienteNaturezaOperacao, the same value the ISS
                        ' rules test against 1, 3, 4 and 5.
                        .WriteElementString("nfse:ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                        .WriteEndElement()
                        ' The provider is identified only by the company CNPJ; no municipal
                        ' registration is sent in the lot.
                        .WriteStartElement("nfse:Prestador")
                        .WriteStartElement("nfse:CpfCnpj")
                        .WriteElementString("nfse:Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteEndElement()

                        .WriteStartElement("nfse:Tomador")
                        .WriteStartElement("nfse:IdentificacaoTomador")
                        .WriteStartElement("nfse:CpfCnpj")
                        ' CnpjCpf carries a "Cpf" or "Cnpj" marker with the digits; the marker
                        ' picks the element and both markers are removed from the value, so
                        ' "Cpf12345678901" is sent as Cpf 12345678901, and text with neither
                        ' marker goes out as Cnpj unchanged.
                        .WriteElementString(If(nota.CnpjCpf.Contains("Cpf"), "nfse:Cpf", "nfse:Cnpj"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteEndElement()
                        ' The tomador's municipal registration is written only when non-empty.
                        If nota.ClienteInscricaoMunicipal <> String.Empty Then
                            .WriteElementString("nfse:InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                        End If
                        ' Closes IdentificacaoTomador; RazaoSocial and Endereco are its siblings
                        ' inside Tomador.
                        .WriteEndElement()
                        .WriteElementString("nfse:RazaoSocial", nota.ClienteRazao)
                        .WriteStartElement("nfse:Endereco")
                        .WriteElementString("nfse:Endereco", nota.Endereco)
                        ' The street number is left out only for the NaoEnviar setting; every
                        ' other setting writes EnderecoNumero as stored.
                        If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("nfse:Numero", nota.EnderecoNumero)
                        End If
                        If nota.ComplementoEndereco <> String.Empty Then
                            .WriteElementString("nfse:Complemento", nota.ComplementoEndereco)
                        End If
                        .WriteElementString("nfse:Bairro", nota.Bairro)
                        ' The address municipality always uses IbgeNotaFiscal, even when the
                        ' service municipality above came from the incidence code.
                        .WriteElementString("nfse:CodigoMunicipio", nota.IbgeNotaFiscal)
                        .WriteElementString("nfse:Uf", nota.Estado)
                        .WriteElementString("nfse:Cep", nota.Cep)
                        .WriteEndElement()

                        ' Contato is written only when phone or e-mail has text, and each child
                        ' only when its own value has text, so an empty Contato element never
                        ' appears.
                        If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                            .WriteStartElement("nfse:Contato")
                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then
                                .WriteElementString("nfse:Telefone", nota.ClienteTelefone)
                            End If
                            If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                ' The e-mail is cut to its first 80 characters with Left.
                                .WriteElementString("nfse:Email", Left(nota.ClienteEmailNotaDigital, 80))
                            End If
                            .WriteEndElement()
                        End If


                        ' Closes Tomador; the tax regime fields after it sit directly under
                        ' InfDeclaracaoPrestacaoServico.
                        .WriteEndElement()
                        .WriteElementString("nfse:RegimeEspecialTributacao", Funcoes.dadosConfigurador.RegimeTributacao)

                        ' Simples optant is coded 1 and non-optant 2, the same flag the item-1401
                        ' rules read.
                        .WriteElementString("nfse:OptanteSimplesNacional", If(Funcoes.dadosEmpresa.OptanteSimples, "1", "2"))

                        .WriteElementString("nfse:IncentivoFiscal", If(Funcoes.dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

                        ' Closes InfDeclaracaoPrestacaoServico and then the outer Rps opened at
                        ' the top of the loop; nesting is tracked only by pairing start and end
                        ' calls, so an extra or missing end shifts every later element under the
                        ' wrong parent.
                        .WriteEndElement()
                        .WriteEndElement()
                    Next

                    ' Closes ListaRps, LoteRps and the root element in that order.
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteEndElement()

                End With

                ' Close flushes and releases the file, which GerarXml and the signing and sending
                ' steps open afterwards.
                xmlTextWriter.Close()

            Catch ex As Exception
                xmlTextWriter.Close()
                ' A failed build also ends the current SQL transaction through Funcoes before the
                ' error is shown.
                Funcoes.finalizarSqlTransaction()
                MsgBox(Funcoes.GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Writes the lot file at the path Funcoes gives for EnviarLoteRps and returns that path,
        ''' or String.Empty when the lot cannot be built or any later step throws. After the lot
        ''' file, each note is rebuilt alone into a temporary file that Funcoes.GravarXmlRps stores
        ''' under the company, lot, RPS number and series, and the temporary file is then deleted.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados), enviarValorIss As Boolean, enviarAliquotaIss As Boolean) As String
            Dim pathArquivo As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
            Try
                ' Removes a file left by an earlier run so the lot is written fresh.
                If File.Exists(pathArquivo) Then File.Delete(pathArquivo)
                ' Snapshots every description before MontarXml rewrites them, so each single-note
                ' rebuild can start from the same text the lot build started from.
                Dim discriminacoesOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)
                ' A failed lot build stops here and returns String.Empty, so no per-note XML is
                ' stored.
                If Not MontarXml(listaNotas, pathArquivo, enviarValorIss, enviarAliquotaIss) Then Return String.Empty

                listaNotas.ForEach(Sub(x)
                                       ' The temporary file lives in the application folder, named
                                       ' by RPS number and series, and is removed right after it
                                       ' is stored.
                                       Dim tempPath As String = String.Format("{0}\TempJoaoPessoa{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                       ' The note's position picks its saved description; without
                                       ' this restore the single-note file would carry the due
                                       ' date and cleanup applied a second time.
                                       x.DiscriminacaoServico = discriminacoesOriginais(listaNotas.IndexOf(x))
                                       ' On return from this call each note's DiscriminacaoServico
                                       ' holds the text produced by its own single-note build.
                                       MontarXml(New List(Of NotaDados) From {x}, tempPath, enviarValorIss, enviarAliquotaIss)
                                       Funcoes.GravarXmlRps(tempPath, Funcoes.dadosEmpresa.CodEmpresa, Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                       File.Delete(tempPath)
                                   End Sub)

            Catch ex As Exception
                ' An empty path tells the caller the lot failed; the SQL transaction is ended the
                ' same way as in MontarXml.
                pathArquivo = String.Empty
                Funcoes.finalizarSqlTransaction()
                MsgBox(Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            End Try
            Return pathArquivo
        End Function

        ''' <summary>
        ''' Sends the content of the file at pathArquivoAssinado, with a fixed header, to the web
        ''' service operation matching servico and saves the reply under Funcoes.PATH_Respostas with
        ''' the same file name. Returns True when the reply is saved, or when a non-XML reply with
        ''' text is stored in standard message form; returns False when there is no reply or another
        ''' exception occurs.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, Optional certificado As X509Certificate2 = Nothing) As Boolean
            Dim retornoWS As String = ""
            Dim xmlRetorno As New XmlDocument()
            Dim nomeArquivo As String = System.IO.Path.GetFileName(pathArquivoAssinado)
            ' The reply takes the request's file name, so a new reply for the same request file
            ' overwrites the previous one.
            Dim pathArquivo As String = Funcoes.PATH_Respostas & nomeArquivo
            Dim urlWs As String = Funcoes.dadosConfigurador.UrlWebService
            Dim user As String = Funcoes.LimpaCaracteres(Funcoes.dadosConfigurador.Usuario)
            Dim password As String = Funcoes.decrypt(Funcoes.dadosConfigurador.Senha)

            ' The same header, declaring version 2.02 and data version 2.00, goes with every
            ' operation in both environments.
            Dim cabecalho As String = "<?xml version='1.0' encoding='UTF-8'?>" +
             "<cabecalho xmlns=""http://www.abrasf.org.br/nfse.xsd"" versao=""2.02"">" +
              "<versaoDados>2.00</versaoDados>" +
            "</cabecalho>"
            Try
                ' The callback accepts the server certificate only when there are no SSL policy
                ' errors; ServicePointManager settings are process-wide, so this applies to every
                ' later HTTPS request in the application.
                ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(Function(s, certificate, chain, sslPolicyErrors) sslPolicyErrors = SslPolicyErrors.None)
                ' Also process-wide: requests send their body at once instead of waiting for a
                ' 100-Continue reply.
                ServicePointManager.Expect100Continue = False
                ' Loading parses the file so OuterXml sends it as one string; a file that is not
                ' well-formed throws here with no reply yet, which ends in the error message and
                ' False.
                xmlRetorno.Load(pathArquivoAssinado)

                ' The environment flag selects the stub class, JOAOPESSOA_P for production and
                ' JOAOPESSOA_H otherwise, while both get the same configured URL, so that URL must
                ' belong to the selected environment.
                If Funcoes.dadosConfigurador.AmbienteProducao Then

                    Dim wsProducao As New NfseWSService()
                    wsProducao.Url = urlWs
                    wsProducao.Timeout = Funcoes.dadosConfigurador.Timeout
                    ' The client certificate is optional; without it the call goes out with no
                    ' client certificate.
                    If certificado IsNot Nothing Then wsProducao.ClientCertificates.Add(certificado)

                    Funcoes.ConfigurarPROXY(wsProducao)

                    ' A servico value not listed here calls nothing and leaves retornoWS empty,
                    ' which ends in the no-response message.
                    If servico = Enumeradores.Servicos.EnviarLoteRps Then
                        retornoWS = wsProducao.RecepcionarLoteRps(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.EnviarLoteRpsSincrono Then
                        retornoWS = wsProducao.RecepcionarLoteRpsSincrono(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.GerarNfse Then
                        retornoWS = wsProducao.GerarNfse(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                        retornoWS = wsProducao.ConsultarLoteRps(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                        retornoWS = wsProducao.ConsultarNfsePorRps(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.ConsultarNfseFaixa Then
                        ' The ConsultarNfseFaixa service maps to the stub's ConsultarNfsePorFaixa
                        ' operation.
                        retornoWS = wsProducao.ConsultarNfsePorFaixa(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                        retornoWS = wsProducao.CancelarNfse(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.SubstituirNfse Then
                        retornoWS = wsProducao.SubstituirNfse(cabecalho, xmlRetorno.OuterXml)
                    End If

                    wsProducao = Nothing

                Else

                    ' Homologation mirrors the production branch call for call, differing only in
                    ' the stub class.
                    Dim wsHomologacao As New JOAOPESSOA_H.NfseWSService()
                    wsHomologacao.Url = urlWs
                    wsHomologacao.Timeout = Funcoes.dadosConfigurador.Timeout
                    If certificado IsNot Nothing Then wsHomologacao.ClientCertificates.Add(certificado)

                    Funcoes.ConfigurarPROXY(wsHomologacao)

                    If servico = Enumeradores.Servicos.EnviarLoteRps Then
                        retornoWS = wsHomologacao.RecepcionarLoteRps(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.EnviarLoteRpsSincrono Then
                        retornoWS = wsHomologacao.RecepcionarLoteRpsSincrono(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.GerarNfse Then
                        retornoWS = wsHomologacao.GerarNfse(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                        retornoWS = wsHomologacao.ConsultarLoteRps(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                        retornoWS = wsHomologacao.ConsultarNfsePorRps(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.ConsultarNfseFaixa Then
                        retornoWS = wsHomologacao.ConsultarNfsePorFaixa(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                        retornoWS = wsHomologacao.CancelarNfse(cabecalho, xmlRetorno.OuterXml)
                    ElseIf servico = Enumeradores.Servicos.SubstituirNfse Then
                        retornoWS = wsHomologacao.SubstituirNfse(cabecalho, xmlRetorno.OuterXml)
                    End If

                    wsHomologacao = Nothing
                End If

                ' An empty or whitespace-only reply is treated as a connection problem and no
                ' reply file is written.
                If retornoWS.Trim = String.Empty Then
                    MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbNewLine & "- Bloqueio por Proxy ou FireWall;" & vbNewLine & "- Problemas com a conexão;" & vbNewLine & "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")
                    Return False
                End If

                ' Parsing the reply before saving means a reply that is not XML throws here and is
                ' handled in the Catch below.
                Dim doc As New XmlDocument()
                doc.LoadXml(retornoWS)
                doc.Save(pathArquivo)
            Catch ex As Exception
                ' A non-XML reply with text is written through GravarRetornoWsXmlPadrao using
                ' MensagemRetorno, Mensagem and ListaMensagemRetorno, the table name
                ' ProcessarRespostas tests for errors, and True is returned so the caller goes on
                ' to process that file.
                If Not String.IsNullOrWhiteSpace(retornoWS) Then
                    Funcoes.GravarRetornoWsXmlPadrao(servico, retornoWS, pathArquivo, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                    Return True
                Else
                    MsgBox(Funcoes.GetExceptionInfo(ex, "TransmitirServicos. Servico: " & servico), MsgBoxStyle.Critical, "Erro")
                End If
                Return False
            End Try
            Return True
        End Function


        ''' <summary>
        ''' Reads a saved reply file and returns a DataTable whose columns depend on servico; when
        ''' the reply holds any MensagemRetorno, error rows are returned for every service. Along
        ''' the way it updates lot status, RPS rows and cancellation data through Funcoes and SQL,
        ''' and it sets Funcoes.vPROTOCOLO from an EnviarLoteRps reply.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As Integer = 0, Optional numeroNfse As Integer = 0) As DataTable

            Dim dataTable As New DataTable
            Dim dataSet As New DataSet
            Dim tmpRow As DataRow = Nothing

            ' The streaming reader is used only by the EnviarLoteRps and CancelarNfse cases; the
            ' Finally closes it unless a case already did.
            Dim xmlReader As New XmlTextReader(arquivoResposta)
            xmlReader.WhitespaceHandling = WhitespaceHandling.None

            Dim nomeElemento As New String("")
            Dim valor As New String("")
            Dim codigo As New String("")
            Dim mensagem As New String("")
            Dim correcao As New String("")
            Dim condMsg As String = ""

            Try
                ' The DataSet copy is used to detect errors and to read the NFS-e tables, looked
                ' up by element name without prefix, such as MensagemRetorno and InfNfse.
                dataSet.ReadXml(arquivoResposta)

                ' Any MensagemRetorno table sends the whole reply down the error path, even if the
                ' reply also carries other data.
                If dataSet.Tables.Contains("MensagemRetorno") Then
                    For tot = 0 To dataSet.Tables("MensagemRetorno").Rows.Count - 1
                        codigo = Funcoes.retornarCampoXml(dataSet, "MensagemRetorno", tot, "Codigo", False)
                        mensagem = Funcoes.retornarCampoXml(dataSet, "MensagemRetorno", tot, "Mensagem", False)
                        ' Correcao is read only when that column exists; otherwise correcao stays
                        ' empty and the message ends right after the text.
                        If dataSet.Tables("MensagemRetorno").Columns.Contains("Correcao") Then
                            correcao = Funcoes.retornarCampoXml(dataSet, "MensagemRetorno", tot, "Correcao", False)
                        End If

                        ' Each message adds "code|text;" or "code|text|correction;" to condMsg, so
                        ' codes C1 and C2 without corrections give "C1|M1;C2|M2;" for the lot
                        ' record.
                        condMsg += codigo & "|" & mensagem & If(String.IsNullOrEmpty(correcao), ";", "|" & correcao & ";")

                        tmpRow = dataTable.NewRow

                        ' Columns are added on the first row; the Contains checks make later
                        ' iterations no-ops.
                        If Not dataTable.Columns.Contains("NumeroLote") Then dataTable.Columns.Add("NumeroLote")
                        If Not dataTable.Columns.Contains("Situacao") Then dataTable.Columns.Add("Situacao")
                        If Not dataTable.Columns.Contains("MensagemRetorno") Then dataTable.Columns.Add("MensagemRetorno")

                        tmpRow("NumeroLote") = Funcoes.vNUMEROLOTE
                        tmpRow("Situacao") = "Processado com Erro"
                        tmpRow("MensagemRetorno") = codigo & "|" & mensagem & If(String.IsNullOrEmpty(correcao), ";", "|" & correcao & ";")
                        dataTable.Rows.Add(tmpRow)
                    Next
                    ' Cancellation errors do not change the lot's status; other services record
                    ' the joined messages against the current lot and protocol.
                    If servico <> Enumeradores.Servicos.CancelarNfse Then
                        Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "Processado com Erro", condMsg, False)
                    End If
                Else
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRps
                            Dim dataRec As String = ""
                            Dim protocolo As String = ""

                            ' Token scan: nomeElemento keeps the last start-tag name, so each text
                            ' node is matched against the element that encloses it.
                            Do While xmlReader.Read()
                                Select Case xmlReader.NodeType
                                    Case XmlNodeType.Element
                                        ' The name includes any prefix, which is why the tests
                                        ' below use Contains rather than equality.
                                        nomeElemento = xmlReader.Name.ToString

                                    Case XmlNodeType.Text
                                        valor = xmlReader.Value.Trim
                                        If nomeElemento.Contains("DataRecebimento") Then
                                            ' The T between date and time becomes a space and only
                                            ' 19 characters are kept, enough for date and time to
                                            ' the second, dropping any fraction or offset.
                                            dataRec = Left(valor.Replace("T", " "), 19)
                                        End If
                                        If nomeElemento.Contains("Protocolo") Then
                                            protocolo = valor
                                            ' The protocol is stored globally because later lot
                                            ' updates and queries read Funcoes.vPROTOCOLO.
                                            Funcoes.vPROTOCOLO = protocolo
                                        End If
                                End Select
                            Loop

                            tmpRow = dataTable.NewRow

                            If Not dataTable.Columns.Contains("NumeroLote") Then dataTable.Columns.Add("NumeroLote")
                            If Not dataTable.Columns.Contains("Situacao") Then dataTable.Columns.Add("Situacao")
                            If Not dataTable.Columns.Contains("DataRecebimento") Then dataTable.Columns.Add("DataRecebimento")
                            If Not dataTable.Columns.Contains("Protocolo") Then dataTable.Columns.Add("Protocolo")

                            tmpRow("NumeroLote") = Funcoes.vNUMEROLOTE
                            tmpRow("Situacao") = "Enviado"
                            tmpRow("DataRecebimento") = dataRec
                            tmpRow("Protocolo") = protocolo
                            dataTable.Rows.Add(tmpRow)

                            ' CDate needs dataRec to hold a date; when no DataRecebimento text was
                            ' read the conversion throws, the Catch shows the error, and the row
                            ' already added is still returned.
                            Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, CDate(dataRec), protocolo, "Enviado", String.Empty, False)

                            xmlReader.Close()
                            ' Setting the reader to Nothing stops the Finally from closing it a
                            ' second time.
                            xmlReader = Nothing


                        ' These four services return the same NFS-e structure and share one
                        ' reading path.
                        Case Enumeradores.Servicos.GerarNfse, Enumeradores.Servicos.SubstituirNfse, Enumeradores.Servicos.ConsultarLoteRps, Enumeradores.Servicos.ConsultarNfsePorRps

                            If Not dataTable.Columns.Contains("NumeroLote") Then dataTable.Columns.Add("NumeroLote")
                            If Not dataTable.Columns.Contains("NumeroNFSe") Then dataTable.Columns.Add("NumeroNFSe")
                            If Not dataTable.Columns.Contains("CodigoVerificacao") Then dataTable.Columns.Add("CodigoVerificacao")
                            If Not dataTable.Columns.Contains("DataEmissaoNFSe") Then dataTable.Columns.Add("DataEmissaoNFSe")
                            If Not dataTable.Columns.Contains("BaseCalculo") Then dataTable.Columns.Add("BaseCalculo")
                            If Not dataTable.Columns.Contains("ValorISS") Then dataTable.Columns.Add("ValorISS")
                            If Not dataTable.Columns.Contains("ValorLiquidoNFSe") Then dataTable.Columns.Add("ValorLiquidoNFSe")
                            If Not dataTable.Columns.Contains("Tomador") Then dataTable.Columns.Add("Tomador")
                            If Not dataTable.Columns.Contains("NumeroRPS") Then dataTable.Columns.Add("NumeroRPS")
                            If Not dataTable.Columns.Contains("SerieRPS") Then dataTable.Columns.Add("SerieRPS")
                            If Not dataTable.Columns.Contains("DataEmissaoRPS") Then dataTable.Columns.Add("DataEmissaoRPS")

                            ' Row tot is read from several tables (ValoresNfse, Tomador,
                            ' IdentificacaoRps, Rps, Servico), so each table must hold exactly one
                            ' row per NFS-e in the same order as InfNfse; a reply without InfNfse
                            ' throws here and goes to the Catch.
                            For tot = 0 To dataSet.Tables("InfNfse").Rows.Count - 1

                                tmpRow = dataTable.NewRow
                                tmpRow("NumeroLote") = Funcoes.vNUMEROLOTE
                                tmpRow("NumeroNFSe") = Funcoes.retornarCampoXml(dataSet, "InfNfse", tot, "Numero", False)
                                tmpRow("CodigoVerificacao") = Funcoes.retornarCampoXml(dataSet, "InfNfse", tot, "CodigoVerificacao", False)
                                tmpRow("DataEmissaoNFSe") = Funcoes.retornarCampoXml(dataSet, "InfNfse", tot, "DataEmissao", False)
                                tmpRow("BaseCalculo") = Funcoes.retornarCampoXml(dataSet, "ValoresNfse", tot, "BaseCalculo", False)
                                tmpRow("ValorISS") = Funcoes.retornarCampoXml(dataSet, "ValoresNfse", tot, "ValorIss", False)
                                tmpRow("ValorLiquidoNFSe") = Funcoes.retornarCampoXml(dataSet, "ValoresNfse", tot, "ValorLiquidoNfse", False)
                                tmpRow("Tomador") = Funcoes.retornarCampoXml(dataSet, "Tomador", tot, "RazaoSocial", False)
                                tmpRow("NumeroRPS") = Funcoes.retornarCampoXml(dataSet, "IdentificacaoRps", tot, "Numero", False)
                                ' The RPS series comes from the global vSERIE, not from the reply.
                                tmpRow("SerieRPS") = Funcoes.vSERIE
                                tmpRow("DataEmissaoRPS") = Funcoes.retornarCampoXml(dataSet, "Rps", tot, "DataEmissao", False)
                                dataTable.Rows.Add(tmpRow)

                                ' The competence is parsed with CDate and passed on as dd-MM-yyyy
                                ' text.
                                Dim competencia = CDate(Funcoes.retornarCampoXml(dataSet, "InfDeclaracaoPrestacaoServico", tot, "Competencia", False))
                                Dim competenciaNota = competencia.ToString("dd-MM-yyyy")

                                Dim codigoTributacaoMunicipio = Funcoes.retornarCampoXml(dataSet, "Servico", tot, "CodigoTributacaoMunicipio", False)

                                Dim codigoCnae = Funcoes.retornarCampoXml(dataSet, "Servico", tot, "CodigoCnae", False)

                                Dim ExigibilidadeISS = Funcoes.retornarCampoXml(dataSet, "Servico", tot, "ExigibilidadeISS", False)

                                Dim itemListaServico = Funcoes.retornarCampoXml(dataSet, "Servico", tot, "ItemListaServico", False)

                                Dim codigoMunicipio = Funcoes.retornarCampoXml(dataSet, "Servico", tot, "CodigoMunicipio", False)

                                ' The whole reply file is compressed again for each note, so every
                                ' RPS row receives the same bytes.
                                Dim zip As Byte() = Util.ZipUtil.CompactarArquivoXML(arquivoResposta)

                                ' Each NFS-e is written back to its RPS row with the lot,
                                ' verification code, authenticity URL, service codes and the
                                ' compressed reply.
                                Funcoes.UPDATE_RPS(tmpRow("NumeroNFSe"), tmpRow("CodigoVerificacao"), Funcoes.dadosConfigurador.UrlAutenticidade, tmpRow("DataEmissaoNFSe"), competenciaNota, tmpRow("NumeroRPS"), Funcoes.vSERIE,
                                                   Funcoes.vNUMEROLOTE, codigoTributacaoMunicipio, codigoCnae, ExigibilidadeISS, itemListaServico, codigoMunicipio, zip, "")
                                Dim comentarioOS As String = String.Empty
                                ' An emission event is recorded when VerificaRPSgeradaOS returns
                                ' True for this RPS and series, passing comentarioOS along.
                                If Funcoes.VerificaRPSgeradaOS(tmpRow("NumeroRPS"), Funcoes.vSERIE, comentarioOS) Then Funcoes.RegistraEventoEmissaoNFSeOS(tmpRow("NumeroNFSe"), Funcoes.vSERIE, tmpRow("NumeroRPS"), comentarioOS)
                            Next
                            ' The lot is marked as generated once, after every NFS-e row has been
                            ' handled.
                            Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, DateTime.Now, Funcoes.vPROTOCOLO, "NFS-e Gerada", String.Empty, True)

                        Case Enumeradores.Servicos.CancelarNfse

                            Dim tmpNota As String = String.Empty
                            Dim tmpData As String = String.Empty
                            Dim haDados As Boolean = False
                            Do While xmlReader.Read()
                                Select Case xmlReader.NodeType
                                    Case XmlNodeType.Element
                                        nomeElemento = xmlReader.Name.ToString
                                        ' haDados is set by any element whose name contains
                                        ' Confirmacao, and only then is the database updated.
                                        If nomeElemento.Contains("Confirmacao") Then haDados = True
                                    Case XmlNodeType.Text
                                        valor = xmlReader.Value.ToString
                                        ' Contains matches every element name holding Numero, so
                                        ' tmpNota ends with the text of the last such element in
                                        ' the reply.
                                        If nomeElemento.Contains("Numero") Then tmpNota = valor
                                        If nomeElemento.Contains("DataHora") Then tmpData = valor.Replace("T", " ")
                                End Select
                            Loop

                            If haDados Then
                                Using cmd As New SqlClient.SqlCommand
                                    ' The parameterized update marks the RPS as cancelled ("C")
                                    ' only when lot, RPS number, NFS-e number, company and
                                    ' environment all match.
                                    cmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente;"
                                    cmd.Connection = Funcoes.strConn1
                                    ' The cancellation time is reformatted as yyyy/MM/dd HH:mm:ss
                                    ' text; CDate fails if no DataHora text was found.
                                    cmd.Parameters.AddWithValue("@DataCancelamento", Format(CDate(tmpData), "yyyy/MM/dd HH:mm:ss"))
                                    cmd.Parameters.AddWithValue("@Status", "C")
                                    cmd.Parameters.AddWithValue("@NumeroLote", Funcoes.vNUMEROLOTE)
                                    cmd.Parameters.AddWithValue("@NumeroRPS", numeroRps)
                                    cmd.Parameters.AddWithValue("@NumeroNFSe", tmpNota)
                                    cmd.Parameters.AddWithValue("@CodEmpresa", Funcoes.vCODEMPRESA)
                                    ' The environment flag keeps production and homologation rows
                                    ' apart.
                                    cmd.Parameters.AddWithValue("@Ambiente", Funcoes.dadosConfigurador.AmbienteProducao)
                                    cmd.ExecuteNonQuery()
                                End Using
                            End If

                            ' The result row is added whether or not a confirmation was found;
                            ' without one DataHoraCancelamento is empty.
                            If Not dataTable.Columns.Contains("Empresa") Then dataTable.Columns.Add("Empresa")
                            If Not dataTable.Columns.Contains("NumeroLote") Then dataTable.Columns.Add("NumeroLote")
                            If Not dataTable.Columns.Contains("NumeroRPS") Then dataTable.Columns.Add("NumeroRPS")
                            If Not dataTable.Columns.Contains("NumeroNFSe") Then dataTable.Columns.Add("NumeroNFSe")
                            If Not dataTable.Columns.Contains("DataHoraCancelamento") Then dataTable.Columns.Add("DataHoraCancelamento")

                            tmpRow = dataTable.NewRow
                            tmpRow("Empresa") = Funcoes.vCODEMPRESA
                            tmpRow("NumeroLote") = Funcoes.vNUMEROLOTE
                            tmpRow("NumeroRPS") = numeroRps
                            ' The row reports the numeroNfse argument, while the database update
                            ' used the number read from the reply.
                            tmpRow("NumeroNFSe") = numeroNfse
                            tmpRow("DataHoraCancelamento") = tmpData
                            dataTable.Rows.Add(tmpRow)
                    End Select
                End If

            Catch ex As Exception
                ' Errors are shown rather than thrown, and the table is returned with whatever
                ' rows were added before the failure.
                MsgBox(Funcoes.GetExceptionInfo(ex, "ProcessarRespostas. Serviço: " & servico), MsgBoxStyle.Critical, "Informação")
            Finally
                If xmlReader IsNot Nothing Then xmlReader.Close()
            End Try

            Return dataTable
        End Function

        ''' <summary>
        ''' Writes a CancelarNfseEnvio request for one NFS-e number of the current company and
        ''' returns its path, or String.Empty when writing fails.
        ''' </summary>
        Public Shared Function CancelarNfseEnvio(codigoEmpresa As Integer, numeroNfse As Integer, codigoCancelamento As String) As String
            ' The path is keyed by company and NFS-e number; lot and note range are passed as
            ' zero.
            Dim path As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroNfse, False)
            Try
                ' A file that cannot be deleted is ignored here, and the writer below then tries
                ' to overwrite it.
                If File.Exists(path) Then File.Delete(path)
            Catch
            End Try
            Dim encoding As New System.Text.UTF8Encoding(False)
            Dim xmlTextWriter As New XmlTextWriter(path, encoding)
            xmlTextWriter.Formatting = Formatting.Indented
            Try

                With xmlTextWriter
                    .WriteStartDocument()
                    .WriteStartElement("nfse:CancelarNfseEnvio")
                    .WriteAttributeString("xmlns:nfse", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("nfse:Pedido")
                    .WriteStartElement("nfse:InfPedidoCancelamento")
                    ' The Id attribute is "Id" followed by the NFS-e number, so NFS-e 57 gives
                    ' Id57.
                    .WriteAttributeString("Id", "Id" & numeroNfse.ToString)
                    .WriteStartElement("nfse:IdentificacaoNfse")
                    .WriteElementString("nfse:Numero", numeroNfse.ToString)
                    .WriteStartElement("nfse:CpfCnpj")

                    .WriteElementString("nfse:Cnpj", Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    ' Registration and municipality code come from the company record, not from
                    ' the note being cancelled.
                    .WriteElementString("nfse:InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                    .WriteElementString("nfse:CodigoMunicipio", Funcoes.dadosEmpresa.IBGE)
                    .WriteEndElement()
                    ' The cancellation code is written exactly as the caller passes it.
                    .WriteElementString("nfse:CodigoCancelamento", codigoCancelamento)
                    ' Closes InfPedidoCancelamento, Pedido and the root element in that order.
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteEndElement()
                End With
                xmlTextWriter.Close()
                ' Clearing the writer after a successful close leaves the Catch nothing to close
                ' again.
                xmlTextWriter = Nothing

            Catch ex As Exception
                If xmlTextWriter IsNot Nothing Then xmlTextWriter.Close()
                MsgBox(Funcoes.GetExceptionInfo(ex, "CancelarNfseEnvio"), MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            Return path
        End Function

        ''' <summary>
        ''' Writes a ConsultarLoteRpsEnvio request that asks for a lot by its protocol and returns
        ''' the file path, or String.Empty when writing fails.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(codEmpresa As String, numeroLote As String, protocolo As String) As String
            ' The path is keyed by lot number, the global series and the company.
            Dim path As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, Funcoes.vSERIE, codEmpresa, "", False)
            Try
                If File.Exists(path) Then File.Delete(path)
            Catch
            End Try
            Dim encoding As New System.Text.UTF8Encoding(False)
            Dim xmlTextWriter As New XmlTextWriter(path, encoding)
            xmlTextWriter.Formatting = Formatting.Indented
            Try

                With xmlTextWriter
                    .WriteStartDocument()
                    .WriteStartElement("nfse:ConsultarLoteRpsEnvio")
                    .WriteAttributeString("xmlns:nfse", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("nfse:Prestador")
                    .WriteStartElement("nfse:CpfCnpj")
                    .WriteElementString("nfse:Cnpj", Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("nfse:InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                    .WriteEndElement()
                    ' Protocolo is a sibling of Prestador directly under the root, taken from the
                    ' protocol argument.
                    .WriteElementString("nfse:Protocolo", protocolo)
                    .WriteEndElement()
                End With

                xmlTextWriter.Close()
                xmlTextWriter = Nothing
            Catch ex As Exception
                If xmlTextWriter IsNot Nothing Then xmlTextWriter.Close()
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarLoteRpsEnvio"), MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            Return path
        End Function

        ''' <summary>
        ''' Writes a ConsultarNfseRpsEnvio request that identifies one RPS by number, series and the
        ''' configured RPS type, and returns the file path or String.Empty.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(codEmpresa As String, numeroNota As String, serie As String, numeroLote As String) As String
            Dim path As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroNota, 0, serie, codEmpresa, "", False)
            Try
                If File.Exists(path) Then File.Delete(path)
            Catch
            End Try
            ' Encoding.UTF8 makes the writer start the file with a byte order mark, unlike the lot
            ' and cancellation files.
            Dim xmlTextWriter As New XmlTextWriter(path, System.Text.Encoding.UTF8)
            xmlTextWriter.Formatting = Formatting.Indented

            Try
                With xmlTextWriter
                    .WriteStartDocument()
                    .WriteStartElement("nfse:ConsultarNfseRpsEnvio")
                    .WriteAttributeString("xmlns:nfse", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("nfse:IdentificacaoRps")
                    .WriteElementString("nfse:Numero", numeroNota)
                    .WriteElementString("nfse:Serie", serie)
                    ' The RPS type comes from the configurator, the same value used when the lot
                    ' was built.
                    .WriteElementString("nfse:Tipo", Funcoes.dadosConfigurador.TipoRps)
                    .WriteEndElement()
                    .WriteStartElement("nfse:Prestador")
                    .WriteStartElement("nfse:CpfCnpj")
                    .WriteElementString("nfse:Cnpj", Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteEndElement()
                End With
                xmlTextWriter.Close()
            Catch ex As Exception
                If xmlTextWriter IsNot Nothing Then xmlTextWriter.Close()
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarNfseRpsEnvio."), MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            Return path
        End Function

        ''' <summary>
        ''' Writes a ConsultarNfseServicoPrestadoEnvio request for services the company provided in
        ''' a date range and returns the file path, or String.Empty when the folder or file cannot
        ''' be written.
        ''' </summary>
        Public Shared Function ConsultarNfseServicoPrestadoEnvio(codEmpresa As String, dataInicial As String, dataFinal As String) As String
            Try
                ' The consult folder is created on demand; a failure here stops before any file
                ' name is built.
                If Not Directory.Exists(Funcoes.PATH_Consultas) Then Directory.CreateDirectory(Funcoes.PATH_Consultas)
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & "Não foi possível criar a pasta:  " & Funcoes.PATH_Consultas, MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            ' Slashes are removed from both dates and "_H" marks homologation, so series 1,
            ' company 3 and dates in dd/MM/yyyy form give a name ending "_Df_ddMMyyyy_1_E3_H.xml".
            Dim nomeArquivo As String = "ConsultarNfseServicoPrestado_Di" & dataInicial.Replace("/", "") & "_Df_" & dataFinal.Replace("/", "") & "_" & Funcoes.vSERIE & "_E" & codEmpresa & If(Not Funcoes.dadosConfigurador.AmbienteProducao, "_H.xml", ".xml")
            Dim PATH As String = Funcoes.PATH_Consultas & nomeArquivo

            Try
                If File.Exists(PATH) Then File.Delete(PATH)
            Catch
            End Try
            Dim xmlTextWriter As New XmlTextWriter(PATH, System.Text.Encoding.UTF8)
            xmlTextWriter.Formatting = Formatting.Indented

            Try
                With xmlTextWriter
                    .WriteStartDocument()
                    .WriteStartElement("nfse:ConsultarNfseServicoPrestadoEnvio")
                    .WriteAttributeString("xmlns:nfse", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("nfse:Prestador")
                    .WriteStartElement("nfse:CpfCnpj")
                    .WriteElementString("nfse:Cnpj", Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteStartElement("nfse:PeriodoCompetencia")
                    .WriteElementString("nfse:DataInicial", dataInicial)
                    .WriteElementString("nfse:DataFinal", dataFinal)
                    .WriteEndElement()

                    ' Only page 1 is requested, so results beyond the first page are not asked
                    ' for.
                    .WriteElementString("nfse:Pagina", "1")
                    .WriteEndElement()
                End With
                xmlTextWriter.Close()
            Catch ex As Exception
                If xmlTextWriter IsNot Nothing Then xmlTextWriter.Close()
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarNfseServicoPrestadoEnvio."), MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            Return PATH
        End Function

        ''' <summary>
        ''' Writes a ConsultarNfseServicoTomadoEnvio request for services the company took from one
        ''' tomador in a date range and returns the file path or String.Empty.
        ''' </summary>
        Public Shared Function ConsultarNfseServicoTomadoEnvio(codEmpresa As String, serie As String, dataInicial As String, dataFinal As String, cpfCnpj As String) As String
            Try
                If Not Directory.Exists(Funcoes.PATH_Consultas) Then Directory.CreateDirectory(Funcoes.PATH_Consultas)
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & "Não foi possível criar a pasta:  " & Funcoes.PATH_Consultas, MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            ' Built like the provided-services name but with the series passed in rather than the
            ' global one.
            Dim nomeArquivo As String = "ConsultarNfseServicoTomado_Di" & dataInicial.Replace("/", "") & "_Df_" & dataFinal.Replace("/", "") & "_" & serie & "_E" & codEmpresa & If(Not Funcoes.dadosConfigurador.AmbienteProducao, "_H.xml", ".xml")
            Dim PATH As String = Funcoes.PATH_Consultas & nomeArquivo

            Try
                If File.Exists(PATH) Then File.Delete(PATH)
            Catch
            End Try
            Dim xmlTextWriter As New XmlTextWriter(PATH, System.Text.Encoding.UTF8)
            xmlTextWriter.Formatting = Formatting.Indented

            Try
                With xmlTextWriter
                    .WriteStartDocument()
                    .WriteStartElement("nfse:ConsultarNfseServicoTomadoEnvio")
                    .WriteAttributeString("xmlns:nfse", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("nfse:Consulente")
                    .WriteStartElement("nfse:CpfCnpj")
                    .WriteElementString("nfse:Cnpj", Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteStartElement("nfse:PeriodoCompetencia")
                    .WriteElementString("nfse:DataInicial", dataInicial)
                    .WriteElementString("nfse:DataFinal", dataFinal)
                    .WriteEndElement()

                    .WriteStartElement("nfse:Tomador")
                    .WriteStartElement("nfse:CpfCnpj")
                    ' An 11-character cpfCnpj is sent as Cpf and any other length as Cnpj, so 14
                    ' digits go out as Cnpj.
                    .WriteElementString(If(cpfCnpj.Length = 11, "nfse:Cpf", "nfse:Cnpj"), cpfCnpj)
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteElementString("nfse:Pagina", "1")
                    .WriteEndElement()
                End With
                xmlTextWriter.Close()
            Catch ex As Exception
                If xmlTextWriter IsNot Nothing Then xmlTextWriter.Close()
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarNfseServicoTomadoEnvio."), MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            Return PATH
        End Function

        ''' <summary>
        ''' Writes a ConsultarNfseFaixaEnvio request for an NFS-e number range and returns the file
        ''' path or String.Empty.
        ''' </summary>
        Public Shared Function ConsultarNfseFaixaEnvio(codEmpresa As String, notaInicial As String, notaFinal As String) As String
            ' The path is keyed by the current lot, series, company and the first number of the
            ' range.
            Dim path As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfseFaixa, False, Funcoes.vNUMEROLOTE, 0, 0, Funcoes.vSERIE, codEmpresa, notaInicial, False)
            Try
                If File.Exists(path) Then File.Delete(path)
            Catch
            End Try
            Dim xmlTextWriter As New XmlTextWriter(path, System.Text.Encoding.UTF8)
            xmlTextWriter.Formatting = Formatting.Indented

            Try
                With xmlTextWriter
                    .WriteStartDocument()
                    .WriteStartElement("nfse:ConsultarNfseFaixaEnvio")
                    .WriteAttributeString("xmlns:nfse", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("nfse:Prestador")
                    .WriteStartElement("nfse:CpfCnpj")
                    .WriteElementString("nfse:Cnpj", Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteStartElement("nfse:Faixa")
                    .WriteElementString("nfse:NumeroNfseInicial", notaInicial)
                    .WriteElementString("nfse:NumeroNfseFinal", notaFinal)
                    .WriteEndElement()

                    ' As in the other consults, only the first page of the range is requested.
                    .WriteElementString("nfse:Pagina", "1")
                    .WriteEndElement()
                End With
                xmlTextWriter.Close()
            Catch ex As Exception
                If xmlTextWriter IsNot Nothing Then xmlTextWriter.Close()
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarNfseFaixaEnvio."), MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            Return path
        End Function

    End Class
End Namespace
