' Builds an ABRASF-style EnviarLoteRpsEnvio XML batch of service invoices (RPS) and also stores a
' separate XML for each RPS. GerarXml resolves the batch file path, deletes any old file there and
' has MontarXml write the whole list. It then calls MontarXml again once per note with a
' single-item list, passes each temporary file to GravarXmlRps and deletes it. Lot number, company
' data and configurator settings come from shared state in Funcoes. MontarXml changes
' ClienteNaturezaOperacao on each note, so the per-note pass sees the already mapped value, which
' maps to itself.
Imports System.Globalization
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.Util
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
Public Class Semut

    ''' <summary>
    ''' Writes the lot XML to path and returns True, or returns False after reporting the exception;
    ''' a failed run can leave a partial file behind.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean
        Dim writer = New XmlTextWriter(path, Encoding.UTF8)
        Try

            writer.WriteStartDocument()

            'EnviarLoteRpsEnvio
            writer.WriteStartElement("EnviarLoteRpsEnvio", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")

            'LoteRps
            writer.WriteStartElement("LoteRps")
            ' The lot Id wraps the lot number, so lot 12 gives "ID12LOTE".
            writer.WriteAttributeString("Id", "ID" & vNUMEROLOTE & "LOTE")

            ' Val turns a padded lot number such as "0012" into 12 before it is written.
            writer.WriteElementString("NumeroLote", Val(vNUMEROLOTE))
            writer.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
            writer.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
            writer.WriteElementString("QuantidadeRps", listaNotas.Count.ToString)

            writer.WriteStartElement("ListaRps")


            For Each nota In listaNotas
                With writer

                    .WriteStartElement("Rps")

                    .WriteStartElement("InfRps")

                    .WriteAttributeString("Id", "ID" & nota.NumeroRps)
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")

                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", nota.NumeroRps)
                    .WriteElementString("Serie", nota.SerieRps)
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement() 'Fecha IdentificacaoRps

                    ' Only the date part is kept; the time is always written as midnight.
                    .WriteElementString("DataEmissao", CDate(nota.DataEmissao).ToString("yyyy-MM-ddT00:00:00"))

                    If Not String.IsNullOrWhiteSpace(nota.ClienteNaturezaOperacao) Then
                        ' Natureza "4" is sent as "5", and a blank value falls back to the
                        ' configured default; both changes are stored back on the note.
                        If nota.ClienteNaturezaOperacao = "4" Then nota.ClienteNaturezaOperacao = "5"
                    Else
                        nota.ClienteNaturezaOperacao = Funcoes.dadosConfigurador.NaturezaOperacao
                    End If
                    .WriteElementString("NaturezaOperacao", nota.ClienteNaturezaOperacao)

                    ' A configured regime of "0" leaves the element out.
                    If Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then
                        .WriteElementString("RegimeEspecialTributacao", Funcoes.dadosConfigurador.RegimeTributacao)
                    End If
                    .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))

                    .WriteElementString("IncentivadorCultural", If(Funcoes.dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                    .WriteElementString("Status", nota.Status)


                    .WriteStartElement("Servico")

                    .WriteStartElement("Valores")
                    .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))

                    ' Unit "585" omits ValorDeducoes; every other unit sends a fixed zero.
                    If Funcoes.dadosEmpresa.Unidade <> "585" Then
                        .WriteElementString("ValorDeducoes", "0.00")
                    End If

                    ' Each federal tax amount is sent only when its Deduz flag is set, otherwise
                    ' "0.00"; invariant F2 gives a dot decimal, so 12.5 becomes "12.50".
                    .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                    .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))

                    ' For a Simples Nacional company without the homologated ISS regime, ValorIss
                    ' appears only when ISS is retained; in every other case it is always sent.
                    If Funcoes.dadosEmpresa.OptanteSimples AndAlso Not Funcoes.dadosConfigurador.RegimeISSHomologado Then
                        If nota.DeduzISS Then
                            .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                        End If
                    Else
                        .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    End If

                    .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))

                    .WriteElementString("BaseCalculo", nota.BaseISS.ToString("F2", CultureInfo.InvariantCulture))

                    ' Same condition as ValorIss; in the other branch a natureza of "3", read
                    ' after the earlier remapping, omits the rate. F4 writes 2.5 as "2.5000".
                    If Funcoes.dadosEmpresa.OptanteSimples AndAlso Not Funcoes.dadosConfigurador.RegimeISSHomologado Then
                        If nota.DeduzISS Then
                            .WriteElementString("Aliquota", nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                        End If
                    Else
                        If nota.ClienteNaturezaOperacao <> "3" Then
                            .WriteElementString("Aliquota", nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                        End If
                    End If
                    .WriteEndElement() 'Fecha Valores

                    ' Inserts a dot between the first and last two characters, so "1401" becomes
                    ' "14.01".
                    .WriteElementString("ItemListaServico", Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2))

                    Dim discriminacao As String
                    discriminacao = Funcoes.RetornaTextoNota(nota, True, True, True)

                    ' Trims spaces and carriage returns from both ends, then replaces each CRLF
                    ' with a spaced not-sign (U+00AC); the result is cut to 2000 characters.
                    discriminacao = discriminacao.Trim(" "c, vbCr).Replace(vbCrLf, " " & ChrW(&HAC) & " ")
                    .WriteElementString("Discriminacao", Left(discriminacao, 2000))

                    ' Uses the service location code when present, else the client's general code.
                    .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))

                    .WriteEndElement() 'Fecha Servico

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    End If
                    .WriteEndElement() 'Fecha Prestador

                    .WriteStartElement("Tomador")

                    .WriteStartElement("IdentificacaoTomador")
                    .WriteStartElement("CpfCnpj")
                    ' CnpjCpf carries a "Cpf" or "Cnpj" prefix, so "Cpf12345678900" is written as
                    ' Cpf "12345678900"; any value without "Cpf" goes to Cnpj.
                    If nota.CnpjCpf.Contains("Cpf") Then
                        .WriteElementString("Cpf", nota.CnpjCpf.Replace("Cpf", String.Empty))
                    Else
                        .WriteElementString("Cnpj", nota.CnpjCpf.Replace("Cnpj", String.Empty))
                    End If
                    .WriteEndElement() '<CpfCnpj>
                    If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then
                        .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                    End If
                    .WriteEndElement() ' </IdentificacaoTomador>
                    .WriteElementString("RazaoSocial", nota.ClienteRazao)

                    .WriteStartElement("Endereco")
                    .WriteElementString("Endereco", nota.Endereco)
                    ' The street number is left out only when the configurator is set to
                    ' NaoEnviar.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("Numero", nota.EnderecoNumero)
                    End If

                    If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then
                        .WriteElementString("Complemento", nota.ComplementoEndereco)
                    End If

                    .WriteElementString("Bairro", nota.Bairro)
                    .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                    .WriteElementString("Uf", nota.Estado)
                    .WriteElementString("Cep", nota.Cep)
                    .WriteEndElement() 'Fecha Endereco

                    'Contato do tomador
                    If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                        .WriteStartElement("Contato")
                        If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then .WriteElementString("Telefone", nota.ClienteTelefone)
                        ' Only the first of several semicolon-separated addresses is sent, cut to
                        ' 80 characters.
                        If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital.Split(";"c).First, 80))
                        .WriteEndElement() '</Contato>
                    End If

                    .WriteEndElement() 'Fecha Tomador

                    .WriteEndElement() 'Fecha InfRps

                    ' WriteFullEndElement forces an explicit closing tag for Rps.
                    .WriteFullEndElement() 'Fecha Rps

                End With
            Next

            ' XmlTextWriter.Close closes the still-open ListaRps, LoteRps and root elements before
            ' closing the file.
            writer.Close()
        Catch ex As Exception
            ' On failure the writer is closed, the shared SQL transaction is finalized and the
            ' error is shown before returning False.
            writer.Close()
            Funcoes.finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the path of the generated lot file, or an empty string if building the lot or
    ''' storing any per-RPS XML fails.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String

        Dim path As String
        path = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, CStr(vCODEMPRESA), "", False)

        Try

            ' Any earlier file at this path is removed before the lot is written.
            If System.IO.File.Exists(path) Then
                System.IO.File.Delete(path)
            End If

            ' MontarXml has already finalized the transaction and shown the error, so only the
            ' empty result remains to return.
            If Not MontarXml(listaNotas, path) Then Return String.Empty

            listaNotas.ForEach(
                    Sub(x)
                        Dim destino As String
                        ' One temporary file per note in the application folder; RPS 15 of series
                        ' A gives TempSemut15_A.xml.
                        destino = $"{Application.StartupPath}\TempSemut{x.NumeroRps}_{x.SerieRps}.xml"

                        ' The single-note list makes QuantidadeRps 1 while keeping the same lot
                        ' number and Id.
                        Semut.MontarXml(New List(Of NotaDados) From {x}, destino)
                        GravarXmlRps(destino, CInt(dadosEmpresa.CodEmpresa), CDec(vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                        ' The temporary file is deleted only after GravarXmlRps has received it.
                        System.IO.File.Delete(destino)
                    End Sub)

        Catch ex As Exception
            ' Clearing the path signals failure to the caller even when the lot file was already
            ' written.
            path = String.Empty
            Funcoes.finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return path
    End Function

End Class
End Namespace
