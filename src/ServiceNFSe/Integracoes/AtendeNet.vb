Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports RestSharp
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
''' <summary>
''' Builds the municipal NFS-e XML for a single RPS or for a cancellation, uploads it to the web
''' service, and turns the reply into a DataTable while updating the lot and RPS rows in the
''' database. GerarXml writes the request file and returns its path, and CancelarNfse reuses it with
''' a cancellation number. ObtemInformacoesTributarias fills the tax-location fields used while
''' GerarXml writes the items. ConsultarNfse writes a query file instead. TransmitirServicos posts
''' whichever file it is given and saves the reply under PATH_Respostas with the same file name, and
''' ProcessarRespostas reads that reply and calls UPDATE_EnviosLoteRps and UPDATE_RPS. All of them
''' read shared module state (dadosEmpresa, dadosConfigurador, vCODEMPRESA, vNUMEROLOTE, vNOTAi,
''' vSERIE, strConn1), so those must be set before the first call. Failures are shown with MsgBox
''' and reported as an empty path, False, or a partly filled table rather than thrown.
''' </summary>
Public Class AtendeNet

#Region "GERAR/TRANSMITIR/PROCESSAR XML"

    ''' <summary>
    ''' Gerar arquivo xml conforme padrão da prefeitura 
    ''' </summary>
    ''' <param name="lista">Lista de NotaDados com os dados de cada RPS</param>
    ''' <returns>Nome do arquivo gerado</returns>
    Public Shared Function GerarXml(lista As List(Of NotaDados),
                             Optional numeroNfseCancelamento As String = "",
                             Optional motivoCancelamento As String = "") As String

        ' Holds the request file path, which is also the return value; the Catch block resets it
        ' to an empty string, and that is how callers detect a failure.
        Dim pathEnvio As String = String.Empty
        Dim AtividadeEnvio As String = String.Empty

        ' Each of the five flags below compares the company unit code against one fixed value. The
        ' flags are used only to choose how valor_rps is written further down. An Integer assigned
        ' to a Boolean gives True for 1 and False for 0.
        Dim ehWiissCampoGrande As Integer
        If dadosEmpresa.Unidade = "434" Then
            ehWiissCampoGrande = 1
        Else
            ehWiissCampoGrande = 0
        End If
        Dim vbWIISS_CampoGrande As Boolean = ehWiissCampoGrande

        Dim ehCampoNormal1 As Integer
        If dadosEmpresa.Unidade = "488" Then
            ehCampoNormal1 = 1
        Else
            ehCampoNormal1 = 0
        End If
        Dim vbNormal1_ComRPS As Boolean = ehCampoNormal1

        Dim ehTREASE As Integer
        If dadosEmpresa.Unidade = "537" Then
            ehTREASE = 1
        Else
            ehTREASE = 0
        End If
        Dim vbTREASE As Boolean = ehTREASE

        Dim ehCNETCamposValorSerApagados As Integer
        If dadosEmpresa.Unidade = "491" Then
            ehCNETCamposValorSerApagados = 1
        Else
            ehCNETCamposValorSerApagados = 0
        End If
        Dim vbCNET As Boolean = ehCNETCamposValorSerApagados

        Dim ehMasterNotaTesta As Integer
        If dadosEmpresa.Unidade = "808" Then
            ehMasterNotaTesta = 1
        Else
            ehMasterNotaTesta = 0
        End If
        Dim vbMasterTeste As Boolean = ehMasterNotaTesta

        ' Only the first entry of the list is used. An empty list throws here, before the Try
        ' block, so the exception reaches the caller instead of being shown in a message box.
        Dim notaP As NotaDados = lista(0)

        ' A blank cancellation number means a normal send, and the path is built from the shared
        ' lot, note range and series. Otherwise the path is keyed by the NFS-e number being
        ' cancelled.
        If String.IsNullOrWhiteSpace(numeroNfseCancelamento) Then
            pathEnvio = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
        Else
            pathEnvio = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, vCODEMPRESA, numeroNfseCancelamento, False)
        End If

        ' Removes any earlier file at the same path so the writer starts from an empty file.
        If File.Exists(pathEnvio) Then
            File.Delete(pathEnvio)
        End If

        ' UTF8Encoding(False) writes the file without a byte-order mark.
        Dim writer = New XmlTextWriter(pathEnvio, New UTF8Encoding(False))
        writer.Formatting = Formatting.Indented

        Try
            With writer
                .WriteStartDocument()
                .WriteStartElement("nfse")

                ' Outside the production environment the request carries nfse_teste=1.
                If Not dadosConfigurador.AmbienteProducao Then
                    .WriteElementString("nfse_teste", "1")
                End If

                ' The identifier joins the RPS number and series; for example, RPS 15 in series 1
                ' gives "id15_1".
                .WriteElementString("identificador", "id" & notaP.NumeroRps & "_" & notaP.SerieRps)
                .WriteStartElement("nf")

                ' Numbering and situacao C are sent for a cancellation, or when the note status is
                ' "2". Val keeps the leading numeric part, so "00123" is written as 123. The
                ' cancellation number takes priority over the RPS number.
                If notaP.Status = "2" Or Not String.IsNullOrWhiteSpace(numeroNfseCancelamento) Then
                    .WriteElementString("numero", If(Not String.IsNullOrWhiteSpace(numeroNfseCancelamento), Val(numeroNfseCancelamento), Val(notaP.NumeroRps)))
                    .WriteElementString("situacao", "C")
                End If

                ' Amounts use two decimals with CultureInfoBr. Each retention is sent only when
                ' its Deduz flag is set, and the literal "0,00" is sent otherwise.
                .WriteElementString("valor_total", notaP.ValorServicos.ToString("F2", CultureInfoBr))
                .WriteElementString("valor_desconto", "0,00")
                .WriteElementString("valor_ir", If(notaP.DeduzIR, notaP.ValorIR.ToString("F2", CultureInfoBr), "0,00"))
                .WriteElementString("valor_inss", If(notaP.DeduzINSS, notaP.ValorINSS.ToString("F2", CultureInfoBr), "0,00"))
                .WriteElementString("valor_contribuicao_social", If(notaP.DeduzCSLL, notaP.ValorCSLL.ToString("F2", CultureInfoBr), "0,00"))

                ' valor_rps depends on the unit code. Units other than 33, 568 and 474 with none
                ' of the five flags set get the full service value or a net value. The four flag
                ' units in the ElseIf get INSS or an empty value. Units 33, 568, 474 and the
                ' unit-808 flag match neither branch, so no valor_rps element is written for them.
                If (dadosEmpresa.Unidade <> "33" _
                           And (dadosEmpresa.Unidade <> "568") _
                           And dadosEmpresa.Unidade <> "474") And Not vbWIISS_CampoGrande And Not vbNormal1_ComRPS _
                           And Not vbTREASE And Not vbCNET And Not vbMasterTeste Then
                    If notaP.DeduzINSS And Not notaP.DeduzISS Then
                        .WriteElementString("valor_rps", notaP.ValorServicos.ToString("F2", CultureInfoBr))
                    ElseIf notaP.DeduzINSS And notaP.DeduzISS Then
                        ' Subtracts the ISS, rounded to two decimals, from the service value. For
                        ' example, services 1000.00 and ISS 50.00 give 950.
                        .WriteElementString("valor_rps", CDec(notaP.ValorServicos.ToString("F2", CultureInfoBr)) - CDec(notaP.ValorISS.ToString("F2", CultureInfoBr)))
                    ElseIf (Not notaP.DeduzINSS And Not notaP.DeduzISS) Then
                        .WriteElementString("valor_rps", notaP.ValorServicos.ToString("F2", CultureInfoBr))
                    Else
                        ' Reached only when ISS is retained and INSS is not; in that case the
                        ' note's net value is sent.
                        .WriteElementString("valor_rps", notaP.ValorLiquido.ToString("F2", CultureInfoBr))
                    End If
                ElseIf vbWIISS_CampoGrande Or vbNormal1_ComRPS Or vbCNET Or vbTREASE Then 'valor do rps tem que ser branco para funcionar de acordo com o correto
                    If notaP.DeduzINSS Then
                        .WriteElementString("valor_rps", notaP.ValorINSS.ToString("F2", CultureInfoBr))
                    Else
                        .WriteElementString("valor_rps", "")
                    End If
                End If
                .WriteElementString("valor_pis", If(notaP.DeduzPIS, notaP.ValorPIS.ToString("F2", CultureInfoBr), "0,00"))
                .WriteElementString("valor_cofins", If(notaP.DeduzCOFINS, notaP.ValorCOFINS.ToString("F2", CultureInfoBr), "0,00"))

                ' Keeps at most 975 characters of the notes and appends the RPS number left-padded
                ' with zeros to ten digits, plus the series. For example, notes "Obs", RPS 15 and
                ' series 1 give "Obs RPS: 0000000015 SERIE: 1".
                Dim OBSERVACAO As String = ""
                If notaP.ObservacoesServico <> String.Empty Then
                    OBSERVACAO = Microsoft.VisualBasic.Left(notaP.ObservacoesServico, 975) & " RPS: " & notaP.NumeroRps.PadLeft(10, "0"c) & " SERIE: " & notaP.SerieRps
                Else
                    OBSERVACAO = "RPS: " & notaP.NumeroRps.PadLeft(10, "0"c) & " SERIE: " & notaP.SerieRps
                End If

                If dadosConfigurador.EnviarValorLiquidoObservacaoNota Then
                    ' OBSERVACAO always contains the RPS text at this point, so the ", " separator
                    ' is always added before the net value.
                    OBSERVACAO &= If(Not String.IsNullOrWhiteSpace(OBSERVACAO), ", ", String.Empty) & String.Format("Valor Liquido: R$ {0}", notaP.ValorLiquido.ToString("F2", CultureInfoBr))
                End If

                If dadosConfigurador.ExibeVencimentoNota Then
                    If Not String.IsNullOrWhiteSpace(notaP.DataVencimento) Then
                        OBSERVACAO &= " VENCIMENTO: " & notaP.DataVencimento
                    End If
                End If

                ' For a cancellation, the reason replaces the whole observation, including the RPS
                ' reference and any due date.
                If Not String.IsNullOrWhiteSpace(motivoCancelamento) Then
                    .WriteElementString("observacao", motivoCancelamento)
                Else
                    .WriteElementString("observacao", OBSERVACAO)
                End If

                .WriteEndElement()
                .WriteStartElement("prestador")

                ' The provider is identified only by the company CNPJ and its TOM city code.
                .WriteElementString("cpfcnpj", dadosEmpresa.CNPJ)
                .WriteElementString("cidade", dadosEmpresa.CodigoTOM)

                .WriteEndElement()
                .WriteStartElement("tomador")

                ' The informed-address flag is sent only on normal sends, never on cancellations.
                If dadosConfigurador.PrefeituraAcataEnderecoXml And String.IsNullOrWhiteSpace(numeroNfseCancelamento) Then
                    .WriteElementString("endereco_informado", "1")
                End If
                ' CnpjCpf carries a text prefix. A value containing "Cpf" makes the customer type
                ' F, and anything else makes it J. Both prefixes are stripped so only the digits
                ' are sent.
                .WriteElementString("tipo", If(notaP.CnpjCpf.Contains("Cpf"), "F", "J"))
                .WriteElementString("cpfcnpj", notaP.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                .WriteElementString("ie", "")
                ' Left cuts each customer field to the length limits used here: 100 for names and
                ' e-mail, 70 for street, 50 for complement and 30 for district.
                .WriteElementString("nome_razao_social", Microsoft.VisualBasic.Left(notaP.ClienteRazao, 100))
                .WriteElementString("sobrenome_nome_fantasia", Microsoft.VisualBasic.Left(notaP.ClienteFantasia, 100))
                .WriteElementString("logradouro", Microsoft.VisualBasic.Left(notaP.Endereco, 70))

                If Not String.IsNullOrWhiteSpace(notaP.ClienteEmailNotaDigital) Then
                    .WriteElementString("email", Microsoft.VisualBasic.Left(notaP.ClienteEmailNotaDigital, 100))
                End If

                ' The house number is omitted entirely when the configuration says not to send it.
                If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    .WriteElementString("numero_residencia", notaP.EnderecoNumero)
                End If

                .WriteElementString("complemento", Microsoft.VisualBasic.Left(notaP.ComplementoEndereco, 50))
                .WriteElementString("ponto_referencia", "")
                .WriteElementString("bairro", Microsoft.VisualBasic.Left(notaP.Bairro, 30))
                .WriteElementString("cidade", notaP.ClienteCodigoTom)
                .WriteElementString("cep", notaP.Cep)

                ' The first two characters of a phone become the area code and the rest becomes
                ' the number. For example, "4733334444" gives "47" and "33334444". A value of two
                ' characters or fewer leaves the number empty. The second phone and the fax follow
                ' the same rule.
                If Not String.IsNullOrWhiteSpace(notaP.ClienteTelefone) Then
                    .WriteElementString("ddd_fone_comercial", Microsoft.VisualBasic.Left(notaP.ClienteTelefone, 2))

                    If notaP.ClienteTelefone.Length > 2 Then
                        .WriteElementString("fone_comercial", Microsoft.VisualBasic.Right(notaP.ClienteTelefone, notaP.ClienteTelefone.Length - 2))
                    Else
                        .WriteElementString("fone_comercial", "")
                    End If
                Else
                    .WriteElementString("ddd_fone_comercial", "")
                    .WriteElementString("fone_comercial", "")
                End If

                If Not String.IsNullOrWhiteSpace(notaP.ClienteTelefone2) Then
                    .WriteElementString("ddd_fone_residencial", Microsoft.VisualBasic.Left(notaP.ClienteTelefone2, 2))

                    If notaP.ClienteTelefone2.Length > 2 Then
                        .WriteElementString("fone_residencial", Microsoft.VisualBasic.Right(notaP.ClienteTelefone2, notaP.ClienteTelefone2.Length - 2))
                    Else
                        .WriteElementString("fone_residencial", "")
                    End If
                Else
                    .WriteElementString("ddd_fone_residencial", "")
                    .WriteElementString("fone_residencial", "")
                End If

                If Not String.IsNullOrWhiteSpace(notaP.ClienteFax) Then
                    .WriteElementString("ddd_fax", Microsoft.VisualBasic.Left(notaP.ClienteFax, 2))
                    If notaP.ClienteFax.Length > 2 Then
                        .WriteElementString("fone_fax", Microsoft.VisualBasic.Right(notaP.ClienteFax, notaP.ClienteFax.Length - 2))
                    Else
                        .WriteElementString("fone_fax", "")
                    End If
                Else
                    .WriteElementString("ddd_fax", "")
                    .WriteElementString("fone_fax", "")
                End If

                .WriteEndElement()
                .WriteStartElement("itens")

                .WriteStartElement("lista")

                Dim situacaoTrib As String = String.Empty
                Dim tributaMunicipioPrestador As String = String.Empty
                Dim codigoTomLocalPrestacao = String.Empty

                ' Fills the three ByRef strings. Any that come back blank are simply left out of
                ' the XML.
                ObtemInformacoesTributarias(notaP, situacaoTrib, tributaMunicipioPrestador, codigoTomLocalPrestacao)

                If Not String.IsNullOrWhiteSpace(tributaMunicipioPrestador) Then
                    .WriteElementString("tributa_municipio_prestador", tributaMunicipioPrestador)
                End If

                If Not String.IsNullOrWhiteSpace(codigoTomLocalPrestacao) Then
                    .WriteElementString("codigo_local_prestacao_servico", codigoTomLocalPrestacao)
                End If

                'Pede pra mandar essas infos reservadas para municipios que deram problema
                If ((dadosEmpresa.Cidade = "CONCORDIA" Or dadosEmpresa.Cidade = "IPORA DO OESTE") And dadosEmpresa.Estado = "SC") Or
                dadosEmpresa.Unidade = "12" Then
                    ' For these places the item is sent as one unit whose unit price equals the
                    ' total service value.
                    .WriteElementString("unidade_codigo", "1")
                    .WriteElementString("unidade_quantidade", "1")
                    .WriteElementString("unidade_valor_unitario", notaP.ValorServicos.ToString("F2", CultureInfoBr))
                End If

                notaP.DiscriminacaoServico = ""
                For i As Integer = 0 To notaP.ListaServicos.Count - 1
                    'Só coloca a quebra de linha caso tenha vindo alguma coisa no item da lista
                    notaP.DiscriminacaoServico &= If(String.IsNullOrEmpty(notaP.ListaServicos(i)), "", notaP.ListaServicos(i) & vbCrLf)
                Next
                ' Uses the municipal tax code when it is present, otherwise the service list item.
                ' Dots are removed, so "14.01" is sent as "1401".
                .WriteElementString("codigo_item_lista_servico", If(Not String.IsNullOrWhiteSpace(notaP.CodigoTributacaoMunicipio), notaP.CodigoTributacaoMunicipio, notaP.ItemListaServico).Replace(".", ""))

                notaP.DiscriminacaoServico = ""
                '       Tentativa de ficar uma discriminação mais limpa e robusta sobre os serviços prestados.
                For i As Integer = 0 To notaP.ListaServicos.Count - 1
                    If Not String.IsNullOrWhiteSpace(notaP.ListaServicos(i)) Then
                        notaP.DiscriminacaoServico &= notaP.ListaServicos(i) & vbCrLf
                    End If
                Next


                ' Special characters are removed first and then accents. The cleaned text is
                ' stored back on the note before it is written.
                notaP.DiscriminacaoServico = Util.Funcoes.RemoveAcentos(Util.Funcoes.removerCaracteresEspeciais(notaP.DiscriminacaoServico))
                ' With tax transparency on, the approximate tax value is appended after "R$".
                ' Index type "0" uses percentualPadrao, and any other type uses percentualServico
                ' followed by " Fonte IBPT".
                If notaP.usaTransparenciaImpostos = "1" Then
                    If notaP.tipoIndiceUtilizado = "0" Then
                        .WriteElementString("descritivo", notaP.DiscriminacaoServico & " Valor aproximado dos tributos: " & "R$ " & notaP.percentualPadrao.ToString)
                    Else
                        .WriteElementString("descritivo", notaP.DiscriminacaoServico & " Valor aproximado dos tributos: " & "R$ " & notaP.percentualServico.ToString & " Fonte IBPT")
                    End If
                Else
                    .WriteElementString("descritivo", notaP.DiscriminacaoServico)
                End If
                ' Unit 409 sends a zero rate for every item except 1102. Otherwise the ISS rate
                ' fraction is multiplied by 100, so 0.05 is written as 5 with two decimals.
                If dadosEmpresa.Unidade = "409" And Not notaP.ItemListaServico = "1102" Then
                    .WriteElementString("aliquota_item_lista_servico", "0.00")
                Else
                    .WriteElementString("aliquota_item_lista_servico", Format(notaP.AliquotaISS * 100, "0.00"))
                End If

                ' The tax situation computed by ObtemInformacoesTributarias takes priority. When
                ' it is blank, for example when the default regime is configured, the configured
                ' RegimeTributacao is used.
                AtividadeEnvio = If(Not String.IsNullOrWhiteSpace(situacaoTrib), situacaoTrib, Util.Funcoes.dadosConfigurador.RegimeTributacao)


                .WriteElementString("situacao_tributaria", AtividadeEnvio)
                .WriteElementString("valor_tributavel", notaP.BaseISS.ToString("F2", CultureInfoBr))
                .WriteElementString("valor_deducao", "0,00")
                ' ISS is reported as withheld only when the note retains ISS.
                .WriteElementString("valor_issrf", If(notaP.DeduzISS, CDec(notaP.ValorISS.ToString("F2", CultureInfoBr)), "0,00"))

                ' These two calls close lista and then itens.
                .WriteEndElement()
                .WriteEndElement()

            End With

            ' The writer is closed before GravarXmlRps so the file is complete on disk. Setting it
            ' to Nothing stops the Catch block from closing it a second time.
            writer.Close()
            writer = Nothing

            ' Only normal sends are recorded through GravarXmlRps, keyed by company, lot, RPS
            ' number and series; cancellation files are not.
            If String.IsNullOrWhiteSpace(numeroNfseCancelamento) Then
                Util.Funcoes.GravarXmlRps(pathEnvio, vCODEMPRESA, vNUMEROLOTE, notaP.NumeroRps, notaP.SerieRps)
            End If
        Catch ex As Exception
            ' On any failure the partial file is left unreferenced, the shared SQL transaction is
            ' finished, and an empty path is returned after the message is shown.
            If writer IsNot Nothing Then writer.Close()

            pathEnvio = ""
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml."), MsgBoxStyle.Critical, "Informação")
        End Try

        Return pathEnvio

    End Function

    ''' <summary>
    ''' Esse método irá retornar de acordo com o municipio e situação da nota, qual deve ser o valor preenchido no campo de codigo tom.
    ''' </summary>
    ''' <param name="nota"></param>
    ''' <param name="situacaoTributaria"></param>
    ''' <param name="tributaMunicipioPrestador"></param>
    ''' <param name="codTomLocalPrestacao"></param>
    Public Shared Sub ObtemInformacoesTributarias(nota As NotaDados, ByRef situacaoTributaria As String, ByRef tributaMunicipioPrestador As String, ByRef codTomLocalPrestacao As String)
        ' The customer's operation nature overrides the configured default whenever it is not
        ' empty.
        Dim naturezaOperacao As String = If(nota.ClienteNaturezaOperacao <> String.Empty, nota.ClienteNaturezaOperacao, dadosConfigurador.NaturezaOperacao)
        ' For nature "2", the tax is due at the provider's city only for Brusque/SC, or for unit
        ' 348 with item 1401; every other case gets "N".
        If naturezaOperacao = "2" Then
            If dadosEmpresa.Cidade = "BRUSQUE" AndAlso dadosEmpresa.Estado = "SC" Then
                tributaMunicipioPrestador = "S"
            ElseIf dadosEmpresa.Unidade = "348" AndAlso nota.ItemListaServico = "1401" Then
                tributaMunicipioPrestador = "S"
            Else
                tributaMunicipioPrestador = "N"
            End If
        Else
            ' For other natures, Concordia (except item 1406) and Itapoa are set to "N", but only
            ' when the state is SC. They then jump past the remaining tests.
            If (dadosEmpresa.Cidade = "CONCORDIA" AndAlso nota.ItemListaServico <> "1406") OrElse dadosEmpresa.Cidade = "ITAPOA" Then
                If (dadosEmpresa.Estado = "SC") Then
                    tributaMunicipioPrestador = "N"
                    GoTo FINALIZAR
                End If
            End If

            ' Units 150 and 576 with item 1102 also get "N" and skip the default below.
            If dadosEmpresa.Unidade = "150" OrElse dadosEmpresa.Unidade = "576" Then
                If nota.ItemListaServico = "1102" Then
                    tributaMunicipioPrestador = "N"
                    GoTo FINALIZAR
                End If
            End If

            ' Both branches assign "S", so every case not caught above is taxed at the provider's
            ' city.
            If dadosEmpresa.Cidade = "CONCORDIA" AndAlso nota.ItemListaServico = "1406" Then
                tributaMunicipioPrestador = "S"
            Else
                tributaMunicipioPrestador = "S"
            End If
        End If
' Both operation-nature paths meet here before the tax situation is chosen.
FINALIZAR:
        ' Public-body detection is an exact, case-sensitive comparison with the text "orgao
        ' publico".
        Dim isOrgaoPublico = nota.ClienteAtividade.Equals("orgao publico")

        ' These rules apply only when the default regime is not used; otherwise situacaoTributaria
        ' is left as received. The checks use the customer's own nature, not the configured
        ' fallback. Natures 3 and 4 give 6 and 7. After that, no retention for a non-public
        ' customer gives 0, a public body gives 1, and retention for a non-public customer gives
        ' 2.
        If Not dadosConfigurador.UtilizaRegimePadraoAtendenet Then
            If nota.ClienteNaturezaOperacao = "3" Then 'Microempresa Individual / OPTANTE_MICROEMPRESA_INDIVIDUAL
                situacaoTributaria = "6"
            ElseIf nota.ClienteNaturezaOperacao = "4" Then 'Optante pelo Simples Nacional / OPTANTE_SIMPLES_NACIONAL
                situacaoTributaria = "7"
            ElseIf Not nota.DeduzISS And Not isOrgaoPublico Then
                situacaoTributaria = "0"
            ElseIf isOrgaoPublico Then
                situacaoTributaria = "1"
            ElseIf (nota.DeduzISS) And Not isOrgaoPublico Then
                situacaoTributaria = "2"
            End If
        End If

        'Obrigado a informar se o municipio do ISS é o mesmo do prestador ou não
        If nota.DeduzISS Then
            ' For companies in these two cities this overrides both outputs. The ISS city is
            ' MunicipioIss when filled, otherwise the customer's city. If it is one of the two
            ' cities the result is "S" and "1"; any other city gives "N" and "2".
            If dadosEmpresa.Cidade = "PINHAIS" OrElse dadosEmpresa.Cidade = "TELEMACO BORBA" Then
                If (If(Not String.IsNullOrWhiteSpace(nota.MunicipioIss), nota.MunicipioIss, nota.Cidade)) = "PINHAIS" Or (If(Not String.IsNullOrWhiteSpace(nota.MunicipioIss), nota.MunicipioIss, nota.Cidade)) = "TELEMACO BORBA" Then
                    tributaMunicipioPrestador = "S"
                    situacaoTributaria = "1"
                Else
                    tributaMunicipioPrestador = "N"
                    situacaoTributaria = "2"
                End If
            End If
        End If

        ' An explicit IBGE code for the place of service wins and its TOM code is used. Without
        ' one, a locally taxed note with no incidence IBGE gets the company TOM, and every other
        ' case gets the customer's outside TOM code.
        If Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico) Then
            codTomLocalPrestacao = nota.CodTomPrestacaoServico
        Else
            ' Here tributaMunicipioPrestador already holds its final value from the rules above.
            If tributaMunicipioPrestador = "S" AndAlso String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss) Then
                'Para o restaurante da universidade tem que informar o cod tom de Cornélio Procópio
                If nota.CnpjCpf.Replace("Cnpj", String.Empty) = "34028316002157" Then
                    codTomLocalPrestacao = nota.ClienteCodigoTomFora
                Else
                    codTomLocalPrestacao = dadosEmpresa.CodigoTOM
                End If
            Else
                codTomLocalPrestacao = nota.ClienteCodigoTomFora
            End If
        End If

    End Sub

    ''' <summary>
    ''' Retorna o path do arquivo xml cuja a nota consultada
    ''' </summary>
    ''' <returns>Path do arquivo de resposta.</returns>
    Public Shared Function ConsultarNfse(codigoEmpresa As Integer, numeroNfse As String, codigoAutenticidade As String) As String
        ' The query file holds only the authenticity code; the NFS-e number is used only to build
        ' the file path.
        Dim pathEnvio As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, vNUMEROLOTE, 0, 0, vSERIE, codigoEmpresa, numeroNfse, False)
        Try
            ' XmlTextWriter creates the file, replacing any existing one at that path.
            Dim writer As XmlTextWriter = New XmlTextWriter(pathEnvio, Encoding.UTF8) With {.Formatting = Formatting.Indented}
            writer.WriteStartDocument()

            writer.WriteStartElement("nfse")
            writer.WriteStartElement("pesquisa")
            writer.WriteElementString("codigo_autenticidade", codigoAutenticidade)
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.Close()
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ConsultarNfse"), MsgBoxStyle.Critical, "Erro")
            ' An empty path tells the caller the query file could not be written.
            Return String.Empty
        End Try
        Return pathEnvio
    End Function

    ''' <summary>
    ''' Wraps the note in a one-item list so GerarXml writes numero, situacao C and the cancellation
    ''' reason. Any exception, including one from an empty call path, becomes an empty return value.
    ''' </summary>
    Public Shared Function CancelarNfse(nota As NotaDados, numeroNfse As String, motivoCancelamento As String) As String
        Dim caminho As String
        Try
            caminho = GerarXml(New List(Of NotaDados) From {nota}, numeroNfse, motivoCancelamento)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try

        Return caminho
    End Function

    ''' <summary>
    ''' Realiza a transmissão dos serviços através dos WebServices
    ''' </summary>
    ''' <param name="servico">Servico que será transmitido.</param>
    ''' <param name="pathArquivo"> Path do arquivo que será enviado. Se for EnviarLoteRps, caminho do arquivo de envio, se for ConsultarLoteRps: caminho do arquivo de envio e caminho do arquivo de resposta.</param>
    ''' <param name="retorno"> Arquivo de retorno da transmissão.</param>
    ''' <returns></returns>
    Public Shared Function TransmitirServicos(
                               servico As Enumeradores.Servicos,
                               pathArquivo As String,
                               ByRef retorno As String) As Boolean

        ' The reply is saved under PATH_Respostas with the same file name as the request, which is
        ' how the reply file can later be found.
        Dim nomeArquivo As String = Path.GetFileName(pathArquivo)
        Dim pathResposta As String = PATH_Respostas & nomeArquivo
        Dim arquivoResposta As String = String.Empty
        Dim corpo As String = String.Empty
        Dim xmlEnvio As XmlDocument = New XmlDocument

        ' The login is cleaned, the stored password is decrypted, and the city TOM is looked up
        ' from the company IBGE code. All three are sent with every request.
        Dim loginUsu As String = LimpaCaracteres(NZ(dadosConfigurador.Usuario, ""))
        Dim senhaUsu As String = decrypt(NZ(dadosConfigurador.Senha, ""))
        Dim TOM As String = Municipio.ObtemCodigoTOM(Util.Funcoes.dadosEmpresa.IBGE)

        'SE O USUÁRIO E SENHA NÃO FOREM INFORMADOS NÃO SERÁ POSSIVEL CONTINUAR
        If String.IsNullOrWhiteSpace(loginUsu) OrElse String.IsNullOrWhiteSpace(senhaUsu) Then
            MsgBox("Por favor, informe o usuário e senha de acesso na tela de configurações!", MsgBoxStyle.Information, "Informação")
            Return False
        End If

        If String.IsNullOrWhiteSpace(TOM) Then
            MsgBox("O código TOM da cidade da empresa não foi localizado. Por favor, verifique no arquivo CodigoMunicipios.ods!", MsgBoxStyle.Information, "Informação")
            Return False
        End If

        ' Expect100Continue is turned off so the POST body is sent without first waiting for a
        ' 100-Continue reply.
        Try
            ' Redefinindo os parametros da WebRequest 
            ServicePointManager.Expect100Continue = False
            ServicePointManager.ServerCertificateValidationCallback = Nothing
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls12

            ' The file is reloaded and serialised again through OuterXml, so the body is a single
            ' XML string rather than the indented file text.
            xmlEnvio.Load(pathArquivo)

            corpo = CodificarText_Em_ISO88591(xmlEnvio.OuterXml)

            ' The converted text is sent as bytes in a multipart file part named f1, using the
            ' local file name.
            Dim ByteArray As Byte() = Encoding.ASCII.GetBytes(corpo)

            ' When no URL is configured, a built-in default upload endpoint is used. The timeout
            ' comes from the configuration.
            Dim clienteRest = New RestClient(If(String.IsNullOrWhiteSpace(dadosConfigurador.UrlWebService), "https://sync.nfs-e.net/datacenter/include/nfw/importa_nfw/nfw_import_upload.php?eletron=1", dadosConfigurador.UrlWebService))
            Dim requisicaoRest = New RestRequest(Method.POST)

            clienteRest.Timeout = dadosConfigurador.Timeout
            requisicaoRest.RequestFormat = RestSharp.DataFormat.Xml
            requisicaoRest.AddHeader("content-type", "text-xml")
            ' Login, password and city TOM travel as form fields next to the file part.
            requisicaoRest.AddParameter("login", loginUsu)
            requisicaoRest.AddParameter("senha", senhaUsu)
            requisicaoRest.AddParameter("cidade", TOM)
            requisicaoRest.AddFile("f1", ByteArray, nomeArquivo)

            ConfigurarPROXY(clienteRest)

            ' Execute returns the response object instead of throwing on connection errors. A
            ' missing reply usually reaches the blank-body check below.
            corpo = clienteRest.Execute(requisicaoRest).Content

            Dim startIndex As Integer
            Dim endIndex As Integer
            ' Removes the span from the first opening codigo_html tag to the first closing tag,
            ' inclusive. Replace then removes every copy of that exact text.
            If corpo.Contains("<codigo_html>") AndAlso corpo.Contains("</codigo_html>") Then
                startIndex = corpo.IndexOf("<codigo_html>")
                endIndex = corpo.IndexOf("</codigo_html>") + "</codigo_html>".Length
                Dim nodeCodigoHtml As String = corpo.Substring(startIndex, endIndex - startIndex)
                corpo = corpo.Replace(nodeCodigoHtml, "")
            End If

            ' Removes markup comments together with the whitespace that follows them. Singleline
            ' lets a comment span several lines, and the lazy match stops at the first "-->". A
            ' comment not followed by whitespace is kept.
            Const REGEX_COMENTARIOS As String = "(<!--.*?--\>\s+)"
            corpo = CodificarText_Em_ISO88591(Regex.Replace(corpo, REGEX_COMENTARIOS, String.Empty, RegexOptions.Singleline))

            '' Se o retorno estiver vazio não teve resposta, nâo gera o arquivo
            If String.IsNullOrWhiteSpace(corpo) Then
                MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbNewLine &
                    "- Bloqueio por Proxy ou FireWall;" & vbNewLine &
                    "- Problemas com a conexão;" & vbNewLine &
                    "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")

                Return False
            End If

            'Somente para não dar erro no CopyTo do ProcessarResposta

            Try

                'Gravando o arquivo de resposta
                Dim XMLResp As XmlDocument = New XmlDocument
                ' When the reply parses as XML it is saved as the response file. Otherwise the raw
                ' text goes into retorno and the method still returns True, so callers must check
                ' retorno.
                XMLResp.LoadXml(corpo)
                XMLResp.Save(pathResposta)

            Catch ex As Exception
                retorno = corpo
            End Try

        Catch ex As Exception

            ' Any other failure finishes the shared SQL transaction, chooses a message from the
            ' exception text, and returns False.
            finalizarSqlTransaction()

            If ex.Message.Contains("The request failed with HTTP status 403: Forbidden.") Then
                MsgBox(ex.Message & vbNewLine &
                "Não autorizado: Acesso negado!" & vbNewLine &
                "O certificado utilizado não foi aceito pelo WebService!",
                    MsgBoxStyle.Critical, "Informação")
            ElseIf ex.Message.Contains("Unable to connect to the remote server") Then
                MsgBox("Não foi possível conectar ao servidor remoto!",
                    MsgBoxStyle.Critical, "Informação")
            Else
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Informação")
            End If

            Return False

        End Try

        Return True

    End Function

    Public Shared Function ProcessarRespostas(
                                    servico As Enumeradores.Servicos,
                                    arquivoResposta As String,
                                    retornoErro As String, codTomLocalPrestacao As String,
                                    Optional NumeroRpsCancel As String = "",
                                    Optional NumeroNfseCancel As String = "") As DataTable

        Dim R As DataRow = Nothing
        Dim DS As New DataSet
        Dim DT As New DataTable

        Try

            ' A non-blank error text short-circuits the method. It becomes a one-row Mensagem
            ' table, the lot is marked as failed, and the response file is never read.
            If Not String.IsNullOrWhiteSpace(retornoErro) Then
                If Not DT.Columns.Contains("Mensagem") Then
                    DT.Columns.Add("Mensagem", GetType(String))
                End If

                R = DT.NewRow
                R("Mensagem") = retornoErro
                DT.Rows.Add(R)

                UPDATE_EnviosLoteRps("Processado com Erro", retornoErro)
                Return DT
            End If
            ' ReadXml infers one table per repeated element name, so the reply's mensagem, codigo
            ' and retorno elements become tables in DS.
            DS.ReadXml(arquivoResposta)

            Dim Codigo As String = String.Empty
            Dim Mensagem As String = String.Empty
            Dim CodMensagem As String = String.Empty

            Try

                If Not DT.Columns.Contains("Mensagem") Then
                    DT.Columns.Add("Mensagem", GetType(String))
                End If

                ' This expects a mensagem table with a codigo column. Each code becomes a row, and
                ' the codes are joined with ";", for example "00001;00209". When this shape is
                ' missing, the Catch below reads the other one.
                For i As Integer = 0 To DS.Tables("mensagem").Rows.Count - 1
                    Codigo = DS.Tables("mensagem").Rows(i)("codigo").ToString
                    CodMensagem &= If(String.IsNullOrWhiteSpace(CodMensagem), "", ";") & Codigo

                    R = DT.NewRow
                    R("Mensagem") = Codigo
                    DT.Rows.Add(R)
                Next

            Catch ex As Exception
                ' In the second shape the codes form their own table, and their text sits in the
                ' inferred codigo_text column.
                For i As Integer = 0 To DS.Tables("codigo").Rows.Count - 1
                    Codigo = DS.Tables("codigo").Rows(i)("codigo_text").ToString
                    CodMensagem &= If(String.IsNullOrWhiteSpace(CodMensagem), "", ";") & Codigo

                    R = DT.NewRow
                    R("Mensagem") = Codigo
                    DT.Rows.Add(R)
                Next
            End Try

            ' For sends and queries, a missing numero_nfse marks the lot as failed. With a number
            ' present, success requires one of the codes 00001 or 00209 in the joined list; any
            ' other code list is also recorded as a failure.
            Select Case servico
                Case Enumeradores.Servicos.EnviarLoteRps,
                     Enumeradores.Servicos.ConsultarNfse

                    If String.IsNullOrWhiteSpace(retornarCampoXml(DS, "retorno", 0, "numero_nfse", False)) Then
                        UPDATE_EnviosLoteRps("Processado com Erro", CodMensagem)
                    ElseIf CodMensagem.Contains("00001") OrElse CodMensagem.Contains("00209") Then

                        ' The message table is swapped for a new one, so the success result shows
                        ' only the NFS-e columns and none of the message rows.
                        If DT.Columns.Contains("Mensagem") Then
                            DT = Nothing
                            DT = New DataTable
                        End If

                        If Not DT.Columns.Contains("NFS-e") Then
                            DT.Columns.Add("NFS-e", GetType(String))
                        End If

                        If Not DT.Columns.Contains("Série NFS-e") Then
                            DT.Columns.Add("Série NFS-e", GetType(String))
                        End If

                        If Not DT.Columns.Contains("Data NFS-e") Then
                            DT.Columns.Add("Data NFS-e", GetType(String))
                        End If

                        If Not DT.Columns.Contains("Hora NFS-e") Then
                            DT.Columns.Add("Hora NFS-e", GetType(String))
                        End If

                        If Not DT.Columns.Contains("Arquivo Gerador") Then
                            DT.Columns.Add("Arquivo Gerador", GetType(String))
                        End If

                        If Not DT.Columns.Contains("Arquivo Gerado Eletron") Then
                            DT.Columns.Add("Arquivo Gerado Eletron", GetType(String))
                        End If

                        If Not DT.Columns.Contains("URL NFS-e") Then
                            DT.Columns.Add("URL NFS-e", GetType(String))
                        End If

                        If Not DT.Columns.Contains("Autenticidade") Then
                            DT.Columns.Add("Autenticidade", GetType(String))
                        End If

                        ' Every field is taken from the first row of the retorno table.
                        Dim numeroNfse As String = retornarCampoXml(DS, "retorno", 0, "numero_nfse", False)
                        Dim serieNfse As String = retornarCampoXml(DS, "retorno", 0, "serie_nfse", False)
                        Dim dataEmissao As String = retornarCampoXml(DS, "retorno", 0, "data_nfse", False)
                        Dim horaEmissao As String = retornarCampoXml(DS, "retorno", 0, "hora_nfse", False)
                        Dim arquivoGerador As String = retornarCampoXml(DS, "retorno", 0, "arquivo_gerador_nfse", False)
                        Dim eletron As String = retornarCampoXml(DS, "retorno", 0, "nome_arquivo_gerado_eletron", False)
                        Dim codigoVerificador As String = retornarCampoXml(DS, "retorno", 0, "cod_verificador_autenticidade", False)

                        R = DT.NewRow
                        R("NFS-e") = numeroNfse
                        R("Série NFS-e") = serieNfse
                        R("Data NFS-e") = dataEmissao
                        R("Hora NFS-e") = horaEmissao
                        R("Autenticidade") = codigoVerificador
                        ' Builds the public link by replacing {CV} with the verification code and
                        ' {TOM} with the company TOM code in the configured template.
                        R("URL NFS-e") = dadosConfigurador.UrlAutenticidade.Replace("{CV}", codigoVerificador).Replace("{TOM}", Util.Funcoes.dadosEmpresa.CodigoTOM)
                        R("Arquivo Gerador") = arquivoGerador
                        R("Arquivo Gerado Eletron") = eletron
                        DT.Rows.Add(R)

                        ' Sucesso. Vamos atualizar a tabela EnviosLoteRps
                        UPDATE_EnviosLoteRps("NFS-e Gerada", "")

                        ' Atualizando a Tabela dos RPS
                        UPDATE_RPS(numeroNfse, codigoVerificador, dataEmissao & " " & horaEmissao, R("URL NFS-e").ToString, eletron, codTomLocalPrestacao, arquivoResposta)
                    Else
                        ' Atualizando a tabela EnviosLoteRps com os erros retornados
                        UPDATE_EnviosLoteRps("Processado com Erro", CodMensagem)
                    End If

                ' Cancellation success is judged only from the last code read into Codigo. DT is
                ' not reset here, so the row also has an empty Mensagem column.
                Case Enumeradores.Servicos.CancelarNfse

                    If Codigo.Contains("00001") Then
                        If Not DT.Columns.Contains("Lote") Then
                            DT.Columns.Add("Lote", GetType(String))
                        End If

                        If Not DT.Columns.Contains("Número RPS") Then
                            DT.Columns.Add("Número RPS", GetType(String))
                        End If

                        If Not DT.Columns.Contains("NFS-e") Then
                            DT.Columns.Add("NFS-e", GetType(String))
                        End If

                        If Not DT.Columns.Contains("Data Hora Cancelamento") Then
                            DT.Columns.Add("Data Hora Cancelamento", GetType(String))
                        End If

                        ' The cancellation time is the local clock at processing time, not a value
                        ' taken from the reply.
                        Dim dtCancelamento As DateTime = DateTime.Now

                        R = DT.NewRow
                        R("Lote") = vNUMEROLOTE
                        R("Número RPS") = NumeroRpsCancel
                        R("NFS-e") = NumeroNfseCancel
                        R("Data Hora Cancelamento") = dtCancelamento.ToString("dd-MM-yyyy HH:mm:ss")
                        DT.Rows.Add(R)

                        Util.Funcoes.AtualizarRpsCancelado(dtCancelamento, NumeroRpsCancel, NumeroNfseCancel, "", "")
                    End If

            End Select

            ' After an exception the table is returned as far as it was built, with message rows
            ' only or empty.
            Return DT

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ProcessarRespostas"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return DT

    End Function

#End Region

#Region "AtualizarBanco"

    ''' <summary>
    ''' Atualizando o Status e MensagemErro da nota
    ''' </summary>
    ''' <param name="status"></param>
    ''' <param name="mensagemErro"></param>
    Public Shared Sub UPDATE_EnviosLoteRps(status As String, Optional mensagemErro As String = "")
        ' Updates the lot row matching the current company, lot number and environment. The
        ' environment is compared as the text of the Boolean, "True" or "False".
        Try
            Using cmd As New SqlClient.SqlCommand
                cmd.CommandText = "UPDATE EnviosLoteRPS" &
                                  " SET Status=@Status, MensagemErro=@MensagemErro" &
                                  " WHERE CodEmpresa=@CodEmpresa AND NumeroLote=@NumeroLote AND LoteProducao=@Ambiente"

                ' Runs on the shared connection strConn1. Errors are shown to the user instead of
                ' being thrown, so callers continue either way.
                cmd.Connection = strConn1
                cmd.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                ' An empty message is stored as NULL rather than as an empty string.
                cmd.Parameters.AddWithValue("@MensagemErro", If(Not String.IsNullOrEmpty(mensagemErro), mensagemErro, DBNull.Value))
                cmd.Parameters.AddWithValue("@NumeroLote", vNUMEROLOTE)
                cmd.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao.ToString)
                cmd.Parameters.AddWithValue("@Status", status)

                cmd.ExecuteNonQuery()

            End Using
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & "Método: UPDATE_EnviosLoteRps", MsgBoxStyle.Critical, "Informação")
        End Try
    End Sub

    ''' <summary>
    ''' Atualizando o número e código de verificação da nota
    ''' </summary>
    ''' <param name="numeroNfse"></param>
    ''' <param name="codVerificacao"></param>
    ''' <param name="dataEmissao"></param>
    Public Shared Sub UPDATE_RPS(numeroNfse As String, codVerificacao As String,
                                 dataEmissao As String, url As String, arquivo As String, codTomLocalPrestacao As String,
                                 Optional pathResposta As String = "")
        ' When a response path is given, the reply XML is loaded so its content can be stored in
        ' XmlNfsePref; only then is that column added to the UPDATE.
        Try
            Dim xmlResposta As New XmlDocument
            Dim incluirXmlRetorno As Boolean = Not String.IsNullOrWhiteSpace(pathResposta)

            If incluirXmlRetorno Then
                xmlResposta.Load(pathResposta)
            End If

            Using cmd As New SqlClient.SqlCommand
                cmd.CommandText = "UPDATE RPS SET NumeroNFSe=@NumeroNFSe, 
                                                       CodigoVerificacao=@CodigoVerificacao, 
                                                       DataEmissaoNFSe=@DataEmissao, 
                                                       UrlNFSe=@Url,
                                                       ArquivoRetorno=@ArquivoRetorno, CodTomLocalPrestacao=@CodTomLocalPrestacao" & If(incluirXmlRetorno, ", XmlNfsePref=@XmlNfsePref ", "") &
                                                    "WHERE CodEmpresa=@CodEmpresa
                                         AND NumeroRps=@NumeroRps
                                         AND SerieRPS=@SerieRps 
                                         AND RPSProducao=@Ambiente"

                cmd.Connection = strConn1
                ' Val turns the NFS-e number text into a number. CDate parses the "date time" text
                ' built by ProcessarRespostas, and an unparseable value ends up in the Catch.
                cmd.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfse))
                cmd.Parameters.AddWithValue("@CodigoVerificacao", codVerificacao)
                cmd.Parameters.AddWithValue("@DataEmissao", CDate(dataEmissao))
                cmd.Parameters.AddWithValue("@Url", url)
                cmd.Parameters.AddWithValue("@ArquivoRetorno", arquivo)
                cmd.Parameters.AddWithValue("@CodTomLocalPrestacao", codTomLocalPrestacao)

                cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                ' The row is chosen by the first note of the shared range (vNOTAi), the shared
                ' series, the company and the environment. Here the environment is passed as a
                ' Boolean.
                cmd.Parameters.AddWithValue("@NumeroRps", Val(vNOTAi))
                cmd.Parameters.AddWithValue("@SerieRps", vSERIE)
                cmd.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)

                If incluirXmlRetorno Then
                    cmd.Parameters.AddWithValue("@XmlNfsePref", xmlResposta.InnerXml)
                End If

                cmd.ExecuteNonQuery()

            End Using
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & "Método: UPDATE_RPS", MsgBoxStyle.Critical, "Informação")
        End Try
    End Sub

#End Region

End Class
End Namespace
