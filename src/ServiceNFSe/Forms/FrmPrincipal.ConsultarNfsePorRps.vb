Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox
Imports System.Xml
Imports Newtonsoft.Json
Imports ServiceNFSe.Classes
Imports ServiceNFSe.Classes.NotaFiscal
Imports ServiceNFSe.Classes.LoteRps
Imports ServiceNFSe.Enumeradores
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits Form

    ''' <summary>
    ''' This queries which NFS-e the city issued for an RPS. Each provider has three steps in turn:
    ''' build the request file, send it, and read the response into a DataTable shown in
    ''' gridResposta. The result is True only when every step runs to the end, and False on any
    ''' cancel, refusal or exception. dataEmissao is used only by GEFISCO_WS, documentoTomador only
    ''' by GEMMAP, and certificado only by signing and the senders.
    ''' </summary>
    Public Function ConsultarNfsePorRps(ByVal numeroRps As String, ByVal numeroLote As String, ByVal serie As String, Optional certificado As X509Certificate2 = Nothing, Optional dataEmissao As String = "", Optional documentoTomador As String = "") As Boolean

        ' The method name is logged on entry, before any checks, so every attempt appears in the
        ' process log even when it is refused.
        Util.Funcoes.gravarLogErrosProcessos(String.Empty, MethodBase.GetCurrentMethod.Name)

        ' Holds whatever the provider's builder returns, normally the full path of the request
        ' file it wrote. It stays empty when no builder Case runs or a Case refuses the query, and
        ' every later path in this method is derived from it.
        Dim arquivoRetorno As String = String.Empty
        ' Receives the request text after RemoverAssinaturas. It is the input to AssinarXML and,
        ' on the unsigned branch, becomes the final text unchanged.
        Dim xmlConsulta As String = String.Empty
        ' Holds the final request text, either the signed output of AssinarXML or a copy of
        ' xmlConsulta. It is reloaded into xmldoc before the save.
        Dim xmlt As String = String.Empty
        ' This is the path handed to every sender in the second Select. For providers whose
        ' request is not rewritten, it must already point at an existing request file.
        Dim caminhoArquivoEnviar As String = String.Empty
        ' Only the file-name part of arquivoRetorno, with no folder, so the same name can be
        ' joined to PATH_Consultas for the request and to PATH_Respostas for the response.
        Dim arquivoRequest As String = String.Empty
        ' This is the response path given to most readers. GINFES, SAO_PAULO_WS, RECIFE and
        ' GISSONLINE read Util.PATHTEMP_Resposta instead, and EL_ISSONLINE receives its table
        ' straight from its sender.
        Dim caminhoArquivoRetornoNome As String = String.Empty
        Dim xmlRetorno As String = String.Empty
        ' data starts as an empty DataTable rather than Nothing, and each reader Case overwrites
        ' it with the table that reader returns.
        Dim data As New DataTable
        ' Stays empty for EL_ISSONLINE, GEFISCO_WS and GIAP, whose request is not rewritten. For
        ' every other provider it first holds the parsed request and is then written to
        ' caminhoArquivoEnviar.
        Dim xmldoc As New XmlDocument()
        ' A Boolean starts as False, so it becomes True only when a sender Case runs and reports
        ' success.
        Dim mensagem As Boolean

        ' DataInicio and DataFim stay empty when no row is selected, so E_NOTAFISCAL_WS then
        ' receives empty strings for both dates. numeroDocumento and serieRPS likewise stay empty
        ' and reach their readers as empty strings.
        Dim CodigoCidade As String = 0, DataInicio As String = String.Empty, DataFim As String = String.Empty, tpDocumento As String = String.Empty,
        numeroDocumento As String = String.Empty, inscricaoMunicipal As String = String.Empty, numeroNFS As String = String.Empty, cnpjPrestador As String = String.Empty, serieRPS As String = String.Empty
        Dim cnpjCpfTomador As String = String.Empty, numeroDoc As String = String.Empty, chaveAcessoNf As String = String.Empty
        ' This is set and used only on the FISSLEX route.
        Dim objLoteCidades As Object = Nothing
        Dim tpConsulta As String = String.Empty
        Dim protocoloLote As String = String.Empty


        ' When a row of listaDados is selected, its columns fill the extra values some providers
        ' need. numeroRps is replaced by column 1, serieRPS comes from column 6 and chaveAcessoNf
        ' from column 12. With nothing selected these stay empty and numeroRps keeps the caller's
        ' value.
        If listaDados.SelectedItems.Count > 0 Then
            ' Column 5 is written to the form-level vNUMEROLOTE. The Try below overwrites it with
            ' numeroLote before any builder runs, so the builders never see the column 5 value.
            vNUMEROLOTE = listaDados.SelectedItems(0).SubItems(5).Text
            ' If the text from column 10 is 11 characters long after LimpaCaracteres, it gets the
            ' prefix "Cpf"; any other length gets "Cnpj". For example, "12345678901" becomes
            ' "Cpf12345678901", and a 14-character value becomes "Cnpj" followed by those 14
            ' characters. Only RLZ_INFORMATICA reads numeroDocumento.
            numeroDocumento = If(LimpaCaracteres(listaDados.SelectedItems(0).SubItems(10).Text).Length = 11, "Cpf" & LimpaCaracteres(listaDados.SelectedItems(0).SubItems(10).Text), "Cnpj" & LimpaCaracteres(listaDados.SelectedItems(0).SubItems(10).Text))
            inscricaoMunicipal = LimpaCaracteres(listaDados.SelectedItems(0).SubItems(11).Text)
            ' The selected row wins over the caller. The ObtemCodEnvioLoteRPS lookup below, every
            ' builder, the "consultando" status text and the readers all get the column 1 number
            ' instead of the numeroRps argument.
            numeroRps = listaDados.SelectedItems(0).SubItems(1).Text
            ' serieRPS is kept apart from the serie parameter, which is not replaced by the row.
            ' Builders and most readers still use serie, while serieRPS reaches only the SOFTPLAN
            ' sender and the TCHE_INFORMATICA reader.
            serieRPS = listaDados.SelectedItems(0).SubItems(6).Text
            ' Unlike columns 10 and 11, this column is not passed through LimpaCaracteres. The
            ' text is used exactly as it appears in the list.
            chaveAcessoNf = listaDados.SelectedItems(0).SubItems(12).Text
            ' DataInicio and DataFim come from the date pickers when filtering by date, converted
            ' to String. Otherwise both take column 8 of the selected row. Only E_NOTAFISCAL_WS
            ' passes them on.
            If rdbPorData.Checked Then

                ' Value is a Date, so this assignment goes through VB's implicit Date-to-String
                ' conversion, and the resulting text follows the current culture's format.
                DataInicio = DataInicialDateTimePicker.Value
                DataFim = DataFinalDateTimePicker.Value
            Else
                ' Both ends of the range get the same column 8 text, so the period starts and ends
                ' on the same value.
                DataInicio = listaDados.SelectedItems(0).SubItems(8).Text
                DataFim = listaDados.SelectedItems(0).SubItems(8).Text
            End If

            CodigoCidade = listaDados.SelectedItems(0).SubItems(8).Text
            ' The result is stored in the form-level vCodEnvioLoteRPS, not in a local, and is
            ' refreshed only when a row is selected. With no selection the field keeps whatever an
            ' earlier call left in it. The lookup pairs the row's RPS number with vSERIE rather
            ' than the serie argument, along with the company and the configured environment flag.
            vCodEnvioLoteRPS = ObtemCodEnvioLoteRPS(numeroRps, vSERIE, vCODEMPRESA, dadosConfigurador.AmbienteProducao)
        End If
        ' The log call and the row reads above sit outside this Try. An error there, such as a
        ' selected row with fewer than 13 columns, goes straight to the caller. It does not reach
        ' the error message, label update and selection clearing in the Catch at the end.
        Try
            ' From here on vNUMEROLOTE equals the numeroLote argument. The EL_ISSONLINE path and
            ' the SIGEP builder read it in place of the parameter.
            vNUMEROLOTE = numeroLote

            ' A lot whose stored MensagemErro is exactly this text cannot be queried by RPS. The
            ' filter picks LoteProducao 1 or 0 from the configured environment. After the message
            ' box nothing is built, so the empty path cancels the query at the File.Exists check.
            If pesquisa("MensagemErro", "EnviosLoteRps", String.Format("CodEmpresa={0} AND NumeroLote={1} AND LoteProducao={2}", vCODEMPRESA, vNUMEROLOTE, If(dadosConfigurador.AmbienteProducao = True, "1", "0"))) = "NFSE E RPS VINCULADOS VIA ServiceNFSe" Then
                MsgBox("A opção 'Consultar NFS-e por Rps' não pode ser realizada para RPS´s que foram vinculados com NFSe´s via ServiceNFSe.", vbInformation, "Informação")
            Else

                ' vPrestadora is read again by the send Select, the response Select and several If
                ' tests, so it has to keep the same value for the whole call. Each builder Case
                ' writes a request file and returns its path. Most take company, RPS number,
                ' series and lot in that order; the Cases with a different order or count are
                ' noted at those Cases.
                Select Case vPrestadora
                    Case Enumeradores.Prestadora.QUATRO_R
                        arquivoRetorno = QuatroR.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.ABACO
                        ' A missing NFSeSubstituida value counts as 0 through NZ. Any non-zero
                        ' value blocks the query, and the empty arquivoRetorno then cancels it
                        ' further down.
                        If CInt(NZ(pesquisa("NFSeSubstituida", "RPS", String.Format("CodEmpresa={0} And NumeroRPS={1} And SerieRPS='{2}'", vCODEMPRESA, numeroRps, serie)), 0)) = 0 Then
                            ' Reached only when the RPS row for this company, number and series
                            ' has NFSeSubstituida of 0 or no value at all.
                            arquivoRetorno = Abaco.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)
                        Else
                            MsgBox("A opção 'Consultar NFS-e por Rps' não pode ser realizada para notas substituídas. Utilize a opção 'Consultar NFS-e'.", vbInformation, "Informação")
                        End If

                    Case Enumeradores.Prestadora.SOFTPLAN
                        ' SOFTPLAN's builder receives only the company and the lot. The RPS number
                        ' and the series reach SOFTPLAN later, as extra arguments to its sender.
                        arquivoRetorno = Softplan.ConsultaNfsePorRps(vCODEMPRESA, numeroLote)

                    Case Enumeradores.Prestadora.ABASE
                        arquivoRetorno = Abase.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.AGILI
                        ' AGILI takes a fifth argument, passed here as an empty string.
                        arquivoRetorno = Agili.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote, "")

                    Case Enumeradores.Prestadora.BETHA
                        arquivoRetorno = Betha.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.LIBRE
                        arquivoRetorno = Libre.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.BH_WS
                        arquivoRetorno = BhWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.COPLAN
                        ' UtilizaLayoutV202 is called again in the send and response steps. All
                        ' three calls must give the same answer, or a request built in one layout
                        ' would be sent or read with the other.
                        If CoplanV202.UtilizaLayoutV202() Then
                            arquivoRetorno = CoplanV202.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)
                        Else
                            arquivoRetorno = Coplan.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)
                        End If
                    Case Enumeradores.Prestadora.COPLAN_V203
                        ' COPLAN_V203 takes no lot, only company, RPS number and series. FINTEL,
                        ' SINSOFT, SIL_TECNOLOGIA, SIMPLISS_ABRASF, PORTAL_TRIBUTARIO, SINTESE,
                        ' SIL_TECNOLOGIA_V204, FISCO, EL_NFSE and TCHE_INFORMATICA further down
                        ' use the same three-argument form.
                        arquivoRetorno = CoplanV203.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.DB_SELLER
                        arquivoRetorno = DbSeller.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW
                        ' DSF and DSF_NEW share one builder. Its argument order is RPS number, an
                        ' empty string, lot, then series, with no company code. SAO_PAULO_WS below
                        ' uses the same order with its own builder.
                        arquivoRetorno = Dsf.ConsultarNfsePorRps(numeroRps, String.Empty, numeroLote, serie)

                    Case Enumeradores.Prestadora.EL_ISSONLINE
                        ' EL_ISSONLINE gets only a file path here, built from vNUMEROLOTE, vNOTAi,
                        ' vSERIE and vCODEMPRESA rather than from the numeroRps and serie
                        ' arguments. For example, lot 15, vNOTAi "123", vSERIE "A", company 2 in
                        ' homologation gives "ConsultarNfseRps_L15_RPS_0000000123_A_E2_H.xml"
                        ' under PATH_Consultas. In production the name ends in plain ".xml".
                        arquivoRetorno = PATH_Consultas & "ConsultarNfseRps_L" & vNUMEROLOTE & "_RPS_" & vNOTAi.PadLeft(10, "0"c) & "_" & vSERIE & "_E" & vCODEMPRESA & If(dadosConfigurador.AmbienteProducao = False, "_H.xml", ".xml")

                    Case Enumeradores.Prestadora.ELOTECH
                        arquivoRetorno = Elotech.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.ELOTECH_WS
                        arquivoRetorno = ElotechWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.RIO_BRANCO
                        arquivoRetorno = RioBranco.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.WEBFISCO
                        arquivoRetorno = WebFisco.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.EQUIPLANO
                        arquivoRetorno = Equiplano.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.FISSLEX
                        ' The FISSLEX builder returns an object instead of a path. It is kept for
                        ' Fisslex.TransmitirServicos, and the request path is obtained separately
                        ' from RetornaPathPorServico.
                        objLoteCidades = Fisslex.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)
                        ' File.Exists below has to find a file here, so this recomputed path must
                        ' name the file the Fisslex builder wrote. For that reason it is built
                        ' from the same lot, RPS number, series and company that the builder
                        ' received.
                        arquivoRetorno = RetornaPathPorServico(Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, vCODEMPRESA, "", False)

                    Case Enumeradores.Prestadora.GINFES
                        arquivoRetorno = Ginfes.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                        arquivoRetorno = SaoJoseDosPinhais.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.GNOTA
                        arquivoRetorno = Gnota.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.GEFISCO_WS
                        ' dataEmissao is passed on as given. When the caller omits it, the
                        ' GEFISCO_WS builder receives an empty string.
                        arquivoRetorno = GefiscoWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote, dataEmissao)

                    Case Enumeradores.Prestadora.GOV_DIGITAL
                        arquivoRetorno = GovDigital.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SEPRORGS
                        arquivoRetorno = SeproRgs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.EL
                        arquivoRetorno = El.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.VILAVELHA_WS
                        arquivoRetorno = VilaVelhaWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.PORTAL_FACIL
                        arquivoRetorno = PortalFacilWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.ISSNET
                        arquivoRetorno = IssNet.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.CURITIBA
                        arquivoRetorno = Curitiba.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.ISSWEB_WS
                        arquivoRetorno = IssWebWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.JOAO_PESSOA
                        arquivoRetorno = JoaoPessoa.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.LEXSOM
                        arquivoRetorno = Lexsom.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.METROPOLIS_WEB
                        arquivoRetorno = MetropolisWeb.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.NEA
                        arquivoRetorno = Nea.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.PORTO_ALEGRE
                        arquivoRetorno = PortoAlegre.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.PRONIM_WS
                        arquivoRetorno = PronimWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.PUBLICA
                        arquivoRetorno = Publica.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.RESENDE
                        arquivoRetorno = Resende.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                        arquivoRetorno = RioDeJaneiro.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SAATRI
                        arquivoRetorno = Saatri.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SALVADOR
                        arquivoRetorno = Salvador.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SAO_PAULO_WS
                        ' SAO_PAULO_WS uses its PedidoConsultaNfSe builder with the DSF argument
                        ' order: RPS number, empty string, lot and series, with no company.
                        arquivoRetorno = SaoPauloWs.PedidoConsultaNfSe(numeroRps, String.Empty, numeroLote, serie)

                    Case Enumeradores.Prestadora.SEMFAZ_ONLINE
                        arquivoRetorno = SemfazOnline.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SIAPPA
                        ' SIAPPA's builder is ConsultarNfseServicoPrestado, but its sender and
                        ' reader below are still called with Servicos.ConsultarNfsePorRps.
                        arquivoRetorno = Siappa.ConsultarNfseServicoPrestado(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SIGEP
                        ' vNUMEROLOTE was set to numeroLote at the start of the Try, so SIGEP
                        ' effectively receives the lot argument here. It is placed second, after
                        ' the RPS number.
                        arquivoRetorno = Sigep.ConsultarNfsePorRps(numeroRps, vNUMEROLOTE, serie)

                    Case Enumeradores.Prestadora.SIMPLISS
                        arquivoRetorno = SimplIss.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SPEEDGOV
                        arquivoRetorno = SpeedGov.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SUPERNOVA
                        arquivoRetorno = Supernova.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.TECNOS
                        arquivoRetorno = Tecnos.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.THEMA
                        arquivoRetorno = Thema.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.TINUS
                        arquivoRetorno = Tinus.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.TIPLAN
                        arquivoRetorno = Tiplan.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.VITORIA_WS
                        arquivoRetorno = VitoriaWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.WEB_GOVERNO
                        arquivoRetorno = WebGoverno.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                        arquivoRetorno = ModernizacaoPublica.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.WEBISS_WS
                        arquivoRetorno = WebIssWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SEMUT_WS
                        arquivoRetorno = SemutWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.RECIFE
                        arquivoRetorno = Recife.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SMARAPD
                        arquivoRetorno = SmaraPd.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.RLZ_INFORMATICA
                        arquivoRetorno = RlzInformatica.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.NFSD
                        arquivoRetorno = NFSd.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SIAPNET_WS
                        arquivoRetorno = SiapNetWS.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.INFISC_NEW
                        arquivoRetorno = InfiscNew.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.INFISC
                        ' INFISC uses PedidoLoteNfSe, with two empty strings after the company and
                        ' numeroRps given as both the fourth and the fifth argument. The lot is
                        ' not passed to this builder.
                        arquivoRetorno = Infisc.PedidoLoteNfSe(vCODEMPRESA, String.Empty, String.Empty, numeroRps, numeroRps, serie)

                    Case Enumeradores.Prestadora.DIGIFRED
                        arquivoRetorno = Digifred.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.IIBRASIL
                        arquivoRetorno = IIBrasil.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SIGCORP_ABRASF
                        ' SIGCORP_ABRASF, ETHERIUMTECH, UDIGITAL and GISSONLINE all take the lot
                        ' first and the company last, with the RPS number and series in between.
                        arquivoRetorno = SigCorpAbrasf.ConsultarNfsePorRps(numeroLote, numeroRps, serie, vCODEMPRESA)

                    Case Enumeradores.Prestadora.ETHERIUMTECH
                        arquivoRetorno = Etheriumtech.ConsultarNfsePorRps(numeroLote, numeroRps, serie, vCODEMPRESA)

                    Case Enumeradores.Prestadora.MGA
                        ' MGA takes company and lot before the RPS number and the series.
                        arquivoRetorno = Mga.ConsultarNfsePorRps(vCODEMPRESA, numeroLote, numeroRps, serie)

                    Case Enumeradores.Prestadora.ACESSOR_PUBLICO
                        ' ACESSOR_PUBLICO receives no series, only lot, RPS number and company, in
                        ' that order.
                        arquivoRetorno = AcessorPublico.ConsultarNfsePorRps(numeroLote, numeroRps, vCODEMPRESA)

                    Case Enumeradores.Prestadora.GOIANIA
                        arquivoRetorno = Integracoes.Goiania.ConsultarNfsePorRps(vCODEMPRESA, numeroLote, numeroRps, serie)

                    Case Enumeradores.Prestadora.ISSINTEL_WS
                        arquivoRetorno = IssIntelWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.GOVERNA
                        ' The link lookup receives the RPS number, company, series and the
                        ' configured environment flag. A Nothing result is handled just below.
                        Dim numeroRpsPref As AIDFGoverna = AIDFGoverna.RetornaAIDFGoverna(numeroRps, vCODEMPRESA, serie, dadosConfigurador.AmbienteProducao)

                        ' Without a link to the city hall's own RPS number there is nothing to
                        ' query. The method returns before any file is written or sent, and the
                        ' buttons and selection are left as they were.
                        If numeroRpsPref Is Nothing Then
                            MsgBox("Para realizar está consulta é necessário que o RPS do Service NFS-e esteja vinculado a um RPS próprio da prefeitura", vbInformation, "Atenção")
                            Return False
                        End If

                        ' GOVERNA queries by the linked city RPS number and verification code, not
                        ' by numeroRps and serie.
                        arquivoRetorno = Governa.ConsultarNfsePorRps(numeroRpsPref.NumeroRpsPref, numeroRpsPref.CodigoVerificacaoPref)

                    Case Enumeradores.Prestadora.INFOGOV
                        ' INFOGOV gets dadosConfigurador.TipoRps in the place where most providers
                        ' get a lot number.
                        arquivoRetorno = Infogov.ConsultarNFSePorRps(vCODEMPRESA, numeroRps, serie, dadosConfigurador.TipoRps)

                    Case Enumeradores.Prestadora.ERECEITA
                        ' ERECEITA's order is company, lot, series, then RPS number.
                        arquivoRetorno = EReceita.ConsultarNFSePorRps(vCODEMPRESA, numeroLote, serie, numeroRps)

                    Case Enumeradores.Prestadora.DSF_ABRASF
                        arquivoRetorno = DsfAbrasf.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.FINTEL
                        arquivoRetorno = Fintel.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.MEMORY
                        ' MEMORY's order is company, series, lot, then RPS number.
                        arquivoRetorno = Memory.ConsultarNfsePorRps(vCODEMPRESA, serie, numeroLote, numeroRps)

                    Case Enumeradores.Prestadora.JANELA_UNICA
                        ' JANELA_UNICA and BAUHAUS build their request from the RPS number alone,
                        ' with no company, series or lot.
                        arquivoRetorno = JanelaUnica.ConsultarNfsePorRps(numeroRps)

                    Case Enumeradores.Prestadora.GEMMAP
                        ' GEMMAP is the only builder given documentoTomador, and it takes no
                        ' series or lot. An omitted documentoTomador reaches it as an empty
                        ' string.
                        arquivoRetorno = Gemmap.ConsultarNfsePorRps(vCODEMPRESA, documentoTomador, numeroRps)

                    Case Enumeradores.Prestadora.SINSOFT
                        arquivoRetorno = Sinsoft.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.ISANETO
                        ' ISANETO takes only the company and the RPS number.
                        arquivoRetorno = Isaneto.ConsultarNfsePorRps(vCODEMPRESA, numeroRps)

                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA
                        arquivoRetorno = SilTecnologia.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.SIMPLISS_ABRASF
                        arquivoRetorno = SimplissAbrasf.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO
                        arquivoRetorno = PortalTributario.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.SINTESE
                        arquivoRetorno = Sintese.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204
                        arquivoRetorno = SilTecnologiaV204.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.FISCO
                        arquivoRetorno = Fisco.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.EL_NFSE
                        arquivoRetorno = ElNfse.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)

                    Case Enumeradores.Prestadora.BAUHAUS
                        arquivoRetorno = Bauhaus.ConsultarNfsePorRps(numeroRps)

                    Case Enumeradores.Prestadora.MEGASOFT
                        arquivoRetorno = Megasoft.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.E_NOTAFISCAL_WS
                        ' E_NOTAFISCAL_WS takes the two dates from the selected-row block in place
                        ' of series and lot.
                        arquivoRetorno = ENotaFiscalWs.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, DataInicio, DataFim)
                    Case Enumeradores.Prestadora.GESTAO_ISS
                        arquivoRetorno = GestaoIss.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.SIG_ISS_WEB_WS
                        ' SIG_ISS_WEB_WS takes no company code, only RPS number, series and lot.
                        arquivoRetorno = SigIssWebWs.ConsultarNfsePorRps(numeroRps, serie, numeroLote)

                    Case Enumeradores.Prestadora.PRIMAX
                        arquivoRetorno = Primax.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)
                    Case Enumeradores.Prestadora.UDIGITAL
                        arquivoRetorno = Udigital.ConsultarNfsePorRps(numeroLote, numeroRps, serie, vCODEMPRESA)

                    Case Enumeradores.Prestadora.TCHE_INFORMATICA
                        arquivoRetorno = TcheInformatica.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie)
                    Case Enumeradores.Prestadora.GISSONLINE
                        arquivoRetorno = GissOnline.ConsultarNfsePorRps(numeroLote, numeroRps, serie, vCODEMPRESA)
                End Select
            End If

            ' This check also catches every route that built no request: the lot blocked by the
            ' message check above, an ABACO substituted note, a missing GOVERNA link, or a
            ' provider with no Case. All of these leave arquivoRetorno empty, so File.Exists is
            ' False and the query is cancelled here. EL_ISSONLINE is exempt because its path is
            ' only composed above and is not expected to exist yet.
            If Not IO.File.Exists(arquivoRetorno) AndAlso vPrestadora <> Enumeradores.Prestadora.EL_ISSONLINE Then
                ' Cancel path: the message is shown, the send and search buttons are enabled
                ' again, the selection is cleared and the default cursor is restored.
                lbMensagem.Text = "Processo Cancelado!"
                ' Red marks the cancel. Refresh repaints the whole form, not only the label,
                ' before the buttons and selection change below.
                lbMensagem.ForeColor = System.Drawing.Color.Red
                Refresh()

                ' Re-enabling both buttons lets the user start another send or search at once. The
                ' later failure returns in this method do not touch these buttons.
                btnTransmitir.Enabled = True
                btnPesquisar.Enabled = True
                btnTransmitir.Focus()

                'Desmarcar item da listaDados
                listaDados.SelectedItems.Clear()

                ' The cursor is reset on this cancel path and in the Catch, but not on the other
                ' early returns.
                Cursor = Cursors.Default

                ' False here means no request file was found to send. None of the sending or
                ' reading steps ran.
                Return False
            End If

            ' The request file name is reused for both sides of the exchange. The send path is the
            ' builder's own path when MunicipiosAjustadosBucket is set, otherwise PATH_Consultas
            ' plus the name. Most response readers below are handed PATH_Respostas plus the same
            ' name. For example, a built "...\Lote_10.xml" is read back as PATH_Respostas &
            ' "Lote_10.xml".
            arquivoRequest = IO.Path.GetFileName(arquivoRetorno)
            ' EL_ISSONLINE, GEFISCO_WS and GIAP skip the rewrite below, so nothing is written at
            ' this path for them. With MunicipiosAjustadosBucket off, their builder must already
            ' have written the file under PATH_Consultas with this same name, or the sender
            ' receives a path to a file that is not there.
            caminhoArquivoEnviar = If(MunicipiosAjustadosBucket, arquivoRetorno, PATH_Consultas & arquivoRequest)
            caminhoArquivoRetornoNome = PATH_Respostas & arquivoRequest

            If Not String.IsNullOrWhiteSpace(arquivoRetorno) Then

                ' EL_ISSONLINE, GEFISCO_WS and GIAP skip loading, signature stripping, signing and
                ' rewriting. Their request goes out exactly as the builder left it.
                If Not vPrestadora = Prestadora.EL_ISSONLINE AndAlso Not vPrestadora = Prestadora.GEFISCO_WS AndAlso Not vPrestadora = Prestadora.GIAP Then
                    ' Load reads and parses the builder's file. A missing or malformed file throws
                    ' here, and the method ends in the Catch with the error message and a False
                    ' result.
                    xmldoc.Load(arquivoRetorno)
                    ' The request is always passed through RemoverAssinaturas, even when no
                    ' signing follows. On the unsigned branch it is this stripped text, not the
                    ' builder's file, that gets saved for sending.
                    xmlConsulta = Assinatura.RemoverAssinaturas(xmldoc.OuterXml)

                    ' VB gives AndAlso higher precedence than OrElse, so this reads as
                    ' (vUsaCertificado AndAlso vAssinarXmlConsulta) OrElse DSF/DSF_NEW. DSF and
                    ' DSF_NEW are therefore always signed, whatever the two configuration flags
                    ' say. Every other provider is signed only when both flags are True.
                    If vUsaCertificado AndAlso vAssinarXmlConsulta OrElse (vPrestadora = Prestadora.DSF OrElse vPrestadora = Prestadora.DSF_NEW) Then

                        ' When the certificate check fails the method returns False at once. The
                        ' buttons and selection keep their current state, unlike the cancel branch
                        ' above.
                        If Not VerificarCertificado(certificado, btnTransmitir) Then Return False

                        ' The certificate passed in by the caller is used, and the third argument
                        ' is an empty string. The output is a string and is tested just below for
                        ' the word Signature.
                        xmlt = Assinatura.AssinarXML(xmlConsulta, certificado, "")

                        ' The only test that signing worked is that the literal text "Signature"
                        ' appears in the output. Any result containing that word passes.
                        If Not xmlt.Contains("Signature") Then
                            ' This text replaces the progress message. On this path the buttons
                            ' and cursor are left as they were.
                            lbMensagem.Text = "XML sem Assinar. Processo Cancelado!"
                            ' The error colour is set before the repaint so the message shows red
                            ' at once.
                            lbMensagem.ForeColor = System.Drawing.Color.Red
                            lbMensagem.Refresh()

                            'Desmarcar item da listaDados
                            listaDados.SelectedItems.Clear()

                            ' False here means signing produced no signature. No request file was
                            ' saved and nothing was sent.
                            Return False

                        End If
                    Else
                        ' On the unsigned branch the stripped text passes through unchanged as the
                        ' final request.
                        xmlt = xmlConsulta
                    End If

                    ' The signed (or stripped) text is reloaded into the same XmlDocument, so the
                    ' Save below writes that version and not the file loaded earlier.
                    xmldoc.LoadXml(xmlt)

                    Try
                        ' The file is written as UTF-8 without a byte-order mark and overwrites
                        ' any existing file. With MunicipiosAjustadosBucket set, the send path
                        ' equals arquivoRetorno, so the built file itself is replaced. A write
                        ' error is passed on to the outer handler, and nothing is sent.
                        Using writer As IO.TextWriter = New IO.StreamWriter(caminhoArquivoEnviar, False, New UTF8Encoding(False))
                            ' Save serializes the document that was just reloaded from xmlt,
                            ' through the UTF-8 writer opened above, so the file on disk is the
                            ' signed or stripped version.
                            xmldoc.Save(writer)
                        End Using
                    Catch
                        ' Throw without an argument rethrows the same exception with its original
                        ' stack trace, which the outer Catch then reports.
                        Throw
                    End Try
                End If

            Else
                ' Returns False without changing the label, buttons, selection or cursor.
                Return False
            End If

            ' The sending and reading calls below run on the UI thread. Without the Refresh after
            ' this text is set, the label would not repaint until the query finished.
            lbMensagem.Text = "Aguarde, consultando RPS " + numeroRps + "..."

            ' Red is used here for a progress message as well as for errors, so the colour alone
            ' does not mark a failure.
            lbMensagem.ForeColor = System.Drawing.Color.Red
            lbMensagem.Refresh()

            ' Each sender reads the request at caminhoArquivoEnviar and returns a Boolean success
            ' flag. Most also take the caller's certificate, which is Nothing when the caller
            ' omitted it. A sender may therefore receive Nothing whenever no signing was required.
            Select Case vPrestadora
                Case Enumeradores.Prestadora.QUATRO_R
                    mensagem = QuatroR.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.ABACO
                    mensagem = Abaco.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.ABASE
                    mensagem = Abase.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.AGILI
                    ' AGILI, ELOTECH, WEBFISCO, GEFISCO_WS, SAATRI, SIAPPA, MEMORY, SINSOFT,
                    ' SIG_ISS_WEB_WS and PRIMAX are sent without any certificate argument.
                    mensagem = Agili.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)

                Case Enumeradores.Prestadora.BETHA
                    ' BETHA gets an extra True after the certificate. LIBRE, GOV_DIGITAL,
                    ' SEPRORGS, EL, VILAVELHA_WS, SPEEDGOV, SUPERNOVA, TECNOS, TINUS, SEMUT_WS,
                    ' SMARAPD, RLZ_INFORMATICA, NFSD, INFISC_NEW, IIBRASIL and GESTAO_ISS get the
                    ' same extra True.
                    mensagem = Betha.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.LIBRE
                    mensagem = Libre.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.BH_WS
                    mensagem = BhWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.COPLAN
                    If CoplanV202.UtilizaLayoutV202() Then
                        mensagem = CoplanV202.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)
                    Else
                        mensagem = Coplan.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)
                    End If
                Case Enumeradores.Prestadora.COPLAN_V203
                    mensagem = CoplanV203.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.DB_SELLER
                    mensagem = DbSeller.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW
                    mensagem = Dsf.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.ELOTECH
                    mensagem = Elotech.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)

                Case Enumeradores.Prestadora.ELOTECH_WS
                    mensagem = ElotechWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.RIO_BRANCO
                    mensagem = RioBranco.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SOFTPLAN
                    ' SOFTPLAN's sender receives the serie argument, the RPS number and serieRPS
                    ' from the selected row. Its builder received neither the RPS number nor the
                    ' series.
                    mensagem = Softplan.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, serie, numeroRps, serieRPS)

                Case Enumeradores.Prestadora.WEBFISCO
                    mensagem = WebFisco.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)

                Case Enumeradores.Prestadora.EQUIPLANO
                    mensagem = Equiplano.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.FISSLEX
                    ' The object from the FISSLEX builder travels with the file path, so both must
                    ' come from the same call to this method.
                    mensagem = Fisslex.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, objLoteCidades)

                Case Enumeradores.Prestadora.GINFES
                    mensagem = Ginfes.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                    mensagem = SaoJoseDosPinhais.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.GNOTA
                    mensagem = Gnota.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.GEFISCO_WS
                    mensagem = GefiscoWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)

                Case Enumeradores.Prestadora.GOV_DIGITAL
                    mensagem = GovDigital.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.SEPRORGS
                    mensagem = SeproRgs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.EL
                    mensagem = El.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.VILAVELHA_WS
                    mensagem = VilaVelhaWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.PORTAL_FACIL
                    mensagem = PortalFacilWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.ISSNET
                    mensagem = IssNet.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.CURITIBA
                    mensagem = Curitiba.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.ISSWEB_WS
                    mensagem = IssWebWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.JOAO_PESSOA
                    mensagem = JoaoPessoa.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.LEXSOM
                    mensagem = Lexsom.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.METROPOLIS_WEB
                    mensagem = MetropolisWeb.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.NEA
                    mensagem = Nea.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.PORTO_ALEGRE
                    mensagem = PortoAlegre.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.PRONIM_WS
                    mensagem = PronimWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.PUBLICA
                    mensagem = Publica.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.RESENDE
                    mensagem = Resende.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                    mensagem = RioDeJaneiro.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SAATRI
                    mensagem = Saatri.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)

                Case Enumeradores.Prestadora.SALVADOR
                    mensagem = Salvador.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SAO_PAULO_WS
                    ' SAO_PAULO_WS is sent and read as Servicos.ConsultarNfse, not
                    ' ConsultarNfsePorRps, matching the PedidoConsultaNfSe request built for it.
                    mensagem = SaoPauloWs.TransmitirServicos(Servicos.ConsultarNfse, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SEMFAZ_ONLINE
                    mensagem = SemfazOnline.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SIAPPA
                    mensagem = Siappa.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)

                Case Enumeradores.Prestadora.SIGEP
                    mensagem = Sigep.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SIMPLISS
                    mensagem = SimplIss.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SPEEDGOV
                    mensagem = SpeedGov.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.SUPERNOVA
                    mensagem = Supernova.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.TECNOS
                    mensagem = Tecnos.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.THEMA
                    mensagem = Thema.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.TINUS
                    mensagem = Tinus.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.TIPLAN
                    mensagem = Tiplan.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.VITORIA_WS
                    mensagem = VitoriaWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.WEB_GOVERNO
                    mensagem = WebGoverno.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                    mensagem = ModernizacaoPublica.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.WEBISS_WS
                    mensagem = WebIssWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SEMUT_WS
                    mensagem = SemutWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.RECIFE
                    mensagem = Recife.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SMARAPD
                    mensagem = SmaraPd.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.RLZ_INFORMATICA
                    mensagem = RlzInformatica.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.NFSD
                    mensagem = NFSd.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.SIAPNET_WS
                    mensagem = SiapNetWS.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.INFISC_NEW
                    mensagem = InfiscNew.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.INFISC
                    mensagem = Infisc.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.DIGIFRED
                    mensagem = Digifred.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.IIBRASIL
                    mensagem = IIBrasil.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.SIGCORP_ABRASF
                    mensagem = SigCorpAbrasf.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.ETHERIUMTECH
                    mensagem = Etheriumtech.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.MGA
                    mensagem = Mga.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.ACESSOR_PUBLICO
                    mensagem = AcessorPublico.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.GOIANIA
                    mensagem = Integracoes.Goiania.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.ISSINTEL_WS
                    mensagem = IssIntelWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)
                Case Enumeradores.Prestadora.GOVERNA
                    mensagem = Governa.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.INFOGOV
                    mensagem = Infogov.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.ERECEITA
                    mensagem = EReceita.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.DSF_ABRASF
                    ' DSF_ABRASF and MEGASOFT call TransmitirServico, singular, rather than
                    ' TransmitirServicos.
                    mensagem = DsfAbrasf.TransmitirServico(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.FINTEL
                    mensagem = Fintel.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.MEMORY
                    mensagem = Memory.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)
                Case Enumeradores.Prestadora.JANELA_UNICA
                    mensagem = JanelaUnica.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)
                Case Enumeradores.Prestadora.GEMMAP
                    ' GEMMAP is sent with an empty third argument instead of the certificate.
                    mensagem = Gemmap.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, "")

                Case Enumeradores.Prestadora.SINSOFT
                    mensagem = Sinsoft.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)

                Case Enumeradores.Prestadora.ISANETO
                    mensagem = Isaneto.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SIL_TECNOLOGIA
                    ' SIL_TECNOLOGIA's sender takes three further string arguments, all passed
                    ' empty.
                    mensagem = SilTecnologia.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, "", "", "")

                Case Enumeradores.Prestadora.SIMPLISS_ABRASF
                    mensagem = SimplissAbrasf.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO
                    mensagem = PortalTributario.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SINTESE
                    mensagem = Sintese.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204
                    mensagem = SilTecnologiaV204.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.FISCO
                    mensagem = Fisco.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.EL_NFSE
                    mensagem = ElNfse.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.BAUHAUS
                    ' BAUHAUS's sender is given both serie and numeroRps, while its builder
                    ' received only the RPS number.
                    mensagem = Bauhaus.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, serie, numeroRps)

                Case Enumeradores.Prestadora.MEGASOFT
                    mensagem = Megasoft.TransmitirServico(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.E_NOTAFISCAL_WS
                    mensagem = ENotaFiscalWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)
                Case Enumeradores.Prestadora.GESTAO_ISS
                    mensagem = GestaoIss.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado, True)

                Case Enumeradores.Prestadora.SIG_ISS_WEB_WS
                    mensagem = SigIssWebWs.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)

                Case Enumeradores.Prestadora.PRIMAX
                    mensagem = Primax.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar)
                Case Enumeradores.Prestadora.UDIGITAL
                    mensagem = Udigital.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.TCHE_INFORMATICA
                    mensagem = TcheInformatica.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

                Case Enumeradores.Prestadora.GISSONLINE
                    mensagem = GissOnline.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, certificado)

            End Select

            ' EL_ISSONLINE has no Case in the send step, because it sends and reads in one call
            ' further down. Its mensagem is never set, so it must skip this test. For every other
            ' provider, a False from the sender, or a provider missing from the send Select, ends
            ' the query with False. The status label is left showing the "consultando" text.
            If vPrestadora <> Prestadora.EL_ISSONLINE Then
                If Not mensagem Then Return False

                ' This second progress text replaces the first only after a successful send.
                ' EL_ISSONLINE keeps the "consultando" text, because it sends and reads in one
                ' call below.
                lbMensagem.Text = "Aguarde, processando resposta da prefeitura..."
                lbMensagem.ForeColor = System.Drawing.Color.Red
                lbMensagem.Refresh()
            End If


            ' Each reader parses a response file and returns a DataTable. The readers given
            ' caminhoArquivoRetornoNome rely on the sender having saved the response under
            ' PATH_Respostas with the request's own file name.
            Select Case vPrestadora
                Case Enumeradores.Prestadora.QUATRO_R
                    data = QuatroR.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.ABACO
                    data = Abaco.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.ABASE
                    data = Abase.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.AGILI
                    data = Agili.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.BETHA
                    data = Betha.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.LIBRE
                    data = Libre.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.BH_WS
                    data = BhWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.COPLAN
                    If CoplanV202.UtilizaLayoutV202() Then
                        data = CoplanV202.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")
                    Else
                        data = Coplan.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")
                    End If
                Case Enumeradores.Prestadora.COPLAN_V203
                    data = CoplanV203.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.DB_SELLER
                    data = DbSeller.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW
                    ' DSF and DSF_NEW share one reader. Its fourth argument is the Integer 0
                    ' rather than an empty string.
                    data = Dsf.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", 0, "")
                Case Enumeradores.Prestadora.EL_ISSONLINE
                    ' EL_ISSONLINE sends the file and returns the parsed table in one call, with
                    ' no certificate. A Nothing or empty result is handled after the Select.
                    data = ElIssOnline.TransmitirServicos(Servicos.ConsultarNfsePorRps, caminhoArquivoEnviar, Nothing, "")

                Case Enumeradores.Prestadora.ELOTECH
                    data = Elotech.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.ELOTECH_WS
                    data = ElotechWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.RIO_BRANCO
                    data = RioBranco.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.SOFTPLAN
                    data = Softplan.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.WEBFISCO
                    ' WEBFISCO, GOV_DIGITAL, SUPERNOVA, TECNOS, SMARAPD, NFSD, SIAPNET_WS,
                    ' DIGIFRED, IIBRASIL and PRIMAX pass the form-level vSERIE next to the RPS
                    ' number. They do not pass the serie argument.
                    data = WebFisco.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")

                Case Enumeradores.Prestadora.EQUIPLANO
                    ' EQUIPLANO's reader takes two trailing strings after the path instead of
                    ' three.
                    data = Equiplano.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "")

                Case Enumeradores.Prestadora.FISSLEX
                    ' FISSLEX is read with ProcessarRespostas1, a separate method from the
                    ' ProcessarRespostas used by the other providers.
                    data = Fisslex.ProcessarRespostas1(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.GINFES
                    ' GINFES, together with SAO_PAULO_WS, RECIFE and GISSONLINE further down,
                    ' reads Util.PATHTEMP_Resposta instead of caminhoArquivoRetornoNome.
                    data = Ginfes.ProcessarRespostas(Servicos.ConsultarNfsePorRps, Util.PATHTEMP_Resposta, "", "", "", "")

                Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                    ' The SAO_JOSE_DOS_PINHAIS, SEMFAZ_ONLINE and MEGASOFT readers take only the
                    ' service and the file path.
                    data = SaoJoseDosPinhais.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome)

                Case Enumeradores.Prestadora.GNOTA
                    data = Gnota.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.GEFISCO_WS
                    data = GefiscoWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.GOV_DIGITAL
                    data = GovDigital.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")

                Case Enumeradores.Prestadora.SEPRORGS
                    data = SeproRgs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.EL
                    data = El.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.VILAVELHA_WS
                    data = VilaVelhaWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.PORTAL_FACIL
                    data = PortalFacilWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.ISSNET
                    ' ISSNET's reader gets two Integer zeros after the path.
                    data = IssNet.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, 0, 0)

                Case Enumeradores.Prestadora.CURITIBA
                    data = Curitiba.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.ISSWEB_WS
                    data = IssWebWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.JOAO_PESSOA
                    data = JoaoPessoa.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", 0, 0)

                Case Enumeradores.Prestadora.LEXSOM
                    ' LEXSOM, SIAPPA and INFISC take the series before the RPS number, followed by
                    ' the Integer 0.
                    data = Lexsom.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, serie, numeroRps, 0)

                Case Enumeradores.Prestadora.METROPOLIS_WEB
                    data = MetropolisWeb.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", 0, "0")

                Case Enumeradores.Prestadora.NEA
                    data = Nea.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "")

                Case Enumeradores.Prestadora.PORTO_ALEGRE
                    data = PortoAlegre.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", 0, "")

                Case Enumeradores.Prestadora.PRONIM_WS
                    data = PronimWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.PUBLICA
                    data = Publica.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.RESENDE
                    data = Resende.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")


                Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                    data = RioDeJaneiro.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.SAATRI
                    data = Saatri.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.SALVADOR
                    data = Salvador.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", 0, 0)

                Case Enumeradores.Prestadora.SAO_PAULO_WS
                    ' SAO_PAULO_WS is read as Servicos.ConsultarNfse, the same service used for
                    ' its send.
                    data = SaoPauloWs.ProcessarRespostas(Servicos.ConsultarNfse, Util.PATHTEMP_Resposta, "", 0, 0)

                Case Enumeradores.Prestadora.SEMFAZ_ONLINE
                    data = SemfazOnline.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome)

                Case Enumeradores.Prestadora.SIAPPA
                    data = Siappa.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, serie, numeroRps, 0)

                Case Enumeradores.Prestadora.SIGEP
                    ' SIGEP's reader receives an empty RPS number together with vSERIE.
                    data = Sigep.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, String.Empty, vSERIE, "")

                Case Enumeradores.Prestadora.SIMPLISS
                    data = SimplIss.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", 0, 0)

                Case Enumeradores.Prestadora.SPEEDGOV
                    data = SpeedGov.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.SUPERNOVA
                    data = Supernova.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")

                Case Enumeradores.Prestadora.TECNOS
                    data = Tecnos.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")

                Case Enumeradores.Prestadora.THEMA
                    data = Thema.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.TINUS
                    data = Tinus.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.TIPLAN
                    data = Tiplan.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", 0, "0")

                Case Enumeradores.Prestadora.VITORIA_WS
                    data = VitoriaWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.WEB_GOVERNO
                    data = WebGoverno.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                    data = ModernizacaoPublica.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.WEBISS_WS
                    data = WebIssWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.SEMUT_WS
                    data = SemutWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.RECIFE
                    data = Recife.ProcessarRespostas(Servicos.ConsultarNfsePorRps, Util.PATHTEMP_Resposta, "", "", "")

                Case Enumeradores.Prestadora.SMARAPD
                    data = SmaraPd.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")

                Case Enumeradores.Prestadora.RLZ_INFORMATICA
                    ' This reader reads the selected row here again, so the Count test guards
                    ' column 7 when no row is selected. The earlier row reads were all inside the
                    ' selection block at the top. With nothing selected, the NFS-e number,
                    ' numeroDocumento and chaveAcessoNf all arrive empty.
                    data = RlzInformatica.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, If(listaDados.SelectedItems.Count > 0, listaDados.SelectedItems(0).SubItems(7).Text, ""), numeroDocumento, chaveAcessoNf)

                Case Enumeradores.Prestadora.NFSD
                    data = NFSd.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")

                Case Enumeradores.Prestadora.SIAPNET_WS
                    data = SiapNetWS.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")

                Case Enumeradores.Prestadora.INFISC_NEW
                    data = InfiscNew.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")

                Case Enumeradores.Prestadora.INFISC
                    data = Infisc.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, serie, numeroRps, 0)

                Case Enumeradores.Prestadora.DIGIFRED
                    data = Digifred.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")

                Case Enumeradores.Prestadora.IIBRASIL
                    data = IIBrasil.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")

                Case Enumeradores.Prestadora.SIGCORP_ABRASF
                    data = SigCorpAbrasf.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.ETHERIUMTECH
                    data = Etheriumtech.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.MGA
                    ' MGA's reader takes four arguments: service, path, the RPS number and an
                    ' empty string.
                    data = Mga.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, String.Empty)

                Case Enumeradores.Prestadora.ACESSOR_PUBLICO
                    data = AcessorPublico.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "")

                Case Enumeradores.Prestadora.GOIANIA
                    data = Integracoes.Goiania.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "", "")

                Case Enumeradores.Prestadora.ISSINTEL_WS
                    data = IssIntelWs.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")
                Case Enumeradores.Prestadora.GOVERNA
                    ' GOVERNA's request was built from the linked city RPS number and verification
                    ' code, but its reader is given this service's numeroRps.
                    data = Governa.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps)

                Case Enumeradores.Prestadora.INFOGOV
                    data = Infogov.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, "")

                Case Enumeradores.Prestadora.ERECEITA
                    ' ERECEITA's reader receives the lot number in the slot where most readers get
                    ' the RPS number.
                    data = EReceita.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroLote, "", "")

                Case Enumeradores.Prestadora.DSF_ABRASF
                    data = DsfAbrasf.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")

                Case Enumeradores.Prestadora.FINTEL
                    data = Fintel.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")

                Case Enumeradores.Prestadora.MEMORY
                    data = Memory.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")
                Case Enumeradores.Prestadora.JANELA_UNICA
                    data = JanelaUnica.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.GEMMAP
                    data = Gemmap.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "")

                Case Enumeradores.Prestadora.SINSOFT
                    data = Sinsoft.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.ISANETO
                    data = Isaneto.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.SIL_TECNOLOGIA
                    data = SilTecnologia.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "", "")

                Case Enumeradores.Prestadora.SIMPLISS_ABRASF
                    data = SimplissAbrasf.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")

                Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO
                    data = PortalTributario.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")

                Case Enumeradores.Prestadora.SINTESE
                    data = Sintese.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")

                Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204
                    data = SilTecnologiaV204.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")

                Case Enumeradores.Prestadora.FISCO
                    data = Fisco.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, serie, "")

                Case Enumeradores.Prestadora.EL_NFSE
                    data = ElNfse.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.BAUHAUS
                    data = Bauhaus.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, "", "")

                Case Enumeradores.Prestadora.MEGASOFT
                    data = Megasoft.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome)

                Case Enumeradores.Prestadora.E_NOTAFISCAL_WS
                    ' E_NOTAFISCAL_WS's reader gets only the RPS number after the path.
                    data = ENotaFiscalWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps)

                Case Enumeradores.Prestadora.GESTAO_ISS
                    data = GestaoIss.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, "", "")

                Case Enumeradores.Prestadora.SIG_ISS_WEB_WS
                    data = SigIssWebWs.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, String.Empty)

                Case Enumeradores.Prestadora.PRIMAX
                    data = Primax.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, "")
                Case Enumeradores.Prestadora.UDIGITAL
                    data = Udigital.ProcessarResposta(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, "", "", "")

                Case Enumeradores.Prestadora.TCHE_INFORMATICA
                    ' TCHE_INFORMATICA and RLZ_INFORMATICA (with the row's NFS-e number in place of
                    ' serieRPS) are the readers that receive serieRPS and chaveAcessoNf taken from
                    ' the selected row. Both are empty when no row was selected.
                    data = TcheInformatica.ProcessarRespostas(Servicos.ConsultarNfsePorRps, caminhoArquivoRetornoNome, numeroRps, vSERIE, serieRPS, chaveAcessoNf)

                Case Enumeradores.Prestadora.GISSONLINE
                    data = GissOnline.ProcessarRespostas(Servicos.ConsultarNfsePorRps, Util.PATHTEMP_Resposta, numeroRps, serie, "", "")

            End Select

            ' For THEMA and DB_SELLER with chkAtualizarXML checked and a grid already bound, the
            ' new rows are appended to the table already shown instead of replacing it. The cast
            ' needs DataSource to be a DataView, which holds because every branch binds a
            ' DefaultView.
            If (vPrestadora = Prestadora.THEMA OrElse vPrestadora = Prestadora.DB_SELLER) And chkAtualizarXML.Checked And gridResposta.DataSource IsNot Nothing Then
                ' dviewResposta is the view bound to the grid right now. Its Table property gives
                ' the table behind that view, which is where the new rows are added.
                Dim dviewResposta = CType(gridResposta.DataSource, DataView)
                Dim dt1 = dviewResposta.Table

                ' data must be a table here; a Nothing from the reader raises an exception inside
                ' the loop, which the Catch below turns into the error message and a False result.
                For i As Integer = 0 To data.Rows.Count - 1
                    Dim dr = data.Rows(i)
                    ' ImportRow copies the row, with its values and row state, into dt1. The row
                    ' in data stays where it is.
                    dt1.ImportRow(dr)
                Next

                ' Rebinding to the DefaultView of dt1 makes the grid redraw with the imported
                ' rows. The count label then comes from the grid's RowCount rather than from
                ' data.Rows.Count, so it counts earlier and new rows together.
                Me.gridResposta.DataSource = dt1.DefaultView
                ' The count label is refreshed only in the append branch.
                lbQtdRegistroResposta.Text = Me.gridResposta.RowCount.ToString & " Registro(s)"
            Else
                ' Only EL_ISSONLINE treats a missing or empty result as a failure. For every other
                ' provider an empty table is bound to the grid and the method still returns True.
                If vPrestadora = Prestadora.EL_ISSONLINE Then
                    ' vNOTAi, not numeroRps, names the RPS in these messages. It is the same field
                    ' used to build the EL_ISSONLINE file name.
                    If data Is Nothing Then
                        lbMensagem.Text = "PROBLEMAS AO CONSULTAR O RPS " & vNOTAi & "!"
                        lbMensagem.ForeColor = System.Drawing.Color.Red
                        Me.Refresh()
                        ' On this failure the grid is not rebound, so it keeps whatever it showed
                        ' before this call.
                        Return False
                    Else
                        If data.Rows.Count > 0 Then
                            ' For EL_ISSONLINE, only a non-empty table replaces the grid's
                            ' content.
                            Me.gridResposta.DataSource = data.DefaultView
                            Me.Refresh()
                        Else
                            ' Nothing and an empty table produce the same message, so the label
                            ' does not tell the two cases apart.
                            lbMensagem.Text = "PROBLEMAS AO CONSULTAR O RPS " & vNOTAi & "!"
                            lbMensagem.ForeColor = System.Drawing.Color.Red
                            Me.Refresh()
                            Return False
                        End If
                    End If
                Else
                    ' A Nothing from any non-EL_ISSONLINE reader fails on DefaultView and ends in
                    ' the Catch below.
                    Me.gridResposta.DataSource = data.DefaultView
                    ' This pauses the UI thread for 2000 ms after binding. It runs only on this
                    ' branch, not after an append or for EL_ISSONLINE.
                    System.Threading.Thread.Sleep(2000)
                End If
            End If


            ' This final repaint runs after every binding branch. No success text is set, so the
            ' label still shows the last progress message.
            Me.Refresh()

        Catch ex As Exception
            ' Any exception from building, signing, sending or reading ends here. The cursor is
            ' restored, the exception details are shown, and the selection is cleared so the next
            ' run starts without a stale row.
            Cursor = Cursors.Default
            ' GetExceptionInfo is given the exception and this method's name to build the text for
            ' the critical message box.
            MsgBox(Util.GetExceptionInfo(ex, "ConsultarNfsePorRps"), MsgBoxStyle.Critical, "Erro")

            ' After the message box is closed, the label is set as well, so the failure stays
            ' visible on the form.
            lbMensagem.Text = "Ocorreu um erro ao consultar o RPS. Processo cancelado!"
            lbMensagem.ForeColor = System.Drawing.Color.Red
            lbMensagem.Refresh()

            'Desmarcar item da listaDados
            listaDados.SelectedItems.Clear()

            ' False from here covers every exception raised in the Try. That includes the ones
            ' raised when a reader returns Nothing and the code then uses the table.
            Return False
        End Try

        ' True only means the steps completed. For providers other than EL_ISSONLINE the grid may
        ' still hold an empty table.
        Return True


    End Function


End Class
End Namespace
