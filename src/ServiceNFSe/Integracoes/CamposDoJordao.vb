' Writes service invoice data as XML: an nfe root with one notafiscal element per note, holding
' provider, taker, service-location and service-detail sections. GerarXml picks the batch file
' path, removes any old file there and calls MontarXml for the whole list. It then calls MontarXml
' again for each note, writing into a temporary file that is handed to Funcoes.GravarXmlRps and
' deleted. MontarXml rewrites each note's DiscriminacaoServico while writing, so GerarXml saves
' the descriptions first and puts them back before the per-note pass. On failure both end the SQL
' transaction through Funcoes.finalizarSqlTransaction and show a message box.
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports ServiceNFSe.ClassesDeDados
Imports ServiceNFSe.ClassesDoSistema
Imports ServiceNFSe.Models
Imports System.Xml
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes
Imports ServiceNFSe.DAO
Imports System.Xml.Serialization
Imports System.IO.Compression
Imports Enumeradores


Namespace Integracoes
Public Class CamposDoJordao

#Region "Methods"

    ''' <summary>
    ''' Writes every note in listaNotas to path and returns True. Any exception, including a
    ''' document number too short for its mask, goes to the catch block, which closes the writer,
    ''' ends the SQL transaction, shows the error and returns False.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean

        Dim xmlGeracao As New XmlTextWriter(path, Encoding.UTF8)
        xmlGeracao.Formatting = Formatting.Indented

        Dim cnpjCpf As String = String.Empty
        Try
            xmlGeracao.WriteStartDocument()

            xmlGeracao.WriteStartElement("nfe")

            For Each nota As NotaDados In listaNotas
                With xmlGeracao

                    .WriteStartElement("notafiscal")

                    'Dados do Prestador
                    .WriteStartElement("dadosprestador")

                    .WriteElementString("im", Left(Funcoes.dadosEmpresa.IM, 9))
                    .WriteElementString("numeronota", nota.NumeroRps.PadLeft(6, "0"))
                    .WriteElementString("dataemissao", Format(CDate(nota.DataEmissao), "dd/MM/yyyy"))

                    .WriteEndElement()

                    'Dados do Tomador
                    .WriteStartElement("dadostomador")

                    ' CnpjCpf carries a "Cpf" or "Cnpj" marker in front of the digits. "Cpf"
                    ' selects type F and the 11-digit mask; anything else selects J and the
                    ' 14-digit mask.
                    .WriteElementString("tipodoc", If(nota.CnpjCpf.Contains("Cpf"), "F", "J"))
                    If (nota.CnpjCpf.Contains("Cpf")) Then
                        cnpjCpf = nota.CnpjCpf.Replace("Cpf", "")
                        ' Example: "Cpf12345678901" becomes 123.456.789-01. Fewer than 11 digits
                        ' makes Substring throw, and MontarXml then returns False.
                        .WriteElementString("documento", cnpjCpf.Substring(0, 3) & "." & cnpjCpf.Substring(3, 3) _
                                                              & "." & cnpjCpf.Substring(6, 3) & "-" & cnpjCpf.Substring(9, 2))
                    Else
                        cnpjCpf = nota.CnpjCpf.Replace("Cnpj", "")
                        ' Example: "Cnpj12345678000195" becomes 12.345.678/0001-95.
                        .WriteElementString("documento", cnpjCpf.Substring(0, 2) & "." & cnpjCpf.Substring(2, 3) _
                                                                      & "." & cnpjCpf.Substring(5, 3) & "/" & cnpjCpf.Substring(8, 4) _
                                                                      & "-" & cnpjCpf.Substring(12, 2))
                    End If
                    .WriteElementString("nometomador", Left(nota.ClienteRazao, 50))
                    .WriteElementString("pais", "BRASIL")
                    .WriteElementString("logradouro", Left(nota.Endereco, 50))
                    If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> FormaEnvioNumeroEndereco.NaoEnviar Then
                        ' S/N is sent as six zeros. Other numbers are left-padded, so "45" becomes
                        ' "000045", and longer values are sent whole.
                        .WriteElementString("numero", If(nota.EnderecoNumero = "S/N", "000000", nota.EnderecoNumero.PadLeft(6, "0")))
                    End If
                    ' Empty complement and e-mail fields get the fixed texts SEM COMPLEMENTO and
                    ' NT instead of being sent blank.
                    .WriteElementString("complemento", If(nota.ComplementoEndereco = String.Empty, "SEM COMPLEMENTO", Left(nota.ComplementoEndereco, 35)))
                    .WriteElementString("bairro", Left(nota.Bairro, 50))
                    .WriteElementString("uf", nota.Estado)
                    .WriteElementString("cidade", Left(nota.Cidade, 50))
                    .WriteElementString("cep", nota.Cep)
                    .WriteElementString("email", If(nota.ClienteEmailNotaDigital = String.Empty, "NT", nota.ClienteEmailNotaDigital))

                    .WriteEndElement()

                    'Dados do Local de Prestacao de Servico

                    .WriteStartElement("dadosservico")

                    .WriteElementString("pais", "BRASIL")
                    ' The service location uses the Cliente address fields, while the taker
                    ' section above uses the note's own address fields.
                    .WriteElementString("logradouro", Left(nota.ClienteEndereco, 50))
                    If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("numero", If(nota.ClienteEnderecoNumero = "S/N", "000000", nota.ClienteEnderecoNumero.PadLeft(6, "0")))
                    End If
                    .WriteElementString("complemento", If(nota.ClienteComplementoEndereco = String.Empty, "SEM COMPLEMENTO", Left(nota.ClienteComplementoEndereco, 35)))
                    .WriteElementString("bairro", Left(nota.ClienteBairro, 50))
                    .WriteElementString("uf", nota.ClienteEstado)
                    .WriteElementString("cidade", Left(nota.ClienteCidade, 50))
                    .WriteElementString("cep", nota.ClienteCEP)

                    .WriteEndElement() 'dadosservico


                    'Itens
                    .WriteStartElement("detalheservico")

                    ' Only one item element is written per note; the line items are folded into
                    ' its description text.
                    .WriteStartElement("item")

                    ' With SeparaServicos, OS notes rebuild the description as one line per item
                    ' with its total. FatLote and FatAvulso notes get one line per additional
                    ' service and show unit values only when there is more than one item. Other
                    ' operations keep their existing description.
                    If Funcoes.dadosConfigurador.SeparaServicos Then
                        If (nota.Operacao.Contains("OS")) Then
                            nota.DiscriminacaoServico = ""
                            Dim item As New ItemOS
                            For i As Integer = 0 To nota.ListaItensOS.Count - 1
                                item = nota.ListaItensOS.Item(i)
                                nota.DiscriminacaoServico += item.Descricao + " - R$: " + Format(item.ValorTotal, "0.00") + vbNewLine
                            Next
                        ElseIf (nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso")) Then

                            nota.DiscriminacaoServico = ""

                            Dim item As New ItemServicosAdicionais
                            For i As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                item = nota.ListaItensServicosAdicionais.Item(i)
                                If (nota.ListaItensServicosAdicionais.Count - 1 = 0) Then
                                    nota.DiscriminacaoServico += item.Descricao + vbNewLine
                                Else
                                    nota.DiscriminacaoServico += item.Descricao + " - R$: " + Format(item.ValorUnitario, "0.00") + vbNewLine
                                End If
                            Next
                        End If
                    End If

                    ' With SeparaServicos the rebuilt text already ends in a line break, so the
                    ' due date is appended directly; otherwise a line break is added first.
                    If (Funcoes.dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty) Then
                        If Funcoes.dadosConfigurador.SeparaServicos Then
                            nota.DiscriminacaoServico += "VENCIMENTO: " & nota.DataVencimento
                        Else
                            nota.DiscriminacaoServico += vbNewLine & "VENCIMENTO: " & nota.DataVencimento
                        End If
                    End If

                    ' Removes one trailing CR LF pair, so "ITEM" followed by vbNewLine becomes
                    ' "ITEM". The next line also strips accents and special characters from the
                    ' note's own field, which is why GerarXml keeps a copy.
                    nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith(vbNewLine), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 2), nota.DiscriminacaoServico)
                    nota.DiscriminacaoServico = Funcoes.RemoveAcentos(Funcoes.removerCaracteresEspeciais(nota.DiscriminacaoServico))


                    Dim observacao As String = ""
                    If nota.usaTransparenciaImpostos = "1" Then
                        If nota.tipoIndiceUtilizado = "0" Then
                            ' Index type 0 takes the percentage from the dadosEntidades row with
                            ' CodEntidade 227 for the current company code and pairs it with the
                            ' note's percentualPadrao amount.
                            Dim percentual As String = pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'")
                            ' The percentage is read in dot form with the invariant culture.
                            percentual = Format(Decimal.Parse(percentual.Replace(",", "."), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture), "0.00")
                            observacao = "Valor aproximado dos tributos R$ " & nota.percentualPadrao.ToString & " (" & percentual & "%) - Lei N. 12.741/2012"
                        Else
                            If nota.textoIbpt <> String.Empty Then
                                observacao = nota.textoIbpt
                            Else
                                ' Mid keeps only the first five characters of the amount text, for
                                ' example "123.456" becomes "123.4".
                                observacao = "Valor aproximado dos tributos R$ " & Mid(nota.percentualServico.ToString, 1, 5) & " (" & nota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"
                            End If
                        End If
                    End If

                    Dim obsISS As String = ""
                    If nota.DeduzISS Then
                        ' The rate is stored as a fraction and shown as a percentage with a comma,
                        ' so 0.0279 becomes "2,79". Money amounts in this text use CultureInfoBr.
                        obsISS = "ISS Retido R$ " & nota.ValorISS.ToString("F2", CultureInfoBr) & " conforme alíquota do simples nacional " & Format(Decimal.Parse(nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture) * 100, "0.00").Replace(".", ",") _
                                  & "%. Valor líquido da nota: R$ " & nota.ValorLiquido.ToString("F2", CultureInfoBr)
                    ElseIf Not nota.DeduzISS Then
                        obsISS = "ISS R$ " & nota.ValorISS.ToString("F2", CultureInfoBr) & " conforme alíquota do simples nacional " & Format(Decimal.Parse(nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture) * 100, "0.00").Replace(".", ",") _
                                  & "%."
                    End If

                    ' Text is cut at 1500 characters here and at 1000 for obs. XML money values
                    ' use the invariant culture, so 1234.5 is written "1234.50".
                    .WriteElementString("descricao", Left(nota.DiscriminacaoServico, 1500))
                    .WriteElementString("valor", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("codigo", nota.CodigoTributacaoMunicipio)
                    .WriteEndElement()

                    ' These totals sit beside item inside detalheservico. A withheld amount is
                    ' sent only when its Deduz flag is set; otherwise 0.00.
                    .WriteElementString("descontoIncondicional", "0.00")
                    .WriteElementString("inss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ir", If(nota.DeduzIR, nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("csll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("cofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("pispasep", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("deducaoMaterial", "0.00")
                    .WriteElementString("issretido", If(nota.DeduzISS, "1", "0"))
                    ' When no tax-transparency text applies, obs starts with the line break and
                    ' holds only the ISS text.
                    .WriteElementString("obs", Left(observacao + vbNewLine + obsISS, 1000))
                    ' Closes detalheservico; the next WriteEndElement closes notafiscal.
                    .WriteEndElement()


                    .WriteEndElement()

                End With
            Next

            xmlGeracao.WriteEndElement()

            xmlGeracao.Close()
        Catch ex As Exception
            xmlGeracao.Close()
            Funcoes.finalizarSqlTransaction()
            MsgBox(Funcoes.GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the batch XML path, or an empty string when MontarXml fails or an exception is
    ''' caught.
    ''' </summary>
    Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
        Dim path As String = Funcoes.RetornaPathPorServico(Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
        Try

            ' A file left at the same path by an earlier run is removed before writing.
            If File.Exists(path) Then
                File.Delete(path)
            End If
            ' The copy is needed because MontarXml overwrites DiscriminacaoServico. Without
            ' putting it back, each per-note pass would append the due date a second time and
            ' rebuild from already processed text.
            Dim descricoes As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)
            If Not MontarXml(listaNotas, path) Then
                Return String.Empty
            Else
                For i As Integer = 0 To listaNotas.Count - 1
                    listaNotas(i).DiscriminacaoServico = descricoes(i)
                Next
                ' Each note is written alone into a file under the application folder, named by
                ' number and series (note 15, series 1 gives TempCamposDoJordao15_1.xml), stored
                ' with GravarXmlRps, then deleted. These calls leave each description in its
                ' processed form.
                listaNotas.ForEach(Sub(x)
                                       Dim pathRps As String = String.Format("{0}\TempCamposDoJordao{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                       MontarXml(New List(Of NotaDados) From {x}, pathRps)
                                       Funcoes.GravarXmlRps(pathRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                       File.Delete(pathRps)
                                   End Sub)
            End If

        Catch ex As Exception
            path = String.Empty
            Funcoes.finalizarSqlTransaction()
            MsgBox(Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try
        Return path
    End Function

#End Region

End Class
End Namespace
