' Builds the request XML files for the Publica NFS-e web service and sends them: sending an RPS
' batch, querying batch status and batch contents, querying a note by RPS, and cancelling a note.
' Each builder writes to a path from RetornaPathPorServico and returns that path. If the builder
' fails, it shows a message box and returns an empty string. All builders read shared module state
' such as dadosEmpresa, dadosConfigurador and vNUMEROLOTE, so that state must be filled before
' they are called. TransmitirServicos later loads a file by path, picks a client by environment
' and city, calls the operation that matches the service, and saves the reply under
' PATH_Respostas. ProcessarRespostas then parses that saved reply.
Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.IO
Imports System.Linq
Imports System.Runtime.Remoting
Imports System.Text
Imports System.Windows.Forms.ListViewItem
Imports System.Xml
Imports RestSharp
Imports DevExpress
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Classes.DadosGerais.Retorno
Imports System.ServiceModel
Imports System.ServiceModel.Dispatcher

Namespace Integracoes
Public Class Publica

    ''' <summary>
    ''' True only for these eight city names. String.Equals is exact and case-sensitive, so "Itajai"
    ''' or a trailing space returns False. LEBON REGIS has a client in TransmitirServicos but is not
    ''' in this list, so its InfRps gets no id attribute.
    ''' </summary>
    Private Shared Function AdicionaIdTagInfRps() As Boolean
        Return (dadosEmpresa.Cidade.Equals("ITAJAI") OrElse
                dadosEmpresa.Cidade.Equals("CACADOR") OrElse
                dadosEmpresa.Cidade.Equals("ABELARDO LUZ") OrElse
                dadosEmpresa.Cidade.Equals("AMPERE") OrElse
                dadosEmpresa.Cidade.Equals("CANOINHAS") OrElse
                dadosEmpresa.Cidade.Equals("BALNEARIO CAMBORIU") OrElse
                dadosEmpresa.Cidade.Equals("MAFRA") OrElse
                dadosEmpresa.Cidade.Equals("JOINVILLE"))
    End Function

    ''' <summary>
    ''' Writes one EnviarLoteRpsEnvio document with one Rps per note in the list. GerarXml calls it
    ''' once for the whole batch and once per note for the single-RPS copies. LoteRps and the root
    ''' element are never ended explicitly. They are closed when the Using block disposes the
    ''' XmlTextWriter. The method can also change dados.ClienteNaturezaOperacao, which stays changed
    ''' on the caller's object.
    ''' </summary>
    Private Shared Sub MontarXml(listaNotas As List(Of NotaDados), path As String)
        ' UTF8Encoding(False) writes the file without a byte order mark.
        Using writer As XmlTextWriter = New XmlTextWriter(path, New UTF8Encoding(False))
            With writer
                .Formatting = Formatting.Indented

                .WriteStartDocument()
                .WriteStartElement("EnviarLoteRpsEnvio")
                ' The default namespace is written as a plain attribute. Child elements written
                ' without a namespace therefore appear under it in the output text.
                .WriteAttributeString("xmlns", "http://www.publica.inf.br")
                .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                .WriteAttributeString("xsi:schemaLocation", "http://www.publica.inf.br schema_nfse_v03.xsd")

                .WriteStartElement("LoteRps")
                .WriteAttributeString("versao", "1.00")
                ' The batch number comes from the shared vNUMEROLOTE, not from the notes, so every
                ' RPS in the list is reported under the same batch.
                .WriteElementString("NumeroLote", vNUMEROLOTE) '49
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ) '50
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM) '51
                ' QuantidadeRps is the list count. For the per-note files built by GerarXml it is
                ' always 1.
                .WriteElementString("QuantidadeRps", listaNotas.Count.ToString)

                .WriteStartElement("ListaRps")
                For Each dados In listaNotas
                    .WriteStartElement("Rps")

                    .WriteStartElement("InfRps")

                    ' For RPS number 123 in a listed city this gives id="id123". Other cities get
                    ' an InfRps with no attributes.
                    If (AdicionaIdTagInfRps()) Then
                        .WriteAttributeString("id", "id" & dados.NumeroRps)
                    End If

                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", dados.NumeroRps) '55
                    .WriteElementString("Serie", dados.SerieRps) '56
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps) '57
                    .WriteEndElement()

                    ' Procedure GN_POPULAR_XML
                    If String.IsNullOrWhiteSpace(dados.ClienteNaturezaOperacao) Then dados.ClienteNaturezaOperacao = dadosConfigurador.NaturezaOperacao
                    .WriteElementString("DataEmissao", dados.DataEmissao) '60
                    ' The blank-value fallback just above writes the configured default back into
                    ' dados. The same filled-in value then drives the CodigoMunicipio choice
                    ' further down, and also applies when GerarXml calls this method a second time
                    ' for the same note.
                    .WriteElementString("NaturezaOperacao", dados.ClienteNaturezaOperacao) '61
                    ' Publica uses 1 for yes and 2 for no. The same convention is used for
                    ' IncentivadorCultural and IssRetido.
                    .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2")) '62
                    .WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2")) '63
                    .WriteElementString("Status", dados.Status) '64

                    .WriteStartElement("Servico")
                    .WriteStartElement("Valores")
                    ' F2 with the invariant culture always uses a period and two decimals whatever
                    ' the machine locale, so 1234.5 becomes "1234.50".
                    .WriteElementString("ValorServicos", dados.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)) '68
                    ' Only ITAJAI, CACADOR and CANOINHAS receive ValorDeducoes, always as the
                    ' fixed "0.00". The same three cities also get the two fixed Desconto elements
                    ' below.
                    If dadosEmpresa.Cidade = "ITAJAI" OrElse dadosEmpresa.Cidade = "CACADOR" OrElse dadosEmpresa.Cidade.Equals("CANOINHAS") Then .WriteElementString("ValorDeducoes", "0.00")
                    ' A federal tax amount is sent only when the note deducts it. Otherwise "0.00"
                    ' is sent, even if the amount itself is non-zero.
                    .WriteElementString("ValorPis", If(dados.DeduzPIS, dados.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00")) '69
                    .WriteElementString("ValorCofins", If(dados.DeduzCOFINS, dados.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00")) '70
                    .WriteElementString("ValorInss", If(dados.DeduzINSS, dados.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00")) '71
                    .WriteElementString("ValorIr", If(dados.DeduzIR, dados.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00")) '72
                    .WriteElementString("ValorCsll", If(dados.DeduzCSLL, dados.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00")) '73
                    ' The "1 - Sim, 2 - Nao" coding follows the flag. The branch below then
                    ' decides which of the two ISS elements carries the amount.
                    .WriteElementString("IssRetido", If(dados.DeduzISS, "1", "2")) '74 "1 - Sim, 2 - Nao"
                    If dados.DeduzISS Then
                        .WriteElementString("ValorIss", "0.00")
                        ' With ISS retained, ValorIss is zero and the amount moves here. For an
                        ' ISS of 50, the output is ValorIss 0.00 and ValorIssRetido 50.00. Without
                        ' retention, ValorIss holds 50.00 and ValorIssRetido is not written at
                        ' all.
                        .WriteElementString("ValorIssRetido", dados.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)) '377 ou 1098
                    Else
                        .WriteElementString("ValorIss", dados.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)) '75
                    End If
                    .WriteElementString("OutrasRetencoes", dados.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    ' Four decimals, invariant culture. The stored value is written as it is, so 5
                    ' gives "5.0000" and 0.05 gives "0.0500".
                    .WriteElementString("Aliquota", dados.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) '301
                    If dadosEmpresa.Cidade = "ITAJAI" OrElse dadosEmpresa.Cidade = "CACADOR" OrElse dadosEmpresa.Cidade.Equals("CANOINHAS") Then .WriteElementString("DescontoIncondicionado", "0.00")
                    If dadosEmpresa.Cidade = "ITAJAI" OrElse dadosEmpresa.Cidade = "CACADOR" OrElse dadosEmpresa.Cidade.Equals("CANOINHAS") Then .WriteElementString("DescontoCondicionado", "0.00")
                    .WriteEndElement() 'Valores

                    ' CONFORME ORIENTACAO DA PUBLICA, ESTA SERÁ A FORMA PADRÃO DE SEPARAÇÃO DOS SERVIÇOS ( 13/11/2013 )
                    'Obs.: Na RPS informar o Global e o Serviço representativo da operação; ///
                    '      Serviços utilizados apenas para processamento, não informar na RPS
                    If dadosEmpresa.Cidade = "ITAJAI" OrElse dadosEmpresa.Cidade = "CACADOR" OrElse dadosEmpresa.Cidade.Equals("CANOINHAS") Then
                        ' These three cities receive the service item code exactly as stored, with
                        ' no reformatting.
                        .WriteElementString("ItemListaServico", dados.ItemListaServico) '302 com ponto e sem zeros à esquerda ( Itajai )
                    Else
                        ' Takes the first two and the last two characters around a dot. "1401"
                        ' gives "14.01", "103" gives "10.03", and an already dotted "14.01" stays
                        ' "14.01". Codes shorter than three characters would repeat characters.
                        .WriteElementString("ItemListaServico", Left(dados.ItemListaServico, 2) & "." & Right(dados.ItemListaServico, 2)) '302 com ponto e com zeros à esquerda, caso tenha um digito no código. ex.: 103
                    End If

                    ' Stays empty when SeparaServicos is on but neither item branch below applies.
                    ' In that case an empty Discriminacao element is sent.
                    Dim discriminacao = ""

                    '   400 {
                    '   400 [Descricao=Mensalidade da Internet][itemServico=09.01][Quantidade=30][Deducoes=1][DescontoIncondicionado=5.5][DescontoCondicionado=5.5]
                    '   400 [Descricao=Mensalidade da Internet][itemServico=09.01][Quantidade=10][Deducoes=1][DescontoIncondicionado=5.5][DescontoCondicionado=5.5]
                    '   400 [Descricao=Mensalidade da Internet][itemServico=09.01][Quantidade=20][Deducoes=1][DescontoIncondicionado=5.5][DescontoCondicionado=5.5]400 }

                    If dadosConfigurador.SeparaServicos Then 'FORMATO PARA SEGUIR ESTE PADRÃO SE ESCOLHER A OPÇÃO SEPARAR DESCRIÇÃO DOS SERVIÇOS 
                        ' "OS" is a substring test, so any Operacao containing those letters
                        ' qualifies. The FatLote/FatAvulso branch below needs an exact match
                        ' instead.
                        If (dados.Operacao.Contains("OS")) AndAlso (dados.ListaItensOS.Count > 0) Then
                            ' The format is "{", then one
                            ' "[[Descricao=..]...[DescontoIncondicionado=0]]" group per item, then
                            ' "}". With two items, each group, the last one included, is followed
                            ' by CRLF. With a single item no line break is written.
                            discriminacao = "{"
                            For Each itemOS In dados.ListaItensOS
                                discriminacao &= "["
                                discriminacao &= String.Format("[Descricao={0}]", itemOS.Descricao)
                                ' Every item repeats the note's own raw service code and ISS rate.
                                ' This is not the dotted form written to ItemListaServico for most
                                ' cities, and no per-item code or rate is used.
                                discriminacao &= String.Format("[itemServico={0}]", dados.ItemListaServico)  '302 com ponto e sem zeros à esquerda ( Itajai )
                                discriminacao &= String.Format("[aliquota={0}]", dados.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture))
                                discriminacao &= String.Format("[Quantidade={0}]", itemOS.Quantidade.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                discriminacao &= String.Format("[ValorUnitario={0}]", itemOS.ValorUnitario.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                ' Deductions and discounts are sent as fixed zeros for each item,
                                ' whatever the item data holds.
                                discriminacao &= "[Deducoes=0]"
                                discriminacao &= "[DescontoCondicionado=0]"
                                discriminacao &= "[DescontoIncondicionado=0]"
                                discriminacao &= String.Format("]{0}", If(dados.ListaItensOS.Count > 1, vbCrLf, ""))
                            Next
                            discriminacao &= "}"
                        ElseIf ({"FatLote", "FatAvulso"}.Contains(dados.Operacao)) AndAlso (dados.ListaItensServicosAdicionais.Count > 0) Then
                            discriminacao = "{"
                            ' Same bracket layout as the service-order branch, built from the
                            ' additional-service items of lot and single billings.
                            For Each itemSA In dados.ListaItensServicosAdicionais
                                discriminacao &= "["
                                discriminacao &= String.Format("[Descricao={0}]", itemSA.Descricao)
                                discriminacao &= String.Format("[itemServico={0}]", dados.ItemListaServico)  '302 com ponto e sem zeros à esquerda ( Itajai )
                                discriminacao &= String.Format("[aliquota={0}]", dados.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture))
                                discriminacao &= String.Format("[Quantidade={0}]", itemSA.Quantidade.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                discriminacao &= String.Format("[ValorUnitario={0}]", itemSA.ValorUnitario.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                discriminacao &= "[Deducoes=0]"
                                discriminacao &= "[DescontoCondicionado=0]"
                                discriminacao &= "[DescontoIncondicionado=0]"
                                discriminacao &= String.Format("]{0}", If(dados.ListaItensServicosAdicionais.Count > 1, vbCrLf, ""))
                            Next
                            discriminacao &= "}"
                        End If
                    Else
                        ' Without service separation, the note's free-text description is sent as
                        ' is.
                        discriminacao = dados.DiscriminacaoServico
                    End If
                    .WriteElementString("Discriminacao", discriminacao) '303

                    'a tag a baixo sera final do servico, vera o 2 de 2 informações complementares
                    If dadosConfigurador.SeparaServicos Then 'FORMATO PARA SEGUIR ESTE PADRÃO SE ESCOLHER A OPÇÃO SEPARAR DESCRIÇÃO DOS SERVIÇOS 
                        ' When separating services, the full free-text description moves here with
                        ' a leading CRLF. Otherwise the observations are sent, and the element is
                        ' left out when they are empty.
                        .WriteElementString("InformacoesComplementares", String.Format("{0}{1}", vbCrLf, dados.DiscriminacaoServico))   'NFe/infAdic/infAdFisco
                    ElseIf Not String.IsNullOrEmpty(dados.ObservacoesServico) Then
                        .WriteElementString("InformacoesComplementares", String.Format("{0}{1}", vbCrLf, dados.ObservacoesServico))
                    End If

                    '--- conforme orientacao da Publica foi instruido a enviar descrição igual ao xml ( 15 page )
                    If Not String.IsNullOrWhiteSpace(dados.IbgePrestacaoServico) Then
                        ' An explicit service-location IBGE code always wins. The fallbacks below
                        ' run only when it is blank.
                        .WriteElementString("CodigoMunicipio", dados.IbgePrestacaoServico) '377
                    Else
                        'ITAJAI  Quando o local da prestação for para Unidade Servicos Suporte Tecnico SYNOZA WEB: 1 - 101 Envar CNPJ/IBGE de ITAJAI
                        If dadosEmpresa.UnidadeSYNOZA Then If dados.ClienteNaturezaOperacao = "1" OrElse dados.ClienteNaturezaOperacao = "101" Then .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE) : GoTo ComRet
                        'BALNEARIO CAMBORIU  Quando o local da prestação for para Unidade Servicos Suporte Tecnico SYNOZA WEB: 101 e 107 Envar CNPJ/IBGE de BALNEARIO CAMBORIU
                        If dadosEmpresa.Cidade.Equals("BALNEARIO CAMBORIU") Then If dados.ClienteNaturezaOperacao = "101" OrElse dados.ClienteNaturezaOperacao = "107" Then .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE) : GoTo ComRet

                        ' Reached only when neither single-line rule above has written a code and
                        ' jumped to ComRet. This guarantees one CodigoMunicipio per Servico.
                        ' Nature "1" uses the company's own IBGE code; any other nature uses the
                        ' client's code from the general data.
                        .WriteElementString("CodigoMunicipio", If(dados.ClienteNaturezaOperacao = "1", dadosEmpresa.IBGE, dados.IbgeClienteDadosGerais)) '377
ComRet:
                    End If


                    ' Closes Servico, which contains Valores, the item code, the description, the
                    ' complementary info and the municipality code.
                    .WriteEndElement() 'Servico

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ) '51 '211
                    ' InscricaoMunicipal is optional for the provider and is skipped when blank.
                    If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM) '52 '215
                    .WriteEndElement() 'Prestador

                    .WriteStartElement("Tomador")

                    .WriteStartElement("IdentificacaoTomador")
                    .WriteStartElement("CpfCnpj")
                    ' CnpjCpf carries a "Cpf" or "Cnpj" marker that Replace strips, so
                    ' "Cpf12345678901" becomes "12345678901". "Cpf" is tested first; "Cnpj" does
                    ' not contain it. With neither marker, CpfCnpj is written empty.
                    If dados.CnpjCpf.Contains("Cpf") Then
                        .WriteElementString("Cpf", dados.CnpjCpf.Replace("Cpf", "")) '86
                    ElseIf dados.CnpjCpf.Contains("Cnpj") Then
                        .WriteElementString("Cnpj", dados.CnpjCpf.Replace("Cnpj", "")) '87
                    End If
                    .WriteEndElement() 'CpfCnpj
                    .WriteEndElement() 'IdentificacaoTomador

                    .WriteElementString("RazaoSocial", dados.ClienteRazao) '90
                    .WriteStartElement("Endereco")
                    .WriteElementString("Endereco", dados.Endereco) '92
                    ' Every setting except NaoEnviar writes the street number as stored.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("Numero", dados.EnderecoNumero)
                    End If
                    ' Complement is cut to its first 60 characters. Left returns shorter strings
                    ' unchanged.
                    If Not String.IsNullOrWhiteSpace(dados.ClienteComplementoEndereco) Then .WriteElementString("Complemento", Left(dados.ClienteComplementoEndereco, 60)) '97
                    .WriteElementString("Bairro", dados.Bairro) '98
                    ' This is the client's address municipality, taken from IbgeNotaFiscal. It is
                    ' independent of the service-location CodigoMunicipio written inside Servico.
                    .WriteElementString("CodigoMunicipio", dados.IbgeNotaFiscal) '103
                    .WriteElementString("Uf", dados.Estado) '96
                    .WriteElementString("Cep", dados.Cep) '95
                    .WriteEndElement() 'Endereco

                    ' Contato is written only when at least one phone or the e-mail is filled, so
                    ' no empty Contato element is sent.
                    If Not String.IsNullOrWhiteSpace(dados.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(dados.ClienteTelefone2) OrElse Not String.IsNullOrWhiteSpace(dados.ClienteEmailNotaDigital) Then
                        .WriteStartElement("Contato")

                        If Not String.IsNullOrWhiteSpace(dados.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(dados.ClienteTelefone2) Then
                            Dim telefone As String = String.Empty

                            'pegar primeiro telefone
                            If Not String.IsNullOrWhiteSpace(dados.ClienteTelefone) Then
                                ' Only one phone is sent: the first one, or the second when the
                                ' first is blank.
                                telefone = dados.ClienteTelefone
                            ElseIf Not String.IsNullOrWhiteSpace(dados.ClienteTelefone2) Then
                                telefone = dados.ClienteTelefone2
                            End If
                            .WriteElementString("Telefone", telefone) '104
                        End If

                        If Not String.IsNullOrWhiteSpace(dados.ClienteEmailNotaDigital) Then .WriteElementString("Email", Left(dados.ClienteEmailNotaDigital.Split(";"c).First, 80)) '44
                        .WriteEndElement() 'Contato
                    End If

                    .WriteEndElement() 'Tomador
                    .WriteEndElement() 'InfRps
                    .WriteEndElement() 'Rps
                Next
                ' WriteFullEndElement forces a separate end tag, so an empty list still produces
                ' <ListaRps></ListaRps>.
                .WriteFullEndElement() 'ListaRps
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Writes the batch file, then one single-RPS file per note that is stored through GravarXmlRps
    ''' and removed. Returns the batch path, or an empty string after a message when any step
    ''' throws. A failure partway can leave earlier notes already stored.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
        Dim fileName As String = String.Empty

        Dim path = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

        If vPrestadora = Enumeradores.Prestadora.PUBLICA_XML Then
            ' The name is the current date as yyyyMMdd, then the company CNPJ, then the batch
            ' number padded to ten digits, then "rps.xml". Batch "57" becomes "0000000057".
            ' PATH_EnviosLoteRps is joined by plain concatenation, so it must end with a
            ' separator.
            fileName = String.Format("{0}{1}{2}rps.xml", DateTime.Now.ToString("yyyyMMdd"), dadosEmpresa.CNPJ, vNUMEROLOTE.PadLeft(10, "0"c))
            path = PATH_EnviosLoteRps + fileName
        Else
            path = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
        End If

        Try

            MontarXml(listaNotas, path)

            listaNotas.ForEach(
                Sub(x)
                    ' The temporary name includes the RPS number and series, so each note gets its
                    ' own file in the application folder.
                    Dim pathForWebService = $"{Application.StartupPath}\TempPublica{x.NumeroRps}_{x.SerieRps}.xml"
                    Try
                        ' Wrapping the note in a one-item list reuses the batch writer. The stored
                        ' copy is a full EnviarLoteRpsEnvio with QuantidadeRps 1 and the current
                        ' shared batch number.
                        MontarXml(New List(Of NotaDados) From {x}, pathForWebService)
                        GravarXmlRps(pathForWebService, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                    Finally
                        ' The file is deleted even when storing fails. The exception still reaches
                        ' the outer Catch, which stops the remaining notes.
                        File.Delete(pathForWebService)
                    End Try
                End Sub
                )

        Catch ex As Exception
            ' finalizarSqlTransaction is called before the message. The empty return is how
            ' callers detect failure.
            finalizarSqlTransaction()
            MsgBox(ex.Message + vbCrLf + "Método: GerarXml.", MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return path
    End Function

    ''' <summary>
    ''' The writer is not in a Using block. It is closed by .Close on success or in the Catch. Both
    ''' paths leave a file at the computed path, but only success returns it.
    ''' </summary>
    Public Shared Function CancelarNfse(numeroNfse As String, codigoEmpresa As Integer, codigoDescricaoCancelamento As String) As String
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroNfse, False)

        Dim writer As New XmlTextWriter(path, New UTF8Encoding(False))
        writer.Formatting = Formatting.Indented
        writer.WriteStartDocument()

        Try
            With writer
                ' The namespace given here is declared as the default on the root. Elements
                ' written below without a namespace fall under it.
                .WriteStartElement("CancelarNfseEnvio", "http://www.publica.inf.br")

                ' solicitação de cancelamento
                .WriteStartElement("Pedido")
                ' dados do pedido de cancelamento
                .WriteStartElement("InfPedidoCancelamento")
                ' The note number becomes the id, so note 987 gives id="id987".
                .WriteAttributeString("id", "id" & numeroNfse)

                ' identificação da nota a ser cancelada
                .WriteStartElement("IdentificacaoNfse")
                .WriteElementString("Numero", numeroNfse)

                ' CNPJ da Imobiliária
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                ' Passa Inscricao Municipal quando informada
                If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                ' The municipality is the company's own IBGE code, not a client code.
                .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)

                .WriteEndElement()

                ' codigo de cancelamento 
                ' C001 - Dados do tomador incorretos 
                ' C002 - Erro na descrição do serviço 
                ' C003 - Erro no valor do serviço 
                ' C004 - Natureza da Operação e/ou Código do Item da Lista incorreto 
                ' C005 - Informações de descontos/outros tributos incorretas
                ' C999 - Descrever Motivo
                If codigoDescricaoCancelamento.Contains("C999") Then
                    ' Any text containing "C999" is sent as code C999, with the whole text as the
                    ' reason. "C999 - valor duplicado" is sent unchanged as MotivoCancelamento.
                    .WriteElementString("CodigoCancelamento", "C999")
                    .WriteElementString("MotivoCancelamento", codigoDescricaoCancelamento)
                Else
                    .WriteElementString("CodigoCancelamento", codigoDescricaoCancelamento)
                    ' Other values must be an exact key of RetornaMotivosCancelamento. An unknown
                    ' code throws KeyNotFoundException, which the Catch turns into a message and
                    ' an empty return.
                    .WriteElementString("MotivoCancelamento", RetornaMotivosCancelamento().Item(codigoDescricaoCancelamento))
                End If

                .WriteEndElement() ' InfPedidoCancelamento
                .WriteEndElement() ' Pedido

                ' Close also ends the still open root element CancelarNfseEnvio.
                .Close()
            End With

        Catch ex As Exception
            writer.Close()
            MsgBox(ex.Message + vbCrLf + "Método: cancelarNfse", MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Writes the batch status query for a protocol. Unlike ConsultarLoteRps, a municipal
    ''' registration is required here.
    ''' </summary>
    Public Shared Function ConsultarSituacaoLoteRps(codEmpresa As String, protocolo As String, numeroLote As String) As String

        ' VB string "=" treats Nothing as equal to an empty string, so a null IM also stops here.
        ' Whitespace-only values pass.
        If dadosEmpresa.IM = String.Empty Then
            MsgBox($"Inscrição Municipal da Empresa não encontrada!{vbCrLf}Informe e tente novamente!", MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End If

        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarSituacao, False, numeroLote, 0, 0, vSERIE, codEmpresa, "", False)

        Dim writer As New XmlTextWriter(path, New UTF8Encoding(False))

        writer.Formatting = Formatting.Indented

        Try
            With writer
                .WriteStartDocument()
                .WriteStartElement("ConsultarSituacaoLoteRpsEnvio", "http://www.publica.inf.br")

                .WriteStartElement("Prestador")
                ' CNPJ da Imobiliária
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                ' Written unconditionally because the guard above has already rejected an empty
                ' IM.
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                .WriteEndElement()

                .WriteElementString("Protocolo", protocolo)
                .WriteEndElement()
                .Close()
            End With
        Catch ex As Exception
            If (writer IsNot Nothing) Then
                writer.Close()
            End If
            ' Clearing path makes the single Return below report failure. The partially written
            ' file is left on disk.
            path = String.Empty
            MsgBox("Erro : " + ex.Message + vbCrLf + "Método: consultarSituacao", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Informação")
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Writes the batch contents query for a protocol. InscricaoMunicipal is optional here and is
    ''' skipped when empty or Nothing.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(codigoEmpresa As Integer, protocolo As String, numeroLote As String) As String
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, codigoEmpresa, "", False)

        Dim writer As New XmlTextWriter(path, New UTF8Encoding(False))
        writer.Formatting = Formatting.Indented

        Try
            With writer
                .WriteStartDocument()
                .WriteStartElement("ConsultarLoteRpsEnvio", "http://www.publica.inf.br")

                .WriteStartElement("Prestador")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                If Not (dadosEmpresa.IM = String.Empty) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                .WriteEndElement()

                .WriteElementString("Protocolo", protocolo)
                .WriteEndElement()
                .Close()
            End With

        Catch ex As Exception
            writer.Close()
            MsgBox(ex.Message + vbCrLf + "Método: ConsultarLoteRpsEnvio.", MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Writes the NFS-e lookup by RPS number, series and type. The batch number only feeds the file
    ''' path, and no protocol is sent.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(codigoEmpresa As Integer, numeroRps As Integer, serie As String, numeroLote As Integer) As String
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codigoEmpresa, "", False)

        Dim writer As New XmlTextWriter(path, New UTF8Encoding(False))
        writer.Formatting = Formatting.Indented

        Try
            With writer
                .WriteStartDocument()
                .WriteStartElement("ConsultarNfseRpsEnvio", "http://www.publica.inf.br")

                .WriteStartElement("IdentificacaoRps")
                .WriteElementString("Numero", numeroRps.ToString)
                .WriteElementString("Serie", serie.ToString)
                .WriteElementString("Tipo", dadosConfigurador.TipoRps) '57  - fixo
                .WriteEndElement()

                .WriteStartElement("Prestador")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                ' Unlike the batch queries, IM is written even when empty, giving an empty
                ' InscricaoMunicipal element.
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                .WriteEndElement()

                ' Close ends the open root element ConsultarNfseRpsEnvio.
                .Close()
            End With

        Catch ex As Exception
            writer.Close()
            MsgBox(ex.Message + vbCrLf + "Método: ConsultarNfseRps.", MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Returns True when a reply is saved, including the case where the reply is not well-formed
    ''' XML and is stored by GravarRetornoWsXmlPadrao instead. Returns False when there is no reply
    ''' or an error occurs with no reply.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos,
                                              pathArquivoAssinado As String,
                                              certificado As X509Certificate2) As Boolean

        Dim urlWebServices As String = dadosConfigurador.UrlWebService

        Dim resposta As String = String.Empty

        'CRIA O NOME PARA SALVAR A RESPOSTA
        Dim nomeArquivo As String = Path.GetFileName(pathArquivoAssinado)
        ' The reply reuses the request's file name under PATH_Respostas, which pairs each answer
        ' with its request by name.
        Dim pathResposta As String = PATH_Respostas & nomeArquivo

        Try

            Dim xml As New XmlDocument
            ' The file is loaded and re-serialized through OuterXml. The web service receives that
            ' string, not the raw file bytes.
            xml.Load(pathArquivoAssinado)

            If dadosConfigurador.AmbienteProducao Then

                ' Declared as Object so each city's generated client can be driven by late binding
                ' with the same member names. A missing member only fails at run time.
                Dim xws As Object = Nothing

                ' An exact, case-sensitive city match selects the production client. Any other
                ' city leaves xws as Nothing, no call is made, and the empty reply leads to the
                ' message and False below.
                Select Case dadosEmpresa.Cidade

                    Case "ITAJAI"
                        xws = New PUBLICA_Itajai.ServicesService

                    Case "ABELARDO LUZ"
                        xws = New PUBLICA_AbelardoLuz.ServicesService

                    Case "CACADOR"
                        xws = New PUBLICA_Cacador_P.ServicesService

                    Case "CANOINHAS"
                        xws = New PUBLICA_Canoinhas_P.ServicesService

                    Case "AMPERE"
                        xws = New PUBLICA_Ampere_P.ServicesService

                    Case "BALNEARIO CAMBORIU"
                        xws = New PUBLICA_BalnearioCamboriu_P.ServicesService

                    Case "MAFRA"
                        xws = New PUBLICA_Mafra_P.ServicesService

                    Case "JOINVILLE"
                        xws = New PUBLICA_Joinville_P.ServicesService

                    Case "LEBON REGIS"
                        xws = New PUBLICA_lebonregis_p.ServicesService

                End Select

                If xws IsNot Nothing Then
                    xws.Url = urlWebServices
                    ' Timeout comes from configuration, in the unit the generated client expects.
                    xws.Timeout = dadosConfigurador.Timeout

                    ConfigurarPROXY(xws)

                    ' The certificate is optional. Without it the request goes out with no client
                    ' certificate.
                    If certificado IsNot Nothing Then
                        xws.ClientCertificates.Add(certificado)
                    End If

                    ' A service value not listed here leaves resposta empty, which produces the
                    ' no-response message.
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRps
                            resposta = xws.RecepcionarLoteRps(xml.OuterXml)

                        Case Enumeradores.Servicos.ConsultarSituacao
                            resposta = xws.ConsultarSituacaoLoteRps(xml.OuterXml)

                        Case Enumeradores.Servicos.ConsultarLoteRps
                            resposta = xws.ConsultarLoteRps(xml.OuterXml)

                        Case Enumeradores.Servicos.ConsultarNfsePorRps
                            resposta = xws.ConsultarNfsePorRps(xml.OuterXml)

                        Case Enumeradores.Servicos.CancelarNfse
                            resposta = xws.CancelarNfse(xml.OuterXml)
                    End Select

                    xws = Nothing
                End If

            Else

                'REQUISITA O WEBSERVICE 
                Dim xws As New PUBLICA_H.ServicesService

                ' Homologation always uses the single PUBLICA_H client, whatever the city, with
                ' the same URL, timeout, proxy and certificate setup.
                xws.Url = urlWebServices
                xws.Timeout = dadosConfigurador.Timeout

                ConfigurarPROXY(xws)

                If certificado IsNot Nothing Then
                    xws.ClientCertificates.Add(certificado)
                End If

                Select Case servico
                    Case Enumeradores.Servicos.EnviarLoteRps
                        resposta = xws.RecepcionarLoteRps(xml.OuterXml)

                    Case Enumeradores.Servicos.ConsultarSituacao
                        resposta = xws.ConsultarSituacaoLoteRps(xml.OuterXml)

                    Case Enumeradores.Servicos.ConsultarLoteRps
                        resposta = xws.ConsultarLoteRps(xml.OuterXml)

                    Case Enumeradores.Servicos.ConsultarNfsePorRps
                        resposta = xws.ConsultarNfsePorRps(xml.OuterXml)

                    Case Enumeradores.Servicos.CancelarNfse
                        resposta = xws.CancelarNfse(xml.OuterXml)

                End Select

                xws = Nothing
            End If

            ' A blank reply is treated as a transport problem and only produces a message. Nothing
            ' is written to PATH_Respostas.
            If String.IsNullOrWhiteSpace(resposta) Then
                MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbCrLf &
                             "- Bloqueio por Proxy ou FireWall;" & vbCrLf &
                             "- Problemas com a conexão;" & vbCrLf &
                             "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")
                Return False
            End If

            Dim rDoc As New XmlDocument
            ' LoadXml throws on a reply that is not well-formed. The Catch below then still has
            ' the text in resposta and stores it raw.
            rDoc.LoadXml(resposta)
            rDoc.Save(pathResposta)

            Return True

        Catch excecao As Exception
            If Not String.IsNullOrWhiteSpace(resposta) Then
                ' The named tags tell GravarRetornoWsXmlPadrao how to wrap the raw text into the
                ' standard return-message layout, so later processing finds it at pathResposta.
                GravarRetornoWsXmlPadrao(servico, resposta, pathResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            Else
                ' Only failures with no reply reach here, for example a connection error or a
                ' failed load of the request file.
                finalizarSqlTransaction()
                MsgBox(
                    Funcoes.GetExceptionInfo(excecao,
                                             "TransmitirServicos. Serviço: " & servico), MsgBoxStyle.Critical, "Erro")
            End If
        End Try

        ' Reached only from the Catch when there was no reply.
        Return False
    End Function

    ''' <summary>
    ''' Delegates to ProcessarRespostaCompleta with both flags False and no extra object. The
    ''' optional RPS and note identifiers pass through unchanged.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
        Return ProcessarRespostaCompleta(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, False, False, Nothing)
    End Function

    ''' <summary>
    ''' Builds a new dictionary on every call. CancelarNfse looks up the reason text for codes C001
    ''' to C005 by key.
    ''' </summary>
    Public Shared Function RetornaMotivosCancelamento() As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"C001", "Dados do tomador incorretos"},
            {"C002", "Erro na descrição do serviço"},
            {"C003", "Erro no valor do serviço"},
            {"C004", "Natureza da Operação e/ou Código do Item da Lista incorreto"},
            {"C005", "Informações de descontos/outros tributos incorretas"},
            {"C999", "(*) Descrever Motivo"}
        }
    End Function

End Class
End Namespace
