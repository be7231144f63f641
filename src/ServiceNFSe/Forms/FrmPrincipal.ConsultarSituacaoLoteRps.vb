' Queries a municipal NFS-e web service for the processing status of an RPS batch that was sent
' earlier, using whichever provider the form-level vPrestadora selects. The function runs three
' provider switches in a fixed order. The first builds the request XML file and returns its path,
' the second transmits that file, and the third parses the reply file into a DataTable. Between
' the first two, the request has its signatures removed, is optionally signed again, and is saved
' to the consultation path. The parsed reply is then bound to gridResposta. Progress and failures
' appear in lbMensagem, and the Boolean result tells the caller whether the status was read with
' no reported error.
Imports System.IO
Imports System.Xml
Imports BetterEditBox
Imports Inside.Integradocs
Imports Inside.Service.Arquivos
Imports Inside.Service.Arquivos.Persistencia.JSon
Imports MessagingToolkit.QRCode
Imports MessagingToolkit.QRCode.Codec
Imports Newtonsoft.Json
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form


#Region "Consulta Situação Lote RPS"

    ''' <summary>
    ''' Expects vPrestadora, vCODEMPRESA, vUsaCertificado, vAssinarXmlConsulta and the PATH_ folders
    ''' to be set beforehand. Returns True only when the request file exists, transmission succeeds
    ''' and the reply passes the provider checks at the end. Every other path shows a red message in
    ''' lbMensagem and returns False. Exceptions are caught here, so callers see False rather than
    ''' an exception.
    ''' </summary>
    Public Function ConsultarSituacaoLoteRps(pProtocolo As String, ByVal NumLote As String, Optional certificado As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing) As Boolean

        ' Records entry into this method, with its name obtained through reflection rather than
        ' typed as a literal.
        gravarLogErrosProcessos("", System.Reflection.MethodBase.GetCurrentMethod.Name)

        Dim NomeArqRetorno As String = ""
        Dim ArquivoResposta As String = ""
        Dim doc As New XmlDocument
        Dim XmlTratado As String = ""
        Dim XmlAssinado As String = ""
        Dim arqConsulta As String = ""
        Dim arqResposta As String = ""
        Dim EnviadoLoteSucesso As Boolean = False
        Dim dsResposta As New DataSet
        Dim dtResposta As New DataTable
        Dim objDados As Object = Nothing

        ' The arguments are copied into form-level fields because most provider calls below read
        ' vNUMEROLOTE and vPROTOCOLO instead of the parameters. Those fields keep these values
        ' after the function returns.
        vPROTOCOLO = pProtocolo
        vNUMEROLOTE = NumLote

        ' CONAM_WS, SIMPLISS and EL_ISSONLINE never trigger a certificate lookup. For them, and
        ' whenever vUsaCertificado is False, certificado stays whatever the caller passed,
        ' possibly Nothing, and is passed on to signing and transmission in that state.
        If vPrestadora <> Enumeradores.Prestadora.CONAM_WS And vPrestadora <> Enumeradores.Prestadora.SIMPLISS And vPrestadora <> Enumeradores.Prestadora.EL_ISSONLINE Then
            If vUsaCertificado Then
                If certificado Is Nothing Then
                    certificado = Certificados.RetornarCertificado()
                End If
            End If
        End If

        Try
            ' Phase one builds the request file and returns its path. The order of the lote and
            ' protocol arguments differs between providers: Abaco takes lote then protocol, while
            ' PronimWs takes protocol then lote. Each call must keep its own order. A provider
            ' with no Case here leaves ArquivoResposta empty, and the existence check below then
            ' returns False.
            Select Case vPrestadora
                Case Enumeradores.Prestadora.ABACO
                    ArquivoResposta = Abaco.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.BETHA
                    ArquivoResposta = Betha.ConsultarSituacaoLoteRps(vCODEMPRESA, pProtocolo, NumLote, False)
                Case Enumeradores.Prestadora.BH_WS
                    ArquivoResposta = BhWs.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.CONAM_WS
                    ArquivoResposta = ConamWs.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO, True)
                Case Enumeradores.Prestadora.DB_SELLER
                    ArquivoResposta = DbSeller.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.EQUIPLANO
                    ArquivoResposta = Equiplano.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.EL_ISSONLINE
                    ' For EL_ISSONLINE only a path is composed; no file is written here. Val drops
                    ' leading zeros, so NumLote "0012", protocol "987" and company "05" give
                    ' ConsultarSituacaoLote12_P987_E5.xml, or
                    ' ConsultarSituacaoLote12_P987_E5_H.xml outside production.
                    ArquivoResposta = PATH_Consultas & "ConsultarSituacaoLote" & Val(NumLote).ToString() & "_P" & pProtocolo & "_E" & Val(vCODEMPRESA).ToString & If(Not dadosConfigurador.AmbienteProducao, "_H.xml", ".xml")
                Case Enumeradores.Prestadora.FISSLEX
                    ' Fisslex returns a data object instead of a path. That object is kept in
                    ' objDados for the transmit phase, and the request path is derived separately.
                    ' CInt fails on a non-numeric batch number, and that error lands in the Catch
                    ' below.
                    objDados = Fisslex.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE, False)
                    ArquivoResposta = RetornaPathPorServico(Enumeradores.Servicos.ConsultarSituacao, False, CInt(vNUMEROLOTE), 0, 0, vSERIE, vCODEMPRESA, "", False)
                Case Enumeradores.Prestadora.GINFES
                    ArquivoResposta = Ginfes.ConsultarSituacaoLoteRps(vCODEMPRESA, pProtocolo, NumLote, False)
                Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                    ArquivoResposta = SaoJoseDosPinhais.ConsultarSituacaoLoteRps(vCODEMPRESA, pProtocolo, NumLote, False)
                Case Enumeradores.Prestadora.GNOTA
                    ArquivoResposta = gnota.ConsultarSituacaoLoteRps(vCODEMPRESA, pProtocolo, NumLote, False)
                Case Enumeradores.Prestadora.INFISC
                    ArquivoResposta = Infisc.PedidoStatusLote(vNUMEROLOTE, vCODEMPRESA)
                Case Enumeradores.Prestadora.ISSNET
                    ArquivoResposta = issnet.ConsultarSituacaoLoteRps(vCODEMPRESA, pProtocolo, NumLote, False)
                Case Enumeradores.Prestadora.CURITIBA
                    ArquivoResposta = curitiba.ConsultarSituacaoLoteRps(vCODEMPRESA, pProtocolo, NumLote, False)
                Case Enumeradores.Prestadora.LEXSOM
                    ArquivoResposta = lexsom.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.METROPOLIS_WEB
                    ArquivoResposta = MetropolisWeb.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.PORTO_ALEGRE
                    ArquivoResposta = PortoAlegre.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.PRONIM_WS
                    ArquivoResposta = PronimWs.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                Case Enumeradores.Prestadora.PUBLICA
                    ArquivoResposta = Publica.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                Case Enumeradores.Prestadora.RECIFE
                    ArquivoResposta = Recife.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                Case Enumeradores.Prestadora.RESENDE
                    ArquivoResposta = Resende.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                    ArquivoResposta = RioDeJaneiro.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                Case Enumeradores.Prestadora.SALVADOR
                    ArquivoResposta = Salvador.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.SIMPLISS
                    ArquivoResposta = SimplIss.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.SPEEDGOV
                    ArquivoResposta = SpeedGov.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.THEMA
                    ArquivoResposta = Thema.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                Case Enumeradores.Prestadora.TINUS
                    ArquivoResposta = Tinus.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE, False)
                Case Enumeradores.Prestadora.TIPLAN
                    ArquivoResposta = Tiplan.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.WEBISS_WS
                    ArquivoResposta = WebIssWs.ConsultarSituacaoLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                Case Enumeradores.Prestadora.SEMUT_WS
                    ArquivoResposta = SemutWs.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                Case Enumeradores.Prestadora.BARUERI_WS
                    ArquivoResposta = BarueriWs.ConsultarSituacaoLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE, False)
            End Select

            ' A missing request file cancels the run before anything is sent. EL_ISSONLINE is
            ' exempt because its path above is only a name and no file exists yet.
            If File.Exists(ArquivoResposta) = False And vPrestadora <> Enumeradores.Prestadora.EL_ISSONLINE Then
                lbMensagem.Text = "Processo Cancelado!"
                lbMensagem.ForeColor = Color.Red
                lbMensagem.Refresh()
                Return False
            End If

            NomeArqRetorno = Path.GetFileName(ArquivoResposta)
            ' Normally the request is saved under PATH_Consultas with the same file name. When
            ' MunicipiosAjustadosBucket() is True, the original file is overwritten in place
            ' instead. The reply is always expected under PATH_Respostas with that same name, and
            ' phase three reads it from there.
            arqConsulta = If(MunicipiosAjustadosBucket(), ArquivoResposta, PATH_Consultas & NomeArqRetorno)
            arqResposta = PATH_Respostas & NomeArqRetorno

            ' An empty path means no request was produced, so the function returns False without
            ' transmitting.
            If Not String.IsNullOrWhiteSpace(ArquivoResposta) Then
                If vPrestadora <> Enumeradores.Prestadora.EL_ISSONLINE Then
                    ' Existing signatures are removed before optional re-signing, so the saved
                    ' request never carries a stale or duplicated signature.
                    doc.Load(ArquivoResposta)
                    XmlTratado = Assinatura.RemoverAssinaturas(doc.OuterXml)
                    ' When vAssinarXmlConsulta is False, the request is saved unsigned, with only
                    ' the signatures removed.
                    If vAssinarXmlConsulta Then
                        XmlAssinado = Assinatura.Assinar(XmlTratado, certificado, vPrestadora, "", 0)
                    Else
                        XmlAssinado = XmlTratado
                    End If
                    doc.LoadXml(XmlAssinado)
                    ' A failed write is passed on to the outer handler, and nothing is sent.
                    Try
                        ' UTF8Encoding(False) writes no byte-order mark, and append=False replaces
                        ' any earlier file with the same name.
                        Using sw As TextWriter = New StreamWriter(arqConsulta, False, New System.Text.UTF8Encoding(False))
                            doc.Save(sw)
                        End Using
                    Catch
                        Throw
                    End Try
                End If
            Else
                Return False
            End If

            ' Phase two sends the saved request. Each provider reads arqConsulta and is expected
            ' to leave its reply where phase three looks for it. EL_ISSONLINE has no Case here
            ' because it transmits and parses in one call in phase three.
            Select Case vPrestadora
                Case Enumeradores.Prestadora.ABACO
                    EnviadoLoteSucesso = Abaco.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.BETHA
                    EnviadoLoteSucesso = Betha.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado, True)

                Case Enumeradores.Prestadora.BH_WS
                    EnviadoLoteSucesso = BhWs.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.CONAM_WS
                    EnviadoLoteSucesso = ConamWs.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado, 0)

                Case Enumeradores.Prestadora.DB_SELLER
                    EnviadoLoteSucesso = DbSeller.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.EQUIPLANO
                    EnviadoLoteSucesso = Equiplano.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.FISSLEX
                    ' Fisslex receives the object built in phase one, so both of its calls must
                    ' stay in the same run.
                    EnviadoLoteSucesso = Fisslex.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado, objDados)

                Case Enumeradores.Prestadora.GINFES
                    EnviadoLoteSucesso = Ginfes.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                    EnviadoLoteSucesso = SaoJoseDosPinhais.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.GNOTA
                    EnviadoLoteSucesso = gnota.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.INFISC
                    EnviadoLoteSucesso = Infisc.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.ISSNET
                    EnviadoLoteSucesso = issnet.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.CURITIBA
                    EnviadoLoteSucesso = curitiba.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.LEXSOM
                    EnviadoLoteSucesso = lexsom.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.METROPOLIS_WEB
                    EnviadoLoteSucesso = MetropolisWeb.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.PORTO_ALEGRE
                    EnviadoLoteSucesso = PortoAlegre.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.PRONIM_WS
                    EnviadoLoteSucesso = PronimWs.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.PUBLICA
                    EnviadoLoteSucesso = Publica.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.RECIFE
                    EnviadoLoteSucesso = Recife.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.RESENDE
                    EnviadoLoteSucesso = Resende.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                    EnviadoLoteSucesso = RioDeJaneiro.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.SALVADOR
                    EnviadoLoteSucesso = Salvador.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.SIMPLISS
                    EnviadoLoteSucesso = SimplIss.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.SPEEDGOV
                    EnviadoLoteSucesso = SpeedGov.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado, True)

                Case Enumeradores.Prestadora.THEMA
                    EnviadoLoteSucesso = Thema.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.TINUS
                    EnviadoLoteSucesso = Tinus.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado, True)

                Case Enumeradores.Prestadora.TIPLAN
                    EnviadoLoteSucesso = Tiplan.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.WEBISS_WS
                    EnviadoLoteSucesso = WebIssWs.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

                Case Enumeradores.Prestadora.SEMUT_WS
                    EnviadoLoteSucesso = SemutWs.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado, True)

                Case Enumeradores.Prestadora.BARUERI_WS
                    EnviadoLoteSucesso = BarueriWs.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, certificado)

            End Select

            ' Any provider without a transmit Case leaves EnviadoLoteSucesso False and stops here.
            ' EL_ISSONLINE is excluded because it has not been sent yet.
            If Not EnviadoLoteSucesso And vPrestadora <> Enumeradores.Prestadora.EL_ISSONLINE Then
                lbMensagem.Text = "Não foi possível consultar a situação do lote. Processo Cancelado!"
                lbMensagem.ForeColor = Color.Red
                Refresh()
                Return False
            End If

            ' Phase three turns the reply into a DataTable. The trailing empty-string and zero
            ' arguments differ by provider and are kept as each signature requires.
            Select Case vPrestadora
                Case Enumeradores.Prestadora.ABACO
                    dtResposta = Abaco.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.BETHA
                    dtResposta = Betha.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.BH_WS
                    dtResposta = BhWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.CONAM_WS
                    dtResposta = ConamWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", 0, 0)

                Case Enumeradores.Prestadora.DB_SELLER
                    dtResposta = DbSeller.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.EQUIPLANO
                    dtResposta = Equiplano.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "")

                Case Enumeradores.Prestadora.EL_ISSONLINE
                    ' EL_ISSONLINE sends the request with no certificate and returns the parsed
                    ' table in the same call. It uses the path composed in phase one, which was
                    ' never written to disk here.
                    dtResposta = ElIssOnline.TransmitirServicos(Enumeradores.Servicos.ConsultarSituacao, arqConsulta, Nothing, "")

                Case Enumeradores.Prestadora.FISSLEX
                    ' Equals is a case-sensitive ordinal comparison, so a city stored as "Sinop"
                    ' falls to the generic Fisslex parser rather than ProcessarRespostas1.
                    If dadosEmpresa.Cidade.Equals("SINOP") OrElse dadosEmpresa.Cidade.Equals("VILHENA") OrElse dadosEmpresa.Cidade.Equals("SAPEZAL") OrElse dadosEmpresa.Cidade.Equals("LUCAS DO RIO VERDE") OrElse dadosEmpresa.Cidade.Equals("MOGI MIRIM") Then
                        dtResposta = Fisslex.ProcessarRespostas1(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")
                    Else
                        dtResposta = Fisslex.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "")
                    End If

                Case Enumeradores.Prestadora.GINFES
                    ' Ginfes, and Recife below, parse PATHTEMP_Resposta instead of arqResposta.
                    ' Their transmit step must therefore have filled that shared location for this
                    ' batch.
                    dtResposta = Ginfes.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, PATHTEMP_Resposta, "", "", "", "")

                Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                    dtResposta = SaoJoseDosPinhais.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta)

                Case Enumeradores.Prestadora.GNOTA
                    dtResposta = gnota.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.INFISC
                    dtResposta = Infisc.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", 0, 0)

                Case Enumeradores.Prestadora.ISSNET
                    dtResposta = issnet.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, 0, 0)

                Case Enumeradores.Prestadora.CURITIBA
                    dtResposta = curitiba.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.LEXSOM
                    dtResposta = lexsom.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", 0, 0)

                Case Enumeradores.Prestadora.METROPOLIS_WEB
                    dtResposta = MetropolisWeb.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", 0, "0")

                Case Enumeradores.Prestadora.PORTO_ALEGRE
                    dtResposta = PortoAlegre.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", 0, "")

                Case Enumeradores.Prestadora.PRONIM_WS
                    dtResposta = PronimWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.PUBLICA
                    dtResposta = Publica.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.RECIFE
                    dtResposta = Recife.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, PATHTEMP_Resposta, "", "", "")

                Case Enumeradores.Prestadora.RESENDE
                    dtResposta = Resende.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                    dtResposta = RioDeJaneiro.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.SALVADOR
                    dtResposta = Salvador.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", 0, 0)

                Case Enumeradores.Prestadora.SIMPLISS
                    dtResposta = SimplIss.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", 0, 0)

                Case Enumeradores.Prestadora.SPEEDGOV
                    dtResposta = SpeedGov.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.THEMA
                    dtResposta = Thema.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.TINUS
                    dtResposta = Tinus.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.TIPLAN
                    dtResposta = Tiplan.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", 0, "0")

                Case Enumeradores.Prestadora.WEBISS_WS
                    dtResposta = WebIssWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.SEMUT_WS
                    dtResposta = SemutWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "", "")

                Case Enumeradores.Prestadora.BARUERI_WS
                    dtResposta = BarueriWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarSituacao, arqResposta, "", "")

            End Select

            ' The reply checks differ by provider. EL_ISSONLINE fails on a missing or empty table,
            ' and ABACO fails when its reply file contains a MensagemRetorno element. INFISC fails
            ' on rows in error. The remaining providers only display the table.
            If vPrestadora = Enumeradores.Prestadora.EL_ISSONLINE OrElse vPrestadora = Enumeradores.Prestadora.ABACO Then
                If dtResposta Is Nothing AndAlso vPrestadora = Enumeradores.Prestadora.EL_ISSONLINE Then
                    lbMensagem.Text = "Problemas ao consultar a situação do lote " & vNUMEROLOTE & ""
                    lbMensagem.ForeColor = Color.Red
                    Refresh()
                    Return False
                ElseIf dtResposta.Rows.Count <= 0 AndAlso vPrestadora = Enumeradores.Prestadora.EL_ISSONLINE OrElse (vPrestadora = Enumeradores.Prestadora.ABACO AndAlso IO.File.ReadAllText(arqResposta).Contains("MensagemRetorno")) Then
                    lbMensagem.Text = "Problemas ao consultar a situação do lote " & vNUMEROLOTE & "!"
                    lbMensagem.ForeColor = Color.Red
                    ' The table is bound even on failure, so the user can read the returned
                    ' messages in the grid.
                    gridResposta.DataSource = dtResposta.DefaultView
                    Refresh()
                    Return False
                Else
                    gridResposta.DataSource = dtResposta.DefaultView
                    Refresh()
                End If
            Else
                If vPrestadora = Enumeradores.Prestadora.INFISC Then
                    gridResposta.DataSource = dtResposta.DefaultView
                    Refresh()

                    ' The filter matches the exact text in the Situacao column. One matching row
                    ' is enough to cancel, and the grid stays bound so the failing notes remain
                    ' visible.
                    Dim rows() As DataRow = dtResposta.Select("Situacao ='Processado com Erro'")

                    If rows.Length > 0 Then
                        lbMensagem.Text = "Existem notas processados com erro verifique. Processo Cancelado!"
                        lbMensagem.ForeColor = Color.Red
                        Refresh()
                        Return False
                    End If
                Else
                    gridResposta.DataSource = dtResposta.DefaultView
                    Refresh()
                End If
            End If

        Catch ex As Exception
            ' Any exception from the three phases, file I/O or signing ends here. The details are
            ' shown in a dialog, and the function returns False instead of rethrowing.
            MsgBox(GetExceptionInfo(ex, "ConsultarSituacaoLoteRps"), MsgBoxStyle.Critical, "Erro")
            lbMensagem.Text = "Ocorreu um erro ao consultar a situação do lote. Processo Cancelado!"
            lbMensagem.ForeColor = Color.Red
            Refresh()
            Return False
        End Try

        ' Reached only when no phase returned early, meaning the status was retrieved and shown
        ' with no reported errors.
        Return True

    End Function


#End Region

End Class
End Namespace
