Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' DSF's web service (LoteRpsService). The lot is DsfXml's ReqEnvioLoteRPS (DSF_NEW builds
    ''' DsfNew's); the queries and the cancellation are DSF requests of the same namespaces, sent
    ''' as the mensagemXml of the service's operations, and the Ret* replies are read here.
    ''' </summary>
    Public Class Dsf
        Inherits DsfXml

        ''' <summary>
        ''' Namespace of every request root Gerar writes. Only the root carries it, under prefix
        ''' ns1; Cabecalho, Lote and their children are written with no prefix.
        ''' </summary>
        Private Const NamespaceLote As String = "http://localhost:8080/WsNFe2/lote"

        Public Shared Function RetornaCnpjRemetente() As String
            ' Uses the settings' CnpjRemetenteDsf when it has text, and the company's CNPJ
            ' otherwise. Gerar writes this value as CPFCNPJRemetente in every header.
            Return If(String.IsNullOrWhiteSpace(dadosConfigurador.CnpjRemetenteDsf), dadosEmpresa.CNPJ, dadosConfigurador.CnpjRemetenteDsf)
        End Function

        ''' <summary>The ISS rate in percent with four decimals, e.g. 0.05 gives "5.0000".</summary>
        Public Shared Function ObtemAliquotaAtividade(nota As NotaDados) As String
            ' AliquotaISS is a fraction, so 0.025 gives "2.5000". The invariant culture keeps the
            ' dot as the separator on any machine locale.
            Return (nota.AliquotaISS * 100).ToString("F4", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The INSS retention note of RFB Normative Instruction 971/2009, where the company shows it.</summary>
        Public Shared Function RetornaInstrucaoNormativaRFBInss(itemListaServico As String) As String
            ' Returns an empty string when the settings turn the note off.
            If Not dadosConfigurador.ExibeInstrucaoNormativaRFBInss Then Return String.Empty
            Return $"Serviço {itemListaServico} sujeito à retenção de 11% para a Previdência Social conforme Instrução Normativa RFB nº 971/2009."
        End Function

        ''' <summary>Writes a DSF request: its root, the Cabecalho (CodCidade, CPFCNPJRemetente, then campos) and an optional Lote.</summary>
        Private Shared Function Gerar(servico As Enumeradores.Servicos, raiz As String, numeroLote As String, notaI As String, serie As String, extra As String,
                                      campos As String(,), Optional lote As Action(Of XmlWriter) = Nothing) As String
            ' GerarRequisicao gets the values that name the request file (service, lot, RPS,
            ' series, extra) and this callback that writes its body. Its result is the request's
            ' path, which ConsultarSequencialRps checks for empty text.
            Return RespostaNfse.GerarRequisicao(servico, numeroLote, notaI, serie, extra,
                Sub(writer)
                    writer.WriteStartElement("ns1", raiz, NamespaceLote)
                    writer.WriteStartElement("Cabecalho")
                    ' CodCidade and CPFCNPJRemetente always come first, then the operation's own
                    ' campos, then Versao 1, so every header keeps that order.
                    RespostaNfse.EscreverCampos(writer, {{"CodCidade", dadosEmpresa.CodigoSiafi}, {"CPFCNPJRemetente", RetornaCnpjRemetente()}})
                    RespostaNfse.EscreverCampos(writer, campos)
                    writer.WriteElementString("Versao", "1")
                    writer.WriteEndElement()
                    If lote IsNot Nothing Then
                        writer.WriteStartElement("Lote")
                        ' The Lote Id is "lote:" plus the lot number, so lot 15 gives "lote:15".
                        ' The callback then writes the lot's content inside it.
                        writer.WriteAttributeString("Id", "lote:" & numeroLote)
                        lote(writer)
                        writer.WriteEndElement()
                    End If
                    writer.WriteEndElement()
                End Sub)
        End Function

        Public Shared Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            ' The protocol is written as NumeroLote. The numeroLote argument only goes to
            ' GerarRequisicao, because no Lote element is written here.
            Return Gerar(Enumeradores.Servicos.ConsultarLoteRps, "ReqConsultaLote", numeroLote, 0, vSERIE, "", {{"NumeroLote", protocolo}})
        End Function

        Public Shared Function ConsultarNfsePorRps(numeroRps As String, codigoVerificacao As String, numeroLote As String, serie As String) As String
            ' The header carries transacao true. The lot identifies the RPS as "rps:" plus its
            ' number and always asks for SeriePrestacao 99, whatever serie is passed; serie only
            ' reaches GerarRequisicao.
            Return Gerar(Enumeradores.Servicos.ConsultarNfsePorRps, "ReqConsultaNFSeRPS", numeroLote, numeroRps, serie, "", {{"transacao", "true"}},
                         Sub(w)
                             w.WriteStartElement("RPSConsulta")
                             w.WriteStartElement("RPS")
                             w.WriteAttributeString("Id", "rps:" & numeroRps)
                             w.WriteElementString("InscricaoMunicipalPrestador", dadosEmpresa.IM)
                             w.WriteElementString("NumeroRPS", numeroRps)
                             w.WriteElementString("SeriePrestacao", "99")
                             w.WriteEndElement()
                             w.WriteEndElement()
                         End Sub)
        End Function

        Public Shared Function ConsultarNfse(dataInicial As String, dataFinal As String, numeroNfse As String) As String
            ' Both dates go through CDate, so they must parse in the current culture, and are
            ' rewritten as yyyy-MM-dd. A non-numeric or empty numeroNfse gives NotaInicial "1",
            ' while "120" stays "120".
            Return Gerar(Enumeradores.Servicos.ConsultarNfse, "ReqConsultaNotas", vNUMEROLOTE, 0, vSERIE, numeroNfse,
                         {{"InscricaoMunicipalPrestador", dadosEmpresa.IM}, {"dtInicio", Format(CDate(dataInicial), "yyyy-MM-dd")},
                          {"dtFim", Format(CDate(dataFinal), "yyyy-MM-dd")}, {"NotaInicial", If(IsNumeric(numeroNfse), numeroNfse, "1")}})
        End Function

        Public Shared Function CancelarNfse(numeroNfse As String, cnpjPrestador As String, motivoCancelamento As String) As String
            ' Lot 0, RPS 0 and an empty series; the NFS-e number goes in extra to name the file.
            ' The Nota Id is "nota:" plus the number, so 120 gives "nota:120".
            Return Gerar(Enumeradores.Servicos.CancelarNfse, "ReqCancelamentoNFSe", 0, 0, String.Empty, numeroNfse, {{"transacao", "true"}},
                         Sub(w)
                             w.WriteStartElement("Nota")
                             w.WriteAttributeString("Id", "nota:" & numeroNfse)
                             w.WriteElementString("InscricaoMunicipalPrestador", dadosEmpresa.IM)
                             w.WriteElementString("NumeroNota", numeroNfse)
                             w.WriteElementString("MotivoCancelamento", motivoCancelamento)
                             w.WriteEndElement()
                         End Sub)
        End Function

        ''' <summary>"Consultar Sequencial RPS": the last RPS number the city has for the series the lot sends (SeriePrestacao 99), as a table.</summary>
        Public Shared Function ConsultarSequencialRps() As DataTable
            ' The header asks for the company's IM and series 99, with no Lote element.
            Dim path As String = Gerar(Enumeradores.Servicos.ConsultarSequencialRps, "ReqConsultaSequencialRps", vNUMEROLOTE, 0, vSERIE, "",
                                       {{"InscricaoMunicipalPrestador", dadosEmpresa.IM}, {"SeriePrestacao", "99"}})
            ' AndAlso short-circuits, so an empty path is never transmitted and Registros receives
            ' False for it.
            Return RespostaNfse.Registros(path, path <> "" AndAlso TransmitirServicos(Enumeradores.Servicos.ConsultarSequencialRps, path))
        End Function

        Private Shared Function NomeOperacao(servico As Enumeradores.Servicos) As String
            ' Maps the service to the SOAP operation name. Any service not listed, EnviarLoteRps
            ' included, falls to "enviar".
            Select Case servico
                Case Enumeradores.Servicos.EnviarLoteRpsSincrono : Return "enviarSincrono"
                Case Enumeradores.Servicos.ConsultarLoteRps : Return "consultarLote"
                Case Enumeradores.Servicos.ConsultarNfsePorRps : Return "consultarNFSeRps"
                Case Enumeradores.Servicos.ConsultarNfse : Return "consultarNota"
                Case Enumeradores.Servicos.CancelarNfse : Return "cancelar"
                Case Enumeradores.Servicos.ConsultarSequencialRps : Return "consultarSequencialRps"
                Case Else : Return "enviar"
            End Select
        End Function

        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, Optional certificado As X509Certificate2 = Nothing) As Boolean
            ' Sends the request as the mensagemXml parameter of the operation NomeOperacao picks,
            ' in the dsfnet namespace. The certificate passes through as given, and may be
            ' Nothing.
            Return RespostaNfse.EnviarSoap(servico, pathArquivoAssinado, certificado, NomeOperacao(servico), "http://proces.wsnfe2.dsfnet.com.br", "mensagemXml")
        End Function

        ''' <summary>
        ''' Reads a Ret* reply: Erro (Codigo, Descricao) and Alerta, the NFS-e of ChaveNFSeRPS or
        ''' ConsultaNFSe/Nota (RPS of the lot's series: DsfXml sends every RPS as series "NF"),
        ''' NotasCanceladas, or the Cabecalho's NumeroLote of a lot received.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return RespostaNfse.Ler(servico, arquivoResposta, numeroRps, numeroNfse,
                Sub(xml, resposta)
                    ' Each Erro becomes a pair of its Codigo and its Descricao.
                    For Each e As XmlNode In RespostaNfse.Elementos(xml, "Erro")
                        resposta.Erros.Add({RespostaNfse.Campo(e, "Codigo"), RespostaNfse.Campo(e, "Descricao")})
                    Next
                    ' ChaveNFSeRPS, ConsultaNFSe and Nota elements are joined in that order, so
                    ' one loop reads notes from any of those replies. The series is always vSERIE
                    ' and the link is always empty.
                    For Each n As XmlNode In RespostaNfse.Elementos(xml, "ChaveNFSeRPS").Cast(Of XmlNode).Concat(RespostaNfse.Elementos(xml, "ConsultaNFSe").Cast(Of XmlNode)).Concat(RespostaNfse.Elementos(xml, "Nota").Cast(Of XmlNode))
                        resposta.Notas.Add({RespostaNfse.Campo(n, "NumeroNFe", "NumeroNota"), RespostaNfse.Campo(n, "CodigoVerificacao"), RespostaNfse.Campo(n, "NumeroRPS"),
                                            vSERIE, RespostaNfse.Campo(n, "DataEmissaoNFe", "DataEmissaoRPS"), String.Empty})
                    Next
                    ' The note counts as cancelled only when a NotasCanceladas element exists and
                    ' the root's Sucesso reads exactly "true"; either one alone leaves Cancelada
                    ' False.
                    resposta.Cancelada = RespostaNfse.Elementos(xml, "NotasCanceladas").Count > 0 AndAlso RespostaNfse.Campo(xml.DocumentElement, "Sucesso") = "true"
                    ' Only the asynchronous send takes the header's NumeroLote as the protocol,
                    ' which ConsultarLoteRps later writes back as NumeroLote.
                    If servico = Enumeradores.Servicos.EnviarLoteRps Then resposta.Protocolo = RespostaNfse.Campo(xml.DocumentElement, "NumeroLote")
                    resposta.Situacao = RespostaNfse.Campo(xml.DocumentElement, "SituacaoLoteRPS", "Sucesso")
                End Sub)
        End Function
    End Class
End Namespace
