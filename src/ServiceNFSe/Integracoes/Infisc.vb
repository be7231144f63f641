Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Infisc's web service. The lot is InfiscXml's envioLote (the file-only provider writes the
    ''' same); the status, lot and cancellation requests are Infisc's pedido* documents, sent in
    ''' the xml parameter of the service's operations.
    ''' </summary>
    Public Class Infisc
        Inherits InfiscXml

        ''' <summary>Writes an Infisc request: root (versao 1.0), the company's CNPJ, then campos.</summary>
        Private Shared Function Gerar(servico As Enumeradores.Servicos, raiz As String, numeroLote As String, notaI As String, extra As String, campos As String(,)) As String
            ' The series is the global vSERIE for every Infisc request.
            Return RespostaNfse.GerarRequisicao(servico, numeroLote, notaI, vSERIE, extra,
                Sub(writer)
                    writer.WriteStartElement(raiz)
                    writer.WriteAttributeString("versao", "1.0")
                    writer.WriteElementString("CNPJ", dadosEmpresa.CNPJ)
                    RespostaNfse.EscreverCampos(writer, campos)
                    writer.WriteEndElement()
                End Sub)
        End Function

        Public Shared Function PedidoStatusLote(numeroLote As String, codEmpresa As Integer) As String
            ' cLote is filled from the global vPROTOCOLO rather than from numeroLote, so the lot's
            ' protocol must be stored there before the status request is built; numeroLote only
            ' reaches GerarRequisicao.
            Return Gerar(Enumeradores.Servicos.ConsultarSituacao, "pedidoStatusLote", numeroLote, 0, "", {{"cLote", vPROTOCOLO}})
        End Function

        Public Shared Function PedidoLoteNfSe(codEmpresa As Integer, dataInicial As String, dataFinal As String, notaInicial As String, notaFinal As String, serie As String) As String
            ' Asks for notes by number range and issue-date range under the ConsultarNfsePorRps
            ' service, with notaInicial also as the request's note value; the series element is
            ' fixed at S.
            Return Gerar(Enumeradores.Servicos.ConsultarNfsePorRps, "pedidoLoteNFSe", vNUMEROLOTE, notaInicial, "",
                         {{"notaInicial", notaInicial}, {"notaFinal", notaFinal}, {"emissaoInicial", dataInicial}, {"emissaoFinal", dataFinal}, {"serieNotaFiscal", "S"}})
        End Function

        Public Shared Function PedCancelaNfSe(codEmpresa As Integer, numeroNfse As String, cpfCnpjPrestador As String, motivoCancelamento As String) As String
            ' The NFS-e number is sent as the access key chvAcessoNFS-e and as the extra value;
            ' lot and note are zero.
            Return Gerar(Enumeradores.Servicos.CancelarNfse, "pedCancelaNFSe", 0, 0, numeroNfse, {{"chvAcessoNFS-e", numeroNfse}, {"motivo", motivoCancelamento}})
        End Function

        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean
            ' The situation query, the query by RPS and the cancellation each have their own
            ' operation; any other service goes to enviarLoteNotas. Unlike Governa, no SOAP action
            ' is passed.
            Dim operacao As String = If(servico = Enumeradores.Servicos.ConsultarSituacao, "obterCriticaLote",
                                     If(servico = Enumeradores.Servicos.ConsultarNfsePorRps, "obterLoteNotaEletronica",
                                     If(servico = Enumeradores.Servicos.CancelarNfse, "cancelarNotaEletronica", "enviarLoteNotas")))
            Return RespostaNfse.EnviarSoap(servico, pathArquivoAssinado, certificado, operacao, "http://ws.pc.gif.com.br/", "xml")
        End Function

        ''' <summary>
        ''' Reads confirmaLote / resPedidoStatusLote / resPedidoLoteNFSe / resCancelaNFSe: sit 100
        ''' (or 217 for a cancellation) is success; otherwise the mot texts are the errors. The
        ''' NFS-e come as NFS-e elements; a received lot gives its cLote.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return RespostaNfse.Ler(servico, arquivoResposta, numeroRps, numeroNfse,
                Sub(xml, resposta)
                    Dim sit As String = RespostaNfse.Campo(xml.DocumentElement, "sit")
                    ' Codes 100 and 217 both count as success for every service here. Any other
                    ' sit turns each mot text into an error whose code is that sit, so sit X with
                    ' two mot elements gives two errors coded X.
                    If sit <> "100" AndAlso sit <> "217" Then
                        For Each m As XmlNode In RespostaNfse.Elementos(xml, "mot")
                            resposta.Erros.Add({sit, m.InnerText.Trim()})
                        Next
                    End If
                    For Each n As XmlNode In RespostaNfse.Elementos(xml, "NFS-e")
                        Dim numero As String = RespostaNfse.Campo(n, "nNFS-e")
                        ' The verification column is looked up under chvAcessoNFS-e and cNFS-e.
                        ' When nRPS is empty, the NFS-e number fills the RPS column; the fourth
                        ' and last columns stay empty.
                        resposta.Notas.Add({numero, RespostaNfse.Campo(n, "chvAcessoNFS-e", "cNFS-e"), If(String.IsNullOrEmpty(RespostaNfse.Campo(n, "nRPS")), numero, RespostaNfse.Campo(n, "nRPS")), String.Empty, RespostaNfse.Campo(n, "dEmi"), String.Empty})
                    Next
                    ' This is set after the errors are collected, so a cancellation is confirmed
                    ' when sit was 100 or 217, or when no mot element came.
                    resposta.Cancelada = servico = Enumeradores.Servicos.CancelarNfse AndAlso resposta.Erros.Count = 0
                    ' A received lot's protocol is its cLote; the situation is looked up under
                    ' sitLote and sit on the root.
                    resposta.Protocolo = RespostaNfse.Campo(xml.DocumentElement, "cLote")
                    resposta.Situacao = RespostaNfse.Campo(xml.DocumentElement, "sitLote", "sit")
                End Sub)
        End Function
    End Class
End Namespace
