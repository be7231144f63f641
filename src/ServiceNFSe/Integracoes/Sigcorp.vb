' Builds XML request files for the municipal service-invoice web services of a fixed set of
' cities, chosen by dadosEmpresa.Cidade. It sends them inside a SOAP envelope and turns the
' replies into table updates. GerarXml fills the lot file through MontarXml, which calls
' FormatarDescricaoServicos for each note's description, then writes one temporary file per note
' for GravarXmlRps. CancelarNota and ConsultarNotaPrestador write their own request files.
' TransmitirServicos wraps a signed request file, posts it and saves the reply under
' PATH_Respostas, and ProcessarRespostas reads that reply and records the outcome. All of them
' share dadosEmpresa, dadosConfigurador, globals such as vNUMEROLOTE, vNOTAi, vSERIE and
' vPROTOCOLO, and checkboxes on FrmPrincipal, and each method accepts its own list of cities.
Imports System.Web
Imports System.Globalization
Imports System.IO
Imports ServiceNFSe.Util.Enumeradores
Imports ServiceNFSe.Util
Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util.MontagemXml
Imports ServiceNFSe.Models
Imports System.Xml

Namespace Integracoes
Public Class Sigcorp

    'Constantes
    Const TipoNotaNormal As Integer = 1
    ''' <summary>
    ''' These constants are the leading digit of id_sis_legado in the third MontarXml branch: 1 for
    ''' notes whose Locacao is 0, and 2 for any other value.
    ''' </summary>
    Const TipoNotaLocacao As Integer = 2

    ''' <summary>
    ''' Writes one DescricaoRps request per note to path for the seven listed cities. If any note
    ''' fails, a message is shown and False is returned. For any other city no file is written and
    ''' True is still returned. It also appends to nota.DiscriminacaoServico, so the notes leave
    ''' changed.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean

        Dim vEmpCidade As String = dadosEmpresa.Cidade

        ' One XmlDocument serves every note. Each LoadXml replaces its content and each Save
        ' replaces the file at path, so with several notes the file ends up holding the last
        ' note's request.
        Dim xmlDoc As New XmlDocument

        Try
            For Each nota As NotaDados In listaNotas

                Dim tomadorTipo As String = ""

                ' CnpjCpf carries a "Cpf" or "Cnpj" marker in front of the digits, which the
                ' tomador_cnpj lines strip later. The type code is 2 for a CPF, 3 for a client in
                ' the company's own IBGE municipality, and 4 otherwise.
                If nota.CnpjCpf.Contains("Cpf") Then
                    tomadorTipo = "2"
                ElseIf nota.IbgeNotaFiscal = dadosEmpresa.IBGE Then
                    tomadorTipo = "3"
                Else : tomadorTipo = "4"
                End If

                ' This setting is independent of chkVencimentoNota in FormatarDescricaoServicos,
                ' so with both on the description can get two Vencimento lines. The
                ' non-short-circuit And evaluates both sides.
                If dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then
                    nota.DiscriminacaoServico += vbNewLine & "Vencimento: " & nota.DataVencimento
                End If

                Dim aliquotaIBPT As String

                If nota.usaTransparenciaImpostos = "1" Then

                    If nota.tipoIndiceUtilizado = "0" Then
                        aliquotaIBPT = pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'")

                        aliquotaIBPT = Format(CDec(aliquotaIBPT.Replace(".", ",")), "0.00")

                        Dim tributosAprox As String = " Valor aproximado dos tributos R$ " & nota.percentualPadrao.ToString & " (" & aliquotaIBPT & "%) - Lei N. 12.741/2012"
                    ElseIf Not String.IsNullOrWhiteSpace(nota.textoIbpt) Then
                        Dim tributosAprox As String = nota.textoIbpt
                    Else
                        Dim tributosAprox As String = " Valor aproximado dos tributos R$ " & nota.percentualServico.ToString & " (" & nota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"
                    End If

                End If

                Dim AliquotaIssCalculo As String = Format(CDec(nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", ".")
                Dim valorISS As String

                ' Retained ISS is sent only when DeduzISS is set, otherwise zero. It is written
                ' with two decimals in CultureInfoBr, e.g. 12.5 becomes 12.50 with that culture's
                ' decimal separator.
                valorISS = If(nota.DeduzISS, nota.ValorISS, 0).ToString("F2", CultureInfoBr)

                Dim isTomadorExterior As Boolean = False

                ' A foreign client forces type code 1 over the value chosen above, and the
                ' branches below then blank the document, registrations and city code. The integer
                ' is converted implicitly to the string "1".
                If TomadorExterior(nota.CodCliente) Then
                    isTomadorExterior = True
                    tomadorTipo = 1
                End If

                If dadosEmpresa.Cidade = "CIANORTE" Then

                    Dim xmlString As String = String.Empty

                    xmlString += "<DescricaoRps xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:type=""urn:tcDescricaoRps"">"

                    xmlString += $"<ccm xsi:type=""xsd:string"">{dadosEmpresa.IM}</ccm>"
                    xmlString += $"<cnpj xsi:type=""xsd:string"">{dadosEmpresa.CNPJ}</cnpj>"
                    ' The stored password is decrypted and written in clear into the request. NZ
                    ' turns a missing value into an empty string before decrypt.
                    xmlString += $"<senha xsi:type=""xsd:string"">{decrypt(NZ(dadosConfigurador.Senha, ""))}</senha>"

                    ' The Simples rate is sent only for Simples-optant companies. It is
                    ' AliquotaISS scaled by 100 with two decimals, e.g. 0.05 becomes 5.00, and an
                    ' empty element is sent for other companies.
                    xmlString += $"<aliquota_simples xsi:type=""xsd:string"">{If(dadosEmpresa.OptanteSimples, (nota.AliquotaISS * 100).ToString("F2", CultureInfoBr), "")}</aliquota_simples>"
                    xmlString += $"<id_sis_legado xsi:type=""xsd:String"">{nota.NumeroRps}</id_sis_legado>"
                    ' Convert.ToInt32 drops leading zeros, e.g. "0702" becomes 702. A non-numeric
                    ' item code throws and ends in the catch, which returns False.
                    xmlString += $"<servico xsi:type=""xsd:Int"">{Convert.ToInt32(nota.ItemListaServico)}</servico>"
                    xmlString += $"<situacao xsi:type=""xsd:string"">{nota.ClienteNaturezaOperacao}</situacao>"
                    xmlString += $"<valor xsi:type=""xsd:string"">{nota.ValorServicos.ToString("F2", CultureInfoBr)}</valor>"
                    xmlString += $"<base xsi:type=""xsd:string"">{nota.BaseISS.ToString("F2", CultureInfoBr)}</base>"
                    ' FormatarDescricaoServicos rewrites nota.DiscriminacaoServico and
                    ' TextoPersonalizado as a side effect. A second call on the same note would
                    ' stack the appended texts, which is why GerarXml restores both fields between
                    ' passes.
                    xmlString += $"<descricaoNF xsi:type=""xsd:string"">{FormatarDescricaoServicos(nota)}</descricaoNF>"
                    xmlString += $"<tomador_tipo xsi:type=""xsd:int"">{tomadorTipo}</tomador_tipo>"
                    ' Only the marker words are removed, so any punctuation in the stored document
                    ' passes through, e.g. "Cnpj12345678000199" becomes "12345678000199".
                    xmlString += $"<tomador_cnpj xsi:type=""xsd:string"">{If(isTomadorExterior, "", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))}</tomador_cnpj>"
                    xmlString += $"<tomador_email xsi:type=""xsd:string"">{nota.ClienteEmailNotaDigital}</tomador_email>"
                    xmlString += $"<tomador_im xsi:type=""xsd:string"">{If(isTomadorExterior, "", nota.ClienteInscricaoMunicipalPontuado)}</tomador_im>"
                    xmlString += $"<tomador_ie xsi:type=""xsd:string"">{If(isTomadorExterior, "", nota.ClienteInscricaoEstadual)}</tomador_ie>"
                    xmlString += $"<tomador_razao xsi:type=""xsd:string"">{nota.ClienteRazao}</tomador_razao>"
                    xmlString += $"<tomador_fantasia xsi:type=""xsd:string"">{nota.ClienteFantasia}</tomador_fantasia>"
                    xmlString += $"<tomador_endereco xsi:type=""xsd:string"">{nota.Endereco}</tomador_endereco>"

                    ' The street number element is left out entirely when the configurator is set
                    ' to NaoEnviar, not sent empty.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> FormaEnvioNumeroEndereco.NaoEnviar Then
                        xmlString += $"<tomador_numero xsi:type=""xsd:string"">{nota.EnderecoNumero}</tomador_numero>"
                    End If

                    xmlString += $"<tomador_complemento xsi:type=""xsd:string"">{nota.ComplementoEndereco}</tomador_complemento>"
                    xmlString += $"<tomador_bairro xsi:type=""xsd:string"">{nota.Bairro}</tomador_bairro>"
                    xmlString += $"<tomador_CEP xsi:type=""xsd:string"">{nota.Cep}</tomador_CEP>"
                    xmlString += $"<tomador_cod_cidade xsi:type=""xsd:string"">{If(isTomadorExterior, "", nota.IbgeNotaFiscal)}</tomador_cod_cidade>"
                    xmlString += $"<tomador_fone xsi:type=""xsd:string"">{nota.ClienteTelefone}</tomador_fone>"

                    ' The other-municipality flag is compared against IbgeClienteDadosGerais here.
                    ' A foreign client sends the flag 0 without a code, and a domestic one sends 1
                    ' plus the client's IBGE code as an integer.
                    If dadosEmpresa.IBGE <> nota.IbgeClienteDadosGerais Then
                        If isTomadorExterior Then
                            xmlString += $"<outro_municipio xsi:type=""xsd:int"">{0}</outro_municipio>"
                        Else
                            xmlString += $"<outro_municipio xsi:type=""xsd:int"">{1}</outro_municipio>"
                            xmlString += $"<cod_outro_municipio xsi:type=""xsd:int"">{Convert.ToInt32(nota.IbgeClienteDadosGerais)}</cod_outro_municipio>"
                        End If
                    End If

                    xmlString += $"<retencao_iss xsi:type=""xsd:string"">{valorISS}</retencao_iss>"

                    xmlString += $"<pis xsi:type=""xsd:string"">{nota.ValorPIS.ToString("F2", CultureInfoBr)}</pis>"
                    xmlString += $"<cofins xsi:type=""xsd:string"">{nota.ValorCOFINS.ToString("F2", CultureInfoBr)}</cofins>"
                    xmlString += $"<inss xsi:type=""xsd:string"">{nota.ValorINSS.ToString("F2", CultureInfoBr)}</inss>"
                    xmlString += $"<irrf xsi:type=""xsd:string"">{nota.ValorIR.ToString("F2", CultureInfoBr)}</irrf>"
                    xmlString += $"<csll xsi:type=""xsd:string"">{nota.ValorCSLL.ToString("F2", CultureInfoBr)}</csll>"

                    ' The IBPT rates are percentages. For example, ValorServicos 1000.00 with a
                    ' national rate of 13.45 gives 0.1345, and 1000 × 0.1345 = 134.50 after
                    ' rounding to two decimals.
                    Dim nacional = nota.AliquotaIbptNacional / 100
                    Dim municipal = nota.AliquotaIbptMunicipal / 100

                    ' The value passes through string and Double conversions that swap the decimal
                    ' point for a comma. The parse therefore depends on the current culture using
                    ' a comma as decimal separator.
                    Dim nacionalValor As Decimal = Format(CDec(CDbl(nota.ValorServicos.ToString("F2", CultureInfoBr).Replace(".", ",")) * nacional), "0.00").Replace(".", ",")
                    Dim municipalValor As Decimal = Format(CDec(CDbl(nota.ValorServicos.ToString("F2", CultureInfoBr).Replace(".", ",")) * municipal), "0.00").Replace(".", ",")

                    xmlString += $"<valor_aprox_de_tributos_municipal xsi:type=""xsd:string"">{municipalValor}</valor_aprox_de_tributos_municipal>"
                    xmlString += $"<valor_aprox_de_tributos_federal xsi:type=""xsd:string"">{nacionalValor}</valor_aprox_de_tributos_federal>"

                    ' DataEmissao is parsed by CDate under the current culture and split into
                    ' separate day, month and year integers. An unparsable date throws into the
                    ' catch.
                    xmlString += $"<dia_prest_servico xsi:type=""xsd:int"">{CDate(nota.DataEmissao).Day}</dia_prest_servico>"
                    xmlString += $"<mes_prest_servico xsi:type=""xsd:int"">{CDate(nota.DataEmissao).Month}</mes_prest_servico>"
                    xmlString += $"<ano_prest_servico xsi:type=""xsd:int"">{CDate(nota.DataEmissao).Year}</ano_prest_servico>"

                    xmlString += "</DescricaoRps>"

                    ' Values are interpolated without XML escaping, so a field containing "&" or
                    ' "<" makes LoadXml throw. That failure is reported and the method returns
                    ' False.
                    xmlDoc.LoadXml(xmlString)

                    xmlDoc.Save(path)

                ElseIf vEmpCidade = "MOGI GUACU" Then

                    ' This branch differs from the first in three ways: it sends the unpunctuated
                    ' municipal registration and no IBPT amounts or service dates. For a foreign
                    ' client it sends cod_outro_municipio 0 instead of outro_municipio 0.
                    Dim xmlString As String = String.Empty
                    xmlString += "<DescricaoRps xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:type=""urn:tcDescricaoRps"">"

                    xmlString += $"<ccm xsi:type=""xsd:string"">{dadosEmpresa.IM}</ccm>"
                    xmlString += $"<cnpj xsi:type=""xsd:string"">{dadosEmpresa.CNPJ}</cnpj>"
                    xmlString += $"<senha xsi:type=""xsd:string"">{decrypt(NZ(dadosConfigurador.Senha, ""))}</senha>"

                    xmlString += $"<aliquota_simples xsi:type=""xsd:string"">{If(dadosEmpresa.OptanteSimples, (nota.AliquotaISS * 100).ToString("F2", CultureInfoBr), "")}</aliquota_simples>"
                    xmlString += $"<id_sis_legado xsi:type=""xsd:string"">{nota.NumeroRps}</id_sis_legado>"
                    xmlString += $"<servico xsi:type=""xsd:int"">{Convert.ToInt32(nota.ItemListaServico)}</servico>"
                    xmlString += $"<situacao xsi:type=""xsd:string"">{nota.ClienteNaturezaOperacao}</situacao>"
                    xmlString += $"<valor xsi:type=""xsd:string"">{nota.ValorServicos.ToString("F2", CultureInfoBr)}</valor>"
                    xmlString += $"<base xsi:type=""xsd:string"">{nota.BaseISS.ToString("F2", CultureInfoBr)}</base>"
                    xmlString += $"<descricaoNF xsi:type=""xsd:string"">{FormatarDescricaoServicos(nota)}</descricaoNF>"
                    xmlString += $"<tomador_tipo xsi:type=""xsd:int"">{tomadorTipo}</tomador_tipo>"
                    xmlString += $"<tomador_cnpj xsi:type=""xsd:string"">{If(isTomadorExterior, "", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))}</tomador_cnpj>"
                    xmlString += $"<tomador_email xsi:type=""xsd:string"">{nota.ClienteEmailNotaDigital}</tomador_email>"
                    xmlString += $"<tomador_im xsi:type=""xsd:string"">{If(isTomadorExterior, "", nota.ClienteInscricaoMunicipal)}</tomador_im>"
                    xmlString += $"<tomador_ie xsi:type=""xsd:string"">{If(isTomadorExterior, "", nota.ClienteInscricaoEstadual)}</tomador_ie>"
                    xmlString += $"<tomador_razao xsi:type=""xsd:string"">{nota.ClienteRazao}</tomador_razao>"
                    xmlString += $"<tomador_fantasia xsi:type=""xsd:string"">{nota.ClienteFantasia}</tomador_fantasia>"
                    xmlString += $"<tomador_endereco xsi:type=""xsd:string"">{nota.Endereco}</tomador_endereco>"

                    If dadosConfigurador.FormaEnvioNumeroEndereco <> FormaEnvioNumeroEndereco.NaoEnviar Then
                        xmlString += $"<tomador_numero xsi:type=""xsd:string"">{nota.EnderecoNumero}</tomador_numero>"
                    End If

                    xmlString += $"<tomador_complemento xsi:type=""xsd:string"">{nota.ComplementoEndereco}</tomador_complemento>"
                    xmlString += $"<tomador_bairro xsi:type=""xsd:string"">{nota.Bairro}</tomador_bairro>"
                    xmlString += $"<tomador_CEP xsi:type=""xsd:string"">{nota.Cep}</tomador_CEP>"
                    xmlString += $"<tomador_cod_cidade xsi:type=""xsd:string"">{If(isTomadorExterior, "", nota.IbgeNotaFiscal)}</tomador_cod_cidade>"
                    xmlString += $"<tomador_fone xsi:type=""xsd:string"">{nota.ClienteTelefone}</tomador_fone>"

                    If dadosEmpresa.IBGE <> nota.IbgeClienteDadosGerais Then
                        If isTomadorExterior Then
                            xmlString += $"<cod_outro_municipio xsi:type=""xsd:int"">{0}</cod_outro_municipio>"
                        Else
                            xmlString += $"<outro_municipio xsi:type=""xsd:int"">{1}</outro_municipio>"
                            xmlString += $"<cod_outro_municipio xsi:type=""xsd:int"">{Convert.ToInt32(nota.IbgeClienteDadosGerais)}</cod_outro_municipio>"
                        End If
                    End If

                    xmlString += $"<retencao_iss xsi:type=""xsd:string"">{valorISS}</retencao_iss>"

                    xmlString += $"<pis xsi:type=""xsd:string"">{nota.ValorPIS.ToString("F2", CultureInfoBr)}</pis>"
                    xmlString += $"<cofins xsi:type=""xsd:string"">{nota.ValorCOFINS.ToString("F2", CultureInfoBr)}</cofins>"
                    xmlString += $"<inss xsi:type=""xsd:string"">{nota.ValorINSS.ToString("F2", CultureInfoBr)}</inss>"
                    xmlString += $"<irrf xsi:type=""xsd:string"">{nota.ValorIR.ToString("F2", CultureInfoBr)}</irrf>"
                    xmlString += $"<csll xsi:type=""xsd:string"">{nota.ValorCSLL.ToString("F2", CultureInfoBr)}</csll>"

                    xmlString += "</DescricaoRps>"

                    xmlDoc.LoadXml(xmlString)

                    xmlDoc.Save(path)

                ElseIf vEmpCidade.Equals("ITAPIRA") _
                OrElse vEmpCidade.Equals("ACAILANDIA") _
                OrElse vEmpCidade.Equals("GOVERNADOR VALADARES") _
                OrElse vEmpCidade.Equals("MARILIA") OrElse vEmpCidade.Equals("LONDRINA") Then

                    ' This branch adds the rps_num, rps_serie and emission date fields, prefixes
                    ' id_sis_legado with the note kind, and tests the other-municipality condition
                    ' against the place of service.
                    Dim xmlString As String = String.Empty
                    xmlString += "<DescricaoRps xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:type=""urn:tcDescricaoRps"">"

                    xmlString += $"<ccm xsi:type=""xsd:string"">{dadosEmpresa.IM}</ccm>"
                    xmlString += $"<cnpj xsi:type=""xsd:string"">{dadosEmpresa.CNPJ}</cnpj>"
                    xmlString += $"<senha xsi:type=""xsd:string"">{decrypt(NZ(dadosConfigurador.Senha, ""))}</senha>"
                    xmlString += $"<aliquota_simples xsi:type=""xsd:string"">{If(dadosEmpresa.OptanteSimples, (nota.AliquotaISS * 100).ToString("F2", CultureInfoBr), String.Empty)}</aliquota_simples>"

                    Dim notificarLocacao As Integer

                    ' Locacao 0 marks a normal note, and any other value, including negatives,
                    ' marks a rental note.
                    If nota.Locacao = 0 Then
                        notificarLocacao = TipoNotaNormal
                    Else : notificarLocacao = TipoNotaLocacao
                    End If

                    ' The kind digit is concatenated in front of the RPS number, e.g. a rental
                    ' note with NumeroRps 345 gives id_sis_legado "2345".
                    xmlString += $"<id_sis_legado xsi:type=""xsd:string"">{notificarLocacao}{nota.NumeroRps}</id_sis_legado>"
                    xmlString += $"<servico xsi:type=""xsd:int"">{Convert.ToInt32(nota.ItemListaServico)}</servico>"
                    xmlString += $"<situacao xsi:type=""xsd:string"">{nota.ClienteNaturezaOperacao}</situacao>"
                    xmlString += $"<valor xsi:type=""xsd:string"">{nota.ValorServicos.ToString("F2", CultureInfoBr)}</valor>"
                    xmlString += $"<base xsi:type=""xsd:string"">{nota.BaseISS.ToString("F2", CultureInfoBr)}</base>"
                    xmlString += $"<descricaoNF xsi:type=""xsd:string"">{FormatarDescricaoServicos(nota)}</descricaoNF>"
                    xmlString += $"<tomador_tipo xsi:type=""xsd:int"">{tomadorTipo}</tomador_tipo>"
                    xmlString += $"<tomador_cnpj xsi:type=""xsd:string"">{If(isTomadorExterior, String.Empty, nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))}</tomador_cnpj>"
                    xmlString += $"<tomador_email xsi:type=""xsd:string"">{nota.ClienteEmailNotaDigital}</tomador_email>"
                    xmlString += $"<tomador_im xsi:type=""xsd:string"">{If(isTomadorExterior, String.Empty, nota.ClienteInscricaoMunicipal)}</tomador_im>"
                    xmlString += $"<tomador_ie xsi:type=""xsd:string"">{If(isTomadorExterior, String.Empty, nota.ClienteInscricaoEstadual)}</tomador_ie>"
                    xmlString += $"<tomador_razao xsi:type=""xsd:string"">{nota.ClienteRazao}</tomador_razao>"
                    xmlString += $"<tomador_fantasia xsi:type=""xsd:string"">{nota.ClienteFantasia}</tomador_fantasia>"
                    xmlString += $"<tomador_endereco xsi:type=""xsd:string"">{nota.Endereco}</tomador_endereco>"

                    If dadosConfigurador.FormaEnvioNumeroEndereco <> FormaEnvioNumeroEndereco.NaoEnviar Then
                        xmlString += $"<tomador_numero xsi:type=""xsd:string"">{nota.EnderecoNumero}</tomador_numero>"
                    End If

                    xmlString += $"<tomador_complemento xsi:type=""xsd:string"">{nota.ComplementoEndereco}</tomador_complemento>"
                    xmlString += $"<tomador_bairro xsi:type=""xsd:string"">{nota.Bairro}</tomador_bairro>"
                    xmlString += $"<tomador_CEP xsi:type=""xsd:string"">{nota.Cep}</tomador_CEP>"

                    xmlString += $"<tomador_cod_cidade xsi:type=""xsd:string"">{If(isTomadorExterior, String.Empty, nota.IbgeNotaFiscal)}</tomador_cod_cidade>"
                    xmlString += $"<tomador_fone xsi:type=""xsd:string"">{nota.ClienteTelefone}</tomador_fone>"

                    xmlString += $"<rps_num xsi:type=""xsd:int"">{nota.NumeroRps}</rps_num>"
                    xmlString += $"<rps_serie xsi:type=""xsd:string"">{nota.SerieRps}</rps_serie>"

                    xmlString += $"<rps_dia xsi:type=""xsd:int"">{CDate(nota.DataEmissao).Day}</rps_dia>"
                    xmlString += $"<rps_mes xsi:type=""xsd:int"">{CDate(nota.DataEmissao).Month}</rps_mes>"
                    xmlString += $"<rps_ano xsi:type=""xsd:int"">{CDate(nota.DataEmissao).Year}</rps_ano>"

                    ' The place of service falls back to the note's IBGE code when
                    ' IbgePrestacaoServico is blank. Only this value decides whether the
                    ' other-municipality block is written.
                    Dim tomador_cod_cidade As String = If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeNotaFiscal)

                    If dadosEmpresa.IBGE <> tomador_cod_cidade Then

                        If isTomadorExterior Then
                            xmlString += $"<cod_outro_municipio xsi:type=""xsd:int"">{0}</cod_outro_municipio>"
                        Else
                            xmlString += $"<outro_municipio xsi:type=""xsd:int"">{1}</outro_municipio>"
                            ' The code sent is still the client's IBGE from
                            ' IbgeClienteDadosGerais, not the place of service used in the
                            ' condition above.
                            xmlString += $"<cod_outro_municipio xsi:type=""xsd:int"">{Convert.ToInt32(nota.IbgeClienteDadosGerais)}</cod_outro_municipio>"
                        End If
                    End If

                    xmlString += $"<retencao_iss xsi:type=""xsd:string"">{valorISS}</retencao_iss>"

                    xmlString += $"<pis xsi:type=""xsd:string"">{nota.ValorPIS.ToString("F2", CultureInfoBr)}</pis>"
                    xmlString += $"<cofins xsi:type=""xsd:string"">{nota.ValorCOFINS.ToString("F2", CultureInfoBr)}</cofins>"
                    xmlString += $"<inss xsi:type=""xsd:string"">{nota.ValorINSS.ToString("F2", CultureInfoBr)}</inss>"
                    xmlString += $"<irrf xsi:type=""xsd:string"">{nota.ValorIR.ToString("F2", CultureInfoBr)}</irrf>"
                    xmlString += $"<csll xsi:type=""xsd:string"">{nota.ValorCSLL.ToString("F2", CultureInfoBr)}</csll>"
                    xmlString += "</DescricaoRps>"

                    xmlDoc.LoadXml(xmlString)
                    xmlDoc.Save(path)
                End If
            Next

        Catch ex As Exception
            ' Any failure in any note stops the whole loop. Files already saved for earlier notes
            ' stay on disk and the caller receives False.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), vbInformation, "Informacao")
            Return False
        End Try

        Return True
    End Function

    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String

        ' The lot path is built from the global lot, note range, series and company values, so
        ' those globals must be set before GerarXml is called.
        Dim path As String = RetornaPathPorServico(Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA)

        Try

            ' The old lot file is removed first, so for a city MontarXml does not handle, the
            ' returned path names a file that does not exist.
            If File.Exists(path) Then
                File.Delete(path)
            End If

            ' The descriptions and custom texts are snapshotted because MontarXml appends to both
            ' fields through FormatarDescricaoServicos and the vencimento line.
            Dim descricoesOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)
            Dim textosOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.TextoPersonalizado)

            ' The first pass writes the lot file. On failure the method returns an empty string
            ' and the notes keep their modified texts.
            If Not MontarXml(listaNotas, path) Then
                Return String.Empty
            End If

            ' Restoring by index relies on the list order being unchanged between the snapshot and
            ' this loop, so the per-note pass starts from the same text as the lot pass.
            For i As Integer = 0 To listaNotas.Count - 1
                listaNotas(i).DiscriminacaoServico = descricoesOriginais(i)
                listaNotas(i).TextoPersonalizado = textosOriginais(i)
            Next

            listaNotas.ForEach(
            Sub(nota)

                ' Each temporary file sits in the application folder under the note's number and
                ' series, e.g. TempSigcorp123_1.xml for RPS 123 of series 1.
                Dim pathString As String = $"{Application.StartupPath}\TempSigcorp{nota.NumeroRps}_{nota.SerieRps}.xml"

                ' The Boolean result of this call is not checked. If it fails, the message has
                ' already been shown, and the file passed to GravarXmlRps may be missing.
                MontarXml(New List(Of NotaDados) From {nota}, pathString)

                ' GravarXmlRps receives the single-note request together with company, lot, number
                ' and series. The temporary file is deleted right after.
                GravarXmlRps(pathString, dadosEmpresa.CodEmpresa, vNUMEROLOTE, nota.NumeroRps, nota.SerieRps)

                File.Delete(pathString)
            End Sub)

        Catch ex As Exception
            ' An exception from any step, including inside the ForEach lambda, lands here and
            ' turns the returned path into an empty string.
            path = String.Empty
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return path
    End Function

    Private Shared Function AjustaSituacaoTributariaNota(empCidade As String) As Boolean
        ' The result is True unless the company's IBGE code is 4317103 or the city is ACAILANDIA,
        ' MOGI GUACU, MARILIA or ITAPIRA. CIANORTE, GOVERNADOR VALADARES and LONDRINA return True.
        Return dadosEmpresa.IBGE <> "4317103" AndAlso empCidade <> "ACAILANDIA" AndAlso empCidade <> "MOGI GUACU" AndAlso empCidade <> "MARILIA" AndAlso empCidade <> "ITAPIRA"
    End Function

    Private Shared Function FormatarDescricaoServicos(nota As NotaDados) As String
        Dim ibptRetorno As String = ""
        Dim aliquotaIBPT As String = ""
        Dim contas As String = ""
        'Separa serviços Normal
        If FrmPrincipal.chkSepararServicos.Checked Then
            ' With chkSepararServicos checked, the description is rebuilt from item lists only for
            ' operations containing "OS", "FatLote" or "FatAvulso". Any other operation keeps its
            ' text as it is.
            If nota.Operacao.Contains("OS") Then
                nota.DiscriminacaoServico = ""
                Dim ItemOS As New ItemOS

                ' Each OS item becomes one line of description, a spaced "R$:" and the total with
                ' two decimals, e.g. "Revisao - R$:  150.00".
                For c As Integer = 0 To nota.ListaItensOS.Count - 1
                    ItemOS = nota.ListaItensOS.Item(c)
                    nota.DiscriminacaoServico &= (ItemOS.Descricao & " - R$:  " & Format(ItemOS.ValorTotal, "0.00")) & vbNewLine
                Next
                'separa serviços lote e lote
            ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                nota.DiscriminacaoServico = ""
                Dim ItemServicoAdicional As New ItemServicosAdicionais
                For c As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                    ItemServicoAdicional = nota.ListaItensServicosAdicionais.Item(c)
                    ' A lot with exactly one additional service shows only its description. With
                    ' two or more, each line also carries the unit price.
                    If nota.ListaItensServicosAdicionais.Count - 1 = 0 Then
                        nota.DiscriminacaoServico &= (ItemServicoAdicional.Descricao & vbNewLine)
                    Else
                        nota.DiscriminacaoServico &= (ItemServicoAdicional.Descricao & " - R$: " & Format(ItemServicoAdicional.ValorUnitario, "0.00")) & vbNewLine
                    End If
                Next
            End If
        Else
            ' Without separation, the stored description is kept and only a line break is
            ' appended.
            nota.DiscriminacaoServico &= vbNewLine
        End If

        nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith(vbNewLine), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length), nota.DiscriminacaoServico)


        'Adicionar Avisos
        If FrmPrincipal.chkTextoPersonalizado.Checked AndAlso nota.UsaTextoPersonalizado Then
            ' Service lines are appended to TextoPersonalizado, which then replaces the
            ' description. GerarXml restores TextoPersonalizado so a second pass does not add
            ' these lines twice.
            For c As Integer = 0 To nota.ListaServicos.Count - 1
                nota.TextoPersonalizado &= nota.ListaServicos.Item(c) & vbNewLine
            Next
            nota.DiscriminacaoServico = nota.TextoPersonalizado
        End If

        'Adicionar o Vencimento na nota
        If FrmPrincipal.chkVencimentoNota.Checked And nota.DataVencimento <> String.Empty Then
            ' This vencimento line is driven by the form checkbox, separately from
            ' ExibeVencimentoNota in MontarXml.
            nota.DiscriminacaoServico &= "Vencimento: " & nota.DataVencimento & vbNewLine
        End If

        If FrmPrincipal.chkDadosBoleto.Checked Then
            ' The bank slip block lists the receivables tied to this note's number, company and
            ' global series. Quotes in the series are doubled so the SQL literal stays intact.
            Dim ContaBoleto As DataRowCollection
            '//Lista de Contas
            ContaBoleto = retornarResultadoSELECT("SELECT C.Número, C.Letra, C.Vencimento, C.ValorDuplicata, C.CodInterno " &
                                              "FROM ContasReceber C, NotasFiscaisSaída N WHERE C.NotaFiscal=" & nota.NumeroRps &
                                              " AND C.Empresa=" & Val(vCODEMPRESA) & " AND C.Série='" & vSERIE.Replace("'", "''") & "' AND N.NúmeroNota=C.NotaFiscal AND N.Série=C.Série AND N.Empresa=C.Empresa;")

            If ContaBoleto IsNot Nothing Then
                ' The text begins with the first row's CodInterno and then adds one line per
                ' receivable, e.g. "Fatura 10-A R$ 250.00" followed by its due date.
                contas = "Documento " & ContaBoleto(0)("CodInterno").ToString() & " "

                For i As Integer = 0 To ContaBoleto.Count - 1
                    contas += "Fatura " & ContaBoleto(i)("Número") & "-" & ContaBoleto(i)("Letra") & " R$ " & Format(ContaBoleto(i)("ValorDuplicata"), "0.00") & " " & ContaBoleto(i)("Vencimento") & vbNewLine
                Next
                nota.DiscriminacaoServico &= contas
            Else
                ' When the query returns Nothing, the plain due date is used instead, if one
                ' exists.
                If nota.DataVencimento <> String.Empty Then
                    nota.DiscriminacaoServico &= "Vencimento: " & nota.DataVencimento & vbNewLine
                End If
            End If
        End If

        'OBSERVAÇÕES ADICIONAIS
        If FrmPrincipal.cbIncluirObservacoes.Checked Then
            ' Empty observations are skipped, and each remaining one goes on its own line.
            For i As Integer = 0 To nota.ListaObservacoesNota.Count - 1
                If nota.ListaObservacoesNota.Item(i) <> String.Empty Then
                    nota.DiscriminacaoServico &= nota.ListaObservacoesNota.Item(i) & vbNewLine
                End If
            Next
        End If


        ' The IBPT text is built only when transparency is on. It is appended last, after every
        ' other block.
        If nota.usaTransparenciaImpostos = "1" Then

            If nota.tipoIndiceUtilizado = "0" Then


                ' With index type "0", the rate comes from the Descreve column of dadosEntidades
                ' for this company's row with CodEntidade 227.
                aliquotaIBPT = pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'")

                ' A dot in the stored rate is swapped for a comma before the Decimal conversion,
                ' e.g. "4.5" becomes "4,5". The result is then formatted with two decimals.
                aliquotaIBPT = Format(CType(aliquotaIBPT.Replace(".", ","), Decimal), "0.00")

                ibptRetorno = " Valor aproximado dos tributos R$ " & nota.percentualPadrao.ToString & " (" & aliquotaIBPT & "%) - Lei N. 12.741/2012"
            ElseIf nota.textoIbpt <> String.Empty Then
                ibptRetorno = nota.textoIbpt
            Else
                ibptRetorno = " Valor aproximado dos tributos R$ " & nota.percentualServico.ToString & " (" & nota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"
            End If
        End If
        ' The combined text goes through removerCaracteresEspeciais and then RemoveAcentos before
        ' use in descricaoNF, while nota keeps the unfiltered text.
        Return RemoveAcentos(removerCaracteresEspeciais((nota.DiscriminacaoServico & ibptRetorno)))
    End Function

    ''' <summary>
    ''' Cancelar Nota
    ''' </summary>
    ''' <param name="numeroNfse"></param>
    ''' <param name="codEmpresa"></param>
    ''' <param name="motivo"></param>
    Public Shared Function CancelarNota(numeroNfse As String, codEmpresa As Integer, motivo As String) As String
        Dim vEmpCidade As String = dadosEmpresa.Cidade
        ' The password is decrypted without NZ here, unlike in MontarXml.
        Dim vSenha As String = decrypt(dadosConfigurador.Senha)
        ' The cancellation path uses zero for the lot and note range and an empty series, so it is
        ' keyed by company and NFS-e number.
        Dim path As String = RetornaPathPorServico(Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, numeroNfse)

        ' The old file is deleted before the city check. For CIANORTE or any unlisted city, the
        ' returned path therefore names a missing file.
        If File.Exists(path) Then
            File.Delete(path)
        End If

        Dim xmlDoc As New XmlDocument
        Try
            Select Case dadosEmpresa.Cidade
                Case "MOGI GUACU",
                     "MARILIA",
                     "ITAPIRA",
                     "ACAILANDIA",
                     "GOVERNADOR VALADARES", "LONDRINA"

                    Dim xmlString As String = String.Empty

                    xmlString += "<DadosCancelaNota xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:type=""urn:tcDadosCancelaNota"">"
                    ' Only the first seven characters of the municipal registration are sent as an
                    ' integer, e.g. "1234567-8" becomes 1234567. Non-digits in those seven
                    ' characters throw into the catch.
                    xmlString += $"<ccm xsi:type=""xsd:int"">{Convert.ToInt32(Left(dadosEmpresa.IM, 7))}</ccm>"
                    xmlString += $"<cnpj xsi:type=""xsd:string"">{dadosEmpresa.CNPJ}</cnpj>"
                    xmlString += $"<senha xsi:type=""xsd:string"">{vSenha}</senha>"
                    ' numeroNfse is inserted as is into an int-typed element.
                    xmlString += $"<nota xsi:type=""xsd:int"">{numeroNfse}</nota>"
                    xmlString += $"<motivo xsi:type=""xsd:string"">{motivo}</motivo>"
                    xmlString += "<email xsi:type=""xsd:string""></email>"

                    xmlString += "</DadosCancelaNota>"
                    xmlDoc.LoadXml(xmlString)
                    xmlDoc.Save(path)

                ' No file is written for these cities, yet the path is still returned.
                Case Else
                    'Para as cidades que ainda não implementaram o envio do XML de cancelamento
            End Select

        Catch ex As Exception
            ' After an exception the path is still returned, whether or not the file was saved.
            MsgBox(GetExceptionInfo(ex, "CancelarNota"), MsgBoxStyle.Information, "Atenção")
        End Try
        Return path
    End Function

    ''' <summary>
    ''' Consultar Notas Pelo Prestados
    ''' </summary>
    ''' <param name="codEmpresa"></param>
    ''' <param name="numeroLote"></param>
    ''' <param name="rps"></param>
    ''' <param name="nfse"></param>
    ''' <param name="serie"></param>
    Public Shared Function ConsultarNotaPrestador(codEmpresa As String, numeroLote As String, rps As String, nfse As String, serie As String) As String
        ' The query path is keyed by lot, series, company and NFS-e number. The existing file is
        ' not deleted here.
        Dim path As String = RetornaPathPorServico(Servicos.ConsultarNfse, False, numeroLote, 0, 0, serie, codEmpresa, nfse)
        Dim xmlDoc As New XmlDocument
        Try
            ' CIANORTE is accepted here, but LONDRINA is not. For unlisted cities the path is
            ' returned without writing a file.
            Select Case dadosEmpresa.Cidade
                Case "CIANORTE",
                     "MOGI GUACU",
                     "MARILIA",
                     "ITAPIRA",
                     "ACAILANDIA",
                     "GOVERNADOR VALADARES"

                    Dim xmlString As String = String.Empty

                    xmlString += "<DadosPrestador xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:type=""urn:tcDadosPrestador"">"

                    ' The municipal registration is sent in full here, unlike the seven-character
                    ' ccm of the cancellation.
                    xmlString += $"<ccm xsi:type=""xsd:int"">{dadosEmpresa.IM}</ccm>"
                    xmlString += $"<cnpj xsi:type=""xsd:string"">{dadosEmpresa.CNPJ}</cnpj>"
                    ' The password comes from ParametrosNfse for the codEmpresa argument, not from
                    ' dadosConfigurador.
                    xmlString += $"<senha xsi:type=""xsd:string"">{decrypt(pesquisa("Senha", "ParametrosNfse", "CodEmpresa=" & Val(codEmpresa)))}</senha>"

                    xmlString += "<crc xsi:type=""xsd:int"">0</crc>"
                    xmlString += "<crc_estado xsi:type=""xsd:string""></crc_estado>"
                    ' The Simples rate is the ISS column of the note, looked up by global
                    ' vCODEMPRESA and vSERIE with the rps argument. A missing value becomes "0",
                    ' formatted as 0.00.
                    xmlString += $"<aliquota_simples xsi:type=""xsd:string"">{CDec(NZ(pesquisa("ISS", "NotasFiscaisSaída", "Empresa=" & vCODEMPRESA & " AND NúmeroNota=" & Val(rps) & " AND Série='" & vSERIE.Replace("'", "''") & "'"), "0")).ToString("0.00")}</aliquota_simples>"
                    xmlString += "</DadosPrestador>"

                    xmlDoc.LoadXml(xmlString)
                    xmlDoc.Save(path)

            End Select

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ConsultarNotaPrestador"), MsgBoxStyle.Information, "Atenção")
            ' Callers receive an empty string on failure, so an empty path means no request file.
            path = ""
        End Try
        Return path
    End Function

#Region "Transmitir Metodos"

    ''' <summary>
    ''' Monta Envio Municipios
    ''' </summary>
    ''' <param name="servico"></param>
    ''' <param name="pathArquivoAssinado"></param>
    ''' <param name="nfse"></param>
    ''' <param name="rps"></param>
    Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, pathArquivoAssinado As String, Optional nfse As String = "", Optional rps As String = "") As Boolean

        Dim Url As String = dadosConfigurador.UrlWebService
        Dim vSenha As String = decrypt(dadosConfigurador.Senha)
        Dim ReturnXML As String = String.Empty
        ' The reply keeps the request's file name under PATH_Respostas, and ProcessarRespostas
        ' reads it from there.
        Dim fileName As String = Path.GetFileName(pathArquivoAssinado)
        Dim pathResposta As String = PATH_Respostas & fileName
        Dim data As New DataSet
        Dim doc As New XmlDocument
        Dim arquivoAssinado As New XmlDocument
        ' The signed file is loaded before the Try, so a missing or malformed file raises to the
        ' caller instead of showing a message.
        arquivoAssinado.Load(pathArquivoAssinado)
        Dim vWsdlAcao As String = String.Empty
        Dim bodyEnvio As String = String.Empty

        Try
            ' LONDRINA is accepted here and in ProcessarRespostas. Unlisted cities skip the Select
            ' and the method returns False.
            Select Case dadosEmpresa.Cidade
                Case "CIANORTE",
                     "MOGI GUACU",
                     "MARILIA",
                     "ITAPIRA",
                     "ACAILANDIA",
                     "GOVERNADOR VALADARES", "LONDRINA"

                    Dim xmlParametroString As String = String.Empty

                    ' Only MARILIA, GOVERNADOR VALADARES and LONDRINA accept cancellation; for the others
                    ' the throw lands in the catch and False is returned.
                    If servico = Enumeradores.Servicos.GerarNfse Then
                        vWsdlAcao = "GerarNota"
                    ElseIf servico = Enumeradores.Servicos.CancelarNfse Then

                        'Somente as cidades que tem os webservices estão implementadas
                        If dadosEmpresa.Cidade.Equals("MARILIA") _
                        OrElse dadosEmpresa.Cidade.Equals("GOVERNADOR VALADARES") OrElse dadosEmpresa.Cidade.Equals("LONDRINA") Then
                            vWsdlAcao = "CancelarNota"
                        Else : Throw New Exception("Este município não permite o cancelamento por integração. Acesse o portal NFS-e do município para realizar o cancelamento.")
                        End If

                    ElseIf servico = Enumeradores.Servicos.ConsultarNfse Then
                        vWsdlAcao = "ConsultarNotaPrestador"
                        ' Only the query operation adds a parameter after the signed document,
                        ' carrying the NFS-e number.
                        xmlParametroString = $"<Nota>{nfse}</Nota>"
                    ElseIf servico = Enumeradores.Servicos.TesteEnviarLoteRps Then
                        ' A service that none of these branches matches leaves the operation name
                        ' empty.
                        vWsdlAcao = "gerateste"
                    End If

                    bodyEnvio = String.Empty
                    ' The envelope declares the xsi, xsd, soapenv and urn namespaces that the
                    ' request elements rely on.
                    bodyEnvio += "<soapenv:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:urn=""urn:sigiss_ws"">"
                    bodyEnvio += "<soapenv:Header/>"
                    bodyEnvio += "<soapenv:Body>"
                    bodyEnvio += $"<urn:{vWsdlAcao} soapenv:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/"">"
                    ' XML declarations are removed so the signed document can be nested in the
                    ' body. Its own xsi declaration is removed because the envelope already
                    ' declares that prefix.
                    bodyEnvio += arquivoAssinado.OuterXml.Trim().Replace(" standalone=""yes""", "").Replace("<?xml version=""1.0"" encoding=""utf-8""?>", "").Replace("<?xml version=""1.0"" encoding=""UTF-8""?>", "").Replace("<?xml version=""1.0"" encoding=""ISO-8859-1""?>", "").Replace("<?xml version=""1.0""?>", "").Replace("xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""", "")
                    bodyEnvio += xmlParametroString
                    bodyEnvio += $"</urn:{vWsdlAcao}>"
                    bodyEnvio += "</soapenv:Body>"
                    bodyEnvio += "</soapenv:Envelope>"

                    ' The request is posted to the configured URL with ISO-8859-1 encoding, and
                    ' the reply text comes back in ReturnXML.
                    If RequisicaoWebServiceRestSharp(servico, String.Empty, Url, bodyEnvio, ReturnXML,, False, System.Text.Encoding.GetEncoding("ISO-8859-1")) Then
                        ' The reply must be well-formed XML. Otherwise LoadXml throws and the
                        ' catch shows the raw reply text.
                        arquivoAssinado.LoadXml(ReturnXML)
                        arquivoAssinado.Save(pathResposta)

                        Return True
                    End If

                    ' A failed request returns False without a message here.
                    Return False
            End Select

        Catch ex As Exception
            ' The message includes the service value and whatever reply text was received.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "transmitirServicos. Serviço: " & servico) & vbNewLine & ReturnXML, MsgBoxStyle.Information, "Atenção")
        End Try

        Return False
    End Function

#End Region

#Region "ProcessarRetorno"

    ''' <summary>
    ''' Processar Respostas
    ''' </summary>
    ''' <param name="servico"></param>
    ''' <param name="arquivoResposta"></param>
    ''' <param name="serieRps"></param>
    ''' <param name="numeroRps"></param>
    ''' <param name="numeroNfse"></param>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As Integer = 0, Optional numeroNfse As Integer = 0) As DataTable
        ' These accumulators gather error codes and descriptions across the error rows of the
        ' reply.
        Dim vCodServidor As String = ""
        Dim vDescErro As String = ""
        Dim vErros As String = ""
        Dim data As New DataSet
        Dim tbl As New DataTable
        Try
            Dim doc As New XmlDocument
            ' The XmlDocument load only checks that the file parses. The fields are read from the
            ' DataSet, where ReadXml infers one table per repeating element name.
            doc.Load(arquivoResposta)
            data.ReadXml(arquivoResposta)
            If dadosEmpresa.Cidade = "MOGI GUACU" OrElse
            dadosEmpresa.Cidade = "CIANORTE" OrElse
            dadosEmpresa.Cidade = "MARILIA" OrElse
            dadosEmpresa.Cidade = "ITAPIRA" OrElse
            dadosEmpresa.Cidade = "ACAILANDIA" OrElse
            dadosEmpresa.Cidade = "GOVERNADOR VALADARES" OrElse dadosEmpresa.Cidade = "LONDRINA" Then
                ' Each service reads its own reply shape. Any other service value falls through
                ' and returns the empty table.
                Select Case servico
                    Case Enumeradores.Servicos.GerarNfse
                        ' Replies may name the result element RetornoNota or tcRetornoNota, so
                        ' both names are checked.
                        Dim tipoResposta As String = If(data.Tables.Contains("RetornoNota"), "RetornoNota", "tcRetornoNota")
                        ' "1" means success and "0" means rejection. Any other result falls back
                        ' to the generic error table, if present.
                        Dim retornoResultado As String = retornarCampoXml(data, tipoResposta, 0, "Resultado")
                        If retornoResultado = "1" Then
                            Dim numeroNfse1 As String = retornarCampoXml(data, tipoResposta, 0, "Nota")
                            ' Removing "amp;" turns an escaped "&amp;" left in the link into "&",
                            ' e.g. "?a=1&amp;b=2" becomes "?a=1&b=2".
                            Dim link As String = retornarCampoXml(data, tipoResposta, 0, "LinkImpressao").Replace("amp;", "")
                            Dim data_protocolo As DateTime
                            ' An unparsable or missing conversion date leaves MinValue, which is
                            ' then replaced by the current time.
                            DateTime.TryParse(retornarCampoXml(data, tipoResposta, 0, "dt_conversao"), data_protocolo)

                            If data_protocolo.Equals(DateTime.MinValue) Then
                                data_protocolo = DateTime.Now
                            End If

                            Dim codverificacao As String = retornarCampoXml(data, tipoResposta, 0, "autenticidade")
                            ' The global vPROTOCOLO takes the authenticity code and is passed to
                            ' both update calls below.
                            vPROTOCOLO = codverificacao

                            ' The competence is passed as month-year with two-digit month, e.g.
                            ' month 3 gives "03-" followed by the four-digit year.
                            UPDATE_RPS(numeroNfse1, vPROTOCOLO, link, data_protocolo, data_protocolo.ToString("MM-yyyy"), vNOTAi, vSERIE)
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, data_protocolo, vPROTOCOLO, "NFS-e Gerada", "")

                            'Verifica quando for Osconf registra eventos

                            Dim CodOSConf As String = String.Empty

                            ' Notes that VerificaRPSgeradaOS matches also get an emission event,
                            ' with the CodOSConf value it leaves.
                            If VerificaRPSgeradaOS(vNOTAi, vSERIE, CodOSConf) Then

                                RegistraEventoEmissaoNFSeOS(numeroNfse1, vSERIE, vNOTAi, CodOSConf)

                            End If

                            'FIM PARA OS OSCONF

                            tbl = data.Tables(tipoResposta)
                        ElseIf retornoResultado = "0" Then
                            ' Each rejection row adds "process: error;" to the text stored with
                            ' the lot.
                            For i As Integer = 0 To data.Tables("item").Rows.Count - 1
                                vCodServidor = retornarCampoXml(data, "item", i, "DescricaoProcesso")
                                vDescErro = retornarCampoXml(data, "item", i, "DescricaoErro")
                                vErros &= $"{vCodServidor}: {vDescErro};"
                            Next
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, String.Empty, "Processado com Erro", vErros)
                            tbl = data.Tables("item")
                        ElseIf data.Tables.Contains("tcEstruturaDescricaoErros") Then
                            For i As Integer = 0 To data.Tables("tcEstruturaDescricaoErros").Rows.Count - 1
                                vCodServidor = retornarCampoXml(data, "tcEstruturaDescricaoErros", i, "id")
                                vDescErro = retornarCampoXml(data, "tcEstruturaDescricaoErros", i, "DescricaoErro")
                                vErros += vCodServidor & "|" & vDescErro
                            Next
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Processado com Erro", vErros)
                            tbl = data.Tables("tcEstruturaDescricaoErros")
                        End If
                    ' An error table is returned only when no note data is present, because note
                    ' data overwrites tbl below.
                    Case Enumeradores.Servicos.ConsultarNfse
                        If data.Tables.Contains("tcEstruturaDescricaoErros") Then
                            tbl = data.Tables("tcEstruturaDescricaoErros")
                        End If
                        If data.Tables.Contains("DadosNota") Or data.Tables.Contains("tcDadosNota") Then
                            Dim tipoResposta As String = If(data.Tables.Contains("DadosNota"), "DadosNota", "tcDadosNota")
                            ' The query reply uses the lowercase "nota" field, while the
                            ' generation reply uses "Nota".
                            Dim numeroNfse1 As String = retornarCampoXml(data, tipoResposta, 0, "nota")
                            Dim codverificacao As String = retornarCampoXml(data, tipoResposta, 0, "autenticidade")
                            Dim link As String = retornarCampoXml(data, tipoResposta, 0, "LinkImpressao").Replace("amp;", "")
                            Dim data_protocolo As DateTime
                            DateTime.TryParse(retornarCampoXml(data, tipoResposta, 0, "dt_conversao"), data_protocolo)

                            If data_protocolo.Equals(DateTime.MinValue) Then
                                data_protocolo = DateTime.Now
                            End If

                            UPDATE_RPS(numeroNfse1, codverificacao, link, data_protocolo, data_protocolo.ToString("MM-yyyy"), vNOTAi, vSERIE)
                            ' The lot is marked generated with the extra True flag and the current
                            ' global vPROTOCOLO, not this reply's authenticity code.
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "NFS-e Gerada", "", True)
                            If data.Tables.Contains("DadosNota") Then
                                tbl = data.Tables("DadosNota")
                            ElseIf data.Tables.Contains("tcDadosNota") Then
                                tbl = data.Tables("tcDadosNota")
                            End If
                        End If
                    Case Enumeradores.Servicos.CancelarNfse
                        ' Cancellation replies share the result element names of generation.
                        Dim tipoResposta As String = If(data.Tables.Contains("RetornoNota"), "RetornoNota", "tcRetornoNota")
                        Dim retornoResultado As String = retornarCampoXml(data, tipoResposta, 0, "Resultado")

                        If retornoResultado = "1" Then
                            ' On success tbl becomes the "item" table, which is Nothing when the
                            ' reply has no such element.
                            AtualizarRpsCancelado(Now, numeroRps, numeroNfse)
                            tbl = data.Tables("item")
                        ElseIf retornoResultado = "0" Then
                            For i As Integer = 0 To data.Tables("item").Rows.Count - 1
                                vCodServidor = retornarCampoXml(data, "item", i, "DescricaoProcesso")
                                vDescErro = retornarCampoXml(data, "item", i, "DescricaoErro")
                                vErros += vCodServidor & "|" & vDescErro
                            Next
                            ' The already-cancelled text is matched after removing accents and
                            ' upper-casing, so a note the server already cancelled is still marked
                            ' as cancelled locally.
                            If RemoveAcentos(vErros).ToUpper.Contains("NOTA FISCAL JA ESTA CANCELADA") OrElse RemoveAcentos(vErros).ToUpper.Contains("SE ENCONTRA CANCELADA") Then 'Retorno de cancelamento para Marilia e Govenador Valadares
                                AtualizarRpsCancelado(Now, numeroRps, numeroNfse)
                            End If
                            tbl = data.Tables("item")
                        ElseIf data.Tables.Contains("tcEstruturaDescricaoErros") Then
                            For i As Integer = 0 To data.Tables("tcEstruturaDescricaoErros").Rows.Count - 1
                                vCodServidor = retornarCampoXml(data, "tcEstruturaDescricaoErros", i, "id")
                                vDescErro = retornarCampoXml(data, "tcEstruturaDescricaoErros", i, "DescricaoErro")
                                vErros += vCodServidor & "|" & vDescErro
                            Next
                            ' This check uses the accented text directly, without RemoveAcentos.
                            If vErros.ToUpper.Contains("NOTA FISCAL JÁ ESTÁ CANCELADA") Then 'Retorno de cancelamento para Cianorte
                                AtualizarRpsCancelado(Now, numeroRps, numeroNfse)
                            End If
                            tbl = data.Tables("tcEstruturaDescricaoErros")
                        End If
                        Return tbl
                End Select
            End If
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "processarRespostas"), MsgBoxStyle.Information, "Atenção")
        End Try
        Return tbl
    End Function

#End Region

End Class
End Namespace
