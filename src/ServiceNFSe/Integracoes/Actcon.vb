' Writes a batch of service invoices (RPS) as an ABRASF-style EnviarLoteRpsEnvio XML file.
' GerarXml gets the lot file path from module-level batch values and calls MontarXml once for the
' whole list. It then calls MontarXml again for each note alone, writing to a temporary file that
' GravarXmlRps stores and that is then deleted. MontarXml reads shared state (vNUMEROLOTE,
' dadosEmpresa, dadosConfigurador) and, when services are separated, overwrites each note's
' DiscriminacaoServico. On an exception, both methods call finalizarSqlTransaction and show a
' message box; MontarXml then returns False and GerarXml returns an empty string.
Imports System.Xml
Imports ServiceNFSe.Enumeradores
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports System.Text

Namespace Integracoes
Public Class Actcon
    ''' <summary>
    ''' Builds the whole document in one pass with a forward-only writer and returns True on
    ''' success. It returns False after any exception, such as a non-numeric lot number at the CInt
    ''' below.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean
        ' Passing False to UTF8Encoding omits the byte order mark, so the file starts directly
        ' with the XML declaration.
        Dim encode As Encoding = New UTF8Encoding(False)
        Dim writer As XmlTextWriter = New XmlTextWriter(path, encode)

        Try
            writer.WriteStartDocument()
            writer.WriteStartElement("EnviarLoteRpsEnvio")
            writer.WriteAttributeString("xmlns", "http://www.abrasf.org.br/ABRASF/arquivos/nfse_v01.xsd")

            writer.WriteStartElement("LoteRps")
            ' CInt followed by CStr normalises the Id attribute, so a lot number "0012" gives Id
            ' "12", while NumeroLote below keeps the raw "0012".
            writer.WriteAttributeString("Id", CStr(CInt(vNUMEROLOTE)))

            writer.WriteElementString("NumeroLote", vNUMEROLOTE)
            writer.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
            writer.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
            ' Equals the list size, so the per-note documents built by GerarXml carry 1 here.
            writer.WriteElementString("QuantidadeRps", listaNotas.Count.ToString)


            writer.WriteStartElement("ListaRps")

            For Each notaDados In listaNotas

                With writer
                    .WriteStartElement("Rps")

                    .WriteStartElement("InfRps")
                    ' The Id is the RPS number with a "rps:" prefix, so RPS 15 gives "rps:15".
                    .WriteAttributeString("Id", "rps:" & notaDados.NumeroRps)

                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", notaDados.NumeroRps)
                    .WriteElementString("Serie", notaDados.SerieRps)
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement()

                    .WriteElementString("DataEmissao", notaDados.DataEmissao)
                    .WriteElementString("NaturezaOperacao", notaDados.ClienteNaturezaOperacao)
                    ' Each boolean flag is sent as "1" for true and "2" for false;
                    ' IncentivadorCultural and IssRetido follow the same rule.
                    .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                    .WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                    .WriteElementString("Status", notaDados.Status)

                    .WriteStartElement("Servico")
                    .WriteStartElement("Valores")
                    ' InvariantCulture forces a dot as the decimal separator whatever the machine
                    ' locale, so 1234.5 becomes "1234.50"; Aliquota uses four decimals, so 0.05
                    ' becomes "0.0500".
                    .WriteElementString("ValorServicos", notaDados.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("IssRetido", If(notaDados.DeduzISS, "1", "2"))
                    .WriteElementString("ValorIss", notaDados.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("BaseCalculo", notaDados.BaseISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("Aliquota", notaDados.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("ValorLiquidoNfse", notaDados.ValorLiquido.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteEndElement() ' FIM Valores

                    ' Splits a four-character code into two pairs joined by a dot, so "0107"
                    ' becomes "01.07".
                    .WriteElementString("ItemListaServico", Left(notaDados.ItemListaServico, 2) & "." & Right(notaDados.ItemListaServico, 2))
                    If notaDados.CodigoCnae <> String.Empty Then _
                        .WriteElementString("CodigoCnae", notaDados.CodigoCnae)
                    If notaDados.CodigoTributacaoMunicipio <> String.Empty Then _
                        .WriteElementString("CodigoTributacaoMunicipio", notaDados.CodigoTributacaoMunicipio)

                    ' With SeparaServicos on, the description is rebuilt from the item lists and
                    ' written back onto the note object. GerarXml's second call for the same note
                    ' rebuilds it from the same items.
                    If dadosConfigurador.SeparaServicos Then
                        If notaDados.Operacao.Contains("OS") Then
                            notaDados.DiscriminacaoServico = ""
                            Dim itemOS As New ItemOS
                            For index = 0 To notaDados.ListaItensOS.Count - 1
                                itemOS = notaDados.ListaItensOS.Item(index)

                                ' Each service-order item becomes "Descricao - R$ value#BR#".
                                ' Format with "0.00" follows the current culture, unlike the
                                ' invariant values above.
                                notaDados.DiscriminacaoServico = notaDados.DiscriminacaoServico & itemOS.Descricao + " - R$ " + Format(itemOS.ValorTotal, "0.00") + "#BR#"
                            Next
                        ElseIf notaDados.Operacao.Contains("FatLote") Or notaDados.Operacao.Contains("FatAvulso") Then
                            notaDados.DiscriminacaoServico = ""
                            Dim itemAdicional As New ItemServicosAdicionais
                            For index = 0 To notaDados.ListaItensServicosAdicionais.Count - 1
                                itemAdicional = notaDados.ListaItensServicosAdicionais.Item(index)

                                ' A count minus one of zero means the list has exactly one item.
                                ' That item is listed without a price; with two or more items,
                                ' each gets " - R$: unit value".
                                If notaDados.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                    notaDados.DiscriminacaoServico = notaDados.DiscriminacaoServico & itemAdicional.Descricao + "#BR#"
                                Else
                                    notaDados.DiscriminacaoServico = notaDados.DiscriminacaoServico & itemAdicional.Descricao + " - R$: " + Format(itemAdicional.ValorUnitario, "0.00") + "#BR#"
                                End If
                            Next
                        End If
                    End If

                    Dim discriminacao As String = notaDados.DiscriminacaoServico
                    ' Adds the due date only when the setting is on and a date is present. With
                    ' SeparaServicos, the rebuilt text already ends in "#BR#", so no separator is
                    ' added; otherwise "#BR#" is put before it.
                    If dadosConfigurador.ExibeVencimentoNota And notaDados.DataVencimento <> String.Empty Then
                        If dadosConfigurador.SeparaServicos Then
                            discriminacao = discriminacao & "Vencimento: " & notaDados.DataVencimento
                        Else
                            discriminacao = discriminacao & "#BR#Vencimento: " & notaDados.DataVencimento
                        End If
                    End If

                    ' Drops one trailing "#BR#" (four characters), so "A#BR#B#BR#" becomes
                    ' "A#BR#B".
                    If discriminacao.EndsWith("#BR#") Then
                        discriminacao = Mid(discriminacao, 1, discriminacao.Length - 4)
                    Else
                        discriminacao = discriminacao
                    End If

                    ' When tax transparency is on, an approximate-tax sentence is appended.
                    ' tipoIndiceUtilizado "0" uses percentualPadrao; any other value uses
                    ' percentualServico plus " Fonte IBPT". The whole text is cut to 2000
                    ' characters after cleaning, so a long description can truncate that suffix.
                    If notaDados.usaTransparenciaImpostos = "1" Then
                        If notaDados.tipoIndiceUtilizado = "0" Then
                            .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(discriminacao) & " Valor aproximado dos tributos: R$ " & notaDados.percentualPadrao.ToString, 2000))
                        Else
                            .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(discriminacao) & " Valor aproximado dos tributos: R$ " & notaDados.percentualServico.ToString & " Fonte IBPT", 2000))
                        End If
                    Else
                        .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(discriminacao), 2000))
                    End If

                    ' Uses IbgePrestacaoServico unless it is blank or whitespace, in which case it
                    ' uses IbgeNotaFiscal. The tomador address below always uses IbgeNotaFiscal.
                    .WriteElementString("CodigoMunicipio", If(String.IsNullOrWhiteSpace(notaDados.IbgePrestacaoServico), notaDados.IbgeNotaFiscal, notaDados.IbgePrestacaoServico))
                    .WriteEndElement() ' FIM Servico

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    ' InscricaoMunicipal is optional for the prestador and is skipped when empty,
                    ' unlike the lot header, which writes it unconditionally.
                    If dadosEmpresa.IM <> String.Empty Then _
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()

                    .WriteStartElement("Tomador")
                    .WriteStartElement("IdentificacaoTomador")
                    .WriteStartElement("CpfCnpj")
                    ' CnpjCpf holds its kind as text ("Cpf" or "Cnpj") beside the number. The tag
                    ' chooses the element and is stripped from the value, and anything without
                    ' "Cpf" is sent as Cnpj.
                    If notaDados.CnpjCpf.Contains("Cpf") Then
                        .WriteElementString("Cpf", notaDados.CnpjCpf.Replace("Cpf", ""))
                    Else
                        .WriteElementString("Cnpj", notaDados.CnpjCpf.Replace("Cnpj", ""))
                    End If
                    .WriteEndElement()  ' FIM CpfCnpj

                    If notaDados.ClienteInscricaoMunicipal <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", notaDados.ClienteInscricaoMunicipal)
                    End If
                    .WriteEndElement() ' FIM IdentificacaoTomador

                    .WriteElementString("RazaoSocial", notaDados.ClienteRazao)

                    .WriteStartElement("Endereco")
                    .WriteElementString("Endereco", notaDados.Endereco)
                    ' The street number is written for every configured mode except NaoEnviar.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> FormaEnvioNumeroEndereco.NaoEnviar Then _
                        .WriteElementString("Numero", notaDados.EnderecoNumero)
                    If notaDados.ComplementoEndereco <> String.Empty Then _
                        .WriteElementString("Complemento", notaDados.ComplementoEndereco)
                    .WriteElementString("Bairro", notaDados.Bairro)
                    .WriteElementString("CodigoMunicipio", notaDados.IbgeNotaFiscal)
                    .WriteElementString("Uf", notaDados.Estado)
                    .WriteElementString("Cep", notaDados.Cep)
                    .WriteEndElement() ' FIM Endereco

                    ' Contato is opened only when there is a phone or an email, so an empty
                    ' Contato element is never written.
                    If notaDados.ClienteTelefone <> String.Empty Or
                            notaDados.ClienteEmailNotaDigital <> String.Empty Then
                        .WriteStartElement("Contato")
                        If notaDados.ClienteTelefone <> String.Empty Then _
                            .WriteElementString("Telefone", notaDados.ClienteTelefone)
                        If notaDados.ClienteEmailNotaDigital <> String.Empty Then _
                            .WriteElementString("Email", notaDados.ClienteEmailNotaDigital)
                        .WriteEndElement() ' FIM Contato
                    End If
                    .WriteEndElement() ' FIM Tomador

                    .WriteEndElement() ' FIM InfRps
                    ' WriteFullEndElement always emits an explicit closing tag for Rps.
                    .WriteFullEndElement() ' FIM Rps
                End With
            Next

            ' Closing the writer flushes the file and releases its handle before the path is used
            ' elsewhere; the Catch closes it too so a failed build does not keep the file locked.
            writer.Close()
        Catch ex As Exception
            writer.Close()
            ' The error path calls finalizarSqlTransaction before reporting, then signals failure
            ' with False instead of rethrowing.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), vbInformation, "Informacao")
            Return False
        End Try
        Return True

    End Function
    ''' <summary>
    ''' Returns the path of the full lot file, or an empty string if building or storing failed.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
        ' The path depends on the EnviarLoteRps service and the module-level lot, note range,
        ' series and company values.
        Dim path As String = RetornaPathPorServico(Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA)
        Try


            ' If the full lot fails, MontarXml has already reported the error, so the method just
            ' returns empty without building per-note files.
            If Not MontarXml(listaNotas, path) Then
                GerarXml = String.Empty
                Exit Function
            End If

            listaNotas.ForEach(Sub(x)
                                   ' One temporary file per note, named by number and series under
                                   ' the startup folder, so RPS 15 of series A gives
                                   ' TempActcon15_A.xml.
                                   Dim pathRps As String = $"{Application.StartupPath}\TempActcon{x.NumeroRps}_{x.SerieRps}.xml"
                                   MontarXml(New List(Of NotaDados) From {x}, pathRps)
                                   ' GravarXmlRps receives the single-RPS document with the
                                   ' company code, lot number, RPS number and series; the
                                   ' temporary file is deleted right after.
                                   GravarXmlRps(pathRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   IO.File.Delete(pathRps)
                               End Sub)

        Catch ex As Exception
            ' An exception from storing or deleting clears the path, so the caller sees the same
            ' empty result as a failed MontarXml.
            path = String.Empty
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), vbCritical, "Erro")
        End Try
        GerarXml = path

    End Function
End Class
End Namespace
