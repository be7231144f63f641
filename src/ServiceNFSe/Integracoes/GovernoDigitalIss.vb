' Writes an ISO-8859-1 GovDigital emission XML for a list of service notes using a
' batch-then-per-note flow. GerarXml resolves the batch path from shared Util state, clears it,
' and has MontarXml write every note into one file. It then writes each note alone to a temporary
' file, which Util.GravarXmlRps stores before the file is deleted. MontarXml maps each note to an
' nf-e element holding service data, the taker, service items and a fixed deduction list. It also
' changes ClienteNaturezaOperacao in place, so the single-note pass sees the already mapped value.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Integracoes
    Public Class GovernoDigitalIss
        ''' <summary>
        ''' Returns True only after the whole file is written. On an exception it closes the writer,
        ''' ends the shared SQL transaction, shows a message and returns False. The writer is
        ''' created before the Try, so a failure to open the path reaches the caller instead.
        ''' </summary>
        Private Shared Function MontarXml(listaNotas As List(Of Models.NotaDados), path As String) As Boolean

            ' WriteStartDocument declares this encoding in the XML header, so the file and its
            ' declaration agree.
            Dim objGravarXml As XmlTextWriter = New XmlTextWriter(path, Encoding.GetEncoding("ISO-8859-1"))

            objGravarXml.Formatting = Formatting.Indented

            Try

                objGravarXml.WriteStartDocument()

                objGravarXml.WriteStartElement("GovDigital")
                ' The xsi prefix is declared on the root, and the schema location names only a
                ' file, with no target namespace.
                objGravarXml.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                objGravarXml.WriteAttributeString("xsi:noNamespaceSchemaLocation", "govdigital.xsd")
                objGravarXml.WriteStartElement("emissao")

                For Each nota As Models.NotaDados In listaNotas

                    With objGravarXml
                        .WriteStartElement("nf-e")
                        .WriteElementString("correlacao", nota.NumeroRps)
                        ' The first 10 characters of the stored date string are copied as is, with
                        ' no parsing or reformatting.
                        .WriteElementString("prestacao", Left(nota.DataEmissao, 10))

                        ' Values "3" and "5" are both sent as "3", and other values pass through.
                        ' The change is written back into the note object.
                        Select Case nota.ClienteNaturezaOperacao
                            Case "3", "5"
                                nota.ClienteNaturezaOperacao = "3"
                        End Select

                        .WriteElementString("exigibilidade", nota.ClienteNaturezaOperacao)
                        .WriteElementString("retido", If(nota.DeduzISS, "1", "2"))
                        ' The client's general-data code is used only when IbgeIncidenciaIss is
                        ' exactly empty; a value made of spaces counts as present.
                        .WriteElementString("municipioIncidencia", If(nota.IbgeIncidenciaIss = String.Empty, nota.IbgeClienteDadosGerais, nota.IbgeIncidenciaIss))
                        ' For example, "1401" becomes "14.01".
                        .WriteElementString("atividade", Left(nota.ItemListaServico, 2) & "." & Microsoft.VisualBasic.Right(nota.ItemListaServico, 2))
                        ' The rate stays a percentage with four invariant decimals, so 5 becomes
                        ' "5.0000" and is not divided by 100.
                        .WriteElementString("aliquota", nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture))

                        .WriteStartElement("tomador")

                        ' Both type markers are stripped, leaving only the digits; for example,
                        ' "Cnpj12345678000199" becomes "12345678000199".
                        .WriteElementString("documento", nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", ""))
                        .WriteElementString("nome", nota.ClienteRazao)
                        .WriteElementString("cep", nota.Cep)
                        .WriteElementString("logradouro", nota.Endereco)
                        If Util.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("numero", nota.EnderecoNumero)
                        End If
                        .WriteElementString("complemento", nota.ComplementoEndereco)
                        .WriteElementString("bairro", nota.Bairro)
                        .WriteElementString("estado", nota.Estado)
                        .WriteElementString("municipio", nota.Cidade)
                        .WriteElementString("pais", "BRASIL")
                        ' Phone and email are always written, even when empty.
                        .WriteElementString("telefone", nota.ClienteTelefone)
                        .WriteElementString("email", nota.ClienteEmailNotaDigital)

                        .WriteEndElement()

                        .WriteStartElement("itens")

                        ' With separated services, there is one item per OS item (its total) or
                        ' per additional service, including the first (its unit price). Any other
                        ' operation leaves itens empty. Without separation, one item carries the
                        ' whole description and ValorServicos.
                        If Util.dadosConfigurador.SeparaServicos Then

                            If nota.Operacao.Contains("OS") Then
                                Dim itemOS As Models.ItemOS = New Models.ItemOS

                                For i As Integer = 0 To nota.ListaItensOS.Count - 1
                                    itemOS = nota.ListaItensOS(i)

                                    .WriteStartElement("item")
                                    .WriteElementString("descricao", itemOS.Descricao)
                                    ' The current-culture format is forced to a dot separator; for
                                    ' example, 12.5 becomes "12.50".
                                    .WriteElementString("valor", Microsoft.VisualBasic.Format(itemOS.ValorTotal, "0.00").Replace(",", "."))
                                    .WriteEndElement()
                                Next

                            ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                                Dim itemServicoAdicional = New Models.ItemServicosAdicionais

                                For a As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                    itemServicoAdicional = nota.ListaItensServicosAdicionais(a)
                                    .WriteStartElement("item")
                                    .WriteElementString("descricao", itemServicoAdicional.Descricao)
                                    .WriteElementString("valor", Microsoft.VisualBasic.Format(itemServicoAdicional.ValorUnitario, "0.00").Replace(",", "."))
                                    .WriteEndElement()
                                Next
                            End If
                        Else
                            .WriteStartElement("item")
                            .WriteElementString("descricao", nota.DiscriminacaoServico)
                            .WriteElementString("valor", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                            .WriteEndElement()
                        End If

                        .WriteEndElement()

                        .WriteElementString("obs", nota.ObservacoesServico)

                        ' All ten deduction codes are always written. The first five carry a value
                        ' only when their Deduz flag is set, and the rest are fixed "0.00".
                        .WriteStartElement("deducoes")

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "PIS")
                        .WriteString(If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteEndElement()

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "COFINS")
                        .WriteString(If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteEndElement()

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "INSS")
                        .WriteString(If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteEndElement()

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "IRRF")
                        .WriteString(If(nota.DeduzIR, nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteEndElement()

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "CSLL")
                        .WriteString(If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteEndElement()

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "DESCONTO CONDICIONAL")
                        .WriteString("0.00")
                        .WriteEndElement()

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "DESCONTO INCONDICIONAL")
                        .WriteString("0.00")
                        .WriteEndElement()

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "DEDUCOES")
                        .WriteString("0.00")
                        .WriteEndElement()

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "OUTRAS RETENCOES")
                        ' WriteValue with a string writes the same text that WriteString would.
                        .WriteValue("0.00")
                        .WriteEndElement()

                        .WriteStartElement("deducao")
                        .WriteAttributeString("codigo", "OUTRAS DEDUCOES")
                        .WriteString("0.00")
                        .WriteEndElement()

                        ' These two calls close deducoes and then this note's nf-e element.
                        .WriteEndElement()

                        .WriteEndElement()
                    End With
                Next

                ' Close also ends the still-open emissao and GovDigital elements.
                objGravarXml.Close()
            Catch ex As Exception
                objGravarXml.Close()
                Util.finalizarSqlTransaction()
                MsgBox(Util.GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
                Return False
            End Try

            Return True
        End Function
        ''' <summary>
        ''' Returns the batch file path, or an empty string if the batch write or any per-note step
        ''' fails. The path comes from Util's current batch, range, series and company.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of Models.NotaDados)) As String

            Dim path As String

            path = Util.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Util.vNUMEROLOTE, Util.vNOTAi, Util.vNOTAf, Util.vSERIE, CStr(Util.vCODEMPRESA), "", False)

            Try
                If File.Exists(path) Then File.Delete(path)

                If Not MontarXml(listaNotas, path) Then
                    Return String.Empty
                End If

                ' Each note is written alone to a temporary file, such as
                ' "TempGovernoDigitalIss123_1.xml", stored through GravarXmlRps and deleted. An
                ' exception empties the returned path.
                listaNotas.ForEach(Sub(x)
                                       Dim pathTemp As String = String.Format("{0}\TempGovernoDigitalIss{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                       MontarXml(New List(Of Models.NotaDados) From {x}, pathTemp)
                                       Util.GravarXmlRps(pathTemp, CInt(Util.dadosEmpresa.CodEmpresa), CDec(Util.vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                                       File.Delete(pathTemp)
                                   End Sub)
            Catch ex As Exception
                path = String.Empty
                Util.finalizarSqlTransaction()
                MsgBox(Util.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return path

        End Function
    End Class
End Namespace
