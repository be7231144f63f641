' Builds a comma-separated text file for a batch of RPS notes, writing one line per note with
' every field in double quotes, and returns the file's path. The path comes from
' Util.Funcoes.RetornaPathPorServico, using shared batch, note range, series and company values.
' Company and configurator data held in Util.Funcoes decide several columns. The whole text is
' built in memory, then written over the file from its start. On any exception the file is closed,
' Util.Funcoes.finalizarSqlTransaction is called, a message box is shown and an empty string is
' returned instead of the path.
Namespace Integracoes
Public Class IssIntel
    ''' <summary>
    ''' Changes some fields of the notes it receives (ClienteNaturezaOperacao and ItemListaServico),
    ''' so the caller's objects hold the converted values afterwards.
    ''' </summary>
    Public Shared Function GerarArquivo(lista As List(Of Models.NotaDados)) As String
        ' Builds the output path for the EnviarLoteRps service from the shared batch number, first
        ' and last note, series and company code.
        Dim sArquivo As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, CStr(Util.Funcoes.vCODEMPRESA), "", False)
        Dim nota As Models.NotaDados = Nothing

        ' OpenOrCreate keeps any earlier content of an existing file, which is why the stream is
        ' rewound and its length reset before writing.
        Dim oFile As New System.IO.FileStream(sArquivo, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
        Dim oWrite As New System.IO.StreamWriter(oFile)
        ' Holds the complete file text, so nothing reaches the disk until every note has been
        ' formatted.
        Dim sTexto As String = ""
        Dim qtdItem As Integer = 0
        Dim tipo As String = ""

        Try

            ' An empty list skips the loop, so the file is cut to zero length and the path is
            ' still returned.
            For x = 0 To lista.Count - 1
                nota = lista.Item(x)

                ' “Número do RPS”;
                sTexto += """" & nota.NumeroRps & ""","

                ' “Série do RPS”;
                sTexto += """" & nota.SerieRps & ""","

                ' “Tipo do RPS”;
                sTexto += """" & Util.Funcoes.dadosConfigurador.TipoRps & ""","

                '“Data de Competência”;
                sTexto += """" & nota.DataEmissao & ""","

                '“Natureza da Operação do Tomador”;
                If nota.ClienteNaturezaOperacao = "4" Then
                    ' Nature code 4 is sent as 5, and the new value is stored back on the note
                    ' object.
                    nota.ClienteNaturezaOperacao = "5"
                End If
                sTexto += """" & nota.ClienteNaturezaOperacao & ""","

                '“Regime Especial de Tributação”;
                If Util.Funcoes.dadosEmpresa.OptanteSimples Then
                    ' A special tax regime is sent only for Simples Nacional companies whose
                    ' configured regime is not "0"; all other cases get an empty field.
                    If Util.Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then
                        sTexto += """" & Util.Funcoes.dadosConfigurador.RegimeTributacao & ""","
                    Else
                        sTexto += """" & ""","
                    End If
                Else
                    sTexto += """" & ""","
                End If

                '“Optante pelo Simples Nacional”;
                If Util.Funcoes.dadosEmpresa.OptanteSimples Then
                    ' Yes/no flags in this layout use 1 for yes and 2 for no.
                    sTexto += """" & "1" & ""","
                Else
                    sTexto += """" & "2" & ""","
                End If

                '“Incentivador Cultural”;
                If Util.Funcoes.dadosConfigurador.IncentivoCulturalFiscal Then
                    sTexto += """" & "1" & ""","
                Else
                    sTexto += """" & "2" & ""","
                End If

                '“Status do RPS”;
                sTexto += """" & nota.Status & ""","

                '“Motivo do Cancelamento do RPS”;
                ' “Número do RPS Substituído”;
                ' “Número da NFS-e Substituída”;
                sTexto += """" & ""","
                ' The cancellation reason and substituted RPS and NFS-e columns are always sent
                ' empty.
                sTexto += """" & ""","
                sTexto += """" & ""","
                '“Valor dos Serviços”;
                sTexto += """" & nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","

                '“Valor Servicos Deb-ônus (Dedução)”;
                sTexto += """" & "0.00" & ""","

                '“Valor do PIS”;
                If nota.DeduzPIS Then
                    ' Each federal tax value is sent only when the note deducts it; otherwise the
                    ' column holds "0.00".
                    sTexto += """" & nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","
                Else
                    sTexto += """" & "0.00" & ""","
                End If

                '“Valor do COFINS”;
                If nota.DeduzCOFINS Then
                    sTexto += """" & nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","
                Else
                    sTexto += """" & "0.00" & ""","
                End If

                '“Valor do INSS”;
                If nota.DeduzINSS Then
                    sTexto += """" & nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","
                Else
                    sTexto += """" & "0.00" & ""","
                End If

                '“Valor do IR”;
                If nota.DeduzIR Then
                    sTexto += """" & nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","
                Else
                    sTexto += """" & "0.00" & ""","
                End If

                '“Valor da CSLL”;
                If nota.DeduzCSLL Then
                    sTexto += """" & nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","
                Else
                    sTexto += """" & "0.00" & ""","
                End If

                '“ISSRF”;
                '1-Sim
                '2-Não
                If nota.DeduzISS Then
                    ' Flags whether the ISS is withheld, 1 when DeduzISS is set and 2 when not.
                    sTexto += """" & "1" & ""","
                Else
                    sTexto += """" & "2" & ""","
                End If

                '“Valor do ISS”;
                If nota.DeduzISS Then
                    ' When ISS is withheld this column gets "0.00" and the real value goes in the
                    ' later column, so ValorISS appears in exactly one of the two.
                    sTexto += """" & "0.00" & ""","
                Else
                    sTexto += """" & nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","
                End If

                '“Outras Retenções”;
                sTexto += """" & nota.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","

                '“Base de Cálculo”;
                sTexto += """" & nota.BaseISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","

                '“Alíquota”;
                sTexto += """" & nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture) & ""","

                '“Valor Líquido”;
                sTexto += """" & nota.ValorLiquido.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","

                '“Código CCNS”;
                If nota.DeduzISS = False Then
                    ' Mirrors the ISS column above: "0.00" when ISS is not withheld, otherwise
                    ' ValorISS with two decimals.
                    sTexto += """" & "0.00" & ""","
                Else
                    sTexto += """" & nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & ""","
                End If

                '“Valor de Descontos Incondicionados”;
                sTexto += """" & "0.00" & ""","

                '“Data de Vencimento”;
                sTexto += """" & "0.00" & ""","

                '“Código de Serviço”;
                nota.ItemListaServico = CStr(CInt(nota.ItemListaServico))
                ' CInt then CStr drops leading zeros, so "0107" becomes "107" and is written as
                ' "1.07", while "1401" stays four digits and becomes "14.01". A value CInt cannot
                ' convert raises an exception handled by the Catch block.
                If nota.ItemListaServico.Length = 4 Then
                    sTexto += """" & Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2) & ""","
                Else
                    sTexto += """" & Left(nota.ItemListaServico, 1) & "." & Right(nota.ItemListaServico, 2) & ""","
                End If

                '“CNAE”;
                If Util.Funcoes.dadosEmpresa.CNAE <> String.Empty Then
                    ' Empty values still produce an empty quoted field, so every column keeps its
                    ' position in the line.
                    sTexto += """" & Util.Funcoes.dadosEmpresa.CNAE & ""","
                Else
                    sTexto += """" & ""","
                End If

                ' Municipal tax code of the note, sent empty when it has none.
                If nota.CodigoTributacaoMunicipio <> String.Empty Then
                    sTexto += """" & nota.CodigoTributacaoMunicipio & ""","
                Else
                    sTexto += """" & ""","
                End If

                '“Descrição do Serviço”;
                sTexto += """" & nota.DiscriminacaoServico & ""","

                '“Código do Município”;
                If nota.ClienteNaturezaOperacao = "2" Then
                    ' For nature code 2 the service municipality is the customer's IBGE code; for
                    ' every other code the company's IBGE code is used.
                    sTexto += """" & nota.IbgeClienteDadosGerais & ""","
                Else
                    sTexto += """" & Util.Funcoes.dadosEmpresa.IBGE & ""","
                End If

                '“CNPJ Prestador”;
                sTexto += """" & Util.Funcoes.dadosEmpresa.CNPJ & ""","

                '“Inscrição Municipal Prestador”;
                If Util.Funcoes.dadosEmpresa.IM <> "" Then
                    sTexto += """" & Util.Funcoes.dadosEmpresa.IM & ""","
                Else
                    sTexto += """" & ""","
                End If

                '“CNPJ/CPF Tomador”;

                If nota.CnpjCpf.Contains("Cpf") Then
                    ' CnpjCpf carries a "Cpf" or "Cnpj" marker in front of the number; the marker
                    ' is removed and only the number is written, with "Cpf" tested first.
                    sTexto += """" & nota.CnpjCpf.Replace("Cpf", "") & ""","
                ElseIf nota.CnpjCpf.Contains("Cnpj") Then
                    sTexto += """" & nota.CnpjCpf.Replace("Cnpj", "") & ""","
                End If

                '“Inscrição Municipal Tomador”;
                If nota.ClienteInscricaoMunicipal <> String.Empty Then
                    ' VB string comparison treats Nothing like an empty string, so a missing value
                    ' also produces the empty field.
                    sTexto += """" & nota.ClienteInscricaoMunicipal & ""","
                Else
                    sTexto += """" & ""","
                End If

                '“Razão Social Tomador”;
                sTexto += """" & nota.ClienteRazao & ""","

                '“Endereço Tomador”;
                sTexto += """" & nota.Endereco & ""","

                ' With NaoEnviar the number column is sent empty, so the line keeps the same
                ' number of fields as with any other setting.
                If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    '“Número Endereço Tomador”;
                    sTexto += """" & nota.EnderecoNumero & ""","
                Else
                    sTexto += """" & ""","
                End If

                '“Complemento Endereço Tomador”;
                If nota.ComplementoEndereco <> "" Then
                    sTexto += """" & nota.ComplementoEndereco & ""","
                Else
                    sTexto += """" & ""","
                End If


                '“Bairro Tomador”;
                sTexto += """" & nota.Bairro & ""","

                '“Código do Município Tomador”;
                sTexto += """" & nota.IbgeNotaFiscal & ""","

                '“UF do Município Tomador”;
                sTexto += """" & nota.Estado & ""","

                '“CEP do Tomador”;
                sTexto += """" & nota.Cep & ""","

                '“Telefone do Tomador”;
                If nota.ClienteTelefone <> String.Empty Then
                    sTexto += """" & nota.ClienteTelefone & ""","
                Else
                    sTexto += """" & ""","
                End If

                '“Email do Tomador”;
                If nota.ClienteEmailNotaDigital <> "" Then
                    sTexto += """" & nota.ClienteEmailNotaDigital & ""","
                Else
                    sTexto += """" & ""","
                End If

                '“Número do RPS Substituído”;
                '“Série do RPS Substituído”;
                '“Tipo do RPS Substituído”;
                '“Número da NFS-e Substituída”;
                '“Data de Emissão da NFS-e Substituída”;
                sTexto += """" & ""","
                ' The five substituted-document columns are always sent empty.
                sTexto += """" & ""","
                sTexto += """" & ""","
                sTexto += """" & ""","
                ' The last field closes with a quote and no comma, so each line ends without a
                ' trailing separator.
                sTexto += """" & """"

                ' Every note ends with a line break, the last one included.
                sTexto += vbNewLine
            Next

            ' Rewinds to the start so the new text overwrites earlier content instead of being
            ' appended.
            oFile.Position = 0
            ' Cuts the file to the text's character count first; bytes written are never fewer
            ' than characters, so no tail of a longer earlier file remains.
            oFile.SetLength(sTexto.Length)
            oWrite.Write(sTexto)
            ' Flushes the writer's buffer into the stream before both are closed.
            oWrite.Flush()
            oWrite.Close()

            oFile.Close()

        Catch ex As Exception
            ' Closes the file in the error path so the handle is released even when formatting
            ' failed.
            oFile.Close()
            Util.Funcoes.finalizarSqlTransaction()
            ' An empty return value tells the caller the file was not produced.
            sArquivo = String.Empty
            MsgBox(ex.Message & vbNewLine & "Método: gerarArquivo.", vbCritical, "Informação")
        End Try

        Return sArquivo
    End Function
End Class
End Namespace
