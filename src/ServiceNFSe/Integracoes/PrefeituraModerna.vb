' Builds a fixed-width text remittance file of service invoices, one record line per NotaDados,
' and writes it to the path returned by RetornaPathPorServico. GerarArquivo walks the list and
' appends each field in a fixed order, padded and often truncated to a set width. It calls
' FormatarDescricaoServicos for the 2000-character description, and that function rewrites the
' note's DiscriminacaoServico according to FrmPrincipal checkboxes and configurator flags. The
' text is written in one call after the loop, and the path is returned only when no exception
' occurred; otherwise the SQL transaction is finalized and an empty string is returned.
Imports ServiceNFSe.Models
Imports System.IO
Imports ServiceNFSe.Util
Imports ServiceNFSe.Forms
Imports System.Globalization
Namespace Integracoes
Public Class PrefeituraModerna

    Public Shared Function GerarArquivo(ByVal lista As List(Of NotaDados)) As String

        ' The path comes from shared state (lot number, note range, series, company code), not
        ' from the list, and the StreamWriter below creates or overwrites that file before any
        ' record is built.
        Dim pathTxt As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

        Dim Nota As NotaDados = Nothing
        ' The whole file accumulates in this one string and is written once, so nothing reaches
        ' disk until every record has been formatted.
        Dim textoRemessa As String = ""

        Dim sw As New StreamWriter(pathTxt)
        Try

            For i As Integer = 0 To lista.Count - 1
                Nota = lista(i)

                textoRemessa &= "000000000000000"
                textoRemessa &= "1"
                ' CDate converts DataEmissao, then two renderings follow: date and time as 19
                ' characters, and yyyyMM as a 6-character competence.
                textoRemessa &= CDate(Nota.DataEmissao).ToString("dd/MM/yyyy HH:mm:ss")
                textoRemessa &= CDate(Nota.DataEmissao).ToString("yyyyMM")
                textoRemessa &= "000000000000000"
                ' PadLeft only pads, so a value longer than the width widens the record; only
                ' fields wrapped in Left(...) are also cut to size.
                textoRemessa &= Nota.ClienteNaturezaOperacao.PadLeft(2, "0")
                textoRemessa &= Nota.NumeroRps.PadLeft(15, "0")
                textoRemessa &= "00000"
                textoRemessa &= Left(dadosConfigurador.TipoRps, 1)
                textoRemessa &= CDate(Nota.DataEmissao).ToString("dd/MM/yyyy")
                textoRemessa &= Left(Nota.Status, 1)
                textoRemessa &= "000000000000000"
                textoRemessa &= "00000"
                ' Money format: F2 with invariant culture gives a dot, padded to 16 and then
                ' turned into a comma, e.g. 1234.5 gives "1234.50", then "0000000001234,50".
                textoRemessa &= Nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture).PadLeft(16, "0").Replace(".", ",")

                ' The CNAE is sent twice, first as its first 7 characters left-aligned, then as
                ' the whole code zero-padded to 15.
                textoRemessa &= Left(Nota.CodigoCnae, 7).PadRight(7, " ")

                Dim CnaeNota As String = String.Empty
                CnaeNota = Nota.CodigoCnae
                textoRemessa &= CnaeNota.PadLeft(15, "0")

                textoRemessa &= Nota.BaseISS.ToString("F2", CultureInfo.InvariantCulture).PadLeft(16, "0").Replace(".", ",")
                ' The rate is scaled by 100, so 0.025 becomes 2.5, formatted "2.50" for TUBARAO or
                ' "2.5000" elsewhere, then zero-padded to 16, e.g. "00000000002,5000".
                textoRemessa &= Format(Nota.AliquotaISS * 100, If(dadosEmpresa.Cidade.Equals("TUBARAO"), "0.00", "0.0000")).PadLeft(16, "0").Replace(".", ",")
                textoRemessa &= Nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture).PadLeft(16, "0").Replace(".", ",")
                ' "1" when DeduzISS is True, "2" otherwise.
                textoRemessa &= If(Nota.DeduzISS = True, "1", "2")

                ' Padding then Left forces the description to exactly 2000 characters.
                textoRemessa &= Left(FormatarDescricaoServicos(Nota).PadRight(2000, " "), 2000)

                textoRemessa &= Municipio.ObtemCodigoMODERNA(Nota.IbgeClienteDadosGerais).PadLeft(15, "0")
                textoRemessa &= "000000000000001"
                textoRemessa &= Nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture).PadLeft(16, "0").Replace(".", ",")
                textoRemessa &= dadosEmpresa.IM.PadLeft(15, "0")
                textoRemessa &= Left(dadosEmpresa.RazaoSocial.PadRight(115, " "), 115)
                textoRemessa &= Left(dadosEmpresa.NomeFantasia.PadRight(60, " "), 60)
                textoRemessa &= Left(dadosEmpresa.CNPJ, 14)
                textoRemessa &= Left(RetornaEnderecoSemNumero(dadosEmpresa.Endereco).PadRight(125, " "), 125)
                ' The provider's 10-character address number is fixed for some Unidade values,
                ' depends on vCODEMPRESA for 867 and 877, and otherwise comes from EnderecoNumero
                ' or stays blank.
                If dadosEmpresa.Unidade = "189" Then
                    textoRemessa &= "48".PadRight(10, " ")
                ElseIf dadosEmpresa.Unidade = "141" Then
                    textoRemessa &= "SN".PadRight(10, " ")
                ElseIf dadosEmpresa.Unidade = "867" Then
                    Dim unidadeCodigo As Integer() = {1, 4, 5, 7, 11, 12, 13, 14, 16, 17, 20, 26}
                    ' Array.Find returns the matching element or 0 when none matches, so this acts
                    ' as a membership test of the company code in the list.
                    If Val(vCODEMPRESA) = Array.Find(unidadeCodigo, Function(x As Integer) x = Val(vCODEMPRESA)) Then
                        textoRemessa &= "172".PadRight(10, " ")
                    ElseIf Val(vCODEMPRESA) = 6 Then
                        textoRemessa &= "1918".PadRight(10, " ")
                    ElseIf Val(vCODEMPRESA) = 2 Then
                        textoRemessa &= "1460".PadRight(10, " ")
                    Else
                        textoRemessa &= " ".PadRight(10, " ")
                    End If
                ElseIf dadosEmpresa.Unidade = "877" Then
                    If Val(vCODEMPRESA) = 21 Then
                        textoRemessa &= "172".PadRight(10, " ")
                    Else
                        textoRemessa &= " ".PadRight(10, " ")
                    End If
                ElseIf dadosEmpresa.Unidade = "880" Then
                    textoRemessa &= "172".PadRight(10, " ")
                ElseIf Not String.IsNullOrWhiteSpace(dadosEmpresa.EnderecoNumero) Then
                    Dim numeroEndereco As String = dadosEmpresa.EnderecoNumero
                    ' "S/N" becomes "SN"; any other value has special characters removed and every
                    ' uppercase N stripped.
                    textoRemessa &= If(numeroEndereco.Equals("S/N"), "SN", removerCaracteresEspeciais(numeroEndereco).Replace("N", String.Empty)).PadRight(10, " ")
                Else
                    textoRemessa &= " ".PadRight(10, " ")
                End If

                ' This 60-character provider field is always sent blank.
                textoRemessa &= "".PadRight(60, " ")
                textoRemessa &= Left(dadosEmpresa.Bairro.PadRight(60, " "), 60)
                textoRemessa &= Municipio.ObtemCodigoMODERNA(dadosEmpresa.IBGE).PadLeft(15, "0")
                textoRemessa &= Left(dadosEmpresa.UF, 2)
                textoRemessa &= dadosEmpresa.CEP.Replace("-", "").PadLeft(8, "0")
                textoRemessa &= Left(dadosEmpresa.Email.ToString.PadRight(80, " "), 80)
                ' Special characters, parentheses and hyphens are removed, then the digits are
                ' zero-padded to 11.
                textoRemessa &= removerCaracteresEspeciais(dadosEmpresa.Telefone).ToString.Replace("(", "").Replace(")", "").Replace("-", "").PadLeft(11, "0")

                ' CnpjCpf carries a "Cnpj" or "Cpf" marker; it is stripped, the number is
                ' zero-padded to 14, and the type code is "02" for Cnpj and "01" otherwise.
                textoRemessa &= Nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", "").PadLeft(14, "0") & If(Nota.CnpjCpf.Contains("Cnpj"), "02", "01")
                textoRemessa &= Left(Nota.ClienteRazao.PadRight(115, " "), 115)
                textoRemessa &= Left(Nota.Endereco.PadRight(125, " "), 125)

                ' When the configuration is NaoEnviar, this 10-character field is sent blank.
                If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    textoRemessa &= Left(removerCaracteresEspeciais(Nota.EnderecoNumero).PadRight(10, " "), 10)
                Else
                    textoRemessa &= " ".PadRight(10, " ")
                End If

                textoRemessa &= Left(Nota.ComplementoEndereco.PadRight(60, " "), 60)
                textoRemessa &= Left(Nota.Bairro.PadRight(60, " "), 60)
                textoRemessa &= Municipio.ObtemCodigoMODERNA(Nota.IbgeNotaFiscal).PadLeft(15, "0")
                ' Estado is appended as-is, without the 2-character cut applied to the provider's
                ' UF.
                textoRemessa &= Nota.Estado
                textoRemessa &= Nota.Cep.Replace("-", "").PadLeft(8, "0")
                textoRemessa &= Left(Nota.ClienteEmailNotaDigital.PadRight(80, " "), 80)
                textoRemessa &= removerCaracteresEspeciais(Nota.ClienteTelefone).ToString.Replace("(", "").Replace(")", "").Replace("-", "").PadLeft(11, "0")

                textoRemessa &= "".PadRight(10, " ")
                textoRemessa &= "1"

                ' A constant zero amount in the same 16-character comma format.
                textoRemessa &= "0000000000000,00"
                ' Each withheld tax carries its value only when its Deduz flag is set, otherwise
                ' "0.00", in the same 16-character comma format.
                textoRemessa &= If(Nota.DeduzPIS, Nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00").PadLeft(16, "0").Replace(".", ",")
                textoRemessa &= If(Nota.DeduzCOFINS, Nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00").PadLeft(16, "0").Replace(".", ",")
                textoRemessa &= If(Nota.DeduzINSS, Nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00").PadLeft(16, "0").Replace(".", ",")
                textoRemessa &= If(Nota.DeduzIR, Nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00").PadLeft(16, "0").Replace(".", ",")
                textoRemessa &= If(Nota.DeduzCSLL, Nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00").PadLeft(16, "0").Replace(".", ",")

                ' CAMPO INDICADOR DE EXIGIBILIDADE
                textoRemessa &= "0000000000000,00"

                ' A line break separates records, with none after the last one.
                If (i < lista.Count - 1) Then textoRemessa &= vbNewLine

            Next

            sw.Write(textoRemessa)

            sw.Flush()
            sw.Close()

        Catch ex As Exception
            ' Returning "" lets the caller tell failure from success, which returns the file path.
            Funcoes.finalizarSqlTransaction()
            If sw IsNot Nothing Then sw.Close()
            MsgBox(ex.Message & vbCrLf & "Método: gerarArquivo", vbCritical, "Informação")
            Return ""
        End Try

        Return pathTxt

    End Function

    ''' <summary>
    ''' Builds the service description by writing into nota. Item lists are rebuilt as
    ''' "~UN~qty~description~unit~total" blocks when separation is on, custom text then replaces
    ''' that, and observations and the due date are appended last.
    ''' </summary>
    Private Shared Function FormatarDescricaoServicos(nota As NotaDados) As String

        If FrmPrincipal.chkSepararServicos.Checked OrElse dadosConfigurador.SeparaServicos = True Then
            If nota.Operacao.Contains("OS") Then
                nota.DiscriminacaoServico = ""

                Dim item As New ItemOS
                For j As Integer = 0 To nota.ListaItensOS.Count - 1
                    item = nota.ListaItensOS(j)
                    ' Each item opens with "~UN~" and only the last closes with "~", e.g. two
                    ' items give "~UN~1~A~10~10~UN~2~B~5~10~".
                    nota.DiscriminacaoServico &= "~UN~" & item.Quantidade & "~" & item.Descricao & "~" & item.ValorUnitario & "~" & item.ValorTotal & If(j = nota.ListaItensOS.Count - 1, "~", "")
                Next
            ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                nota.DiscriminacaoServico = ""

                Dim item As New ItemServicosAdicionais
                For j As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                    item = nota.ListaItensServicosAdicionais(j)
                    ' Here the total is computed as unit value times quantity, both formatted
                    ' "0.00", and " - CNAE x" is added to the description when the item has a
                    ' CNAE.
                    nota.DiscriminacaoServico &= "~UN~" & item.Quantidade & "~" & item.Descricao.Trim & If(item.CNAE <> "", " - CNAE " & item.CNAE, "") & "~" & Format(item.ValorUnitario, "0.00") & "~" & Format(item.ValorUnitario * item.Quantidade, "0.00") & If(j = nota.ListaItensServicosAdicionais.Count - 1, "~", "")
                Next
            End If
        End If

        If FrmPrincipal.chkTextoPersonalizado.Checked AndAlso nota.UsaTextoPersonalizado Then
            For j As Integer = 0 To nota.ListaServicos.Count - 1
                ' Services are appended to whatever TextoPersonalizado already holds, each
                ' followed by a space.
                nota.TextoPersonalizado &= nota.ListaServicos(j) & " "
            Next
            nota.DiscriminacaoServico = nota.TextoPersonalizado
        End If

        ' Observations follow a " @@ " separator; the due date text is added only when the
        ' due-date checkbox is on and the date is not empty.
        If FrmPrincipal.cbIncluirObservacoes.Checked Or (FrmPrincipal.chkVencimentoNota.Checked And nota.DataVencimento <> String.Empty) Then
            nota.DiscriminacaoServico &= " @@ " & nota.ObservacoesServico & If((FrmPrincipal.chkVencimentoNota.Checked And nota.DataVencimento <> String.Empty), " Vencimento: " & nota.DataVencimento & " ", " ")
        End If

        ' Accents and special characters are removed only from the returned text;
        ' nota.DiscriminacaoServico keeps the unstripped version.
        Return RemoveAcentos(removerCaracteresEspeciais(nota.DiscriminacaoServico))
    End Function

End Class
End Namespace
