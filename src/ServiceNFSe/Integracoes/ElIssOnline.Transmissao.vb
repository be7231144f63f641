Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Util

Namespace Integracoes
Partial Public Class ElIssOnline

    ''' <summary>
    ''' Sends one request to the ElIssOnline service configured for the company's city and returns
    ''' the reply as a table. Batch, protocol, company and RPS number come from shared state in
    ''' Util.Funcoes, not from parameters. pathArquivoAssinado is read only for sending and
    ''' validating batches, and nfse only for CancelarNfse. The certificate is optional.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, Optional certificado As X509Certificate2 = Nothing, Optional nfse As String = "") As DataTable
        ' Every branch adds its columns to this one table, so the schema depends on the path
        ' taken. The same object is returned on both the normal path and the failure path, so
        ' callers such as ElIssOnline.ConsultarNfse never receive Nothing. A call that reaches no
        ' city or service branch returns a table with no columns and no rows.
        Dim tabelaRetorno As DataTable = New DataTable
        ' One row variable serves the whole function. Each branch reassigns it with NewRow before
        ' filling it. Colatina's lot lookup later points it at rows that are already in the table.
        Dim linha As DataRow = Nothing
        ' Used only to load the signed batch file before sending or validating. The reply is
        ' parsed into its own XmlDocument at the end, so the two documents never share content.
        Dim xmlRetorno As New XmlDocument
        ' Holds the serialized reply of whichever service ran. After the branches, whether it is
        ' empty is the only test the function uses to choose between the no-reply box and saving
        ' the reply file.
        Dim cabecalho As String = ""
        ' Stays empty until autenticarContribuinte returns. Each city branch passes it to
        ' finalizarSessao at its end. Among the service calls, only the real batch send receives
        ' it.
        Dim transacao As String = ""
        ' Declared fresh on every call, so message text from an earlier call can never trigger the
        ' EL52/EL53/EL54 test. Every message loop below appends to it while walking one reply's
        ' messages.
        Dim erros As String = ""
        ' GetFileName keeps only the name and extension. For example, a signed file at
        ' "lotes\lote7.xml" gives "lote7.xml". An empty path gives an empty name, and arquivo is
        ' then PATH_Respostas alone.
        Dim arquivo_Assinado = System.IO.Path.GetFileName(pathArquivoAssinado)
        ' The reply file reuses the signed file's name inside PATH_Respostas. PATH_Respostas must
        ' therefore end with a path separator, because the two strings are joined without one.
        Dim arquivo As String = Util.Funcoes.PATH_Respostas & arquivo_Assinado
        ' The same configured URL goes to whichever city client is created below, so the
        ' configuration must hold the address of the service for the company's own city.
        Dim urlWS As String = Util.Funcoes.dadosConfigurador.UrlWebService
        ' This cleaned user is the one value sent both to authentication and to every later call,
        ' including the lookups and validations that send no token.
        Dim usuario As String = Util.Funcoes.LimpaCaracteres(Util.Funcoes.dadosConfigurador.Usuario)
        ' The stored password is decrypted here and sent as plain text to autenticarContribuinte.
        Dim senha As String = Util.Funcoes.decrypt(Util.Funcoes.dadosConfigurador.Senha)

        ' The Try spans client creation, authentication, every service call, the database updates
        ' and the reply file save, so a failure in any of them lands in the single Catch at the
        ' end. No rollback is attempted anywhere in this function.
        Try

            ' Each supported city uses its own generated client in a separate namespace. The
            ' company's Cidade must equal one of these unaccented names exactly. Any other value
            ' skips every branch and ends in the "no reply" message.
            If Util.Funcoes.dadosEmpresa.Cidade = "COLATINA" Then

                ' The reply types used in this branch (loteRpsResposta, situacaoLoteRps,
                ' nfseResposta, nfseRpsResposta) come from the same EL_ISSONLINE_Colatina
                ' namespace as the client. The same-named types in the other cities' namespaces
                ' are distinct types, so each branch must declare its variables from its own
                ' namespace.
                Dim elissonline As New EL_ISSONLINE_Colatina.RpsServiceService

                ' Setting Url replaces the address built into the generated client, so the
                ' endpoint always comes from the configuration.
                elissonline.Url = urlWS
                ' The configured timeout becomes the web service client timeout, which the client
                ' counts in milliseconds.
                elissonline.Timeout = Util.Funcoes.dadosConfigurador.Timeout

                ' A certificate is attached only when one is supplied; without it the call relies
                ' on user and password alone.
                If certificado IsNot Nothing Then
                    ' ClientCertificates belongs to this client instance, so the certificate
                    ' applies to every request the client makes in this call, authentication
                    ' included.
                    elissonline.ClientCertificates.Add(certificado)
                End If

                ' The proxy is set up before the first request, which is the authentication just
                ' below, so every request in this branch goes through the same proxy settings.
                Util.Funcoes.ConfigurarPROXY(elissonline)

                ' The token returned by the authentication call is kept in transacao. Only
                ' EnviarLoteRpsEnvio passes it on; the other service calls send just the user and
                ' their own key.
                transacao = elissonline.autenticarContribuinte(usuario, senha)



                ' Outside production, Colatina ignores servico altogether. Every call only
                ' validates the signed batch with ValidarLoteRps. Nothing is sent, no protocol is
                ' stored and no log or RPS row is updated, so status, lookup and cancel requests
                ' also just validate the file.
                If Not Util.Funcoes.dadosConfigurador.AmbienteProducao Then
                    ' The signed file is loaded and sent as its OuterXml string, so the file must
                    ' exist and hold well-formed XML or the load throws into the outer Catch.
                    xmlRetorno.Load(pathArquivoAssinado)

                    Dim loteRpsResposta As New EL_ISSONLINE_Colatina.loteRpsResposta

                    ' Validation sends the user and the signed XML text. The token in transacao is
                    ' not passed to this call.
                    loteRpsResposta = elissonline.ValidarLoteRps(usuario, xmlRetorno.OuterXml)
                    ' transformarObject_em_stringXML turns the reply object into text. The end of
                    ' the function parses that text with LoadXml and saves it, so the text must be
                    ' well-formed XML, and a non-empty value here is what leads to the reply file
                    ' being written.
                    cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                    ' An empty messages array still counts as present. The loop then adds no rows,
                    ' erros stays empty, no box appears, and the caller gets only the NumeroLote
                    ' and Mensagem columns with no rows.
                    If loteRpsResposta.mensagens IsNot Nothing Then
                        ' Columns are added only if missing. Each call builds its own table, so
                        ' the column set returned reflects just the branch that ran: NumeroLote
                        ' and Mensagem when there are messages, and the success columns otherwise.
                        If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                            ' The table is new for every call, so on this path these checks always
                            ' succeed and NumeroLote becomes the first column.
                            tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                        End If

                        If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                            tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                        End If

                        ' Messages are read in array order, so the rows keep the order in which
                        ' the service listed them.
                        For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                            ' NewRow returns a detached row shaped by the columns that exist at
                            ' that moment, which is why the columns are added before the loop.
                            ' Rows.Add attaches it.
                            linha = tabelaRetorno.NewRow
                            ' Every row is tagged with the batch number from shared state, not
                            ' with a value from the reply.
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                            ' In the validation path, erros feeds only the EL code test below.
                            ' Neither branch here passes it to a log.
                            erros = erros & loteRpsResposta.mensagens(i) & "|"
                            tabelaRetorno.Rows.Add(linha)
                        Next

                        ' Matching is by substring over the joined text, so a code is found
                        ' wherever it sits in any message. A text such as "EL530" also counts as
                        ' EL53. Or evaluates all three Contains calls, which does not change the
                        ' result.
                        If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                            ' MsgBox is modal, so the function waits here until the user closes
                            ' the box. Only then are the rows cleared and the function continues.
                            MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                            ' Clear removes the rows but keeps the columns, so the caller receives
                            ' an empty table shaped for messages.
                            tabelaRetorno.Rows.Clear()
                        End If
                    Else
                        ' A reply with no messages is taken as accepted and shows its reception
                        ' time and protocol. In this validation path the protocol is only
                        ' displayed, not stored.
                        If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                            tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                        End If

                        If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                            tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                        End If

                        If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                            tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                        End If


                        ' One row is added for an accepted validation, whatever number of RPS the
                        ' signed file holds.
                        linha = tabelaRetorno.NewRow
                        linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                        ' The service returns an ISO-like timestamp. The first 19 characters hold
                        ' the date and time in yyyy-MM-ddTHH:mm:ss form. Any offset or fraction
                        ' after them is dropped, and the T becomes a space. A shorter value is
                        ' kept whole.
                        linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                        ' numeroProtocolo only goes into the table here. vPROTOCOLO keeps its
                        ' earlier value, so a status or lot lookup that follows still uses the
                        ' protocol of an earlier real send.
                        linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                        tabelaRetorno.Rows.Add(linha)
                    End If

                Else
                    ' The production Select has no Case Else and no TesteEnviarLoteRps case for
                    ' Colatina. Any other servico makes no service call, leaves cabecalho empty
                    ' and ends in the "no reply" message with an empty table.
                    Select Case servico
                        ' In Colatina, only this case and only in production sends a batch for
                        ' real. It is also the only Colatina case that confirms the transaction.
                        Case Enumeradores.Servicos.EnviarLoteRpsEnvio
                            ' The signed file is loaded just before the send. If the file is
                            ' missing or malformed, Load throws before any batch is sent, the
                            ' commit below is never reached, and the Catch shows the error.
                            xmlRetorno.Load(pathArquivoAssinado)

                            Dim loteRpsResposta As New EL_ISSONLINE_Colatina.loteRpsResposta

                            ' The send passes the user, the authentication token and the whole
                            ' signed XML as one string.
                            loteRpsResposta = elissonline.EnviarLoteRpsEnvio(usuario, transacao, xmlRetorno.OuterXml)
                            ' cabecalho is filled before the commit and before the messages are
                            ' checked. Unless a later step throws, the reply file is therefore
                            ' saved for accepted and rejected batches alike.
                            cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                            ' The transaction is confirmed as soon as the service replies, before
                            ' its messages are checked. Batches the service rejects are therefore
                            ' committed as well. If EnviarLoteRpsEnvio throws, this line is not
                            ' reached and control goes to the outer Catch.
                            Util.Funcoes.confirmarSqlTransaction()

                            ' A reply that carries messages is treated as rejected. Only a reply
                            ' with no messages is recorded as sent and has its protocol stored.
                            If loteRpsResposta.mensagens IsNot Nothing Then
                                ' Rejected send: the table gets NumeroLote and Mensagem columns
                                ' with one row per message, and the batch is already committed at
                                ' this point.
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                    tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                                End If

                                For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                                    linha = tabelaRetorno.NewRow
                                    linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                    linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                                    ' Messages are joined with a trailing "|" after each one. For
                                    ' example, messages "A" and "B" give "A|B|". This joined text
                                    ' is what the EL code test checks and what the log receives.
                                    erros = erros & loteRpsResposta.mensagens(i) & "|"
                                    tabelaRetorno.Rows.Add(linha)
                                Next

                                ' Any message containing EL52, EL53 or EL54 shows all messages in
                                ' a box and clears the rows. The caller then gets the message
                                ' columns with no rows, and the error log update is skipped for
                                ' this reply. Any other set of messages is logged as "Processado
                                ' com Erro" with the joined text.
                                If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                    MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                    tabelaRetorno.Rows.Clear()
                                Else
                                    'Gravar Log
                                    UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now, "", "Processado com Erro", erros)

                                End If
                            Else
                                ' Accepted send: after the table row, this path stores the
                                ' protocol in vPROTOCOLO and logs the batch as "Enviado" with the
                                ' trimmed reception time as text. A rejected send instead logs
                                ' Date.Now as a Date value and an empty protocol.
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                                    tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                                    tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                                End If

                                ' On acceptance, the table gets one row with the batch, the
                                ' reception time trimmed to seconds and the protocol.
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                ' Left with 19 keeps the yyyy-MM-ddTHH:mm:ss part. For example,
                                ' "YYYY-MM-DDT10:20:30.5-03:00" becomes "YYYY-MM-DD 10:20:30". If
                                ' dataRecebimento is Nothing, Left returns an empty string, so the
                                ' cell is empty and nothing throws.
                                linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                                linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                                tabelaRetorno.Rows.Add(linha)

                                ' The protocol is kept in shared state so that later
                                ' ConsultarSituacao and ConsultarLoteRps calls for this batch can
                                ' use it. Only a send with no messages sets it.
                                Util.Funcoes.vPROTOCOLO = loteRpsResposta.numeroProtocolo
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " "), loteRpsResposta.numeroProtocolo, "Enviado")
                            End If
                        ' A status reply with messages is logged as an error. A reply without
                        ' messages adds only the situation to the table and writes no log.
                        Case Enumeradores.Servicos.ConsultarSituacao
                            ' Status lookup in production. When mensagens is present,
                            ' situacaoLoteRps1 is not read, even if the service also filled it.
                            Dim situacaoLoteRps As New EL_ISSONLINE_Colatina.situacaoLoteRps

                            ' Status and batch lookups always use the protocol held in
                            ' Util.Funcoes.vPROTOCOLO, not a parameter. It must hold the protocol
                            ' of the batch named by vNUMEROLOTE, either from an earlier send or
                            ' set by the caller.
                            situacaoLoteRps = elissonline.ConsultarSituacaoLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                            ' The status reply is serialized before any check, so it is saved to
                            ' file whether it holds messages or a situation.
                            cabecalho = Util.Funcoes.transformarObject_em_stringXML(situacaoLoteRps)
                            If situacaoLoteRps.mensagens IsNot Nothing Then
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                    tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                                End If

                                For i As Integer = 0 To situacaoLoteRps.mensagens.Length - 1
                                    linha = tabelaRetorno.NewRow
                                    linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                    linha.Item("Mensagem") = situacaoLoteRps.mensagens(i)
                                    erros = erros & situacaoLoteRps.mensagens(i) & "|"
                                    tabelaRetorno.Rows.Add(linha)
                                Next

                                ' Codes EL52 to EL54 stop here with a box and no rows. Any other
                                ' set of messages falls to the Else, which logs "Processado com
                                ' Erro" with an empty date, the current vPROTOCOLO and a sixth
                                ' argument True that the send path does not pass.
                                If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                    MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                    tabelaRetorno.Rows.Clear()
                                Else
                                    'Gravar Log
                                    UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                                End If
                            Else
                                ' No messages: one row with the batch and its situation. This path
                                ' calls neither UPDATE_EnviosLoteRps nor UPDATE_RPS.
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                    tabelaRetorno.Columns.Add("Situacao", GetType(String))
                                End If

                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                ' The situation value is copied as the service returns it, with no
                                ' translation of its code.
                                linha.Item("Situacao") = situacaoLoteRps.situacaoLoteRps1
                                tabelaRetorno.Rows.Add(linha)
                            End If

                        ' A lot lookup returns either a list of notes or a list of messages; notes
                        ' are checked first.
                        Case Enumeradores.Servicos.ConsultarLoteRps
                            Dim nfseResposta As New EL_ISSONLINE_Colatina.nfseResposta

                            ' Uses the protocol in vPROTOCOLO. If no batch has been sent or loaded
                            ' in this session, the lookup goes out with whatever value that field
                            ' already holds.
                            nfseResposta = elissonline.ConsultarLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                            ' Serialized before the branches below, so a reply with neither notes
                            ' nor messages is still saved, and its non-empty cabecalho prevents
                            ' the no-reply box.
                            cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseResposta)
                            ' When notasFiscais is present, any messages in the same reply are
                            ' ignored. When neither notes nor messages come back, the table has no
                            ' columns, but the reply is still saved to file.
                            If nfseResposta.notasFiscais IsNot Nothing Then
                                ' The note columns are created whenever notasFiscais is present.
                                ' An empty array still creates them all and adds no rows, but it
                                ' still logs "NFS-e Gerada" and hands UPDATE_RPS an empty table.
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                    tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                                End If

                                ' Columns are created in this order, so the displayed column order
                                ' is fixed here. "URL NFS-e" is created for Colatina but never
                                ' filled in its loop.
                                If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                    tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                    tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                    tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Numero") Then
                                    tabelaRetorno.Columns.Add("Numero", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                    tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                    tabelaRetorno.Columns.Add("Situacao", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("URL NFS-e") Then
                                    tabelaRetorno.Columns.Add("URL NFS-e", GetType(String))
                                End If

                                ' One row is added per note returned, in the order the service
                                ' sends them.
                                For i As Integer = 0 To nfseResposta.notasFiscais.Length - 1
                                    linha = tabelaRetorno.NewRow
                                    linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                    ' The processing date gets the same 19-character trim as the
                                    ' reception time, giving "yyyy-MM-dd HH:mm:ss" text with a
                                    ' space in place of the T.
                                    linha.Item("DataProcessamento") = Left(nfseResposta.notasFiscais(i).dataProcessamento, 19).Replace("T", " ")
                                    ' idNfseCancelada is copied as it comes. Nothing in this loop
                                    ' derives a cancelled state from it.
                                    linha.Item("ID NFS-e Cancelada") = nfseResposta.notasFiscais(i).idNfseCancelada
                                    linha.Item("ID Nota") = nfseResposta.notasFiscais(i).idNota
                                    linha.Item("ID Rps") = nfseResposta.notasFiscais(i).idRps
                                    ' numero is the NFS-e number placed in "Numero". The
                                    ' service-order loop below reads it back from that column for
                                    ' RegistraEventoEmissaoNFSeOS.
                                    linha.Item("Numero") = nfseResposta.notasFiscais(i).numero
                                    ' rpsNumero is kept as returned. The loop below reads it from
                                    ' "Rps Numero" and passes it to VerificaRPSgeradaOS unchanged.
                                    linha.Item("Rps Numero") = nfseResposta.notasFiscais(i).rpsNumero
                                    ' In the lot lookup, situacao is copied raw, so a cancelled
                                    ' note shows "C" here, while the cancellation and RPS lookups
                                    ' show "Cancelada".
                                    linha.Item("Situacao") = nfseResposta.notasFiscais(i).situacao

                                    tabelaRetorno.Rows.Add(linha)
                                Next

                                ' The batch is logged as "NFS-e Gerada" only after every note row
                                ' is in the table.
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", "", True)

                                ' UPDATE_RPS receives the whole table, so it must run after the
                                ' loop to see every note.
                                UPDATE_RPS(tabelaRetorno)

                                ' dataCan starts empty and is handed to VerificaRPSgeradaOS, which
                                ' can set it. Only Colatina's ConsultarLoteRps takes this step;
                                ' the other cities and the other services do not call these two
                                ' functions.
                                For j As Integer = 0 To tabelaRetorno.Rows.Count - 1
                                    ' Rows are read back after UPDATE_RPS has run, so this loop
                                    ' works on the same DataRow objects that UPDATE_RPS received
                                    ' and sees any values that call left in them.
                                    linha = tabelaRetorno.Rows(j)
                                    ' Declared with an initializer inside the loop, so it is reset
                                    ' to empty for every note. A value VerificaRPSgeradaOS sets
                                    ' for one note cannot carry into the next.
                                    Dim dataCan As String = String.Empty
                                    ' Each note's RPS number and NFS-e number go to
                                    ' VerificaRPSgeradaOS and RegistraEventoEmissaoNFSeOS. dataCan
                                    ' is passed so VerificaRPSgeradaOS can fill it before the event
                                    ' is registered.
                                    If Util.Funcoes.VerificaRPSgeradaOS(linha.Item("Rps Numero"), Util.Funcoes.vSERIE, dataCan) Then
                                        ' Both calls receive the RPS number exactly as the service
                                        ' returned it, without the four-character strip used in
                                        ' the cancellation update. The series comes from vSERIE,
                                        ' not from the reply. The event is registered only when
                                        ' VerificaRPSgeradaOS returns True.
                                        Util.Funcoes.RegistraEventoEmissaoNFSeOS(linha.Item("Numero"), Util.Funcoes.vSERIE, linha.Item("Rps Numero"), dataCan)
                                    End If
                                Next
                            ElseIf nfseResposta.mensagens IsNot Nothing Then
                                ' This branch runs only when the reply has no notes; its messages
                                ' are logged the same way as a rejected send.
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                    tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                                End If

                                For i As Integer = 0 To nfseResposta.mensagens.Length - 1
                                    linha = tabelaRetorno.NewRow
                                    linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                    linha.Item("Mensagem") = nfseResposta.mensagens(i)
                                    erros = erros & nfseResposta.mensagens(i) & "|"
                                    tabelaRetorno.Rows.Add(linha)
                                Next

                                ' Unlike the rejected send, which logs Date.Now and an empty
                                ' protocol, the Else here logs an empty date, the current
                                ' vPROTOCOLO and True as a sixth argument. EL52 to EL54 skip the
                                ' log and leave an empty table.
                                If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                    MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                    tabelaRetorno.Rows.Clear()
                                Else
                                    'Gravar Log
                                    UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)

                                End If
                            End If

                        ' Cancelling uses the nfse argument as given and needs no batch file or
                        ' authentication token.
                        Case Enumeradores.Servicos.CancelarNfse
                            Dim nfseRpsResposta As New EL_ISSONLINE_Colatina.nfseRpsResposta

                            ' Only nfse and the user are sent; vNUMEROLOTE is used later only to
                            ' find the RPS row to mark.
                            nfseRpsResposta = elissonline.CancelarNfseEnvio(usuario, nfse)
                            ' The cancellation reply is serialized before its messages or its note
                            ' are read, so it is saved to file whether the cancellation was
                            ' accepted or refused.
                            cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                            ' When mensagens is Nothing, the single note in nfeRpsNotaFiscal is
                            ' read directly. If that is Nothing as well, the first access throws
                            ' and control goes to the outer Catch, and no reply file is written.
                            If nfseRpsResposta.mensagens IsNot Nothing Then
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                    tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                                End If

                                For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                    linha = tabelaRetorno.NewRow
                                    linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                    linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                    ' Cancellation messages are joined with no separator, unlike
                                    ' the other services, so several messages run together in
                                    ' erros. The EL code test below still finds the codes, because
                                    ' it only searches for substrings.
                                    erros += nfseRpsResposta.mensagens(i)
                                    tabelaRetorno.Rows.Add(linha)
                                Next

                                ' A cancellation error is never logged. Messages without EL52,
                                ' EL53 or EL54 stay in the returned table, and nothing else is
                                ' done with them.
                                If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                    ' Because no separator is added, two messages "EL52 x" and
                                    ' "EL53 y" appear in the box as "EL52 xEL53 y".
                                    MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                    tabelaRetorno.Rows.Clear()
                                End If
                            Else
                                ' Accepted cancellation: eight columns, from NumeroLote to
                                ' Situacao, with one row and no "URL NFS-e" column.
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                    tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                    tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                    tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                    tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Numero") Then
                                    tabelaRetorno.Columns.Add("Numero", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                    tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                    tabelaRetorno.Columns.Add("Situacao", GetType(String))
                                End If

                                ' A cancellation reply without messages carries a single note, so
                                ' exactly one row is added.
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                ' The processing date is shown as trimmed text. The same trimmed
                                ' text is parsed again below to fill DataCancelamento, so the
                                ' table and the database show the same moment.
                                linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                                linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                                linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                                linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                                linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                                ' rpsNumero is shown exactly as returned, year prefix included.
                                ' Only the database update below strips the first four characters.
                                linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                                ' A situacao of "C" is shown as "Cancelada"; any other code passes
                                ' through unchanged.
                                linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                                ' The row is added before the database step, so the table is
                                ' complete even when the update is skipped or fails.
                                tabelaRetorno.Rows.Add(linha)

                                ' A failure anywhere in this update, including date parsing or the
                                ' SQL call, is caught and dropped. The row already added to
                                ' tabelaRetorno stays, so the returned table can show "Cancelada"
                                ' even if the RPS row was not changed.
                                Try
                                    ' The RPS table is touched only when the service reports the
                                    ' note as cancelled ("C"). A reply with any other situacao
                                    ' only adds the row to the returned table.
                                    If nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C" Then
                                        ' A new command is created for each accepted cancellation
                                        ' and disposed by Using. Disposing the command does not
                                        ' close the shared connection it uses.
                                        Using sqlcmd As New SqlClient.SqlCommand
                                            ' Only an RPS row that matches the current batch, RPS
                                            ' number, NFS-e number, company and environment all at
                                            ' once gets the cancellation date and status "C".
                                            ' Cancelling a note that belongs to a batch other than
                                            ' vNUMEROLOTE updates no row and raises no error.
                                            sqlcmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente"
                                            ' The command takes the shared connection as it is and
                                            ' never opens it, so strConn1 must already be open
                                            ' when a cancellation reply arrives.
                                            sqlcmd.Connection = Util.Funcoes.strConn1
                                            ' The cancellation date comes from the first 19
                                            ' characters of dataProcessamento, with T replaced by
                                            ' a space. The result is parsed with CDate under the
                                            ' current culture and written as text in yyyy/MM/dd
                                            ' HH:mm:ss form. The slash in the format is the
                                            ' culture's date separator. A value CDate cannot read
                                            ' throws here and is caught by the empty Catch below.
                                            sqlcmd.Parameters.AddWithValue("@DataCancelamento", Format(CDate(Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")), "yyyy/MM/dd HH:mm:ss"))
                                            ' The status written is the literal "C", the same code
                                            ' the service returns for a cancelled note.
                                            sqlcmd.Parameters.AddWithValue("@Status", "C")
                                            sqlcmd.Parameters.AddWithValue("@NumeroLote", Util.Funcoes.vNUMEROLOTE)
                                            ' Turns the returned RPS number back into the number
                                            ' stored in the RPS table. Val reads what follows the
                                            ' four-digit year prefix, whatever year it carries. For
                                            ' example, "YYYY0000123" becomes "0000123" and then 123.
                                            sqlcmd.Parameters.AddWithValue("@NumeroRPS", Val(Mid(nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero, 5)))
                                            ' numero is passed as the service returned it, with no
                                            ' Val conversion, so it must equal the stored
                                            ' NumeroNFSe exactly for the row to match.
                                            sqlcmd.Parameters.AddWithValue("@NumeroNFSe", nfseRpsResposta.nfeRpsNotaFiscal.numero)
                                            ' Val keeps only the leading numeric part of
                                            ' vCODEMPRESA and returns 0 if it has none. For
                                            ' example, "12" gives 12.
                                            sqlcmd.Parameters.AddWithValue("@CodEmpresa", Val(Util.Funcoes.vCODEMPRESA))
                                            ' AmbienteProducao fills RPSProducao, so a
                                            ' cancellation reply received in production never
                                            ' touches rows recorded in the test environment, and
                                            ' the reverse also holds.
                                            sqlcmd.Parameters.AddWithValue("@Ambiente", Util.Funcoes.dadosConfigurador.AmbienteProducao)
                                            ' The affected-row count is not read, so an update
                                            ' that matches no row looks the same to the caller as
                                            ' one that matches.
                                            sqlcmd.ExecuteNonQuery()
                                        End Using
                                    End If
                                Catch
                                End Try

                            End If
                        ' The RPS lookup logs "NFS-e Gerada" and updates RPS rows on success, but
                        ' unlike ConsultarLoteRps it does not check the service order.
                        Case Enumeradores.Servicos.ConsultarNfsePorRps

                            Dim nfseRpsResposta As New EL_ISSONLINE_Colatina.nfseRpsResposta

                            ' Colatina looks up an RPS by a key made of the current year followed
                            ' by vNOTAi padded to seven digits. For example, vNOTAi "123" gives
                            ' "0000123" and then "YYYY0000123". A vNOTAi of seven digits or more
                            ' is not padded. The user goes in the second argument, not the first.
                            nfseRpsResposta = elissonline.ConsultarNfseRpsEnvio(Date.Now.Year & Util.Funcoes.vNOTAi.PadLeft(7, "0"), usuario)
                            ' Serialized before the messages are checked, so the RPS lookup reply
                            ' is saved under the signed file's name even when it reports an error.
                            cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                            ' A reply with messages produces only message rows. A reply without
                            ' messages is read through nfeRpsNotaFiscal, which must then be
                            ' present.
                            If nfseRpsResposta.mensagens IsNot Nothing Then
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                    tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                                End If

                                For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                    linha = tabelaRetorno.NewRow
                                    linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                    linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                    erros = erros & nfseRpsResposta.mensagens(i) & "|"
                                    tabelaRetorno.Rows.Add(linha)
                                Next
                                If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                    MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                    tabelaRetorno.Rows.Clear()
                                Else
                                    'Gravar Log
                                    UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                                End If
                            Else
                                ' The success table for this lookup has nine columns: the eight
                                ' note columns plus "URL NFS-e". It always has exactly one row.
                                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                    tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                    tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                    tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                    tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                    tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Numero") Then
                                    tabelaRetorno.Columns.Add("Numero", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                    tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                    tabelaRetorno.Columns.Add("Situacao", GetType(String))
                                End If

                                If Not tabelaRetorno.Columns.Contains("URL NFS-e") Then
                                    tabelaRetorno.Columns.Add("URL NFS-e", GetType(String))
                                End If

                                ' One row for the single note returned. "URL NFS-e" exists but
                                ' stays empty here.
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                                linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                                linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                                linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                                linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                                linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                                ' Unlike the lot lookup, this maps "C" to "Cancelada", so the same
                                ' note can show "C" in one lookup and "Cancelada" in the other.
                                linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                                tabelaRetorno.Rows.Add(linha)

                                ' A successful RPS lookup marks the whole batch in vNUMEROLOTE as
                                ' "NFS-e Gerada", even though only one note was queried.
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", "", True)

                                ' UPDATE_RPS receives a one-row table here, while the lot lookup
                                ' passes every note of the batch.
                                UPDATE_RPS(tabelaRetorno)
                            End If
                    End Select
                End If
                ' finalizarSessao runs after both the validation path and the production path. If
                ' any earlier step throws, control jumps to the Catch and this call is skipped, so
                ' the session opened above is not finished.
                elissonline.finalizarSessao(transacao)
            ElseIf Util.Funcoes.dadosEmpresa.Cidade = "VALENCA" Then

                ' Valença has the same send, status, lookup and cancel services as Colatina's
                ' production path, plus TesteEnviarLoteRps. It has no separate rule for the
                ' non-production environment.
                Dim elissonline As New EL_ISSONLINE_Valenca.RpsServiceService

                ' Valença repeats Colatina's client setup on its own client type: the configured
                ' URL, the configured timeout and the optional certificate.
                elissonline.Url = urlWS
                elissonline.Timeout = Util.Funcoes.dadosConfigurador.Timeout

                If certificado IsNot Nothing Then
                    elissonline.ClientCertificates.Add(certificado)
                End If

                Util.Funcoes.ConfigurarPROXY(elissonline)

                ' Authentication runs before the Select for every servico, so even the calls that
                ' never send the token open a session first.
                transacao = elissonline.autenticarContribuinte(usuario, senha)


                ' For Valença, as for Colatina, the session stays open until the service call
                ' below has used its token, and finalizarSessao closes it afterwards.
                ' Valença has no Case Else. A servico not listed makes no call, leaves cabecalho
                ' empty and ends in the "no reply" message.
                Select Case servico
                    ' Valença sends for real in any environment. Here AmbienteProducao affects
                    ' only the RPS update after an accepted cancellation.
                    Case Enumeradores.Servicos.EnviarLoteRpsEnvio
                        xmlRetorno.Load(pathArquivoAssinado)

                        Dim loteRpsResposta As New EL_ISSONLINE_Valenca.loteRpsResposta

                        ' This is the only Valença service call that receives the authentication
                        ' token.
                        loteRpsResposta = elissonline.EnviarLoteRpsEnvio(usuario, transacao, xmlRetorno.OuterXml)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                        ' As for Colatina, the commit happens before the reply is inspected, so it
                        ' covers both accepted and rejected batches.
                        Util.Funcoes.confirmarSqlTransaction()

                        If loteRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                                ' Each message gets a trailing "|". For example, a single message
                                ' "M1" gives "M1|", and that text is what both the EL code test
                                ' and the error log receive.
                                erros = erros & loteRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            ' Codes EL52 to EL54 show a box and leave no rows. Otherwise the batch
                            ' is logged "Processado com Erro" with Date.Now and no protocol, and
                            ' the commit above stays in force.
                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now, "", "Processado com Erro", erros)

                            End If
                        Else
                            ' Accepted send: one row with the batch, the trimmed reception time
                            ' and the protocol, followed by the vPROTOCOLO update and the
                            ' "Enviado" log.
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                                tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                                tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                            linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                            tabelaRetorno.Rows.Add(linha)

                            ' The Valença send keeps the protocol in shared state for the later
                            ' status and lookup calls.
                            Util.Funcoes.vPROTOCOLO = loteRpsResposta.numeroProtocolo
                            'Gravar Log
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " "), loteRpsResposta.numeroProtocolo, "Enviado")
                        End If
                    ' The status lookup is keyed by vPROTOCOLO, with the same handling of messages
                    ' and situation as in Colatina.
                    Case Enumeradores.Servicos.ConsultarSituacao
                        Dim situacaoLoteRps As New EL_ISSONLINE_Valenca.situacaoLoteRps

                        situacaoLoteRps = elissonline.ConsultarSituacaoLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(situacaoLoteRps)
                        If situacaoLoteRps.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To situacaoLoteRps.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = situacaoLoteRps.mensagens(i)
                                erros = erros & situacaoLoteRps.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            ' Other sets of messages are logged "Processado com Erro" with an
                            ' empty date and the current vPROTOCOLO. A situation reply is never
                            ' logged.
                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("Situacao") = situacaoLoteRps.situacaoLoteRps1
                            tabelaRetorno.Rows.Add(linha)
                        End If

                    Case Enumeradores.Servicos.ConsultarLoteRps
                        Dim nfseResposta As New EL_ISSONLINE_Valenca.nfseResposta

                        ' Uses vPROTOCOLO, so it depends on a prior send or on the caller setting
                        ' that field.
                        nfseResposta = elissonline.ConsultarLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseResposta)
                        ' When notasFiscais is present, any messages in the same reply are
                        ' ignored. An empty notes array still logs "NFS-e Gerada" and passes a
                        ' table with no rows to UPDATE_RPS.
                        If nfseResposta.notasFiscais IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("URL NFS-e") Then
                                ' Adding a column with no type gives it the default type, String,
                                ' the same as the other columns.
                                tabelaRetorno.Columns.Add("URL NFS-e")
                            End If


                            ' One row per note, in reply order, each with its own URL built from
                            ' that note's idNota.
                            For i As Integer = 0 To nfseResposta.notasFiscais.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("DataProcessamento") = Left(nfseResposta.notasFiscais(i).dataProcessamento, 19).Replace("T", " ")
                                linha.Item("ID NFS-e Cancelada") = nfseResposta.notasFiscais(i).idNfseCancelada
                                linha.Item("ID Nota") = nfseResposta.notasFiscais(i).idNota
                                linha.Item("ID Rps") = nfseResposta.notasFiscais(i).idRps
                                linha.Item("Numero") = nfseResposta.notasFiscais(i).numero
                                linha.Item("Rps Numero") = nfseResposta.notasFiscais(i).rpsNumero
                                ' situacao is copied raw in the lot lookup. Only the cancellation
                                ' and RPS lookups turn "C" into "Cancelada".
                                linha.Item("Situacao") = nfseResposta.notasFiscais(i).situacao
                                ' The authenticity URL comes from a configured template. {CNPJ}
                                ' becomes the company CNPJ and {CV} becomes the note's idNota. A
                                ' template without these markers is used unchanged.
                                linha.Item("URL NFS-e") = Util.Funcoes.dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", Util.Funcoes.dadosEmpresa.CNPJ).Replace("{CV}", nfseResposta.notasFiscais(i).idNota)
                                ' The row is added with its URL already set. For example, the
                                ' template "A{CNPJ}B{CV}" with CNPJ "11" and idNota "7" gives
                                ' "A11B7". String.Replace replaces every occurrence, so a marker
                                ' that appears twice is filled twice.
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            ' The log and the RPS update run only after all note rows, URLs
                            ' included, are in the table.
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", "", True)

                            ' UPDATE_RPS receives the whole table, URL column included. Valença's
                            ' lot lookup has no VerificaRPSgeradaOS step, unlike Colatina's.
                            UPDATE_RPS(tabelaRetorno)

                        ElseIf nfseResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseResposta.mensagens(i)
                                erros = erros & nfseResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)

                            End If
                        End If

                    Case Enumeradores.Servicos.CancelarNfse
                        Dim nfseRpsResposta As New EL_ISSONLINE_Valenca.nfseRpsResposta

                        ' The Valença cancellation follows the Colatina rules: messages run
                        ' together with no separator and are never logged.
                        nfseRpsResposta = elissonline.CancelarNfseEnvio(usuario, nfse)
                        ' Serialized before the messages are checked, so the cancellation reply is
                        ' saved to file whatever the outcome.
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                        If nfseRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                erros += nfseRpsResposta.mensagens(i)
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            End If
                        Else
                            ' An accepted cancellation gets the same eight columns as in Colatina,
                            ' without a URL column.
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                            linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                            linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                            linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                            linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                            linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                            ' Only "C" becomes "Cancelada". The same test on situacao decides
                            ' below whether the RPS row is updated.
                            linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                            tabelaRetorno.Rows.Add(linha)

                            ' The inner Try stops a failed database update from reaching the outer
                            ' Catch, so the reply file is still saved and the table is returned
                            ' the normal way.
                            Try
                                If nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C" Then
                                    Using sqlcmd As New SqlClient.SqlCommand
                                        ' The row must match the batch, the RPS number, the NFS-e
                                        ' number, the company and the environment. None of these
                                        ' comes from this function's parameters; each comes from
                                        ' shared state or from the reply.
                                        sqlcmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente"
                                        sqlcmd.Connection = Util.Funcoes.strConn1
                                        ' As for Colatina, the date text is parsed under the
                                        ' current culture and any failure is dropped by the empty
                                        ' Catch.
                                        sqlcmd.Parameters.AddWithValue("@DataCancelamento", Format(CDate(Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")), "yyyy/MM/dd HH:mm:ss"))
                                        sqlcmd.Parameters.AddWithValue("@Status", "C")
                                        sqlcmd.Parameters.AddWithValue("@NumeroLote", Util.Funcoes.vNUMEROLOTE)
                                        ' Strips the four-digit year prefix from the RPS number
                                        ' before Val reads it. For example, "YYYY0000045" becomes
                                        ' 45 whatever year YYYY is.
                                        sqlcmd.Parameters.AddWithValue("@NumeroRPS", Val(Mid(nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero, 5)))
                                        ' NumeroNFSe is compared with numero exactly as returned,
                                        ' while NumeroRPS and CodEmpresa go through Val first.
                                        sqlcmd.Parameters.AddWithValue("@NumeroNFSe", nfseRpsResposta.nfeRpsNotaFiscal.numero)
                                        ' The company code is read with Val, so a non-numeric code
                                        ' matches company 0.
                                        sqlcmd.Parameters.AddWithValue("@CodEmpresa", Val(Util.Funcoes.vCODEMPRESA))
                                        sqlcmd.Parameters.AddWithValue("@Ambiente", Util.Funcoes.dadosConfigurador.AmbienteProducao)
                                        ' The affected-row count is discarded, so a cancellation
                                        ' that matches no RPS row is not reported anywhere.
                                        sqlcmd.ExecuteNonQuery()
                                    End Using
                                End If
                            Catch
                            End Try

                        End If
                    Case Enumeradores.Servicos.ConsultarNfsePorRps
                        Dim nfseRpsResposta As New EL_ISSONLINE_Valenca.nfseRpsResposta

                        ' Valença sends vNOTAi unchanged as the RPS key, with no year prefix and
                        ' no zero padding. This differs from Colatina and Castelo, which prepend
                        ' the current year and pad to seven digits.
                        nfseRpsResposta = elissonline.ConsultarNfseRpsEnvio(Util.Funcoes.vNOTAi, usuario)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                        ' Messages lead to the same EL code test and error log as the lot lookup.
                        ' A reply without messages must carry nfeRpsNotaFiscal.
                        If nfseRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                erros = erros & nfseRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        Else
                            ' The success table has eight columns and no "URL NFS-e", unlike the
                            ' Colatina and Castelo RPS lookups.
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            ' The Valença RPS lookup only fills the table. It writes no log and
                            ' does not update RPS rows, unlike Aracruz and Castelo.
                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                            linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                            linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                            linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                            linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                            linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                            linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                            tabelaRetorno.Rows.Add(linha)
                        End If
                    ' The test send only validates the batch. It commits nothing, keeps no
                    ' protocol and writes no log.
                    Case Enumeradores.Servicos.TesteEnviarLoteRps
                        ' Valença has its own test case. Loading the signed file can throw before
                        ' validation, just as in the real send.
                        xmlRetorno.Load(pathArquivoAssinado)

                        Dim loteRpsResposta As New EL_ISSONLINE_Valenca.loteRpsResposta

                        ' The signed XML goes to ValidarLoteRps with the user only; no
                        ' authentication token is sent.
                        loteRpsResposta = elissonline.ValidarLoteRps(usuario, xmlRetorno.OuterXml)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                        ' A rejected validation yields message rows and, for EL52 to EL54, the
                        ' box. Neither branch of this case calls a log.
                        If loteRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                                erros = erros & loteRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                                tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                                tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                            End If

                            ' An accepted validation shows its reception time and protocol, but
                            ' the protocol is not kept in vPROTOCOLO.
                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                            linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                            tabelaRetorno.Rows.Add(linha)
                        End If
                End Select
                ' Closes the session for every listed servico. A servico outside the Select still
                ' authenticates and then reaches this call without any other request.
                elissonline.finalizarSessao(transacao)

            ElseIf Util.Funcoes.dadosEmpresa.Cidade = "SIMOES FILHO" Then

                ' Simões Filho uses its own generated client, with the same services and flow as
                ' Valença.
                Dim elissonline As New EL_ISSONLINE_SimoesFilho.RpsServiceService

                ' The client setup is the same as in the other cities, using the
                ' EL_ISSONLINE_SimoesFilho types.
                elissonline.Url = urlWS
                elissonline.Timeout = Util.Funcoes.dadosConfigurador.Timeout

                If certificado IsNot Nothing Then
                    elissonline.ClientCertificates.Add(certificado)
                End If

                Util.Funcoes.ConfigurarPROXY(elissonline)

                ' The token from this call is passed only to the real send and then to
                ' finalizarSessao.
                transacao = elissonline.autenticarContribuinte(usuario, senha)


                ' No Case Else here either. A servico not listed leaves cabecalho empty and gives
                ' the "no reply" message.
                Select Case servico
                    ' Simões Filho, like Valença, sends for real whatever AmbienteProducao says.
                    ' Only Colatina switches to validation outside production.
                    Case Enumeradores.Servicos.EnviarLoteRpsEnvio
                        xmlRetorno.Load(pathArquivoAssinado)

                        Dim loteRpsResposta As New EL_ISSONLINE_SimoesFilho.loteRpsResposta

                        loteRpsResposta = elissonline.EnviarLoteRpsEnvio(usuario, transacao, xmlRetorno.OuterXml)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                        ' The commit happens right after the reply, before the messages decide
                        ' whether the batch counts as sent.
                        Util.Funcoes.confirmarSqlTransaction()

                        ' A rejected send leaves the batch committed. It is logged "Processado com
                        ' Erro" unless EL52, EL53 or EL54 appear, and vPROTOCOLO keeps its
                        ' previous value.
                        If loteRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                                erros = erros & loteRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now, "", "Processado com Erro", erros)

                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                                tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                                tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            ' The same 19-character trim as elsewhere. A reply without
                            ' dataRecebimento gives an empty cell and an empty date in the
                            ' "Enviado" log.
                            linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                            linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                            tabelaRetorno.Rows.Add(linha)

                            ' The protocol is kept in shared state only when the send came back
                            ' without messages.
                            Util.Funcoes.vPROTOCOLO = loteRpsResposta.numeroProtocolo
                            'Gravar Log
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " "), loteRpsResposta.numeroProtocolo, "Enviado")
                        End If
                    ' The status lookup uses whatever protocol vPROTOCOLO holds at the time,
                    ' whichever call or caller last set it.
                    Case Enumeradores.Servicos.ConsultarSituacao
                        Dim situacaoLoteRps As New EL_ISSONLINE_SimoesFilho.situacaoLoteRps

                        situacaoLoteRps = elissonline.ConsultarSituacaoLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(situacaoLoteRps)
                        If situacaoLoteRps.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To situacaoLoteRps.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = situacaoLoteRps.mensagens(i)
                                erros = erros & situacaoLoteRps.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("Situacao") = situacaoLoteRps.situacaoLoteRps1
                            tabelaRetorno.Rows.Add(linha)
                        End If

                    ' Simões Filho's lot lookup builds eight note columns, with no URL column and
                    ' no VerificaRPSgeradaOS step.
                    Case Enumeradores.Servicos.ConsultarLoteRps
                        Dim nfseResposta As New EL_ISSONLINE_SimoesFilho.nfseResposta

                        nfseResposta = elissonline.ConsultarLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseResposta)
                        ' For Simões Filho no "URL NFS-e" column is created, so this table has one
                        ' column fewer than Valença's or Castelo's.
                        If nfseResposta.notasFiscais IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            ' One row per returned note, with situacao kept as the raw code.
                            For i As Integer = 0 To nfseResposta.notasFiscais.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("DataProcessamento") = Left(nfseResposta.notasFiscais(i).dataProcessamento, 19).Replace("T", " ")
                                linha.Item("ID NFS-e Cancelada") = nfseResposta.notasFiscais(i).idNfseCancelada
                                linha.Item("ID Nota") = nfseResposta.notasFiscais(i).idNota
                                linha.Item("ID Rps") = nfseResposta.notasFiscais(i).idRps
                                linha.Item("Numero") = nfseResposta.notasFiscais(i).numero
                                linha.Item("Rps Numero") = nfseResposta.notasFiscais(i).rpsNumero
                                linha.Item("Situacao") = nfseResposta.notasFiscais(i).situacao

                                tabelaRetorno.Rows.Add(linha)
                            Next

                            ' The batch is logged as generated only after every note row is in the
                            ' table.
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", "", True)

                            ' For this city, UPDATE_RPS receives a table without a "URL NFS-e"
                            ' column.
                            UPDATE_RPS(tabelaRetorno)

                        ElseIf nfseResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseResposta.mensagens(i)
                                erros = erros & nfseResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        End If

                    Case Enumeradores.Servicos.CancelarNfse
                        Dim nfseRpsResposta As New EL_ISSONLINE_SimoesFilho.nfseRpsResposta

                        ' nfse is passed as the caller formatted it. Nothing in this function
                        ' builds or checks it.
                        nfseRpsResposta = elissonline.CancelarNfseEnvio(usuario, nfse)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                        ' A refused cancellation produces message rows only and leaves the RPS
                        ' table untouched.
                        If nfseRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                ' The messages are joined with no separator, and a cancellation
                                ' with messages is never logged.
                                erros += nfseRpsResposta.mensagens(i)
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            End If
                        Else
                            ' An accepted cancellation produces a single row. The database update
                            ' below runs only when situacao is "C".
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                            linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                            linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                            linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                            linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                            linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                            linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                            tabelaRetorno.Rows.Add(linha)

                            Try
                                If nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C" Then
                                    Using sqlcmd As New SqlClient.SqlCommand
                                        sqlcmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente"
                                        sqlcmd.Connection = Util.Funcoes.strConn1
                                        ' The date is parsed with CDate and written as yyyy/MM/dd
                                        ' HH:mm:ss. Any parse error is dropped by the Catch below.
                                        sqlcmd.Parameters.AddWithValue("@DataCancelamento", Format(CDate(Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")), "yyyy/MM/dd HH:mm:ss"))
                                        sqlcmd.Parameters.AddWithValue("@Status", "C")
                                        sqlcmd.Parameters.AddWithValue("@NumeroLote", Util.Funcoes.vNUMEROLOTE)
                                        ' The year prefix is removed before Val reads the RPS
                                        ' number, as in the other cities.
                                        sqlcmd.Parameters.AddWithValue("@NumeroRPS", Val(Mid(nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero, 5)))
                                        sqlcmd.Parameters.AddWithValue("@NumeroNFSe", nfseRpsResposta.nfeRpsNotaFiscal.numero)
                                        ' The company code comes from vCODEMPRESA through Val. For
                                        ' example, "7" gives 7.
                                        sqlcmd.Parameters.AddWithValue("@CodEmpresa", Val(Util.Funcoes.vCODEMPRESA))
                                        sqlcmd.Parameters.AddWithValue("@Ambiente", Util.Funcoes.dadosConfigurador.AmbienteProducao)
                                        sqlcmd.ExecuteNonQuery()
                                    End Using
                                End If
                            Catch
                            End Try

                        End If
                    Case Enumeradores.Servicos.ConsultarNfsePorRps
                        Dim nfseRpsResposta As New EL_ISSONLINE_SimoesFilho.nfseRpsResposta

                        ' Simões Filho passes vNOTAi exactly as held in Util.Funcoes, with no year
                        ' prefix or padding, followed by the user.
                        nfseRpsResposta = elissonline.ConsultarNfseRpsEnvio(Util.Funcoes.vNOTAi, usuario)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                        ' A reply with messages is logged "Processado com Erro" unless EL52 to
                        ' EL54 appear. The vPROTOCOLO in that log is whatever was stored last, not
                        ' a value taken from this RPS.
                        If nfseRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                erros = erros & nfseRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        Else
                            ' A Simões Filho RPS lookup fills the table only; it writes no log and
                            ' does not update RPS rows.
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            ' A single row built from nfeRpsNotaFiscal, with "C" shown as
                            ' "Cancelada".
                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                            linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                            linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                            linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                            linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                            linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                            linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                            tabelaRetorno.Rows.Add(linha)
                        End If
                    ' As for the other cities, the test send validates only and keeps no protocol.
                    Case Enumeradores.Servicos.TesteEnviarLoteRps
                        ' The signed batch is loaded for validation only. No token is sent, and
                        ' the transaction is not confirmed.
                        xmlRetorno.Load(pathArquivoAssinado)

                        Dim loteRpsResposta As New EL_ISSONLINE_SimoesFilho.loteRpsResposta

                        loteRpsResposta = elissonline.ValidarLoteRps(usuario, xmlRetorno.OuterXml)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                        If loteRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                                erros = erros & loteRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            ' EL52 to EL54 clear the rows. Any other messages stay in the table,
                            ' and nothing is logged.
                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                                tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                                tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                            linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                            tabelaRetorno.Rows.Add(linha)
                        End If
                End Select
                ' The session is closed after the Select. An exception inside the Select skips
                ' this call.
                elissonline.finalizarSessao(transacao)
            ElseIf Util.Funcoes.dadosEmpresa.Cidade = "ARACRUZ" Then

                ' Aracruz follows the same flow as Simões Filho, with its own generated client.
                Dim elissonline As New EL_ISSONLINE_Aracruz.RpsServiceService

                ' The same setup as the other clients, so the configured URL must be the address
                ' of the Aracruz service.
                elissonline.Url = urlWS
                elissonline.Timeout = Util.Funcoes.dadosConfigurador.Timeout

                If certificado IsNot Nothing Then
                    elissonline.ClientCertificates.Add(certificado)
                End If

                Util.Funcoes.ConfigurarPROXY(elissonline)

                ' Authentication happens once per call of this function. Nothing here keeps the
                ' token between calls.
                transacao = elissonline.autenticarContribuinte(usuario, senha)


                Select Case servico
                    ' Aracruz sends for real in any environment. Only Colatina switches to
                    ' validation outside production.
                    Case Enumeradores.Servicos.EnviarLoteRpsEnvio
                        xmlRetorno.Load(pathArquivoAssinado)

                        Dim loteRpsResposta As New EL_ISSONLINE_Aracruz.loteRpsResposta

                        ' The user, the token and the whole signed XML go out in one request.
                        loteRpsResposta = elissonline.EnviarLoteRpsEnvio(usuario, transacao, xmlRetorno.OuterXml)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                        ' Confirmed before the reply's messages are checked, so rejected batches
                        ' are committed too.
                        Util.Funcoes.confirmarSqlTransaction()

                        ' A rejected batch gets message rows and, unless EL52 to EL54 appear, a
                        ' "Processado com Erro" log with Date.Now.
                        If loteRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                                erros = erros & loteRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now, "", "Processado com Erro", erros)

                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                                tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                                tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                            linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                            tabelaRetorno.Rows.Add(linha)

                            ' The protocol is stored for later status and lookup calls only when
                            ' no messages came back.
                            Util.Funcoes.vPROTOCOLO = loteRpsResposta.numeroProtocolo
                            'Gravar Log
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " "), loteRpsResposta.numeroProtocolo, "Enviado")
                        End If
                    ' The status lookup is keyed by vPROTOCOLO. A reply with messages is logged as
                    ' an error, and a situation reply is only shown.
                    Case Enumeradores.Servicos.ConsultarSituacao
                        Dim situacaoLoteRps As New EL_ISSONLINE_Aracruz.situacaoLoteRps

                        situacaoLoteRps = elissonline.ConsultarSituacaoLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(situacaoLoteRps)
                        If situacaoLoteRps.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To situacaoLoteRps.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = situacaoLoteRps.mensagens(i)
                                erros = erros & situacaoLoteRps.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("Situacao") = situacaoLoteRps.situacaoLoteRps1
                            tabelaRetorno.Rows.Add(linha)
                        End If

                    ' The lot lookup builds eight note columns, with no URL column and no
                    ' VerificaRPSgeradaOS step.
                    Case Enumeradores.Servicos.ConsultarLoteRps
                        Dim nfseResposta As New EL_ISSONLINE_Aracruz.nfseResposta

                        nfseResposta = elissonline.ConsultarLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseResposta)
                        ' Aracruz creates no "URL NFS-e" column for lot lookups.
                        If nfseResposta.notasFiscais IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            ' Notes are added in reply order, each tagged with vNUMEROLOTE rather
                            ' than with a batch number taken from the reply.
                            For i As Integer = 0 To nfseResposta.notasFiscais.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("DataProcessamento") = Left(nfseResposta.notasFiscais(i).dataProcessamento, 19).Replace("T", " ")
                                linha.Item("ID NFS-e Cancelada") = nfseResposta.notasFiscais(i).idNfseCancelada
                                linha.Item("ID Nota") = nfseResposta.notasFiscais(i).idNota
                                linha.Item("ID Rps") = nfseResposta.notasFiscais(i).idRps
                                linha.Item("Numero") = nfseResposta.notasFiscais(i).numero
                                linha.Item("Rps Numero") = nfseResposta.notasFiscais(i).rpsNumero
                                linha.Item("Situacao") = nfseResposta.notasFiscais(i).situacao

                                tabelaRetorno.Rows.Add(linha)
                            Next

                            ' The log and UPDATE_RPS run after every note has been added.
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", "", True)

                            UPDATE_RPS(tabelaRetorno)
                        ElseIf nfseResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseResposta.mensagens(i)
                                erros = erros & nfseResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            ' Codes EL52 to EL54 clear the rows and skip the log. Any other
                            ' messages are logged against the current vPROTOCOLO.
                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        End If

                    ' The nfse value goes to the service unchanged. vNUMEROLOTE and vCODEMPRESA
                    ' matter only to the RPS update after an accepted cancellation.
                    Case Enumeradores.Servicos.CancelarNfse
                        Dim nfseRpsResposta As New EL_ISSONLINE_Aracruz.nfseRpsResposta

                        nfseRpsResposta = elissonline.CancelarNfseEnvio(usuario, nfse)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                        If nfseRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                ' Messages are joined with no separator; a cancellation with
                                ' messages is not logged.
                                erros += nfseRpsResposta.mensagens(i)
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            ' One row for the returned note. This table has no URL column.
                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                            linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                            linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                            linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                            linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                            linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                            linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                            tabelaRetorno.Rows.Add(linha)

                            Try
                                ' Only a situacao of exactly "C" updates the row. Under VB's
                                ' default binary comparison, a lowercase "c" does not match.
                                If nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C" Then
                                    Using sqlcmd As New SqlClient.SqlCommand
                                        ' All five WHERE conditions must hold at once for the row
                                        ' to be updated.
                                        sqlcmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente"
                                        sqlcmd.Connection = Util.Funcoes.strConn1
                                        ' Same date conversion as the other cities. A parse
                                        ' failure leaves the RPS row unchanged and raises no
                                        ' error.
                                        sqlcmd.Parameters.AddWithValue("@DataCancelamento", Format(CDate(Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")), "yyyy/MM/dd HH:mm:ss"))
                                        sqlcmd.Parameters.AddWithValue("@Status", "C")
                                        sqlcmd.Parameters.AddWithValue("@NumeroLote", Util.Funcoes.vNUMEROLOTE)
                                        ' Removing the first four characters drops the year
                                        ' prefix, whatever year it carries.
                                        sqlcmd.Parameters.AddWithValue("@NumeroRPS", Val(Mid(nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero, 5)))
                                        sqlcmd.Parameters.AddWithValue("@NumeroNFSe", nfseRpsResposta.nfeRpsNotaFiscal.numero)
                                        sqlcmd.Parameters.AddWithValue("@CodEmpresa", Val(Util.Funcoes.vCODEMPRESA))
                                        sqlcmd.Parameters.AddWithValue("@Ambiente", Util.Funcoes.dadosConfigurador.AmbienteProducao)
                                        sqlcmd.ExecuteNonQuery()
                                    End Using
                                End If
                            Catch
                            End Try

                        End If
                    Case Enumeradores.Servicos.ConsultarNfsePorRps
                        Dim nfseRpsResposta As New EL_ISSONLINE_Aracruz.nfseRpsResposta

                        ' Aracruz passes vNOTAi unchanged as the RPS key. Any formatting the
                        ' service needs must already be in vNOTAi.
                        nfseRpsResposta = elissonline.ConsultarNfseRpsEnvio(Util.Funcoes.vNOTAi, usuario)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                        ' Messages lead to the EL code test and otherwise to an error log. The
                        ' success path reads nfeRpsNotaFiscal directly.
                        If nfseRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                erros = erros & nfseRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                            linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                            linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                            linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                            linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                            linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                            linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                            tabelaRetorno.Rows.Add(linha)

                            ' On success, an Aracruz RPS lookup marks the batch as generated and
                            ' updates RPS rows, unlike Valença and Simões Filho.
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", "", True)

                            ' UPDATE_RPS receives the one-row table, as in the Colatina and
                            ' Castelo RPS lookups.
                            UPDATE_RPS(tabelaRetorno)
                        End If
                    ' Validation only: nothing is committed and no protocol is stored.
                    Case Enumeradores.Servicos.TesteEnviarLoteRps
                        ' The test send loads the signed file like the real send, but calls
                        ' ValidarLoteRps instead.
                        xmlRetorno.Load(pathArquivoAssinado)

                        Dim loteRpsResposta As New EL_ISSONLINE_Aracruz.loteRpsResposta

                        ' The user and the XML are sent, with no token.
                        loteRpsResposta = elissonline.ValidarLoteRps(usuario, xmlRetorno.OuterXml)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                        If loteRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                                erros = erros & loteRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                                tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                                tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                            linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                            tabelaRetorno.Rows.Add(linha)
                        End If
                End Select
                ' Closes the Aracruz session. This call is skipped if anything above threw.
                elissonline.finalizarSessao(transacao)
            ElseIf Util.Funcoes.dadosEmpresa.Cidade = "CASTELO" Then

                ' Castelo builds URLs like Valença and formats its RPS keys like Colatina.
                Dim elissonline As New EL_ISSONLINE_Castelo.RpsServiceService

                ' The configured URL, the timeout and the optional certificate are applied to the
                ' Castelo client.
                elissonline.Url = urlWS
                elissonline.Timeout = Util.Funcoes.dadosConfigurador.Timeout

                If certificado IsNot Nothing Then
                    elissonline.ClientCertificates.Add(certificado)
                End If

                Util.Funcoes.ConfigurarPROXY(elissonline)

                transacao = elissonline.autenticarContribuinte(usuario, senha)

                Select Case servico
                    ' Castelo sends for real in any environment. The switch to validation outside
                    ' production exists only for Colatina.
                    Case Enumeradores.Servicos.EnviarLoteRpsEnvio
                        xmlRetorno.Load(pathArquivoAssinado)

                        Dim loteRpsResposta As New EL_ISSONLINE_Castelo.loteRpsResposta

                        loteRpsResposta = elissonline.EnviarLoteRpsEnvio(usuario, transacao, xmlRetorno.OuterXml)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                        ' Committed as soon as the reply arrives, whatever messages it carries.
                        Util.Funcoes.confirmarSqlTransaction()

                        ' Messages mean rejection. The batch stays committed and vPROTOCOLO is not
                        ' updated, so later status and lot lookups keep using the previous
                        ' protocol.
                        If loteRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                                erros = erros & loteRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now, "", "Processado com Erro", erros)

                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                                tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                                tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                            linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                            tabelaRetorno.Rows.Add(linha)

                            ' The protocol is kept for the next status or lookup call only after a
                            ' send with no messages.
                            Util.Funcoes.vPROTOCOLO = loteRpsResposta.numeroProtocolo
                            'Gravar Log
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " "), loteRpsResposta.numeroProtocolo, "Enviado")
                        End If
                    ' The status lookup uses the same handling as the other cities: messages are
                    ' logged, and a situation is only shown.
                    Case Enumeradores.Servicos.ConsultarSituacao
                        Dim situacaoLoteRps As New EL_ISSONLINE_Castelo.situacaoLoteRps

                        situacaoLoteRps = elissonline.ConsultarSituacaoLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(situacaoLoteRps)
                        If situacaoLoteRps.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To situacaoLoteRps.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = situacaoLoteRps.mensagens(i)
                                erros = erros & situacaoLoteRps.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            ' The situation is copied as returned.
                            linha.Item("Situacao") = situacaoLoteRps.situacaoLoteRps1
                            tabelaRetorno.Rows.Add(linha)
                        End If

                    ' Castelo's lot lookup, like Valença's, adds "URL NFS-e" and fills it for each
                    ' note, but it has no VerificaRPSgeradaOS step.
                    Case Enumeradores.Servicos.ConsultarLoteRps
                        Dim nfseResposta As New EL_ISSONLINE_Castelo.nfseResposta

                        nfseResposta = elissonline.ConsultarLoteRpsEnvio(usuario, Util.Funcoes.vPROTOCOLO)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseResposta)
                        If nfseResposta.notasFiscais IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("URL NFS-e") Then
                                tabelaRetorno.Columns.Add("URL NFS-e")
                            End If

                            ' Rows follow the order of notasFiscais, and each URL uses that note's
                            ' idNota.
                            For i As Integer = 0 To nfseResposta.notasFiscais.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("DataProcessamento") = Left(nfseResposta.notasFiscais(i).dataProcessamento, 19).Replace("T", " ")
                                linha.Item("ID NFS-e Cancelada") = nfseResposta.notasFiscais(i).idNfseCancelada
                                linha.Item("ID Nota") = nfseResposta.notasFiscais(i).idNota
                                linha.Item("ID Rps") = nfseResposta.notasFiscais(i).idRps
                                linha.Item("Numero") = nfseResposta.notasFiscais(i).numero
                                linha.Item("Rps Numero") = nfseResposta.notasFiscais(i).rpsNumero
                                linha.Item("Situacao") = nfseResposta.notasFiscais(i).situacao
                                ' The URL is built from the configured template, with the company
                                ' CNPJ in {CNPJ} and the note's idNota in {CV}.
                                linha.Item("URL NFS-e") = Util.Funcoes.dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", Util.Funcoes.dadosEmpresa.CNPJ).Replace("{CV}", nfseResposta.notasFiscais(i).idNota)
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            ' The batch is marked as generated only after every note and URL row
                            ' has been added.
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", "", True)

                            ' UPDATE_RPS receives the nine-column table, URLs included.
                            UPDATE_RPS(tabelaRetorno)

                        ElseIf nfseResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseResposta.mensagens(i)
                                erros = erros & nfseResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)

                            End If
                        End If

                    Case Enumeradores.Servicos.CancelarNfse
                        Dim nfseRpsResposta As New EL_ISSONLINE_Castelo.nfseRpsResposta

                        ' nfse is sent as given. The update after an accepted cancellation relies
                        ' on vNUMEROLOTE and vCODEMPRESA matching the cancelled note.
                        nfseRpsResposta = elissonline.CancelarNfseEnvio(usuario, nfse)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                        If nfseRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                ' Cancellation messages are joined with no separator and never
                                ' logged.
                                erros += nfseRpsResposta.mensagens(i)
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            ' One row for the single returned note, with no URL column.
                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                            linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                            linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                            linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                            linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                            linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                            linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                            tabelaRetorno.Rows.Add(linha)

                            Try
                                ' A situacao other than "C" leaves the RPS table untouched.
                                If nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C" Then
                                    Using sqlcmd As New SqlClient.SqlCommand
                                        ' The cancellation date and the status are set in one
                                        ' UPDATE statement, so for a given row both change
                                        ' together or neither does.
                                        sqlcmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente"
                                        sqlcmd.Connection = Util.Funcoes.strConn1
                                        ' The cancellation date is parsed under the current
                                        ' culture. Any failure is dropped by the surrounding
                                        ' Catch.
                                        sqlcmd.Parameters.AddWithValue("@DataCancelamento", Format(CDate(Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")), "yyyy/MM/dd HH:mm:ss"))
                                        sqlcmd.Parameters.AddWithValue("@Status", "C")
                                        sqlcmd.Parameters.AddWithValue("@NumeroLote", Util.Funcoes.vNUMEROLOTE)
                                        ' The year prefix is stripped before Val. For
                                        ' example, "YYYY0000007" becomes 7.
                                        sqlcmd.Parameters.AddWithValue("@NumeroRPS", Val(Mid(nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero, 5)))
                                        sqlcmd.Parameters.AddWithValue("@NumeroNFSe", nfseRpsResposta.nfeRpsNotaFiscal.numero)
                                        sqlcmd.Parameters.AddWithValue("@CodEmpresa", Val(Util.Funcoes.vCODEMPRESA))
                                        sqlcmd.Parameters.AddWithValue("@Ambiente", Util.Funcoes.dadosConfigurador.AmbienteProducao)
                                        sqlcmd.ExecuteNonQuery()
                                    End Using
                                End If
                            Catch
                            End Try

                        End If
                    Case Enumeradores.Servicos.ConsultarNfsePorRps
                        Dim nfseRpsResposta As New EL_ISSONLINE_Castelo.nfseRpsResposta

                        ' Castelo builds the same key as Colatina: the current year followed by
                        ' vNOTAi left-padded with zeros to seven characters. Valença, Simões Filho
                        ' and Aracruz send vNOTAi unchanged, so the caller must already supply it
                        ' in the form those services expect.
                        nfseRpsResposta = elissonline.ConsultarNfseRpsEnvio(Date.Now.Year & Util.Funcoes.vNOTAi.PadLeft(7, "0"), usuario)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(nfseRpsResposta)
                        ' With messages, EL52 to EL54 clear the rows, and any others are logged
                        ' against vNUMEROLOTE and vPROTOCOLO.
                        If nfseRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To nfseRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = nfseRpsResposta.mensagens(i)
                                erros = erros & nfseRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next
                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            Else
                                'Gravar Log
                                UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "Processado com Erro", erros, True)
                            End If
                        Else
                            ' The success table has nine columns, "URL NFS-e" included.
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataProcessamento") Then
                                tabelaRetorno.Columns.Add("DataProcessamento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID NFS-e Cancelada") Then
                                tabelaRetorno.Columns.Add("ID NFS-e Cancelada", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Nota") Then
                                tabelaRetorno.Columns.Add("ID Nota", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("ID Rps") Then
                                tabelaRetorno.Columns.Add("ID Rps", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Numero") Then
                                tabelaRetorno.Columns.Add("Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Rps Numero") Then
                                tabelaRetorno.Columns.Add("Rps Numero", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Situacao") Then
                                tabelaRetorno.Columns.Add("Situacao", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("URL NFS-e") Then
                                tabelaRetorno.Columns.Add("URL NFS-e", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataProcessamento") = Left(nfseRpsResposta.nfeRpsNotaFiscal.dataProcessamento, 19).Replace("T", " ")
                            linha.Item("ID NFS-e Cancelada") = nfseRpsResposta.nfeRpsNotaFiscal.idNfseCancelada
                            linha.Item("ID Nota") = nfseRpsResposta.nfeRpsNotaFiscal.idNota
                            linha.Item("ID Rps") = nfseRpsResposta.nfeRpsNotaFiscal.idRps
                            linha.Item("Numero") = nfseRpsResposta.nfeRpsNotaFiscal.numero
                            linha.Item("Rps Numero") = nfseRpsResposta.nfeRpsNotaFiscal.rpsNumero
                            ' Only "C" is translated. Any other code is shown as returned.
                            linha.Item("Situacao") = If(nfseRpsResposta.nfeRpsNotaFiscal.situacao = "C", "Cancelada", nfseRpsResposta.nfeRpsNotaFiscal.situacao)
                            tabelaRetorno.Rows.Add(linha)

                            ' On success, a Castelo RPS lookup marks the whole batch in
                            ' vNUMEROLOTE as generated and updates the RPS rows. "URL NFS-e" stays
                            ' empty.
                            UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, "", Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", "", True)

                            ' UPDATE_RPS receives the single-row table.
                            UPDATE_RPS(tabelaRetorno)

                        End If
                    ' The Castelo test send validates only; the protocol is shown but not stored.
                    Case Enumeradores.Servicos.TesteEnviarLoteRps
                        xmlRetorno.Load(pathArquivoAssinado)

                        Dim loteRpsResposta As New EL_ISSONLINE_Castelo.loteRpsResposta

                        ' Validation sends only the user and the XML. The token is not used.
                        loteRpsResposta = elissonline.ValidarLoteRps(usuario, xmlRetorno.OuterXml)
                        cabecalho = Util.Funcoes.transformarObject_em_stringXML(loteRpsResposta)
                        If loteRpsResposta.mensagens IsNot Nothing Then
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then
                                tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            End If

                            For i As Integer = 0 To loteRpsResposta.mensagens.Length - 1
                                linha = tabelaRetorno.NewRow
                                linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("Mensagem") = loteRpsResposta.mensagens(i)
                                erros = erros & loteRpsResposta.mensagens(i) & "|"
                                tabelaRetorno.Rows.Add(linha)
                            Next

                            ' EL52 to EL54 clear the rows. Other messages stay in the table and
                            ' are not logged.
                            If erros.Contains("EL52") = True Or erros.Contains("EL53") = True Or erros.Contains("EL54") = True Then
                                MsgBox(erros, MsgBoxStyle.Information, "Atenção")
                                tabelaRetorno.Rows.Clear()
                            End If
                        Else
                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then
                                tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then
                                tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))
                            End If

                            If Not tabelaRetorno.Columns.Contains("Protocolo") Then
                                tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                            End If

                            linha = tabelaRetorno.NewRow
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("DataRecebimento") = Left(loteRpsResposta.dataRecebimento, 19).Replace("T", " ")
                            linha.Item("Protocolo") = loteRpsResposta.numeroProtocolo
                            tabelaRetorno.Rows.Add(linha)
                        End If
                End Select
                ' The Castelo session is closed here. A company whose city matches none of the
                ' branches never reaches any finalizarSessao.
                elissonline.finalizarSessao(transacao)
            End If

            ' cabecalho is set only when one of the city and service branches received a reply. If
            ' it is empty, because of an unknown city, an unhandled servico or no reply, the user
            ' gets this message, no reply file is written and the table goes back as built.
            If String.IsNullOrWhiteSpace(cabecalho) Then
                ' The box is modal, so the function returns only after the user closes it.
                MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbNewLine _
                       & "- Bloqueio por Proxy ou FireWall;" & vbNewLine _
                       & "- Problemas com a conexão;" & vbNewLine _
                       & "- Problemas com o WebService;",
                       MsgBoxStyle.Information,
                       "Atenção")
            Else
                ' The serialized reply is parsed again and saved under the signed file's name in
                ' the replies folder. A later call for the same signed file overwrites the earlier
                ' reply file.
                Dim xml_retorno As New XmlDocument
                ' LoadXml throws if the serialized reply is not well-formed XML. The Catch then
                ' shows the error, and the file is not written.
                xml_retorno.LoadXml(cabecalho)
                ' Save creates or overwrites the file, and the folder must already exist.
                ' ElIssOnline.ConsultarNfse calls this function once per RPS with the same path,
                ' so only the last RPS reply remains in the file.
                xml_retorno.Save(arquivo)
            End If
            ' The function returns through its own name. The column set depends on the outcome, so
            ' callers must check for "Mensagem" before reading the success columns.
            TransmitirServicos = tabelaRetorno

        Catch ex As Exception
            ' Any exception, from the services, file loading, the database or parsing, is only
            ' shown to the user. The caller still gets the table with whatever columns and rows
            ' were added before the failure, and no reply file is saved.
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "TransmitirServicos. Servico: " & servico), MsgBoxStyle.Information, "Atenção")
            ' The caller gets the partly built table after the box is closed. Because it is never
            ' Nothing, ElIssOnline.ConsultarNfse merges it like any other reply.
            TransmitirServicos = tabelaRetorno
        End Try


    End Function


End Class
End Namespace
