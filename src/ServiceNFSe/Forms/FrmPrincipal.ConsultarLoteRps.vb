Imports BetterEditBox.Common
Imports Inside.Service.Commons.Model
Imports Inside.Service.Components.IssOnline
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Util
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates

Namespace Forms
    Partial Public Class FrmPrincipal

#Region " Métodos "

#Region " ConsultarLoteRps "

        ''' <summary>
        ''' Queries the status of lot pNumLote / protocol pProtocolo with the company's configured
        ''' provider. It builds the query file, signs it when configured, sends it and shows the
        ''' reply in gridResposta. It returns False when the process is cancelled or fails and True
        ''' once a reply is bound to the grid. numeroRps is read only by SAATRI, INFOGOV, ISANETO
        ''' and BARUERI_WS, and certificado may be Nothing when no signing or client certificate is
        ''' needed.
        ''' </summary>
        Public Function ConsultarLoteRps(pProtocolo As String, pNumLote As String, Optional certificado As X509Certificate2 = Nothing, Optional numeroRps As String = "") As Boolean
            ' Logs entry to this method with its name and an empty message.
            ServiceNFSe.Util.Funcoes.gravarLogErrosProcessos("", System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' nomeArquivo holds just the file name of the query. The signed copy in PATH_Consultas
            ' and the reply in PATH_Respostas reuse that name, so a query and its reply can be
            ' paired by name alone.
            Dim nomeArquivo As String = String.Empty
            ' xmlConsultar holds the path the provider's builder returned, or a path composed here
            ' for EL_ISSONLINE and FISSLEX. If no build case matches the provider, it stays empty,
            ' and the file check after the select cancels the process.
            Dim xmlConsultar As String = String.Empty
            ' This one XmlDocument is used twice. It first loads the built file and is then
            ' reloaded from the signed or stripped text. The file saved to arqConsulta therefore
            ' reflects the second load, not the builder's original bytes.
            Dim xmlDoc As XmlDocument = New XmlDocument()
            ' xmlBody is the query as text with any existing signatures removed. It feeds both the
            ' signing branch and the unsigned branch.
            Dim xmlBody As String = String.Empty
            ' xmlAssinado is the text written to arqConsulta. It holds the signed XML when signing
            ' is configured, and otherwise xmlBody unchanged.
            Dim xmlAssinado As String = String.Empty
            ' arqConsulta is the path handed to the transmit call. Depending on
            ' MunicipiosAjustadosBucket, it is either the builder's own file or a copy under
            ' PATH_Consultas.
            Dim arqConsulta As String = String.Empty
            ' respostaXml is set only after the query file has been confirmed, from PATH_Respostas
            ' plus nomeArquivo.
            Dim respostaXml As String = String.Empty
            ' arquivoGerado starts False and is set only by a transmit case. Any provider other
            ' than EL_ISSONLINE that reaches the check after the transmit select without a
            ' matching case is therefore treated as a failed exchange.
            Dim arquivoGerado As Boolean = False
            Dim ds As New DataSet
            ' If no reply case matches the provider, dt stays this empty table and an empty grid
            ' is shown.
            Dim dt As New DataTable
            ' Only the FISSLEX build case sets this value. It is passed on to FISSLEX's transmit
            ' call and stays Nothing for every other provider.
            Dim dadosFisslex = Nothing
            ' The rest of the method reads these form fields, not the parameters. They keep the
            ' last queried protocol and lot after the call returns, even on failure.
            vPROTOCOLO = pProtocolo
            ' Both form fields are what ConsultarSituacaoLoteRps and ConsultarSituacaoLotePendente
            ' receive below, together with the certificate argument as it was given.
            vNUMEROLOTE = pNumLote

            ' A single Catch at the end handles exceptions from every step: situation queries,
            ' builders, file reading and writing, signing, transmission and reply parsing. It
            ' shows a message box, clears the list selection and returns False, so no step here
            ' needs its own handler.
            Try

                ' For providers that need it, the lot's situation is queried first. A failed
                ' situation query ends the whole consult with False before anything is built.
                If PrestadoraConsultaSituacao(vPrestadora) Then
                    ' The certificate is passed through unchanged, so it may be Nothing here as
                    ' well. The protocol and lot come from the form fields just assigned, not from
                    ' the parameters.
                    If Not ConsultarSituacaoLoteRps(vPROTOCOLO, vNUMEROLOTE, certificado) Then
                        ' This method sets no lbMensagem text before this return. The list
                        ' selection is also left as it was.
                        Return False
                    End If
                End If

                ' For INFISC, a True result from the pending-lot check ends the method with True,
                ' and the full lot query is neither built nor sent.
                If vPrestadora = Enumeradores.Prestadora.INFISC Then
                    ' When this check returns False, INFISC falls through to the build select.
                    ' INFISC has no case there (INFISC_NEW is a separate value), so xmlConsultar
                    ' stays empty and the file check cancels with "Processo Cancelado!".
                    If (ConsultarSituacaoLotePendente(vPROTOCOLO, vNUMEROLOTE, certificado)) Then
                        ' Returning True here skips building, sending and the grid binding at the
                        ' end of the method. The method does not change the grid or message on
                        ' this path.
                        Return True
                    End If
                End If

                ' Each builder writes the query XML and returns its file path. The order of
                ' company, protocol and lot arguments differs between providers, so each call must
                ' follow its own signature.
                Select Case vPrestadora
                    ' AGILI and ABACO take the lot number before the protocol. Swapping the two
                    ' would still compile, because both are strings.
                    Case Enumeradores.Prestadora.AGILI : xmlConsultar = Agili.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    Case Enumeradores.Prestadora.ABACO : xmlConsultar = Abaco.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    ' ABASE, BETHA and LIBRE take the protocol before the lot, the reverse of the
                    ' AGILI and ABACO order just above.
                    Case Enumeradores.Prestadora.ABASE : xmlConsultar = Abase.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.BETHA : xmlConsultar = Betha.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.LIBRE : xmlConsultar = Libre.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.BH_WS : xmlConsultar = BhWs.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    ' CONAM_WS receives a fourth argument, False, that no other builder in this
                    ' select takes.
                    Case Enumeradores.Prestadora.CONAM_WS : xmlConsultar = ConamWs.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO, False)
                    Case Enumeradores.Prestadora.COPLAN
                        ' COPLAN decides its layout with UtilizaLayoutV202 separately in the
                        ' build, transmit and reply steps. The call must give the same answer all
                        ' three times, or a V202 query would be sent or read with the older
                        ' layout.
                        If CoplanV202.UtilizaLayoutV202() Then
                            xmlConsultar = CoplanV202.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                        Else
                            xmlConsultar = Coplan.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                        End If
                    ' COPLAN_V203 builds from the company and protocol only. The lot number is not
                    ' passed to it.
                    Case Enumeradores.Prestadora.COPLAN_V203 : xmlConsultar = CoplanV203.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    Case Enumeradores.Prestadora.DB_SELLER : xmlConsultar = DbSeller.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' DSF and DSF_NEW share one builder, one transmit call and one reply reader.
                    Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW : xmlConsultar = DSF.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    ' EL_ISSONLINE only gets a path here; no file is written in this step. The
                    ' name is built from Val of the lot and of the company, so leading zeros drop.
                    ' For example, lot "0012" and company "05" give "ConsultarLoteRps_L12_D" &
                    ' ddMMyyyy & "_E5.xml", with "_H" before ".xml" outside production.
                    Case Enumeradores.Prestadora.EL_ISSONLINE : xmlConsultar = PATH_Consultas & "ConsultarLoteRps_L" & Val(vNUMEROLOTE).ToString() & "_D" & Format(Date.Now, "ddMMyyyy") & "_E" & Val(vCODEMPRESA).ToString() & If(Not dadosConfigurador.AmbienteProducao, "_H", "") & ".xml"
                    ' FISSLEX keeps the builder's return value in dadosFisslex and hands it to
                    ' Fisslex.TransmitirServicos. The query path comes from RetornaPathPorServico
                    ' instead of from the builder. CInt throws on a non-numeric lot number, and
                    ' the outer Catch turns that into a cancelled consult.
                    Case Enumeradores.Prestadora.FISSLEX : dadosFisslex = Fisslex.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE) : xmlConsultar = ServiceNFSe.Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, CInt(vNUMEROLOTE), 0, 0, vSERIE, vCODEMPRESA, "", False)
                    ' ELOTECH, ELOTECH_WS and RIO_BRANCO build from the company and lot only, with
                    ' no protocol.
                    Case Enumeradores.Prestadora.ELOTECH : xmlConsultar = Elotech.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.ELOTECH_WS : xmlConsultar = ElotechWs.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.CENTI : xmlConsultar = Centi.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.RIO_BRANCO : xmlConsultar = RioBranco.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.EQUIPLANO : xmlConsultar = Equiplano.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    Case Enumeradores.Prestadora.GINFES : xmlConsultar = Ginfes.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS : xmlConsultar = SaoJoseDosPinhais.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.GNOTA : xmlConsultar = Gnota.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.CURITIBA : xmlConsultar = Curitiba.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' GOV_DIGITAL, SEPRORGS, EL and VILAVELHA_WS take lot, protocol and company in
                    ' that order, with the company last.
                    Case Enumeradores.Prestadora.GOV_DIGITAL : xmlConsultar = GovDigital.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.SEPRORGS : xmlConsultar = SeproRgs.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.EL : xmlConsultar = El.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.VILAVELHA_WS : xmlConsultar = VilaVelhaWs.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.ISSNET : xmlConsultar = IssNet.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' ISSONLINE builds from the company and lot only, like the ELOTECH cases.
                    Case Enumeradores.Prestadora.ISSONLINE : xmlConsultar = IssOnline.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.ISSWEB_WS : xmlConsultar = IssWebWs.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    Case Enumeradores.Prestadora.JOAO_PESSOA : xmlConsultar = JoaoPessoa.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    Case Enumeradores.Prestadora.LEXSOM : xmlConsultar = Lexsom.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.METROPOLIS_WEB : xmlConsultar = MetropolisWeb.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.NEA : xmlConsultar = Nea.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    Case Enumeradores.Prestadora.PORTAL_FACIL : xmlConsultar = PortalFacilWs.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.PORTO_ALEGRE : xmlConsultar = PortoAlegre.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.PRONIM_WS : xmlConsultar = PronimWs.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.PUBLICA : xmlConsultar = Publica.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.RECIFE : xmlConsultar = Recife.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.RESENDE : xmlConsultar = Resende.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.RIO_DE_JANEIRO : xmlConsultar = RioDeJaneiro.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' SAATRI queries by RPS rather than by lot, so numeroRps must be filled for
                    ' it. The transmit and reply steps use ConsultarNfsePorRps to match.
                    Case Enumeradores.Prestadora.SAATRI : xmlConsultar = Saatri.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, vSERIE, vNUMEROLOTE)
                    ' SIAPSISTEMAS uses the lot, protocol, company order, like GOV_DIGITAL above.
                    Case Enumeradores.Prestadora.SIAPSISTEMAS : xmlConsultar = SiapSistemas.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.SALVADOR : xmlConsultar = Salvador.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' SAO_PAULO_WS builds its request from the company and lot only; the protocol
                    ' is not passed.
                    Case Enumeradores.Prestadora.SAO_PAULO_WS : xmlConsultar = SaoPauloWs.PedidoConsultaLote(vCODEMPRESA, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.SEMFAZ_ONLINE : xmlConsultar = SemfazOnline.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    Case Enumeradores.Prestadora.SIMPLISS : xmlConsultar = SimplIss.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    ' SPEEDGOV, SUPERNOVA and TECNOS also put the lot first and the company last.
                    Case Enumeradores.Prestadora.SPEEDGOV : xmlConsultar = SpeedGov.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.SUPERNOVA : xmlConsultar = Supernova.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.TECNOS : xmlConsultar = Tecnos.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.THEMA : xmlConsultar = Thema.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' TINUS runs the situation query first and reads the "Situação" value from the
                    ' first row that query bound to the grid. The lot query is built only when
                    ' that text is exactly "Processado com Erro" or "NFS-e Gerada". In any other
                    ' case xmlConsultar stays empty, and the file check below cancels the process
                    ' with "Processo Cancelado!".
                    Case Enumeradores.Prestadora.TINUS
                        ' situacao stays empty unless the situation query succeeds and the grid
                        ' then holds a table with a "Situação" column. An empty value never
                        ' matches the two literals below.
                        Dim situacao As String = String.Empty
                        ' When PrestadoraConsultaSituacao is also True for TINUS, the situation is
                        ' queried twice. Unlike the check at the top, a False result here does not
                        ' return; it leaves xmlConsultar empty, so the file check cancels instead.
                        If ConsultarSituacaoLoteRps(vPROTOCOLO, vNUMEROLOTE, certificado) Then
                            ' The grid is read right after the situation query, before anything
                            ' else rebinds it. Moving other grid updates ahead of this block would
                            ' make it read the wrong table.
                            If gridResposta.DataSource IsNot Nothing Then
                                ' The DataSource is assigned to a DataView variable. The bindings
                                ' at the end of this method use DefaultView, which fits. Any other
                                ' source type fails the conversion and reaches the outer Catch.
                                Dim gridView As DataView = gridResposta.DataSource
                                Dim tabela As DataTable = gridView.Table
                                If tabela IsNot Nothing AndAlso tabela.Columns.Contains("Situação") Then
                                    ' Only the first row is read. If the table has the column but
                                    ' no rows, Rows(0) throws and the outer Catch cancels the
                                    ' consult with its error message.
                                    situacao = tabela.Rows(0)("Situação")
                                End If
                            End If

                            ' These literals must match, character for character, the text the
                            ' situation query writes into the grid. Any other wording, case or
                            ' accent leaves the lot query unbuilt.
                            If situacao = "Processado com Erro" OrElse situacao = "NFS-e Gerada" Then
                                ' This is the only branch that produces a TINUS query file. TINUS
                                ' then transmits and reads its reply like the other providers.
                                xmlConsultar = Tinus.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                            End If
                        End If

                    Case Enumeradores.Prestadora.TIPLAN : xmlConsultar = Tiplan.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.VITORIA_WS : xmlConsultar = VitoriaWs.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO)
                    Case Enumeradores.Prestadora.WEB_GOVERNO : xmlConsultar = WebGoverno.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA : xmlConsultar = ModernizacaoPublica.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.WEBISS_WS : xmlConsultar = WebIssWs.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.SEMUT_WS : xmlConsultar = SemutWs.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' SMARAPD, NFSD and RLZ_INFORMATICA use the lot, protocol, company order.
                    Case Enumeradores.Prestadora.SMARAPD : xmlConsultar = SmaraPd.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.NFSD : xmlConsultar = NFSd.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.RLZ_INFORMATICA : xmlConsultar = RlzInformatica.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.SIAPNET_WS : xmlConsultar = SiapNetWS.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' INFISC_NEW builds from lot, protocol and company in that order, so it does
                    ' not go through the INFISC pending check above.
                    Case Enumeradores.Prestadora.INFISC_NEW : xmlConsultar = InfiscNew.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.DIGIFRED : xmlConsultar = Digifred.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.IIBRASIL : xmlConsultar = IIBrasil.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' SIGCORP_ABRASF and ETHERIUMTECH also take the lot first and the company
                    ' last.
                    Case Enumeradores.Prestadora.SIGCORP_ABRASF : xmlConsultar = SigCorpAbrasf.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.ETHERIUMTECH : xmlConsultar = Etheriumtech.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    ' MGA and ACESSOR_PUBLICO build from the lot and company only, with the lot
                    ' first and no protocol.
                    Case Enumeradores.Prestadora.MGA : xmlConsultar = Mga.ConsultarLoteRps(vNUMEROLOTE, vCODEMPRESA)
                    Case Enumeradores.Prestadora.ACESSOR_PUBLICO : xmlConsultar = AcessorPublico.ConsultarLoteRps(vNUMEROLOTE, vCODEMPRESA)
                    ' ISSINTEL_WS takes protocol, lot and company, an order no other builder here
                    ' uses.
                    Case Enumeradores.Prestadora.ISSINTEL_WS : xmlConsultar = IssIntelWs.ConsultarLoteRps(vPROTOCOLO, vNUMEROLOTE, vCODEMPRESA)
                    ' INFOGOV, FINTEL and JANELA_UNICA build from the protocol alone, with no
                    ' company or lot.
                    Case Enumeradores.Prestadora.INFOGOV : xmlConsultar = Infogov.ConsultarLoteRps(vPROTOCOLO)
                    ' ERECEITA passes vSERIE in the third position, DSF_ABRASF passes it fourth
                    ' and MEMORY passes it second. Each call follows its own signature, so the
                    ' series cannot be moved between them.
                    Case Enumeradores.Prestadora.ERECEITA : xmlConsultar = EReceita.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vSERIE, vPROTOCOLO)
                    Case Enumeradores.Prestadora.DSF_ABRASF : xmlConsultar = DsfAbrasf.ConsultarLoteRps(vCODEMPRESA, vNUMEROLOTE, vPROTOCOLO, vSERIE)
                    Case Enumeradores.Prestadora.FINTEL : xmlConsultar = Fintel.ConsultarLoteRps(vPROTOCOLO)
                    Case Enumeradores.Prestadora.MEMORY : xmlConsultar = Memory.ConsultarLoteRps(vCODEMPRESA, vSERIE, vNUMEROLOTE, vPROTOCOLO)
                    Case Enumeradores.Prestadora.EISSNFE : xmlConsultar = EIssNfe.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.JANELA_UNICA : xmlConsultar = JanelaUnica.ConsultarLoteRps(vPROTOCOLO)
                    ' ISANETO, SIMPLISS_ABRASF, PORTAL_TRIBUTARIO, SINTESE, SIL_TECNOLOGIA_V204,
                    ' FISCO, EL_NFSE, TCHE_INFORMATICA and BARUERI_WS build from the company and
                    ' protocol only.
                    Case Enumeradores.Prestadora.ISANETO : xmlConsultar = Isaneto.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    Case Enumeradores.Prestadora.SIMPLISS_ABRASF : xmlConsultar = SimplissAbrasf.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO : xmlConsultar = PortalTributario.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    Case Enumeradores.Prestadora.SINTESE : xmlConsultar = Sintese.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204 : xmlConsultar = SilTecnologiaV204.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    Case Enumeradores.Prestadora.FISCO : xmlConsultar = Fisco.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    ' SIL_TECNOLOGIA and GESTAO_ISS also pass the lot number, unlike the
                    ' company-and-protocol builders around them.
                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA : xmlConsultar = SilTecnologia.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    Case Enumeradores.Prestadora.EL_NFSE : xmlConsultar = ElNfse.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    Case Enumeradores.Prestadora.GESTAO_ISS : xmlConsultar = GestaoIss.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vNUMEROLOTE)
                    ' UDIGITAL uses the lot, protocol, company order.
                    Case Enumeradores.Prestadora.UDIGITAL : xmlConsultar = Udigital.ConsultarLoteRps(vNUMEROLOTE, vPROTOCOLO, vCODEMPRESA)
                    Case Enumeradores.Prestadora.TCHE_INFORMATICA : xmlConsultar = TcheInformatica.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    Case Enumeradores.Prestadora.BARUERI_WS : xmlConsultar = BarueriWs.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO)
                    Case Enumeradores.Prestadora.GISSONLINE : xmlConsultar = GissOnline.ConsultarLoteRps(vCODEMPRESA, vPROTOCOLO, vCODEMPRESA)
                End Select

                ' An empty path or a missing file means the builder produced nothing, so the
                ' process is cancelled. File.Exists("") is False. EL_ISSONLINE is exempt because
                ' its path is only a name at this point.
                If Not File.Exists(xmlConsultar) AndAlso vPrestadora <> Enumeradores.Prestadora.EL_ISSONLINE Then
                    ' This message is shown both for an empty path and for a path whose file is
                    ' missing, so the user cannot tell the two cases apart.
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Color.Red
                    lbMensagem.Refresh()
                    ' The selection in listaDados is cleared on this path, on the unsigned-XML
                    ' path and in the Catch. The certificate failure, transmit failure and
                    ' EL_ISSONLINE failure paths leave it as it was.
                    listaDados.SelectedItems.Clear()
                    ' Returning here means nothing is written to PATH_Consultas and nothing is
                    ' sent.
                    Return False
                End If

                ' GetFileName keeps only the text after the last directory separator. For example,
                ' "dir\X.xml" gives "X.xml".
                nomeArquivo = Path.GetFileName(xmlConsultar)

                ' When MunicipiosAjustadosBucket is true, the file the builder wrote is signed and
                ' sent in place. Otherwise the signed copy goes to PATH_Consultas under the same
                ' file name, and the builder's file is only read. Either way, nomeArquivo ties the
                ' query to its reply.
                If MunicipiosAjustadosBucket() Then
                    ' In this mode, signing overwrites the builder's own file, and the transmit
                    ' step sends that same path.
                    arqConsulta = xmlConsultar
                Else
                    ' For example, a built file named X.xml becomes PATH_Consultas & "X.xml". If
                    ' the builder already wrote into PATH_Consultas, the two paths are the same
                    ' and the file is overwritten in place.
                    arqConsulta = PATH_Consultas & nomeArquivo
                End If

                ' The reply is expected in PATH_Respostas under the same name as the query file,
                ' so the transmit step must save it there. For example, query "X.xml" gives reply
                ' PATH_Respostas & "X.xml". GINFES, RECIFE, SAO_PAULO_WS and GISSONLINE read
                ' PATHTEMP_Resposta instead.
                respostaXml = PATH_Respostas & nomeArquivo

                If Not String.IsNullOrWhiteSpace(xmlConsultar) Then

                    ' The signing and re-save step is skipped for EL_ISSONLINE, and whenever
                    ' IssNet.UltilizaEnvioSincrono is true, whatever the provider. The exception
                    ' is a company whose city is exactly "PRAIA GRANDE" (case-sensitive match),
                    ' which always takes this step. When the step is skipped, nothing is written
                    ' to arqConsulta here, and the transmit step sends that path as it stands.
                    If (vPrestadora <> Enumeradores.Prestadora.EL_ISSONLINE AndAlso Not IssNet.UltilizaEnvioSincrono) OrElse
                           {"PRAIA GRANDE"}.Contains(dadosEmpresa.Cidade) Then
                        ' Load parses the whole built file. Malformed XML from a builder throws
                        ' here and ends in the outer Catch.
                        xmlDoc.Load(xmlConsultar)

                        ' Both the signing path and the unsigned path below start from this body
                        ' with RemoverAssinaturas applied, never from the raw file text.
                        xmlBody = Assinatura.RemoverAssinaturas(xmlDoc.OuterXml)

                        'assina o XML. Todos os XMLs devem ser assinados antes de serem enviados
                        'para o webservice.
                        If vUsaCertificado AndAlso vAssinarXmlConsulta Then
                            ' When the certificate check fails, the method returns False here
                            ' without setting lbMensagem.
                            If Not VerificarCertificado(certificado, btnTransmitir) Then
                                Return False
                            End If

                            ' AssinarXML receives the stripped body, the certificate that
                            ' VerificarCertificado just accepted, and an empty third argument.
                            xmlAssinado = Assinatura.AssinarXML(xmlBody, certificado, "")

                            ' This is only a substring test. Any output that contains "Signature"
                            ' anywhere passes.
                            If Not xmlAssinado.Contains("Signature") Then
                                ' This message differs from the plain cancel text, so the user can
                                ' tell a signing failure from a missing query file.
                                lbMensagem.Text = "XML sem Assinar. Processo Cancelado!"
                                lbMensagem.ForeColor = Color.Red
                                lbMensagem.Refresh()
                                listaDados.SelectedItems.Clear()
                                Return False
                            End If
                        Else
                            ' With no signing configured, the stripped body is saved unchanged. A
                            ' certificate may still be passed to the transmit call.
                            xmlAssinado = xmlBody
                        End If

                        'Carrega o XML Assinado para o objeto XmlDocument
                        xmlDoc.LoadXml(xmlAssinado)

                        ' The inner Try only rethrows. Throw with no operand keeps the original
                        ' exception and stack trace, so a write failure reaches the outer Catch
                        ' unchanged.
                        Try
                            ''Salva o documento assinado em um arquivo
                            Using writer As New StreamWriter(arqConsulta, False, New System.Text.UTF8Encoding(False))
                                ' UTF8Encoding(False) writes no byte order mark. The False passed
                                ' to StreamWriter truncates any existing file at arqConsulta
                                ' instead of appending to it.
                                xmlDoc.Save(writer)
                            End Using

                        Catch
                            Throw
                        End Try
                    End If
                Else
                    Return False
                End If

                ' The lot number appears here exactly as given, leading zeros included, unlike the
                ' EL_ISSONLINE file name, which goes through Val.
                lbMensagem.Text = "Aguarde, consultando o lote " & vNUMEROLOTE & "..."
                ' Red is used for this waiting text as well as for errors. Only the EL_ISSONLINE
                ' success path below turns the label blue.
                lbMensagem.ForeColor = Color.Red
                ' The transmit and reply steps run on the UI thread, so the form is repainted here
                ' to show this message before the blocking call.
                Me.Refresh()

                ' Each transmit call returns whether the exchange succeeded and is expected to
                ' leave the reply under respostaXml or PATHTEMP_Resposta. The service value must
                ' match the one the query was built for, which is ConsultarNfsePorRps for SAATRI.
                Select Case vPrestadora
                    ' AGILI, ELOTECH, SAATRI and MEMORY transmit without any certificate argument.
                    ' The other cases pass certificado, which may be Nothing.
                    Case Enumeradores.Prestadora.AGILI : arquivoGerado = Agili.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta)
                    Case Enumeradores.Prestadora.ABACO : arquivoGerado = Abaco.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ABASE : arquivoGerado = Abase.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    ' BETHA, LIBRE, GOV_DIGITAL, SEPRORGS, EL, VILAVELHA_WS, SIAPSISTEMAS,
                    ' SPEEDGOV, SUPERNOVA, TECNOS, TINUS, SEMUT_WS, SMARAPD, NFSD,
                    ' RLZ_INFORMATICA, INFISC_NEW and IIBRASIL pass an extra True. Each provider's
                    ' TransmitirServicos signature decides whether it takes this argument.
                    Case Enumeradores.Prestadora.BETHA : arquivoGerado = Betha.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.LIBRE : arquivoGerado = Libre.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.BH_WS : arquivoGerado = BhWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    ' CONAM_WS passes 0 as its fourth argument, matching the numeric zeros its
                    ' reader takes below.
                    Case Enumeradores.Prestadora.CONAM_WS : arquivoGerado = ConamWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, 0)
                    Case Enumeradores.Prestadora.COPLAN
                        ' This repeats the UtilizaLayoutV202 test made at the build step, so the
                        ' file is sent to the client that matches the layout it was built in.
                        If CoplanV202.UtilizaLayoutV202() Then
                            arquivoGerado = CoplanV202.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                        Else
                            arquivoGerado = Coplan.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                        End If
                    Case Enumeradores.Prestadora.COPLAN_V203 : arquivoGerado = CoplanV203.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.DB_SELLER : arquivoGerado = DbSeller.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW : arquivoGerado = DSF.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ELOTECH : arquivoGerado = Elotech.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta)
                    Case Enumeradores.Prestadora.ELOTECH_WS : arquivoGerado = ElotechWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.CENTI : arquivoGerado = Centi.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.RIO_BRANCO : arquivoGerado = RioBranco.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.EQUIPLANO : arquivoGerado = Equiplano.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    ' dadosFisslex was set by the FISSLEX build case. That case always runs before
                    ' this one on the same call, because vPrestadora does not change.
                    Case Enumeradores.Prestadora.FISSLEX : arquivoGerado = Fisslex.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, dadosFisslex)
                    Case Enumeradores.Prestadora.GINFES : arquivoGerado = Ginfes.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS : arquivoGerado = SaoJoseDosPinhais.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.GNOTA : arquivoGerado = Gnota.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.GOV_DIGITAL : arquivoGerado = GovDigital.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.SEPRORGS : arquivoGerado = SeproRgs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.EL : arquivoGerado = El.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.VILAVELHA_WS : arquivoGerado = VilaVelhaWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.PORTAL_FACIL : arquivoGerado = PortalFacilWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.CURITIBA : arquivoGerado = Curitiba.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ISSNET : arquivoGerado = IssNet.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ISSONLINE : arquivoGerado = IssOnline.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ISSWEB_WS : arquivoGerado = IssWebWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.JOAO_PESSOA : arquivoGerado = JoaoPessoa.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.LEXSOM : arquivoGerado = Lexsom.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.METROPOLIS_WEB : arquivoGerado = MetropolisWeb.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.NEA : arquivoGerado = Nea.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.PORTO_ALEGRE : arquivoGerado = PortoAlegre.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.PRONIM_WS : arquivoGerado = PronimWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.PUBLICA
                        arquivoGerado = Publica.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.RECIFE : arquivoGerado = Recife.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.RESENDE : arquivoGerado = Resende.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.RIO_DE_JANEIRO : arquivoGerado = RioDeJaneiro.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    ' SAATRI transmits as ConsultarNfsePorRps and without a certificate, so
                    ' certificado is not used for it at this step.
                    Case Enumeradores.Prestadora.SAATRI : arquivoGerado = Saatri.TransmitirServicos(Enumeradores.Servicos.ConsultarNfsePorRps, arqConsulta)
                    Case Enumeradores.Prestadora.SIAPSISTEMAS : arquivoGerado = SiapSistemas.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.SALVADOR : arquivoGerado = Salvador.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.SAO_PAULO_WS : arquivoGerado = SaoPauloWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.SEMFAZ_ONLINE : arquivoGerado = SemfazOnline.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.SIMPLISS : arquivoGerado = SimplIss.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.SPEEDGOV : arquivoGerado = SpeedGov.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.SUPERNOVA : arquivoGerado = Supernova.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.TECNOS : arquivoGerado = Tecnos.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.THEMA : arquivoGerado = Thema.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.TINUS : arquivoGerado = Tinus.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.TIPLAN : arquivoGerado = Tiplan.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.VITORIA_WS : arquivoGerado = VitoriaWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.WEB_GOVERNO : arquivoGerado = WebGoverno.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA : arquivoGerado = ModernizacaoPublica.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.WEBISS_WS : arquivoGerado = WebIssWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.SEMUT_WS : arquivoGerado = SemutWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.SMARAPD : arquivoGerado = SmaraPd.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.NFSD : arquivoGerado = NFSd.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.RLZ_INFORMATICA : arquivoGerado = RlzInformatica.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.SIAPNET_WS : arquivoGerado = SiapNetWS.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.INFISC_NEW : arquivoGerado = InfiscNew.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.DIGIFRED : arquivoGerado = Digifred.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.IIBRASIL : arquivoGerado = IIBrasil.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, True)
                    Case Enumeradores.Prestadora.SIGCORP_ABRASF : arquivoGerado = SigCorpAbrasf.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ETHERIUMTECH : arquivoGerado = Etheriumtech.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.MGA : arquivoGerado = Mga.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ACESSOR_PUBLICO : arquivoGerado = AcessorPublico.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ISSINTEL_WS : arquivoGerado = IssIntelWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.INFOGOV : arquivoGerado = Infogov.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ERECEITA : arquivoGerado = EReceita.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    ' DSF_ABRASF calls TransmitirServico, in the singular, rather than
                    ' TransmitirServicos like the other providers.
                    Case Enumeradores.Prestadora.DSF_ABRASF : arquivoGerado = DsfAbrasf.TransmitirServico(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.FINTEL : arquivoGerado = Fintel.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.MEMORY : arquivoGerado = Memory.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta)
                    Case Enumeradores.Prestadora.EISSNFE : arquivoGerado = EIssNfe.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.JANELA_UNICA : arquivoGerado = JanelaUnica.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.ISANETO : arquivoGerado = Isaneto.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.SIMPLISS_ABRASF : arquivoGerado = SimplissAbrasf.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO : arquivoGerado = PortalTributario.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.SINTESE : arquivoGerado = Sintese.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204 : arquivoGerado = SilTecnologiaV204.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.FISCO : arquivoGerado = Fisco.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    ' SIL_TECNOLOGIA takes three extra string arguments, all empty for this query.
                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA : arquivoGerado = SilTecnologia.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado, "", "", "")
                    Case Enumeradores.Prestadora.EL_NFSE : arquivoGerado = ElNfse.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.UDIGITAL : arquivoGerado = Udigital.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.TCHE_INFORMATICA : arquivoGerado = TcheInformatica.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.BARUERI_WS : arquivoGerado = BarueriWs.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    Case Enumeradores.Prestadora.GISSONLINE : arquivoGerado = GissOnline.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                    ' Only one Case can match any given enum value, so the order of the Case lines
                    ' in this select makes no difference.
                    Case Enumeradores.Prestadora.GESTAO_ISS : arquivoGerado = GestaoIss.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, certificado)
                End Select

                ' arquivoGerado is never set for EL_ISSONLINE, so it is excluded from this check.
                ' It would otherwise always fail here.
                If vPrestadora <> Enumeradores.Prestadora.EL_ISSONLINE Then
                    ' A False result from a transmit call, or a provider with no transmit case,
                    ' stops here before any reply file is read. A reply file left over from an
                    ' earlier consult is therefore not parsed on this path.
                    If Not arquivoGerado Then
                        lbMensagem.Text = "Não foi possível consultar o lote. Processo Cancelado!"
                        lbMensagem.ForeColor = Color.Red
                        ' Only the message changes on this path. The grid keeps whatever it showed
                        ' before the consult.
                        Me.Refresh()
                        Return False
                    Else
                        ' Me.Refresh repaints the form so this text is visible while the blocking
                        ' reply reader runs on the UI thread.
                        lbMensagem.Text = "Aguarde, processando resposta da prefeitura..."
                        lbMensagem.ForeColor = Color.Red
                        Me.Refresh()
                    End If
                End If

                ' Each reader turns its reply file into the DataTable shown in the grid. The extra
                ' arguments are left blank or zero for a lot query.
                Select Case vPrestadora
                    ' Most readers take the service, the reply path and three blank strings. The
                    ' comments below point out where a reader's argument shape differs.
                    Case Enumeradores.Prestadora.ABACO : dt = Abaco.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.ABASE : dt = Abase.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.AGILI : dt = Agili.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.BETHA : dt = Betha.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.LIBRE : dt = Libre.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.BH_WS : dt = BhWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' CONAM_WS passes one blank string followed by two zeros.
                    Case Enumeradores.Prestadora.CONAM_WS : dt = ConamWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, 0)
                    Case Enumeradores.Prestadora.COPLAN
                        If CoplanV202.UtilizaLayoutV202() Then
                            dt = CoplanV202.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                        Else
                            dt = Coplan.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                        End If
                    Case Enumeradores.Prestadora.COPLAN_V203 : dt = CoplanV203.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.DB_SELLER : dt = DbSeller.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' DSF and DSF_NEW pass 0 in the fourth position, between blank strings.
                    Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW : dt = DSF.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, "")
                    ' EL_ISSONLINE sends and reads in this single call, because it has no case in
                    ' the transmit select above. It uses the path named at the EL_ISSONLINE build
                    ' case and passes no certificate. Its result is judged only by the DataTable
                    ' it returns.
                    Case Enumeradores.Prestadora.EL_ISSONLINE : dt = ElIssOnline.TransmitirServicos(Enumeradores.Servicos.ConsultarLoteRps, arqConsulta, Nothing, "")
                    Case Enumeradores.Prestadora.ELOTECH : dt = Elotech.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.ELOTECH_WS : dt = ElotechWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.CENTI : dt = Centi.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.RIO_BRANCO : dt = RioBranco.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' EQUIPLANO takes only two blank arguments after the reply path.
                    Case Enumeradores.Prestadora.EQUIPLANO : dt = Equiplano.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "")
                    Case Enumeradores.Prestadora.FISSLEX
                        ' For these cities ProcessarRespostas1 is called, which takes the service
                        ' as its numeric code. The comparison is an exact,
                        ' case-sensitive match on dadosEmpresa.Cidade, so the stored city name
                        ' must be upper case without accents.
                        If dadosEmpresa.Cidade = "SINOP" _
                            OrElse dadosEmpresa.Cidade = "VILHENA" _
                            OrElse dadosEmpresa.Cidade = "SAPEZAL" _
                            OrElse dadosEmpresa.Cidade = "LUCAS DO RIO VERDE" _
                            OrElse dadosEmpresa.Cidade = "MOGI MIRIM" _
                            OrElse dadosEmpresa.Cidade.Equals("GRAJAU") Then
                            ' ProcessarRespostas1 takes three blank arguments, while the plain
                            ' ProcessarRespostas in the Else branch takes only one. The two are
                            ' not interchangeable.
                            dt = Fisslex.ProcessarRespostas1(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                        Else
                            dt = Fisslex.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "")
                        End If

                    ' GINFES reads PATHTEMP_Resposta and takes four blank arguments, one more than
                    ' most readers.
                    Case Enumeradores.Prestadora.GINFES : dt = Ginfes.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, PATHTEMP_Resposta, "", "", "", "")
                    ' SAO_JOSE_DOS_PINHAIS and SEMFAZ_ONLINE take only the service and the reply
                    ' path.
                    Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS : dt = SaoJoseDosPinhais.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml)
                    Case Enumeradores.Prestadora.GNOTA : dt = Gnota.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.GOV_DIGITAL : dt = GovDigital.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SEPRORGS : dt = SeproRgs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.EL : dt = El.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.VILAVELHA_WS : dt = VilaVelhaWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.PORTAL_FACIL : dt = PortalFacilWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.CURITIBA : dt = Curitiba.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' ISSNET passes two zeros and no blank string.
                    Case Enumeradores.Prestadora.ISSNET : dt = IssNet.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, 0, 0)
                    Case Enumeradores.Prestadora.ISSONLINE : dt = IssOnline.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, 0)
                    Case Enumeradores.Prestadora.ISSWEB_WS : dt = IssWebWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.JOAO_PESSOA : dt = JoaoPessoa.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, 0)
                    Case Enumeradores.Prestadora.LEXSOM : dt = Lexsom.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, 0)
                    ' METROPOLIS_WEB and TIPLAN pass a numeric 0 followed by the string "0" in
                    ' their last two positions.
                    Case Enumeradores.Prestadora.METROPOLIS_WEB : dt = MetropolisWeb.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, "0")
                    Case Enumeradores.Prestadora.NEA : dt = Nea.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "")
                    ' PORTO_ALEGRE places the numeric 0 between two blank strings.
                    Case Enumeradores.Prestadora.PORTO_ALEGRE : dt = PortoAlegre.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, "")
                    Case Enumeradores.Prestadora.PRONIM_WS : dt = PronimWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.PUBLICA : dt = Publica.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.RECIFE : dt = Recife.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, PATHTEMP_Resposta, "", "", "")
                    Case Enumeradores.Prestadora.RESENDE : dt = Resende.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.RIO_DE_JANEIRO : dt = RioDeJaneiro.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SAATRI : dt = Saatri.ProcessarRespostas(Enumeradores.Servicos.ConsultarNfsePorRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SIAPSISTEMAS : dt = SiapSistemas.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SALVADOR : dt = Salvador.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, 0)
                    Case Enumeradores.Prestadora.SAO_PAULO_WS : dt = SaoPauloWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, PATHTEMP_Resposta, "", 0, 0)
                    Case Enumeradores.Prestadora.SEMFAZ_ONLINE : dt = SemfazOnline.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml)
                    Case Enumeradores.Prestadora.SIMPLISS : dt = SimplIss.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, 0)
                    Case Enumeradores.Prestadora.SPEEDGOV : dt = SpeedGov.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SUPERNOVA : dt = Supernova.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' TECNOS passes vSERIE as its fourth argument, so the reader sees the series
                    ' set on the form.
                    Case Enumeradores.Prestadora.TECNOS : dt = Tecnos.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, String.Empty, vSERIE, "")
                    Case Enumeradores.Prestadora.THEMA : dt = Thema.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.TINUS : dt = Tinus.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.TIPLAN : dt = Tiplan.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", 0, "0")
                    Case Enumeradores.Prestadora.VITORIA_WS : dt = VitoriaWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.WEB_GOVERNO : dt = WebGoverno.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA : dt = ModernizacaoPublica.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.WEBISS_WS : dt = WebIssWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SEMUT_WS : dt = SemutWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SMARAPD : dt = SmaraPd.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' RLZ_INFORMATICA takes five blank arguments after the reply path.
                    Case Enumeradores.Prestadora.RLZ_INFORMATICA : dt = RlzInformatica.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "", "", "")
                    Case Enumeradores.Prestadora.NFSD : dt = NFSd.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SIAPNET_WS : dt = SiapNetWS.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.INFISC_NEW : dt = InfiscNew.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.DIGIFRED : dt = Digifred.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.IIBRASIL : dt = IIBrasil.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' SIGCORP_ABRASF and ETHERIUMTECH call ProcessarResposta, in the singular, as
                    ' do several providers further down.
                    Case Enumeradores.Prestadora.SIGCORP_ABRASF : dt = SigCorpAbrasf.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.ETHERIUMTECH : dt = Etheriumtech.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.MGA : dt = Mga.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "")
                    Case Enumeradores.Prestadora.ACESSOR_PUBLICO : dt = AcessorPublico.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "")
                    Case Enumeradores.Prestadora.ISSINTEL_WS : dt = IssIntelWs.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' INFOGOV builds its query from the protocol alone but passes numeroRps to
                    ' this reader. For INFOGOV, the RPS number affects only how the reply is read.
                    Case Enumeradores.Prestadora.INFOGOV : dt = Infogov.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, numeroRps, "")
                    ' ERECEITA is the only reader in this select that receives vNUMEROLOTE.
                    Case Enumeradores.Prestadora.ERECEITA : dt = EReceita.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, vNUMEROLOTE, "", "")
                    Case Enumeradores.Prestadora.DSF_ABRASF : dt = DsfAbrasf.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.FINTEL : dt = Fintel.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.MEMORY : dt = Memory.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.EISSNFE : dt = EIssNfe.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.JANELA_UNICA : dt = JanelaUnica.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' ISANETO also passes numeroRps to its reader, so an empty default here
                    ' reaches the reader as an empty string.
                    Case Enumeradores.Prestadora.ISANETO : dt = Isaneto.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, numeroRps, "", "")
                    Case Enumeradores.Prestadora.SIMPLISS_ABRASF : dt = SimplissAbrasf.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO : dt = PortalTributario.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SINTESE : dt = Sintese.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204 : dt = SilTecnologiaV204.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.FISCO : dt = Fisco.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA : dt = SilTecnologia.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "", "")
                    Case Enumeradores.Prestadora.EL_NFSE : dt = ElNfse.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    Case Enumeradores.Prestadora.UDIGITAL : dt = Udigital.ProcessarResposta(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                    ' TCHE_INFORMATICA and SIL_TECNOLOGIA take four blank arguments after the
                    ' reply path.
                    Case Enumeradores.Prestadora.TCHE_INFORMATICA : dt = TcheInformatica.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "", "")
                    ' BARUERI_WS passes numeroRps and vSERIE instead of blanks.
                    Case Enumeradores.Prestadora.BARUERI_WS : dt = BarueriWs.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, numeroRps, vSERIE)
                    Case Enumeradores.Prestadora.GISSONLINE : dt = GissOnline.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, PATHTEMP_Resposta, "", "", "", "")
                    Case Enumeradores.Prestadora.GESTAO_ISS : dt = GestaoIss.ProcessarRespostas(Enumeradores.Servicos.ConsultarLoteRps, respostaXml, "", "", "")
                End Select

                ' For EL_ISSONLINE, a Nothing or empty table fails with a message. A table that
                ' has a "Mensagem" column is shown in the grid with "Processo Concluído!", but the
                ' method still returns False, so callers treat it as not successful.
                If vPrestadora = Enumeradores.Prestadora.EL_ISSONLINE Then

                    ' A Nothing result leaves the grid unchanged and shows the lot number in the
                    ' failure text. Reading dt.Rows without this check would throw.
                    If dt Is Nothing Then
                        lbMensagem.Text = "Problemas ao consultar o lote " & vNUMEROLOTE & "!"
                        lbMensagem.ForeColor = Color.Red
                        Me.Refresh()
                        Return False
                    End If

                    ' With at least one row the table is shown, and the columns then decide the
                    ' result. For example, a one-row table without a "Mensagem" column leaves this
                    ' block and reaches Return True at the end.
                    If dt.Rows.Count > 0 Then

                        ' DefaultView is bound rather than the table itself. The TINUS branch
                        ' above depends on DataSource being a DataView when it reads the grid.
                        gridResposta.DataSource = dt.DefaultView
                        Me.Refresh()

                        lbMensagem.Text = "Processo Concluído!"
                        lbMensagem.ForeColor = Color.Blue
                        Me.Refresh()

                        ' The table stays bound and the message stays "Processo Concluído!" even
                        ' though this returns False.
                        If dt.Columns.Contains("Mensagem") Then Return False

                    Else

                        ' A table that has columns but zero rows gets the same text as a Nothing
                        ' result.
                        lbMensagem.Text = "Problemas ao consultar o lote " & vNUMEROLOTE & "!"
                        lbMensagem.ForeColor = Color.Red
                        Me.Refresh()

                        Return False
                    End If
                Else
                    ' Every other provider binds whatever table came back and returns True,
                    ' whatever the reply says. Success here only means a reply was sent, received
                    ' and parsed.
                    gridResposta.DataSource = dt.DefaultView
                    ' If a reader returns Nothing, dt.DefaultView throws, and the outer Catch
                    ' shows the error and returns False instead of binding.
                    Me.Refresh()
                End If
            Catch ex As Exception
                ' Nothing earlier in this method changes the cursor. This line resets whatever the
                ' caller may have set.
                Me.Cursor = Cursors.Default
                ' The method name is passed as a literal, so the dialog names ConsultarLoteRps
                ' whichever step threw.
                MsgBox(ServiceNFSe.Util.Funcoes.GetExceptionInfo(ex, "ConsultarLoteRps"), MsgBoxStyle.Critical, "Erro")
                lbMensagem.Text = "Ocorreu um erro ao consultar o lote. Processo Cancelado!"
                lbMensagem.ForeColor = Color.Red
                listaDados.SelectedItems.Clear()
                Me.Refresh()

                Return False
            End Try

            ' This line is reached by every provider except EL_ISSONLINE once the grid is bound,
            ' and by EL_ISSONLINE only when its table has rows and no "Mensagem" column. The
            ' INFISC pending check near the top is the other way this method returns True.
            Return True

        End Function

#End Region

#End Region

    End Class
End Namespace
