Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Governa: each RPS goes under the city's own RPS number and verification code (the AIDF the
    ''' lot gave the note, NotaDados.AIDFGoverna); the company logs in with the settings' user and
    ''' password. Requests are Governa's tc* documents, sent in the xml parameter of its
    ''' operations; the reply is synchronous.
    ''' </summary>
    Public Class Governa

        ''' <summary>
        ''' Gerar writes this block first inside every request root; it carries the company's IM and
        ''' CNPJ plus the configured login and password, with the layout version fixed at 1.00.
        ''' </summary>
        Private Shared Sub EscreverContribuinte(w As XmlWriter)
            w.WriteStartElement("tcInfContribuinte")
            RespostaNfse.EscreverCampos(w, {{"cod_cadastro", dadosEmpresa.IM}, {"num_cnpj", dadosEmpresa.CNPJ}, {"login", dadosConfigurador.Usuario},
                                            {"senha", dadosConfigurador.Senha}, {"cod_versao", "1.00"}})
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Every Governa request has the same shape: the root element, the contributor block, then
        ''' the service's own content from conteudo. The string returned is whatever
        ''' RespostaNfse.GerarRequisicao produces, always with the global vSERIE as the series.
        ''' </summary>
        Private Shared Function Gerar(servico As Enumeradores.Servicos, raiz As String, numeroLote As String, notaI As String, extra As String, conteudo As Action(Of XmlWriter)) As String
            Return RespostaNfse.GerarRequisicao(servico, numeroLote, notaI, vSERIE, extra,
                Sub(w)
                    w.WriteStartElement(raiz)
                    EscreverContribuinte(w)
                    conteudo(w)
                    w.WriteEndElement()
                End Sub)
        End Function

        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            ' This is checked before anything is written, so a lot in which even one note lacks
            ' its city AIDF produces no request at all, and the caller gets an empty string after
            ' the warning.
            If listaNotas.Any(Function(n) n.AIDFGoverna Is Nothing) Then
                MsgBox("Há RPS sem número de AIDF da prefeitura. Importe o arquivo de AIDF antes de enviar o lote.", vbCritical + vbOKOnly, "Atenção")
                Return String.Empty
            End If
            ' The lot goes out as the synchronous send service, numbered by the global lot and
            ' first-note values.
            Return Gerar(Enumeradores.Servicos.EnviarLoteRpsSincrono, "tcLoteNota", vNUMEROLOTE, vNOTAi, "",
                Sub(w)
                    For Each nota In listaNotas
                        w.WriteStartElement("tcInfNota")
                        ' Each note goes under the city's RPS number, code and sequence from its
                        ' AIDF. The tax document loses its Cpf/Cnpj labels and punctuation
                        ' (12.345.678/0001-90 becomes 12345678000190). The name is cut to 100
                        ' characters and the description to 1000. Values use a dot decimal, and
                        ' the rate becomes a percentage, so 0.05 gives 5.00.
                        RespostaNfse.EscreverCampos(w, {{"num_rps", nota.AIDFGoverna.NumeroRpsPref}, {"cod_verificacao_rps", nota.AIDFGoverna.CodigoVerificacaoPref},
                            {"num_sequencial", nota.AIDFGoverna.NumeroSequencialPref}, {"dat_emissao", CDate(nota.DataEmissao).ToString("dd/MM/yyyy")},
                            {"num_cpf_cnpj_tomador", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").Replace(".", "").Replace("-", "").Replace("/", "")}, {"des_tomador", Left(nota.ClienteRazao, 100)},
                            {"des_endereco_tomador", nota.Endereco}, {"num_endereco_tomador", nota.EnderecoNumero}, {"des_bairro_tomador", nota.Bairro},
                            {"num_cep_tomador", nota.Cep.Replace("-", "")}, {"cod_ibge_tomador", nota.IbgeNotaFiscal}, {"cod_atividade", nota.CodigoTributacaoMunicipio},
                            {"des_servico", Left(nota.DiscriminacaoServico, 1000)}, {"vlr_servico", nota.ValorServicos.ToString("0.00", CultureInfo.InvariantCulture)},
                            {"vlr_aliquota", (nota.AliquotaISS * 100).ToString("0.00", CultureInfo.InvariantCulture)}, {"tip_iss_retido", If(nota.DeduzISS = "1", "S", "N")}})
                        w.WriteEndElement()
                    Next
                End Sub)
        End Function

        Public Shared Function ConsultarNfsePorRps(numeroRpsPref As Long, codigoVerificacaoPref As String) As String
            ' The RPS is identified by the city's number and verification code, and the city's
            ' number also stands as the note value handed to GerarRequisicao.
            Return Gerar(Enumeradores.Servicos.ConsultarNfsePorRps, "tcConsultaRPS", vNUMEROLOTE, numeroRpsPref, "",
                         Sub(w) RespostaNfse.EscreverCampos(w, {{"num_rps", numeroRpsPref}, {"cod_verificacao_rps", codigoVerificacaoPref}}))
        End Function

        Public Shared Function CancelarNfse(numeroNfse As String, cnpjPrestador As String, motivoCancelamento As String) As String
            ' Lot and note are zero here; the NFS-e number goes both as the extra value and as
            ' num_nota.
            Return Gerar(Enumeradores.Servicos.CancelarNfse, "tcCancelamentoNota", 0, 0, numeroNfse,
                         Sub(w) RespostaNfse.EscreverCampos(w, {{"num_nota", numeroNfse}, {"des_motivo", motivoCancelamento}}))
        End Function

        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean
            ' Cancellation and query by RPS have their own operations; every other service,
            ' situation queries included, goes to RecepcionarLoteNotas. The SOAP action is the
            ' tempuri namespace plus the operation name.
            Dim operacao As String = If(servico = Enumeradores.Servicos.CancelarNfse, "CancelarNota", If(servico = Enumeradores.Servicos.ConsultarNfsePorRps, "ConsultarNotaPorRps", "RecepcionarLoteNotas"))
            Return RespostaNfse.EnviarSoap(servico, pathArquivoAssinado, certificado, operacao, "http://tempuri.org/", "xml", "http://tempuri.org/" & operacao)
        End Function

        ''' <summary>The program's RPS linked to the city's RPS number; padrao when none is.</summary>
        Private Shared Function RpsDoNumeroPref(numeroRpsPref As String, padrao As String) As String
            ' Takes the newest link (highest CodInterno) for this company, so a city number that
            ' was reused maps to the latest RPS. Val turns the text into a number, so 0012 is
            ' looked up as 12.
            Using cmd As New SqlClient.SqlCommand("SELECT TOP 1 NumeroRps FROM RPS WHERE NumeroRpsPref = @NumeroRpsPref AND CodEmpresa = @CodEmpresa ORDER BY CodInterno DESC", strConn1)
                cmd.Parameters.AddWithValue("@NumeroRpsPref", Val(numeroRpsPref))
                cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                Dim rps As Object = cmd.ExecuteScalar()
                ' Both a missing row and a NULL column fall back to padrao.
                Return If(rps Is Nothing OrElse IsDBNull(rps), padrao, rps.ToString())
            End Using
        End Function

        ''' <summary>
        ''' Reads Governa's tcRetorno: des_erro (with cod_erro) per error, the notes' num_nota,
        ''' cod_verificacao, num_rps and dat_emissao (with link_nota), or the cancellation's
        ''' confirmation. numeroRps is the first RPS of the lot (or the cancelled note's series).
        ''' </summary>
        Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "") As DataTable
            Return RespostaNfse.Ler(servico, arquivoResposta, numeroRps, "",
                Sub(xml, resposta)
                    For Each e As XmlNode In RespostaNfse.Elementos(xml, "des_erro")
                        ' The error code is read from the des_erro's parent, so cod_erro must sit
                        ' beside the error text.
                        resposta.Erros.Add({RespostaNfse.Campo(e.ParentNode, "cod_erro"), e.InnerText.Trim()})
                    Next
                    For Each n As XmlNode In RespostaNfse.Elementos(xml, "num_nota")
                        Dim nota As XmlNode = n.ParentNode
                        ' The city's num_rps is translated back to the program's RPS through
                        ' RpsDoNumeroPref, with numeroRps as the fallback; the fourth column stays
                        ' empty.
                        resposta.Notas.Add({n.InnerText.Trim(), RespostaNfse.Campo(nota, "cod_verificacao"), RpsDoNumeroPref(RespostaNfse.Campo(nota, "num_rps"), numeroRps), String.Empty,
                                            RespostaNfse.Campo(nota, "dat_emissao"), RespostaNfse.Campo(nota, "link_nota")})
                    Next
                    ' This is computed after the error loop, so a cancellation counts as done only
                    ' when the reply listed no des_erro.
                    resposta.Cancelada = servico = Enumeradores.Servicos.CancelarNfse AndAlso resposta.Erros.Count = 0
                    resposta.Situacao = RespostaNfse.Campo(xml.DocumentElement, "des_situacao")
                End Sub)
        End Function
    End Class
End Namespace
