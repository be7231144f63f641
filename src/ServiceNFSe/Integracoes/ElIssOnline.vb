' Builds the XML "LoteRps" batch of RPS documents for the municipal NFS-e service and writes it to
' disk. GerarXml gets the target path from RetornaPathPorServico and asks MontarXml to write the
' whole batch there. It then calls MontarXml again once per note, writing a one-RPS lot to a
' temporary file that GravarXmlRps stores before the file is deleted. Both methods read shared
' state (vNUMEROLOTE, vCODEMPRESA, dadosEmpresa, dadosConfigurador), which must be filled before
' GerarXml is called. Failure reaches the caller as an empty path.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Namespace Integracoes
Partial Public Class ElIssOnline

    ''' <summary>
    '''     Monta o XML do LOTE de RPS
    ''' </summary>
    ''' <param name="listaNotas"></param>
    ''' <param name="path"> Caminho aonde iremos gerar o arquivo de envio de RPS </param>
    Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean
        ' The writer is created before the Try, so an error opening the path is not caught here
        ' but by the caller's handler. UTF8Encoding(False) writes the file without a byte-order
        ' mark.
        Dim EnvioRps As New XmlTextWriter(path, New UTF8Encoding(False))
        Try

            With EnvioRps
                .Formatting = Formatting.Indented
                .WriteStartDocument()
                .WriteStartElement("LoteRps")
                .WriteAttributeString("xmlns", "http://www.el.com.br/nfse/xsd/el-nfse.xsd")
                .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                .WriteAttributeString("xsi:schemaLocation", "http://www.el.com.br/nfse/xsd/el-nfse.xsd el-nfse.xsd ")

                ' Lot Id is the four-digit current year followed by the lot number left-padded
                ' with zeros to 11 characters, e.g. lot "57" gives the year then "00000000057".
                ' PadLeft never truncates a longer number.
                .WriteElementString("Id", DateTime.Now.Year & vNUMEROLOTE.PadLeft(11, "0"c))
                .WriteElementString("NumeroLote", vNUMEROLOTE)
                .WriteElementString("QuantidadeRps", listaNotas.Count.ToString)

                .WriteStartElement("IdentificacaoPrestador")
                .WriteElementString("CpfCnpj", dadosEmpresa.CNPJ)
                .WriteElementString("IndicacaoCpfCnpj", "2")
                ' InscricaoMunicipal is left out entirely when blank, both here and in the per-RPS
                ' copy below.
                If String.IsNullOrWhiteSpace(dadosEmpresa.IM) = False Then
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                End If
                .WriteEndElement()

                .WriteStartElement("ListaRps")
                For Each nota In listaNotas
                    .WriteStartElement("Rps")
                    .WriteElementString("Id", DateTime.Now.Year & nota.NumeroRps.PadLeft(11, "0"c))

                    ' Prefers the note's service-location IBGE code and falls back to the
                    ' client's. LocalPrestacao is "2" when that code equals the company's IBGE
                    ' code and "1" otherwise.
                    Dim cidadeInc = If(String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico) = False, nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais)
                    .WriteElementString("LocalPrestacao", If(dadosEmpresa.IBGE = cidadeInc, "2", "1"))
                    .WriteElementString("IssRetido", If(nota.DeduzISS, "2", "1"))
                    .WriteElementString("DataEmissao", nota.DataEmissao)
                    .WriteStartElement("IdentificacaoRps")
                    ' Example: DataEmissao starting with a four-digit year and NumeroRps "123"
                    ' gives that year followed by "0000123". DataEmissao is assumed to begin with
                    ' the year.
                    .WriteElementString("Numero", Left(nota.DataEmissao, 4) & nota.NumeroRps.PadLeft(7, "0"c))
                    .WriteElementString("Serie", nota.SerieRps)
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement()

                    ' The provider's identification is repeated inside every RPS, in addition to
                    ' the lot header above.
                    .WriteStartElement("DadosPrestador")
                    .WriteStartElement("IdentificacaoPrestador")
                    .WriteElementString("CpfCnpj", dadosEmpresa.CNPJ)
                    .WriteElementString("IndicacaoCpfCnpj", "2")
                    If String.IsNullOrWhiteSpace(dadosEmpresa.IM) = False Then
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    End If
                    .WriteEndElement()

                    .WriteElementString("RazaoSocial", dadosEmpresa.RazaoSocial)
                    .WriteElementString("NomeFantasia", dadosEmpresa.NomeFantasia)
                    .WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                    .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                    .WriteElementString("NaturezaOperacao", nota.ClienteNaturezaOperacao)
                    .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)


                    ' The provider address carries no LogradouroNumero, unlike the tomador address
                    ' below.
                    .WriteStartElement("Endereco")
                    .WriteElementString("Logradouro", dadosEmpresa.Endereco)

                    .WriteElementString("Bairro", dadosEmpresa.Bairro)
                    .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                    .WriteElementString("Municipio", dadosEmpresa.Cidade)
                    .WriteElementString("Uf", dadosEmpresa.UF)
                    .WriteElementString("Cep", dadosEmpresa.CEP)
                    .WriteEndElement()


                    ' Contato is opened only when at least one child will be written, so an empty
                    ' Contato element is never produced.
                    If String.IsNullOrWhiteSpace(dadosEmpresa.Telefone) = False OrElse
                       String.IsNullOrWhiteSpace(dadosEmpresa.Email) = False Then
                        .WriteStartElement("Contato")
                        If String.IsNullOrWhiteSpace(dadosEmpresa.Telefone) = False Then
                            .WriteElementString("Telefone", dadosEmpresa.Telefone)
                        End If

                        If String.IsNullOrWhiteSpace(dadosEmpresa.Email) = False Then
                            .WriteElementString("Email", dadosEmpresa.Email)
                        End If
                        .WriteEndElement()
                    End If
                    .WriteEndElement()

                    .WriteStartElement("DadosTomador")
                    .WriteStartElement("IdentificacaoTomador")
                    ' CnpjCpf carries a textual "Cpf" or "Cnpj" marker that is stripped here. For
                    ' example, "Cpf12345678901" becomes "12345678901" with indicator "1". The
                    ' match is case-sensitive.
                    .WriteElementString("CpfCnpj", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    .WriteElementString("IndicacaoCpfCnpj", If(nota.CnpjCpf.Contains("Cpf"), "1", "2"))
                    If String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) = False Then
                        .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                    End If
                    .WriteEndElement()

                    .WriteElementString("RazaoSocial", nota.ClienteRazao)
                    .WriteElementString("NomeFantasia", nota.ClienteFantasia)
                    .WriteStartElement("Endereco")
                    .WriteElementString("Logradouro", nota.Endereco)
                    ' LogradouroNumero is written for every configuration except NaoEnviar.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("LogradouroNumero", nota.EnderecoNumero)
                    End If
                    .WriteElementString("Bairro", nota.Bairro)
                    .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                    .WriteElementString("Municipio", nota.Cidade)
                    .WriteElementString("Uf", nota.Estado)
                    .WriteElementString("Cep", nota.Cep)

                    .WriteEndElement()

                    If String.IsNullOrWhiteSpace(nota.ClienteTelefone) = False OrElse
                       String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) = False Then
                        .WriteStartElement("Contato")
                        If String.IsNullOrWhiteSpace(nota.ClienteTelefone) = False Then
                            .WriteElementString("Telefone", nota.ClienteTelefone)
                        End If

                        If String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) = False Then
                            .WriteElementString("Email", nota.ClienteEmailNotaDigital)
                        End If
                        .WriteEndElement()

                    End If
                    .WriteEndElement() '</DadosTomador>

                    .WriteStartElement("Servicos")
                    .WriteStartElement("Servico")
                    If String.IsNullOrWhiteSpace(nota.CodigoCnae) = False Then
                        .WriteElementString("CodigoCnae", nota.CodigoCnae)
                    End If

                    ' Joins the first two and last two characters with a dot, so "1401" and
                    ' "14.01" both become "14.01". The same value is sent as the municipal code on
                    ' the next line.
                    .WriteElementString("CodigoServico116", Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2))
                    .WriteElementString("CodigoServicoMunicipal", Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2))
                    .WriteElementString("Quantidade", "1")
                    .WriteElementString("Unidade", "UN")
                    ' With SeparaServicos, the note's own DiscriminacaoServico is overwritten with
                    ' text built from its items. Because it restarts from "" each time, the
                    ' repeated per-note call from GerarXml rebuilds the same text instead of
                    ' appending. If Operacao matches neither branch, the stored text is kept.
                    If dadosConfigurador.SeparaServicos Then
                        If nota.Operacao.Contains("OS") Then
                            nota.DiscriminacaoServico = ""
                            Dim Item As New ItemOS
                            For i As Integer = 0 To nota.ListaItensOS.Count - 1
                                Item = nota.ListaItensOS(i)
                                ' Each OS item becomes "Descricao - R$: value" plus a line break.
                                ' The value is formatted with Format, not with the invariant
                                ' culture used for the value elements below.
                                nota.DiscriminacaoServico += Item.Descricao & " - R$: " & Format(Item.ValorTotal, "0.00") + vbNewLine
                            Next
                        ElseIf (nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso")) Then
                            nota.DiscriminacaoServico = ""
                            Dim Item As New ItemServicosAdicionais
                            For i As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                Item = nota.ListaItensServicosAdicionais(i)
                                ' A single additional-service item is listed by description only.
                                ' With two or more items, each line also carries its unit value.
                                If nota.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                    nota.DiscriminacaoServico += Item.Descricao + vbNewLine
                                Else
                                    nota.DiscriminacaoServico += Item.Descricao & " - R$: " & Format(Item.ValorUnitario, "0.00") + vbNewLine
                                End If
                            Next
                        End If
                    End If
                    Dim descricao As String = nota.DiscriminacaoServico
                    ' With SeparaServicos, the item text already ends each line with vbNewLine, so
                    ' no separator is added before VENCIMENTO. Otherwise a line break is inserted
                    ' first.
                    If dadosConfigurador.ExibeVencimentoNota AndAlso String.IsNullOrWhiteSpace(nota.DataVencimento) = False Then
                        If dadosConfigurador.SeparaServicos Then
                            descricao += "VENCIMENTO: " & nota.DataVencimento
                        Else
                            descricao += vbNewLine & "VENCIMENTO: " & nota.DataVencimento
                        End If
                    End If
                    ' Drops one trailing CR LF pair (two characters), e.g. "A" CR LF "B" CR LF
                    ' becomes "A" CR LF "B".
                    descricao = If(descricao.EndsWith(vbNewLine), Mid(descricao, 1, descricao.Length - 2), descricao)
                    ' Special characters are removed first and accents afterwards, on the final
                    ' text including the due date.
                    descricao = RemoveAcentos(removerCaracteresEspeciais(descricao))

                    .WriteElementString("Descricao", descricao)
                    ' Invariant culture guarantees a dot separator, e.g. 5 gives "5.0000" here and
                    ' 1234.5 gives "1234.50" on the F2 lines.
                    .WriteElementString("Aliquota", nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorServico", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorIssqn", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    ' Discount is always sent as zero at both service and totals level.
                    .WriteElementString("ValorDesconto", "0.00")
                    .WriteEndElement() '</Servico>
                    .WriteEndElement() '</Servicos>

                    .WriteStartElement("Valores")
                    .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorDeducoes", "0.00")
                    ' Each federal retention is reported only when its Deduz flag is set.
                    ' Otherwise "0.00" is sent regardless of the stored value.
                    .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    If nota.DeduzISS Then
                        .WriteElementString("ValorIssRetido", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    End If
                    .WriteEndElement()

                    Dim observacaoIbpt = ""
                    ' The tax-transparency text is produced only when usaTransparenciaImpostos is
                    ' exactly "1".
                    If (nota.usaTransparenciaImpostos = "1") Then
                        If nota.tipoIndiceUtilizado = "0" Then
                            ' Val turns the looked-up text into a number, yielding 0 when it is
                            ' not numeric, and F2 fixes two decimals. The amount shown beside it
                            ' comes from percentualPadrao, not from this lookup.
                            Dim percentual As String = Val(pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'")).ToString("F2", CultureInfo.InvariantCulture)
                            observacaoIbpt = $"Valor aproximado dos tributos R$ {nota.percentualPadrao} ({percentual}%) - Lei N. 12.741/2012"
                        ElseIf Not String.IsNullOrWhiteSpace(nota.textoIbpt) Then
                            observacaoIbpt = nota.textoIbpt
                        Else
                            ' The amount is the first five characters of percentualServico's text,
                            ' e.g. 123.456 shows as "123.4".
                            observacaoIbpt = "Valor aproximado dos tributos R$ " & Mid(nota.percentualServico.ToString, 1, 5) & " (" & nota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"
                        End If
                    End If

                    ' When observacaoIbpt is empty, this leaves a trailing line break that the
                    ' next line removes. For example, "Obs" becomes "Obs", and two empty parts
                    ' become "".
                    Dim observacao As String = $"{nota.ObservacoesServico}{vbNewLine}{observacaoIbpt}"
                    observacao = If(observacao.EndsWith(vbNewLine), Mid(observacao, 1, observacao.Length - 2), observacao)
                    .WriteElementString("Observacao", RemoveAcentos(removerCaracteresEspeciais(observacao)))

                    ' Status is copied from the note unchanged.
                    .WriteElementString("Status", nota.Status)
                    .WriteEndElement() 'Fecha Rps
                Next
            End With

            ' Closes the innermost open element, ListaRps, with a full end tag even when the list
            ' is empty. Close then ends LoteRps and the document.
            EnvioRps.WriteFullEndElement() 'Lote RPS
            EnvioRps.Close()

        Catch ex As Exception
            ' Closing releases the file handle, and the partially written file is left on disk.
            ' The caller only sees False.
            EnvioRps.Close()
            finalizarSqlTransaction()
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    '''    Gera o XML de Envio de RPS e retorna o caminho       
    ''' </summary>
    ''' <param name="listaNotas"></param>
    ''' <returns></returns>
    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
        ' The path depends on the shared lot, number range, series and company values, so they
        ' must be set before calling.
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
        Try

            ' Removes a file left at the same path by an earlier run before the new lot is
            ' written.
            If File.Exists(path) Then
                File.Delete(path)
            End If

            ' MontarXml has already closed its writer when it returns False, so only the empty
            ' path signals failure.
            If Not MontarXml(listaNotas, path) Then
                Return String.Empty
            End If
            ' Each note is rewritten as its own one-RPS lot with the same lot number, stored
            ' through GravarXmlRps, and then its temporary file is deleted.
            listaNotas.ForEach(Sub(x)
                                   ' The temporary name combines RPS number and series, so two
                                   ' notes with equal number and series would reuse the same file
                                   ' in turn.
                                   Dim pathOnline As String = $"{Application.StartupPath}\TempOnline{x.NumeroRps}_{x.SerieRps}.xml"
                                   MontarXml(New List(Of NotaDados) From {x}, pathOnline)
                                   GravarXmlRps(pathOnline, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(pathOnline)
                               End Sub)
        Catch ex As Exception
            ' Any exception, including one from the per-note loop after the batch file was
            ' written, makes the method return an empty path after showing the error details.
            path = String.Empty
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Information, "Atenção")
        End Try
        Return path
    End Function

End Class
End Namespace
