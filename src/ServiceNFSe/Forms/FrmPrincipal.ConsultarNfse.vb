' Runs an NFS-e query for the row selected in listaDados, through the municipal provider that the
' form's vPrestadora field names. Three provider-switched stages share the form's fields. First a
' provider routine builds a request XML file and returns its path, and that file is reloaded,
' optionally signed, and saved to the outgoing path in the provider's encoding. Next the
' provider's TransmitirServicos sends that file, and then its response routine turns the reply
' into a DataTable that is bound to gridResposta. Paths in the later stages come from the request
' file's name, so the stages must run in this order.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Schema
Imports Inside.Service
Imports Inside.Service.Arquivos
Imports Inside.Service.Utils
Imports ServiceNFSe.Classes
Imports ServiceNFSe.Classes.XML
Imports ServiceNFSe.DTO
Imports ServiceNFSe.Enumeradores
Imports ServiceNFSe.FISSLEX_ConsultarLoteRps
Imports ServiceNFSe.FISSLEX_ConsultarNFSe
Imports ServiceNFSe.FISSLEX_ConsultarNFSePorFaixa
Imports ServiceNFSe.FISSLEX_ConsultarSituacaoLoteRps
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.ProcessarXML

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the flow runs to its end. It returns False on cancellation, on a failed
    ''' certificate check or signature, on a failed transmission, or on any exception raised inside
    ''' the main Try. certificado may be Nothing: it is checked only when the request must be
    ''' signed, and in every other case it is passed as is to the transmit routine.
    ''' </summary>
    Public Function ConsultarNfse(Optional certificado As X509Certificate2 = Nothing) As Boolean
        ' Logs the current method name, taken through reflection, with an empty first argument, so
        ' the entry is recorded before any form data is read.
        Funcoes.gravarLogErrosProcessos("", System.Reflection.MethodBase.GetCurrentMethod().Name)

        Dim vVersao As String = String.Empty
        Dim vInscricaoMunicipal As String = String.Empty
        Dim vCPFCNPJPrestador As String = String.Empty
        Dim vSerieNota As String = String.Empty
        Dim vDataInicial As String = String.Empty
        Dim vDataFinal As String = String.Empty
        Dim vCodVerificacao As String = String.Empty
        Dim vRetorno As String = String.Empty
        Dim vRetornoAssinado As String = String.Empty
        Dim XMLAssinado As String = String.Empty
        ' This one XmlDocument is reused. It first loads the request file and is later reloaded
        ' with the stripped or signed text before being saved.
        Dim xmlRetorno As XmlDocument = New XmlDocument()
        Dim vSucesso As Boolean = False
        ' Starts as an empty table, so a provider with no case in the response stage still binds
        ' an empty view instead of Nothing.
        Dim vDtRespostas As DataTable = New DataTable

        ' Typed as Object because it is used only by FISSLEX. It carries the request object built
        ' in the first stage into that provider's transmit call.
        Dim oFISSLEX_Consulta As Object = Nothing

        ' With no row selected, every local above stays an empty string, and the form-level
        ' vNUMEROLOTE keeps whatever value it already had.
        If listaDados.SelectedItems.Count > 0 Then
            ' The method depends on this column layout of listaDados: 1 municipal registration, 5
            ' lot number, 7 version, 8 date, 9 verification code, 11 CPF/CNPJ, 12 series.
            ' Reordering the list columns changes what every provider receives.
            vNUMEROLOTE = listaDados.SelectedItems(0).SubItems(5).Text
            ' The cleaned document number gets a tag prefix by its length. An 11-character value
            ' becomes "Cpf" plus the digits, and any other length, such as 14, becomes "Cnpj" plus
            ' the digits.
            vCPFCNPJPrestador = If(LimpaCaracteres(listaDados.SelectedItems(0).SubItems(11).Text).Length = 11, "Cpf" & LimpaCaracteres(listaDados.SelectedItems(0).SubItems(11).Text), "Cnpj" & LimpaCaracteres(listaDados.SelectedItems(0).SubItems(11).Text))
            ' The series is passed through LimpaCaracteres before use. Only ELOTECH_WS and
            ' RIO_BRANCO read vSerieNota; the other providers use the form-level vSERIE.
            vSerieNota = LimpaCaracteres(listaDados.SelectedItems(0).SubItems(12).Text)
            vInscricaoMunicipal = listaDados.SelectedItems(0).SubItems(1).Text
            vVersao = listaDados.SelectedItems(0).SubItems(7).Text
            If rdbPorData.Checked Then
                ' DateTimePicker values are DateTime, so this assignment converts them to String
                ' implicitly. The text format follows VB's date-to-string conversion under the
                ' current culture.
                vDataInicial = DataInicialDateTimePicker.Value
                vDataFinal = DataFinalDateTimePicker.Value
            Else
                ' Without the date filter, both ends of the range come from the row's own date
                ' column, so start and end are the same value.
                vDataInicial = listaDados.SelectedItems(0).SubItems(8).Text
                vDataFinal = listaDados.SelectedItems(0).SubItems(8).Text
            End If
            vCodVerificacao = listaDados.SelectedItems(0).SubItems(9).Text

            ' Sets the form-level vCodEnvioLoteRPS from the municipal registration, the series,
            ' the company code and the production-environment flag.
            vCodEnvioLoteRPS = ObtemCodEnvioLoteRPS(vInscricaoMunicipal, vSERIE, vCODEMPRESA, dadosConfigurador.AmbienteProducao)
        End If

        Try
            ' Stage one: each routine writes a request file and returns its path. Arguments differ
            ' by provider: range-style routines (ConsultarNfseFaixa) get only the company code and
            ' version, while GIAP, SAO_PAULO_WS and SIGCORP key on the lot number and series. A
            ' provider with no case here leaves vRetorno empty, and the existence check below then
            ' cancels the query.
            Select Case vPrestadora
                Case Prestadora.BH_WS
                    vRetorno = BhWs.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.DB_SELLER
                    vRetorno = DbSeller.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.DSF, Prestadora.DSF_NEW
                    vRetorno = Dsf.ConsultarNfse(vDataInicial, vDataFinal, vVersao)
                Case Prestadora.EL_ISSONLINE
                    ' For EL_ISSONLINE only a path is produced here. The existence check below
                    ' skips this provider, and the query itself runs later inside
                    ' ElIssOnline.ConsultarNfse.
                    vRetorno = RetornaPathPorServico(Servicos.ConsultarNfse, False, vNUMEROLOTE, vDataInicial, vDataFinal, vSERIE, vCODEMPRESA, vVersao, False)
                Case Prestadora.FISSLEX
                    oFISSLEX_Consulta = New FISSLEX_ConsultarNFSe.ConsultarNfseEnvio
                    ' The request object returned here is kept for Fisslex.TransmitirServicos. The
                    ' path on the next line is built with zeros in place of the dates.
                    oFISSLEX_Consulta = ServiceNFSe.Integracoes.Fisslex.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                    vRetorno = RetornaPathPorServico(Servicos.ConsultarNfse, False, vNUMEROLOTE, 0, 0, vSERIE, vCODEMPRESA, vVersao, False)
                Case Prestadora.GINFES
                    vRetorno = Ginfes.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.SAO_JOSE_DOS_PINHAIS
                    vRetorno = SaoJoseDosPinhais.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.GNOTA
                    vRetorno = Gnota.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.GOV_DIGITAL
                    vRetorno = GovDigital.ConsultarNfseFaixa(vCODEMPRESA, vVersao)
                Case Prestadora.SEPRORGS
                    vRetorno = SeproRgs.ConsultarNfseFaixa(vCODEMPRESA, vVersao, vVersao)
                Case Prestadora.EL
                    vRetorno = El.ConsultarNfseFaixa(vCODEMPRESA, vVersao)
                Case Prestadora.PORTAL_FACIL
                    vRetorno = PortalFacilWs.ConsultarNfseFaixaEnvio(vCODEMPRESA, vVersao)
                Case Prestadora.JOAO_PESSOA
                    ' JOAO_PESSOA gets only the company code and the date range, with no document
                    ' number or version.
                    vRetorno = JoaoPessoa.ConsultarNfseServicoPrestadoEnvio(vCODEMPRESA, vDataInicial, vDataFinal)
                Case Prestadora.LEXSOM
                    vRetorno = Lexsom.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.PORTO_ALEGRE
                    vRetorno = PortoAlegre.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.PRONIM_WS
                    vRetorno = PronimWs.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.RESENDE
                    vRetorno = Resende.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.RIO_DE_JANEIRO
                    vRetorno = RioDeJaneiro.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.SALVADOR
                    vRetorno = Salvador.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.GIAP
                    ' GIAP and SAO_PAULO_WS select the note by verification code, lot number and
                    ' series rather than by a date range.
                    vRetorno = Giap.ConsultarNfse(vVersao, vCodVerificacao, vNUMEROLOTE, vSERIE)
                Case Prestadora.SAO_PAULO_WS
                    vRetorno = SaoPauloWs.PedidoConsultaNfSe(vVersao, vCodVerificacao, vNUMEROLOTE, vSERIE)
                Case Prestadora.SPEEDGOV
                    vRetorno = SpeedGov.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vNUMEROLOTE, vSERIE, vVersao)
                Case Prestadora.SYSTEM
                    vRetorno = SystemWs.ConsultarNfse(vCODEMPRESA, vVersao)
                Case Prestadora.THEMA
                    vRetorno = Thema.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.ELOTECH_WS
                    vRetorno = ElotechWs.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vSerieNota, vCPFCNPJPrestador, vVersao)
                Case Prestadora.RIO_BRANCO
                    vRetorno = RioBranco.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vSerieNota, vCPFCNPJPrestador, vVersao)
                Case Prestadora.TIPLAN
                    vRetorno = Tiplan.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.WEBISS_WS
                    vRetorno = WebIssWs.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.SEMUT_WS
                    vRetorno = SemutWs.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.RECIFE
                    vRetorno = Recife.ConsultarNfse(vCODEMPRESA, vDataInicial, vDataFinal, vCPFCNPJPrestador, vVersao)
                Case Prestadora.ATENDE_NET
                    vRetorno = AtendeNet.ConsultarNfse(vCODEMPRESA, vVersao, vCodVerificacao)
                Case Prestadora.IPM
                    vRetorno = ServiceNFSe.Integracoes.Ipm.ConsultarNfse(vCODEMPRESA, vVersao, vCodVerificacao)
                Case Prestadora.ABACO
                    vRetorno = Abaco.ConsultarNfSe(vCODEMPRESA, vNUMEROLOTE, vVersao)
                Case Prestadora.SMARAPD
                    vRetorno = SmaraPd.ConsultarNfseFaixa(vCODEMPRESA, vVersao)
                Case Prestadora.SIGCORP_ABRASF
                    vRetorno = SigCorpAbrasf.ConsultarNfseFaixa(vCODEMPRESA, vVersao)
                Case Prestadora.IPM_SISTEMAS_ABRASF
                    vRetorno = Integracoes.IpmSistemasAbrasf.ConsultarNfseFaixaEnvio(vCODEMPRESA, vVersao)
                Case Prestadora.ETHERIUMTECH
                    vRetorno = Etheriumtech.ConsultarNfseFaixa(vCODEMPRESA, vVersao)
                Case Prestadora.IPM_SISTEMAS
                    vRetorno = ServiceNFSe.Integracoes.IpmSistemas.ConsultarNfse(vCODEMPRESA, vVersao)
                Case Prestadora.BAUHAUS
                    ' BAUHAUS is keyed by the municipal registration instead of the company code.
                    vRetorno = Bauhaus.ConsultarNfse(vInscricaoMunicipal, vVersao)
                Case Prestadora.RLZ_INFORMATICA
                    vRetorno = RlzInformatica.ConsultarNfse(vCODEMPRESA, vVersao, vDataInicial, vDataFinal)
                Case Prestadora.PADRAO_NFSE_NACIONAL
                    ' The national standard provider needs only the verification code and version.
                    ' The same code is passed again to its transmit call.
                    vRetorno = Integracoes.PadraoNFSeNacional.ConsultarNfse(vCodVerificacao, vVersao)
                Case Prestadora.COPLAN_V203
                    vRetorno = Integracoes.CoplanV203.ConsultarNfseFaixa(vCODEMPRESA, vVersao)
                Case Prestadora.UDIGITAL
                    vRetorno = Integracoes.Udigital.ConsultarNfseFaixa(vCODEMPRESA, vVersao)
                Case Prestadora.SIGCORP
                    vRetorno = Sigcorp.ConsultarNotaPrestador(vCODEMPRESA, vNUMEROLOTE, vInscricaoMunicipal, vVersao, vSERIE)

            End Select

            ' The And operator evaluates both sides, which is harmless here. A missing request
            ' file cancels the query for every provider except EL_ISSONLINE: the form is restored
            ' to an idle state, the selection is cleared and False is returned.
            If Not IO.File.Exists(vRetorno) And Not vPrestadora = Prestadora.EL_ISSONLINE Then
                lbMensagem.Text = "Processo Cancelado!"
                lbMensagem.ForeColor = Color.Red
                Refresh()
                btnTransmitir.Enabled = True
                btnPesquisar.Enabled = True
                btnTransmitir.Focus()
                listaDados.SelectedItems.Clear()
                Cursor = Cursors.Default
                Return False
            End If

            ' Only the file name is reused, so request and response share a name across folders.
            ' For example, a request at some folder\consulta.xml gives PATH_Consultas &
            ' "consulta.xml" and PATH_Respostas & "consulta.xml". Because these are plain string
            ' concatenations, both PATH_ values must already end with a directory separator.
            Dim xmlRetornoString = IO.Path.GetFileName(vRetorno)
            ' When MunicipiosAjustadosBucket() is True, the outgoing path is the generated file
            ' itself, so the save below overwrites it in place.
            Dim XMLEnvio = If(MunicipiosAjustadosBucket(), vRetorno, PATH_Consultas & xmlRetornoString)
            Dim TempEnvio = PATH_Respostas & xmlRetornoString

            ' An empty path can reach this point only for EL_ISSONLINE. The method then returns
            ' False without the UI reset done in the cancel branch above.
            If Not String.IsNullOrWhiteSpace(vRetorno) Then
                ' EL_ISSONLINE and GIAP skip reloading, signing and rewriting. Their request file
                ' goes forward exactly as the first stage produced it.
                If vPrestadora <> Prestadora.EL_ISSONLINE AndAlso Not vPrestadora = Prestadora.GIAP Then
                    'Le o conteudo do arquivo de envio, remove as assinaturas e valida o XMl do lote
                    xmlRetorno.Load(vRetorno)

                    ' The serialized document passes through Assinatura.RemoverAssinaturas. Its
                    ' result is either signed or saved unchanged, depending on the next condition.
                    vRetornoAssinado = Assinatura.RemoverAssinaturas(xmlRetorno.OuterXml)
                    ' AndAlso binds tighter than OrElse, so this reads as (vUsaCertificado AndAlso
                    ' vAssinarXmlConsulta) OrElse DSF. DSF is always signed. DSF_NEW, like every
                    ' other provider, is signed only when both flags are True; with
                    ' vAssinarXmlConsulta False it is not.
                    If vUsaCertificado AndAlso vAssinarXmlConsulta OrElse vPrestadora = Prestadora.DSF Then
                        ' When the certificate check fails, the method returns False at once,
                        ' before anything is signed or written.
                        If Not VerificarCertificado(certificado, btnTransmitir) Then Return False

                        XMLAssinado = Assinatura.AssinarXML(vRetornoAssinado, certificado, "")
                        ' The check is a plain substring test on the signed text. Output lacking
                        ' the word "Signature" cancels the query and clears the selection.
                        If Not XMLAssinado.Contains("Signature") Then
                            lbMensagem.Text = "XML sem Assinar. Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            lbMensagem.Refresh()
                            listaDados.SelectedItems.Clear()
                            Return False
                        End If
                    Else
                        XMLAssinado = vRetornoAssinado
                    End If

                    ' Reloading the final text makes the document that is saved below match
                    ' exactly what was signed or stripped.
                    xmlRetorno.LoadXml(XMLAssinado)

                    ' An error while writing the send file is passed on to the outer handler,
                    ' which cancels the query.
                    Try
                        Dim vEncoding As System.Text.Encoding = Nothing

                        ' IPM_SISTEMAS gets its request file in ISO-8859-1. Every other provider
                        ' gets UTF-8 created with False, which writes no byte-order mark.
                        If vPrestadora.Equals(Prestadora.IPM_SISTEMAS) Then
                            vEncoding = Encoding.GetEncoding("ISO-8859-1")
                        Else
                            vEncoding = New UTF8Encoding(False)
                        End If

                        ' The False append flag makes the writer truncate and overwrite any
                        ' existing file at XMLEnvio. The Using block closes the file before
                        ' transmission reads it.
                        Using writer As TextWriter = New StreamWriter(XMLEnvio, False, vEncoding)
                            xmlRetorno.Save(writer)
                        End Using
                    Catch
                        Throw
                    End Try
                End If
            Else
                Return False
            End If

            lbMensagem.Text = "Aguarde, consultando NFS-e..."
            lbMensagem.ForeColor = Color.Red
            lbMensagem.Refresh()

            ' Starts empty and is passed as the same variable to both the transmit and the
            ' response calls of ATENDE_NET and IPM. For those two providers it takes the place of
            ' the certificate.
            Dim chaveAcesso = ""

            ' Stage two sends the saved request. A few providers use the range service
            ' (ConsultarNfseFaixa) or take an extra True flag, and RLZ_INFORMATICA is sent Nothing
            ' as its certificate. A provider with no case here, EL_ISSONLINE included, leaves
            ' vSucesso False.
            Select Case vPrestadora
                Case Prestadora.BH_WS
                    vSucesso = BhWs.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.DB_SELLER
                    vSucesso = DbSeller.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.DSF, Prestadora.DSF_NEW
                    vSucesso = Dsf.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.FISSLEX
                    vSucesso = Fisslex.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado, oFISSLEX_Consulta)
                Case Prestadora.GINFES
                    vSucesso = Ginfes.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.SAO_JOSE_DOS_PINHAIS
                    vSucesso = SaoJoseDosPinhais.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.GIAP
                    vSucesso = Giap.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio)
                Case Prestadora.GNOTA
                    vSucesso = Gnota.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.GOV_DIGITAL
                    vSucesso = GovDigital.TransmitirServicos(Servicos.ConsultarNfseFaixa, XMLEnvio, certificado, True)
                Case Prestadora.SEPRORGS
                    vSucesso = SeproRgs.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado, True)
                Case Prestadora.EL
                    vSucesso = El.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado, True)
                Case Prestadora.ISSNET
                    vSucesso = IssNet.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.PORTAL_FACIL
                    vSucesso = PortalFacilWs.TransmitirServicos(Servicos.ConsultarNfseFaixa, XMLEnvio, certificado)
                Case Prestadora.JOAO_PESSOA
                    vSucesso = JoaoPessoa.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.LEXSOM
                    vSucesso = Lexsom.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.PORTO_ALEGRE
                    vSucesso = PortoAlegre.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.PRONIM_WS
                    vSucesso = PronimWs.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.RIO_DE_JANEIRO
                    vSucesso = RioDeJaneiro.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.SALVADOR
                    vSucesso = Salvador.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.SAO_PAULO_WS
                    vSucesso = SaoPauloWs.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.SPEEDGOV
                    vSucesso = SpeedGov.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado, True)
                Case Prestadora.SYSTEM
                    vSucesso = SystemWs.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.THEMA
                    vSucesso = Thema.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.ELOTECH_WS
                    vSucesso = ElotechWs.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.RIO_BRANCO
                    vSucesso = RioBranco.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.TIPLAN
                    vSucesso = Tiplan.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.WEBISS_WS
                    vSucesso = WebIssWs.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.SEMUT_WS
                    vSucesso = SemutWs.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado, True)
                Case Prestadora.RECIFE
                    vSucesso = Recife.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.ATENDE_NET
                    vSucesso = AtendeNet.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, chaveAcesso)
                Case Prestadora.IPM
                    vSucesso = Ipm.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, chaveAcesso)
                Case Prestadora.ABACO
                    vSucesso = Abaco.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.SMARAPD
                    vSucesso = SmaraPd.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado, True)
                Case Prestadora.SIGCORP_ABRASF
                    vSucesso = ServiceNFSe.Integracoes.SigCorpAbrasf.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.IPM_SISTEMAS_ABRASF
                    vSucesso = ServiceNFSe.Integracoes.IpmSistemasAbrasf.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.ETHERIUMTECH
                    vSucesso = ServiceNFSe.Integracoes.Etheriumtech.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.IPM_SISTEMAS
                    ' IPM_SISTEMAS takes no service value, only the file and the certificate.
                    vSucesso = ServiceNFSe.Integracoes.IpmSistemas.TransmitirServicos(XMLEnvio, certificado)
                Case Prestadora.BAUHAUS
                    ' BAUHAUS and SIGCORP also receive the version and municipal registration at
                    ' send time.
                    vSucesso = ServiceNFSe.Integracoes.Bauhaus.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado, vVersao, vInscricaoMunicipal)
                Case Prestadora.RLZ_INFORMATICA
                    vSucesso = ServiceNFSe.Integracoes.RlzInformatica.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, Nothing, True)
                Case Prestadora.PADRAO_NFSE_NACIONAL
                    vSucesso = ServiceNFSe.Integracoes.PadraoNFSeNacional.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado, vCodVerificacao)
                Case Prestadora.COPLAN_V203
                    vSucesso = ServiceNFSe.Integracoes.CoplanV203.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.UDIGITAL
                    vSucesso = ServiceNFSe.Integracoes.Udigital.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, certificado)
                Case Prestadora.SIGCORP
                    vSucesso = Sigcorp.TransmitirServicos(Servicos.ConsultarNfse, XMLEnvio, vVersao, vInscricaoMunicipal)

            End Select

            ' EL_ISSONLINE is exempt because it has no transmit case; its query runs in the next
            ' stage. For every other provider a failed send returns False at once, with the
            ' waiting message still shown.
            If Not vPrestadora = Prestadora.EL_ISSONLINE Then
                If Not vSucesso Then
                    Return False
                Else
                    lbMensagem.Text = "Aguarde, processando resposta da prefeitura..."
                End If
                lbMensagem.ForeColor = Color.Red
                lbMensagem.Refresh()
            End If

            ' Stage three turns the reply into a DataTable. Most providers read TempEnvio in the
            ' responses folder, but GINFES, SAO_PAULO_WS and RECIFE read PATHTEMP_Resposta
            ' instead. EL_ISSONLINE performs its whole query here from XMLEnvio with the date
            ' range and document number.
            Select Case vPrestadora
                Case Prestadora.BH_WS
                    vDtRespostas = BhWs.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.DB_SELLER
                    vDtRespostas = DbSeller.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.DSF, Prestadora.DSF_NEW
                    vDtRespostas = Dsf.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", 0, "")
                Case Prestadora.EL_ISSONLINE
                    vDtRespostas = ElIssOnline.ConsultarNfse(XMLEnvio, vVersao, vDataInicial, vDataFinal, vCPFCNPJPrestador)
                Case Prestadora.FISSLEX
                    vDtRespostas = Fisslex.ProcessarRespostas1(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.GINFES
                    vDtRespostas = Ginfes.ProcessarRespostas(Servicos.ConsultarNfse, PATHTEMP_Resposta, "", "", "", "")
                Case Prestadora.SAO_JOSE_DOS_PINHAIS
                    vDtRespostas = SaoJoseDosPinhais.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio)
                Case Prestadora.GNOTA
                    vDtRespostas = Gnota.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.GOV_DIGITAL
                    vDtRespostas = GovDigital.ProcessarRespostas(Servicos.ConsultarNfseFaixa, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.SEPRORGS
                    vDtRespostas = SeproRgs.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.EL
                    vDtRespostas = El.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.ISSNET
                    ' ISSNET is processed under the range service, even though its transmit call
                    ' above uses ConsultarNfse.
                    vDtRespostas = IssNet.ProcessarRespostas(Servicos.ConsultarNfseFaixa, TempEnvio, 0, 0)
                Case Prestadora.JOAO_PESSOA
                    vDtRespostas = JoaoPessoa.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", 0, 0)
                Case Prestadora.LEXSOM
                    vDtRespostas = Lexsom.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", 0, 0)
                Case Prestadora.PORTAL_FACIL
                    vDtRespostas = PortalFacilWs.ProcessarRespostas(Servicos.ConsultarNfseFaixa, TempEnvio, "", "", "")
                Case Prestadora.PORTO_ALEGRE
                    vDtRespostas = PortoAlegre.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", 0, "")
                Case Prestadora.PRONIM_WS
                    vDtRespostas = PronimWs.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.RIO_DE_JANEIRO
                    vDtRespostas = RioDeJaneiro.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.SALVADOR
                    vDtRespostas = Salvador.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", 0, 0)
                Case Prestadora.SAO_PAULO_WS
                    vDtRespostas = SaoPauloWs.ProcessarRespostas(Servicos.ConsultarNfse, PATHTEMP_Resposta, "", 0, 0)
                Case Prestadora.GIAP
                    vDtRespostas = Giap.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal)
                Case Prestadora.SPEEDGOV
                    vDtRespostas = SpeedGov.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.SYSTEM
                    vDtRespostas = SystemWs.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.THEMA
                    vDtRespostas = Thema.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.ELOTECH_WS
                    vDtRespostas = ElotechWs.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.RIO_BRANCO
                    vDtRespostas = RioBranco.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.TIPLAN
                    vDtRespostas = Tiplan.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", 0, "0")
                Case Prestadora.WEBISS_WS
                    vDtRespostas = WebIssWs.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.SEMUT_WS
                    vDtRespostas = SemutWs.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.RECIFE
                    vDtRespostas = Recife.ProcessarRespostas(Servicos.ConsultarNfse, PATHTEMP_Resposta, "", "", "")
                Case Prestadora.ATENDE_NET
                    vDtRespostas = AtendeNet.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, chaveAcesso, String.Empty, "", "")
                Case Prestadora.IPM
                    vDtRespostas = Ipm.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, chaveAcesso, vSERIE, vInscricaoMunicipal, String.Empty, "")
                Case Prestadora.ABACO
                    vDtRespostas = Abaco.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, "", "", "")
                Case Prestadora.SMARAPD
                    vDtRespostas = SmaraPd.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.SIGCORP_ABRASF
                    vDtRespostas = ServiceNFSe.Integracoes.SigCorpAbrasf.ProcessarResposta(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.IPM_SISTEMAS_ABRASF
                    vDtRespostas = ServiceNFSe.Integracoes.IpmSistemasAbrasf.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.ETHERIUMTECH
                    vDtRespostas = ServiceNFSe.Integracoes.Etheriumtech.ProcessarResposta(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.IPM_SISTEMAS
                    vDtRespostas = ServiceNFSe.Integracoes.IpmSistemas.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, "", "")
                Case Prestadora.BAUHAUS
                    vDtRespostas = ServiceNFSe.Integracoes.Bauhaus.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.RLZ_INFORMATICA
                    vDtRespostas = ServiceNFSe.Integracoes.RlzInformatica.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao, "", "")
                Case Prestadora.PADRAO_NFSE_NACIONAL
                    vDtRespostas = ServiceNFSe.Integracoes.PadraoNFSeNacional.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.COPLAN_V203
                    vDtRespostas = ServiceNFSe.Integracoes.CoplanV203.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.UDIGITAL
                    vDtRespostas = ServiceNFSe.Integracoes.Udigital.ProcessarResposta(Servicos.ConsultarNfse, TempEnvio, vInscricaoMunicipal, vSERIE, vVersao)
                Case Prestadora.SIGCORP
                    vDtRespostas = Sigcorp.ProcessarRespostas(Servicos.ConsultarNfse, TempEnvio)

            End Select

            ' For THEMA and DB_SELLER, checking chkAtualizarXML appends new results to those
            ' already in the grid instead of replacing them. For example, a grid showing 3 rows
            ' plus a reply of 2 rows gives a rebound view of 5 rows and the label "5 Registro(s)".
            If vPrestadora = Prestadora.THEMA OrElse vPrestadora = Prestadora.DB_SELLER Then
                If chkAtualizarXML.Checked AndAlso gridResposta.DataSource IsNot Nothing Then
                    ' The current DataSource must be a DataView; anything else makes CType throw,
                    ' and the outer handler cancels the query.
                    Dim tabelaAnterior As DataTable = CType(gridResposta.DataSource, DataView).Table

                    For i = 0 To vDtRespostas.Rows.Count - 1
                        Dim linhaResposta As DataRow = vDtRespostas.Rows(i)
                        ' ImportRow copies each row, with its values and row state, into the
                        ' earlier table. That table's columns decide what is kept, and values are
                        ' matched to columns by name.
                        tabelaAnterior.ImportRow(linhaResposta)
                    Next
                    gridResposta.DataSource = tabelaAnterior.DefaultView
                    lbQtdRegistroResposta.Text = gridResposta.RowCount.ToString + " Registro(s)"
                Else
                    ' The record-count label is updated only in the appending branch above.
                    gridResposta.DataSource = vDtRespostas.DefaultView
                End If
            Else
                ' EL_ISSONLINE is the only provider whose result is checked here. Nothing and an
                ' empty table both show the same error and leave the grid untouched; only a
                ' non-empty table is bound and reported as finished.
                If vPrestadora = Prestadora.EL_ISSONLINE Then
                    If vDtRespostas Is Nothing Then
                        lbMensagem.Text = "Problemas ao consultar a NFS-e!"
                        lbMensagem.ForeColor = Color.Red
                        Refresh()
                    ElseIf vDtRespostas.Rows.Count > 0 Then
                        gridResposta.DataSource = vDtRespostas.DefaultView
                        lbMensagem.Text = "Processo Concluído"
                        lbMensagem.ForeColor = Color.Blue
                        Refresh()
                    Else
                        lbMensagem.Text = "Problemas ao consultar a NFS-e!"
                        lbMensagem.ForeColor = Color.Red
                        Refresh()
                    End If
                Else
                    ' If a response routine returned Nothing, reading DefaultView throws, and the
                    ' outer handler reports it as a failed query.
                    gridResposta.DataSource = vDtRespostas.DefaultView
                End If
            End If

            ' Repaints the whole form so the grid and label changes show before control returns.
            Me.Refresh()

        Catch ex As Exception
            ' Restores the cursor, shows the exception details in a critical message box and
            ' re-enables the transmit button. It then clears the selection so the next query
            ' starts from a new choice.
            Cursor = Cursors.Default
            MsgBox(GetExceptionInfo(ex, "ConsultarNfse"), MsgBoxStyle.Critical, "Erro")
            lbMensagem.Text = "Ocorreu um erro ao consultar a NFS-e. Processo Cancelado!"
            lbMensagem.ForeColor = Color.Red
            lbMensagem.Refresh()
            btnTransmitir.Enabled = True
            btnTransmitir.Focus()
            listaDados.SelectedItems.Clear()
            Return False
        End Try
        ' For EL_ISSONLINE, True is returned even when its table was Nothing or empty; in that
        ' case only the label reports the problem.
        Return True
    End Function

End Class
End Namespace
