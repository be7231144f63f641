' Builds an NFSe lot request (EnviarLoteRpsEnvio) from a list of NotaDados and writes it to an XML
' file. GerarXml works out the lot file path, deletes any old copy and calls MontarXml once for
' the whole list. It then calls MontarXml again for each note on a one-item list written to a
' temporary file, passes that file to GravarXmlRps and deletes it. MontarXml reads shared state
' such as vNUMEROLOTE, dadosEmpresa and dadosConfigurador, and it changes each note's
' DiscriminacaoServico as it writes. An empty string from GerarXml means failure.
Imports System.IO
Imports ServiceNFSe.Util.Funcoes
Imports System.Xml
Imports ServiceNFSe.Models
Imports System.Globalization

Namespace Integracoes
    Public Class VvIssXml
        ''' <summary>
        ''' Returns True once the file is fully written. On any exception it closes the writer,
        ''' calls finalizarSqlTransaction, shows the error and returns False, so a partly written
        ''' file can be left at path.
        ''' </summary>
        Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean
            ' The writer creates or overwrites the file at path, encoded as UTF-8.
            Dim writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
            Try
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()

                    .WriteStartElement("EnviarLoteRpsEnvio")
                    .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                    .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("LoteRps")
                    ' The lot Id is "ID" followed by the lot number, so lot 15 gives "ID15".
                    .WriteAttributeString("Id", "ID" & vNUMEROLOTE)
                    .WriteAttributeString("versao", "2.01")
                    .WriteElementString("NumeroLote", vNUMEROLOTE)

                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()

                    ' Left cuts the municipal registration to 15 characters and passes shorter
                    ' values through unchanged.
                    .WriteElementString("InscricaoMunicipal", Left(dadosEmpresa.IM, 15))
                    .WriteElementString("QuantidadeRps", listaNotas.Count.ToString())
                    .WriteStartElement("ListaRps")

                    For Each x As NotaDados In listaNotas
                        .WriteStartElement("Rps")
                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        ' The lot number and RPS number are joined with no separator: lot 15 and
                        ' RPS 302 give "ID15302".
                        .WriteAttributeString("Id", "ID" & vNUMEROLOTE & x.NumeroRps)

                        .WriteStartElement("Rps")
                        .WriteAttributeString("Id", "ID" & x.NumeroRps)

                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", x.NumeroRps)
                        .WriteElementString("Serie", x.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()

                        ' Only the first 10 characters of DataEmissao are sent, and Competencia
                        ' below reuses the same value.
                        .WriteElementString("DataEmissao", Left(x.DataEmissao, 10))
                        .WriteElementString("Status", x.Status)
                        .WriteEndElement()

                        .WriteElementString("Competencia", Left(x.DataEmissao, 10))

                        .WriteStartElement("Servico")
                        .WriteStartElement("Valores")
                        ' F2 with InvariantCulture always gives a dot decimal separator whatever
                        ' the machine's culture, so 1234.5 becomes "1234.50".
                        .WriteElementString("ValorServicos", x.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducoes", "0.00")
                        ' Each federal withholding is sent only when its Deduz flag is set.
                        ' Otherwise the element is written as "0.00".
                        .WriteElementString("ValorPis", If(x.DeduzPIS, x.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorCofins", If(x.DeduzCOFINS, x.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorInss", If(x.DeduzINSS, x.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorIr", If(x.DeduzIR, x.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorCsll", If(x.DeduzCSLL, x.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("OutrasRetencoes", x.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIss", x.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        ' AliquotaISS is a fraction scaled to a percent. Format follows the
                        ' current culture, so the comma is swapped for a dot: 0.05 gives "5,00",
                        ' which becomes "5.00".
                        .WriteElementString("Aliquota", Format(x.AliquotaISS * 100, "0.00").Replace(",", "."))
                        .WriteElementString("DescontoIncondicionado", "0.00")
                        .WriteElementString("DescontoCondicionado", "0.00")

                        .WriteEndElement()

                        ' "1" means the ISS is withheld and "2" means it is not.
                        .WriteElementString("IssRetido", If(x.DeduzISS, "1", "2"))
                        ' Takes the first two and last two characters around a dot, so "0107"
                        ' becomes "01.07". A value already written as "01.07" also comes out as
                        ' "01.07".
                        .WriteElementString("ItemListaServico", Left(x.ItemListaServico, 2) & "." & Microsoft.VisualBasic.Right(x.ItemListaServico, 2))

                        ' For units 425 and 343 the municipal taxation code is sent in the
                        ' CodigoCnae element instead of the CNAE.
                        If dadosEmpresa.Unidade = "425" Or dadosEmpresa.Unidade = "343" Then
                            .WriteElementString("CodigoCnae", x.CodigoTributacaoMunicipio)
                        Else
                            .WriteElementString("CodigoCnae", x.CodigoCnae)
                        End If

                        ' With SeparaServicos on, the description is rebuilt from the note's item
                        ' lists, with "#BR#" ending each item. Unit 425 never takes the OS branch
                        ' and always falls into the additional-services branch.
                        If dadosConfigurador.SeparaServicos Then
                            If x.Operacao.Contains("OS") And dadosEmpresa.Unidade <> "425" Then
                                x.DiscriminacaoServico = ""
                                Dim itemOs As New ItemOS
                                For i As Integer = 0 To x.ListaItensOS.Count - 1
                                    itemOs = x.ListaItensOS(i)
                                    ' Each OS item appends "description - R$: value#BR#". The
                                    ' value is formatted with the current culture, so it may use a
                                    ' comma.
                                    x.DiscriminacaoServico &= itemOs.Descricao & " - R$: " & Format(itemOs.ValorTotal, "0.00") & "#BR#"
                                Next
                            ElseIf x.Operacao.Contains("FatLote") Or x.Operacao.Contains("FatAvulso") Or dadosEmpresa.Unidade = "425" Then
                                x.DiscriminacaoServico = ""
                                Dim itemAdicional As New ItemServicosAdicionais
                                For i As Integer = 0 To x.ListaItensServicosAdicionais.Count - 1
                                    itemAdicional = x.ListaItensServicosAdicionais(i)
                                    ' Count - 1 = 0 means there is a single additional item. That
                                    ' item is written as its description only, with no value.
                                    If x.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                        x.DiscriminacaoServico &= itemAdicional.Descricao & "#BR#"
                                    Else
                                        x.DiscriminacaoServico &= itemAdicional.Descricao & " - R$: " & Format(itemAdicional.ValorUnitario, "0.00") & "#BR#"
                                    End If
                                Next
                            End If
                        End If

                        ' The EndsWith check stops a second "Vencimento" from being added. The
                        ' note object is changed here, and GerarXml runs MontarXml twice for each
                        ' note.
                        If dadosConfigurador.ExibeVencimentoNota And x.DataVencimento <> String.Empty And Not x.DiscriminacaoServico.EndsWith("Vencimento: " & x.DataVencimento) Then
                            If dadosConfigurador.SeparaServicos Then
                                ' With SeparaServicos on, the text already ends with "#BR#" from
                                ' the item loop, so no separator is added before the due date.
                                x.DiscriminacaoServico &= "Vencimento: " & x.DataVencimento
                            Else
                                x.DiscriminacaoServico &= "#BR#Vencimento: " & x.DataVencimento
                            End If
                        End If

                        ' Mid is 1-based: it removes a trailing four-character "#BR#" so the
                        ' description does not end in an empty break.
                        x.DiscriminacaoServico = If(x.DiscriminacaoServico.EndsWith("#BR#"), Mid(x.DiscriminacaoServico, 1, x.DiscriminacaoServico.Length - 4), x.DiscriminacaoServico)

                        ' When usaTransparenciaImpostos is "1", an approximate-tax sentence is
                        ' added after the description. tipoIndiceUtilizado picks a stored
                        ' percentage ("0") or the IBPT figures.
                        If x.usaTransparenciaImpostos = "1" Then
                            If x.tipoIndiceUtilizado = "0" Then
                                ' Looks up the percentage in dadosEntidades under CodEntidade 227
                                ' for the current company code.
                                Dim percentual As String = CStr(pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'"))
                                ' The dot is replaced with a comma before CDec, so the stored text
                                ' is parsed as a comma-decimal number and then formatted with two
                                ' decimals.
                                percentual = Format(CDec(percentual.Replace(".", ",")), "0.00")
                                .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(x.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & x.percentualPadrao.ToString() & " (" & percentual & "%) - Lei N. 12.741/2012", 2000))
                            Else
                                ' Mid keeps only the first five characters of percentualServico's
                                ' text.
                                .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(x.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & Mid(x.percentualServico.ToString(), 1, 5) & " (" & x.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT", 2000))
                            End If
                        Else
                            ' Special characters are removed first, then the text is cut to 2000
                            ' characters.
                            .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(x.DiscriminacaoServico), 2000))
                        End If

                        ' The client's IBGE code is used when the service-location code is blank
                        ' or only whitespace.
                        .WriteElementString("CodigoMunicipio", If(String.IsNullOrWhiteSpace(x.IbgePrestacaoServico), x.IbgeClienteDadosGerais, x.IbgePrestacaoServico))
                        .WriteElementString("ExigibilidadeISS", x.ClienteNaturezaOperacao) '1 – Exigível 2 – Não incidência 3 – Isenção 4 – Exportação 5 – Imunidade 6 – Exigibilidade Suspensa por Decisão Judicial 7 – Exigibilidade suspensa por processo administrativo
                        ' The incidence municipality falls back to the client's IBGE code only
                        ' when the value is exactly empty.
                        .WriteElementString("MunicipioIncidencia", If(x.IbgeIncidenciaIss = String.Empty, x.IbgeClienteDadosGerais, x.IbgeIncidenciaIss))
                        .WriteEndElement()

                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        ' The provider's municipal registration is left out when it is empty.
                        If dadosEmpresa.IM <> String.Empty Then .WriteElementString("InscricaoMunicipal", Left(dadosEmpresa.IM, 15))
                        .WriteEndElement()

                        .WriteStartElement("Tomador")
                        .WriteStartElement("IdentificacaoTomador")

                        .WriteStartElement("CpfCnpj")
                        ' CnpjCpf carries a "Cpf" or "Cnpj" marker that picks the element name and
                        ' is then removed. For example "Cpf12345678900" gives
                        ' <Cpf>12345678900</Cpf>.
                        .WriteElementString(If(x.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), x.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteEndElement()

                        ' The client's registration is sent only when it is not blank and
                        ' LimpaCaracteres leaves a numeric value.
                        If Not String.IsNullOrWhiteSpace(x.ClienteInscricaoMunicipal) And IsNumeric(LimpaCaracteres(x.ClienteInscricaoMunicipal)) Then
                            .WriteElementString("InscricaoMunicipal", LimpaCaracteres(x.ClienteInscricaoMunicipal))
                        End If

                        .WriteEndElement()

                        .WriteElementString("RazaoSocial", Left(x.ClienteRazao, 115))

                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", Left(x.Endereco, 125))

                        ' The street number is left out only when the configuration says
                        ' NaoEnviar.
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("Numero", Left(x.EnderecoNumero, 10))
                        End If
                        If x.ComplementoEndereco <> String.Empty Then .WriteElementString("Complemento", Left(x.ComplementoEndereco, 60))

                        .WriteElementString("Bairro", Left(x.Bairro, 60))
                        .WriteElementString("CodigoMunicipio", x.IbgeNotaFiscal)
                        .WriteElementString("Uf", x.Estado)
                        .WriteElementString("Cep", x.Cep)
                        .WriteEndElement()

                        ' Contato is opened only when there is a phone or an email, so an empty
                        ' element is never written.
                        If x.ClienteTelefone <> String.Empty Or x.ClienteEmailNotaDigital <> String.Empty Then
                            .WriteStartElement("Contato")
                            If x.ClienteTelefone <> String.Empty Then .WriteElementString("Telefone", x.ClienteTelefone)
                            If x.ClienteEmailNotaDigital <> String.Empty Then .WriteElementString("Email", Left(x.ClienteEmailNotaDigital, 80))
                            .WriteEndElement()
                        End If

                        .WriteEndElement()
                        .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                        .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

                        .WriteEndElement()

                        ' Closes the outer Rps opened at the top of the loop. The inner Rps,
                        ' InfDeclaracaoPrestacaoServico and the other groups are already closed by
                        ' this point.
                        .WriteFullEndElement()
                    Next
                End With
                ' Close flushes the file and also ends the ListaRps, LoteRps and root elements
                ' that are still open.
                writer.Close()
            Catch ex As Exception
                writer.Close()
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "MontarXml"), vbInformation, "Informacao")
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Returns the path of the lot file, or an empty string if building the lot or any
        ''' single-RPS file fails.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Dim path = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
            Try
                ' An old lot file at the same path is removed before it is rebuilt.
                If File.Exists(path) Then File.Delete(path)
                If Not MontarXml(listaNotas, path) Then Return String.Empty
                listaNotas.ForEach(Sub(x)
                                       ' An empty path marks an earlier failure. Return only
                                       ' leaves this lambda call, so each later note is skipped
                                       ' one by one.
                                       If path = String.Empty Then Return
                                       ' The temporary file is named by RPS number and series, for
                                       ' example TempVvIssXml302_A.xml, and is placed in the
                                       ' application's startup folder.
                                       Dim path2 = $"{Application.StartupPath}\TempVvIssXml{x.NumeroRps}_{x.SerieRps}.xml"
                                       If Not MontarXml(New List(Of NotaDados)({x}), path2) Then
                                           File.Delete(path2)
                                           ' Clearing path makes GerarXml return empty, but the
                                           ' lot file written above stays on disk.
                                           path = String.Empty
                                           Return
                                       End If
                                       ' Each RPS is stored on its own from a one-note copy of the
                                       ' lot XML, keyed by company, lot, number and series.
                                       GravarXmlRps(path2, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                       File.Delete(path2)
                                   End Sub)
            Catch ex As Exception
                ' Any exception, including one from file deletion or GravarXmlRps, also ends the
                ' SQL transaction and leads to an empty return.
                path = String.Empty
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), vbCritical, "Erro")
            End Try

            Return path
        End Function
    End Class
End Namespace
