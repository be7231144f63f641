' Builds ABRASF 2.04 request files for electronic service invoices (NFS-e), sends them to the
' municipal web service picked by the company's city, and passes saved replies to the shared
' ABRASF parser. The generation methods write an XML file through PadraoAbrasf at a path from
' Util.Funcoes.RetornaPathPorServico. They return that path, or an empty string after showing an
' error box. TransmitirServicos loads the file at the path it is given, sends it through a
' per-city generated client or as a hand-built SOAP envelope, and saves the reply under
' Util.Funcoes.PATH_Respostas with the same file name. All context comes from shared Util.Funcoes
' values such as dadosEmpresa, dadosConfigurador, vNUMEROLOTE and vSERIE, so these must be set
' before any call.
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml

Namespace Integracoes
''' <summary>
''' Holds only Shared methods and no fields; every call depends on the shared configuration in
''' Util.Funcoes rather than on instance state.
''' </summary>
Public Class El

    ''' <summary>
    ''' Writes the ABRASF 2.04 batch XML for the given notes to path and reports success as a
    ''' Boolean. It returns False only when generation throws, and the error box has already been
    ''' shown by then, so callers just stop.
    ''' </summary>
    Private Shared Function MontarXml(ByVal listaNotas As List(Of Models.NotaDados), ByVal path As String) As Boolean

        Try
            ' The city must match exactly and in upper case. BARREIRAS differs from every other
            ' city only in the fourth argument (False instead of True); all other arguments are
            ' identical between the two calls.
            If Util.Funcoes.dadosEmpresa.Cidade.Equals("BARREIRAS") Then
                PadraoAbrasf.GerarXmlEnvioLoteRpsV204(listaNotas, Util.Funcoes.vNUMEROLOTE, path, False, "http://www.abrasf.org.br/nfse.xsd", True, True, New System.Text.UTF8Encoding(False), True, True, True, False, False, False, 3000, False)
            Else
                PadraoAbrasf.GerarXmlEnvioLoteRpsV204(listaNotas, Util.Funcoes.vNUMEROLOTE, path, True, "http://www.abrasf.org.br/nfse.xsd", True, True, New System.Text.UTF8Encoding(False), True, True, True, False, False, False, 3000, False)
            End If

        Catch ex As Exception
            ' The error is shown here, so callers only need to check the False return.
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Sends the file at pathArquivoAssinado for the given service and writes the reply to
    ''' PATH_Respostas plus the same file name. True means a reply was obtained and recorded; False
    ''' means nothing came back and an error box was shown. CACHOEIRO DE ITAPEMIRIM, PETROLINA,
    ''' BARREIRAS and NOVA VENECIA use generated clients. Any other city value falls through to the
    ''' generic SOAP request sent to UrlWebService with the certificate.
    ''' </summary>
    Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal pathArquivoAssinado As String, ByVal certificado As X509Certificate2, Optional ByVal vMensagem As Boolean = True) As Boolean

        ' Retorno starts empty, and the catch uses that emptiness to tell "no reply at all" apart
        ' from "a reply arrived but later handling failed".
        Dim Retorno As String = String.Empty
        Dim Arquivo As String = System.IO.Path.GetFileName(pathArquivoAssinado)
        ' Example: a path C:\Lotes\lote12.xml gives the file name lote12.xml, so the reply is
        ' saved as PATH_Respostas & "lote12.xml"; the concatenation means PATH_Respostas has to
        ' end with a separator.
        Dim PathRetorno As String = Util.Funcoes.PATH_Respostas & Arquivo

        ' Fixed header sent with every operation and city, declaring layout version 2.04 in the
        ' same namespace passed to the generators. It travels as separate text in nfseCabecMsg,
        ' not inside the loaded document.
        Dim NfseCabecMsg As String = "<?xml version=""1.0"" encoding=""utf-8""?><cabecalho versao=""2.04"" xmlns=""http://www.abrasf.org.br/nfse.xsd""><versaoDados>2.04</versaoDados></cabecalho>"

        Dim xmlReq As New XmlDocument()

        Try
            ' The file is parsed once here, and each branch sends its re-serialized OuterXml
            ' rather than the raw file bytes. A missing or malformed file throws into the catch
            ' while Retorno is still empty, which shows an error and returns False.
            xmlReq.Load(pathArquivoAssinado)

            ' Cachoeiro de Itapemirim and Petrolina each use a single client whatever
            ' AmbienteProducao says. Each branch creates and opens a new client, runs one
            ' operation and closes it.
            If Util.Funcoes.dadosEmpresa.Cidade = "CACHOEIRO DE ITAPEMIRIM" Then
                Dim svc = New EL_CachoeiroItapemirim_P.nfseClient()
                svc.Open()

                ' Every operation wraps the same header and document in an input request object. A
                ' service value not listed here leaves Retorno empty, so the later LoadXml throws
                ' and the method ends in the error path returning False.
                If servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) Then
                    Dim recepcionarLoteRpsSincrono As New EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincrono()

                    recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest = New EL_CachoeiroItapemirim_P.input()
                    recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseCabecMsg = NfseCabecMsg
                    recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseDadosMsg = xmlReq.OuterXml

                    ' The client's result is placed in a new response wrapper and read straight
                    ' back. The node at index 1 of that collection is taken, its OuterXml is
                    ' cleaned by NormalizaXmlRespostaEL, and the result becomes Retorno.
                    Retorno = NormalizaXmlRespostaEL(New EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincronoResponse1() With {
                                                     .RecepcionarLoteRpsSincronoResponse = svc.RecepcionarLoteRpsSincrono(recepcionarLoteRpsSincrono)
                                                     }.RecepcionarLoteRpsSincronoResponse(1).OuterXml.ToString)

                ElseIf servico.Equals(Enumeradores.Servicos.ConsultarLoteRps) Then
                    Dim consultarLoteRps As New EL_CachoeiroItapemirim_P.ConsultarLoteRps()

                    consultarLoteRps.ConsultarLoteRpsRequest = New EL_CachoeiroItapemirim_P.input()
                    consultarLoteRps.ConsultarLoteRpsRequest.nfseCabecMsg = NfseCabecMsg
                    consultarLoteRps.ConsultarLoteRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                    Retorno = NormalizaXmlRespostaEL(New EL_CachoeiroItapemirim_P.ConsultarLoteRpsResponse1() With {
                                                     .ConsultarLoteRpsResponse = svc.ConsultarLoteRps(consultarLoteRps)
                                                     }.ConsultarLoteRpsResponse(1).OuterXml.ToString)
                ElseIf servico.Equals(Enumeradores.Servicos.ConsultarNfsePorRps) Then
                    Dim consultarNfsePorRps As New EL_CachoeiroItapemirim_P.ConsultarNfsePorRps()

                    consultarNfsePorRps.ConsultarNfsePorRpsRequest = New EL_CachoeiroItapemirim_P.input()
                    consultarNfsePorRps.ConsultarNfsePorRpsRequest.nfseCabecMsg = NfseCabecMsg
                    consultarNfsePorRps.ConsultarNfsePorRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                    Retorno = NormalizaXmlRespostaEL(New EL_CachoeiroItapemirim_P.ConsultarNfsePorRpsResponse1() With {
                                                     .ConsultarNfsePorRpsResponse = svc.ConsultarNfsePorRps(consultarNfsePorRps)
                                                     }.ConsultarNfsePorRpsResponse(1).OuterXml.ToString)

                ElseIf servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                    Dim cancelarNfse As New EL_CachoeiroItapemirim_P.CancelarNfse

                    cancelarNfse.CancelarNfseRequest = New EL_CachoeiroItapemirim_P.input()
                    cancelarNfse.CancelarNfseRequest.nfseCabecMsg = NfseCabecMsg
                    cancelarNfse.CancelarNfseRequest.nfseDadosMsg = xmlReq.OuterXml

                    Retorno = NormalizaXmlRespostaEL(New EL_CachoeiroItapemirim_P.CancelarNfseResponse1() With {
                                                      .CancelarNfseResponse = svc.CancelarNfse(cancelarNfse)
                                                      }.CancelarNfseResponse(1).OuterXml.ToString)

                End If

                ' A new client is created and opened for each transmission, and it is closed after
                ' its single call.
                svc.Close()

            ElseIf Util.Funcoes.dadosEmpresa.Cidade = "PETROLINA" Then
                ' Same flow as the Cachoeiro branch, using the Petrolina client types.
                Dim svc = New EL_Petrolina_P.nfseClient()
                svc.Open()

                If servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) Then
                    Dim recepcionarLoteRpsSincrono As New EL_Petrolina_P.RecepcionarLoteRpsSincrono()

                    recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest = New EL_Petrolina_P.input()
                    recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseCabecMsg = NfseCabecMsg
                    recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseDadosMsg = xmlReq.OuterXml

                    Retorno = NormalizaXmlRespostaEL(New EL_Petrolina_P.RecepcionarLoteRpsSincronoResponse1() With {
                                                     .RecepcionarLoteRpsSincronoResponse = svc.RecepcionarLoteRpsSincrono(recepcionarLoteRpsSincrono)
                                                     }.RecepcionarLoteRpsSincronoResponse(1).OuterXml.ToString)

                ElseIf servico.Equals(Enumeradores.Servicos.ConsultarLoteRps) Then
                    Dim consultarLoteRps As New EL_Petrolina_P.ConsultarLoteRps()

                    consultarLoteRps.ConsultarLoteRpsRequest = New EL_Petrolina_P.input()
                    consultarLoteRps.ConsultarLoteRpsRequest.nfseCabecMsg = NfseCabecMsg
                    consultarLoteRps.ConsultarLoteRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                    Retorno = NormalizaXmlRespostaEL(New EL_Petrolina_P.ConsultarLoteRpsResponse1() With {
                                                     .ConsultarLoteRpsResponse = svc.ConsultarLoteRps(consultarLoteRps)
                                                     }.ConsultarLoteRpsResponse(1).OuterXml.ToString)
                ElseIf servico.Equals(Enumeradores.Servicos.ConsultarNfsePorRps) Then
                    Dim consultarNfsePorRps As New EL_Petrolina_P.ConsultarNfsePorRps()

                    consultarNfsePorRps.ConsultarNfsePorRpsRequest = New EL_Petrolina_P.input()
                    consultarNfsePorRps.ConsultarNfsePorRpsRequest.nfseCabecMsg = NfseCabecMsg
                    consultarNfsePorRps.ConsultarNfsePorRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                    Retorno = NormalizaXmlRespostaEL(New EL_Petrolina_P.ConsultarNfsePorRpsResponse1() With {
                                                     .ConsultarNfsePorRpsResponse = svc.ConsultarNfsePorRps(consultarNfsePorRps)
                                                     }.ConsultarNfsePorRpsResponse(1).OuterXml.ToString)
                ElseIf servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                    Dim cancelarNfse As New EL_Petrolina_P.CancelarNfse

                    cancelarNfse.CancelarNfseRequest = New EL_Petrolina_P.input()
                    cancelarNfse.CancelarNfseRequest.nfseCabecMsg = NfseCabecMsg
                    cancelarNfse.CancelarNfseRequest.nfseDadosMsg = xmlReq.OuterXml

                    Retorno = NormalizaXmlRespostaEL(New EL_Petrolina_P.CancelarNfseResponse1() With {
                                                      .CancelarNfseResponse = svc.CancelarNfse(cancelarNfse)
                                                      }.CancelarNfseResponse(1).OuterXml.ToString)

                End If

                svc.Close()
            ElseIf Util.Funcoes.dadosEmpresa.Cidade.Equals("BARREIRAS") Then
                ' Barreiras and Nova Venecia are the only cities that choose their client by
                ' AmbienteProducao, using the _P client in production.
                If Util.Funcoes.dadosConfigurador.AmbienteProducao Then
                    Dim svc = New EL_Barreiras_P.nfseClient()

                    svc.Open()

                    If servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) Then
                        Dim recepcionarLoteRpsSincrono As New EL_Barreiras_P.RecepcionarLoteRpsSincrono()
                        recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest = New EL_Barreiras_P.input()
                        recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseCabecMsg = NfseCabecMsg
                        recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Barreiras_P.RecepcionarLoteRpsSincronoResponse1() With {
                                                     .RecepcionarLoteRpsSincronoResponse = svc.RecepcionarLoteRpsSincrono(recepcionarLoteRpsSincrono)
                                                     }.RecepcionarLoteRpsSincronoResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.EnviarLoteRps) Then
                        ' Besides the synchronous batch, Barreiras in production also handles
                        ' EnviarLoteRps through the RecepcionarLoteRps operation.
                        Dim recepcionarLoteRps As New EL_Barreiras_P.RecepcionarLoteRps()
                        recepcionarLoteRps.RecepcionarLoteRpsRequest = New EL_Barreiras_P.input()
                        recepcionarLoteRps.RecepcionarLoteRpsRequest.nfseCabecMsg = NfseCabecMsg
                        recepcionarLoteRps.RecepcionarLoteRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Barreiras_P.RecepcionarLoteRpsResponse1() With {
                                                     .RecepcionarLoteRpsResponse = svc.RecepcionarLoteRps(recepcionarLoteRps)
                                                     }.RecepcionarLoteRpsResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.ConsultarLoteRps) Then
                        Dim consultarLoteRps As New EL_Barreiras_P.ConsultarLoteRps()
                        consultarLoteRps.ConsultarLoteRpsRequest = New EL_Barreiras_P.input()
                        consultarLoteRps.ConsultarLoteRpsRequest.nfseCabecMsg = NfseCabecMsg
                        consultarLoteRps.ConsultarLoteRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Barreiras_P.ConsultarLoteRpsResponse1() With {
                                                     .ConsultarLoteRpsResponse = svc.ConsultarLoteRps(consultarLoteRps)
                                                     }.ConsultarLoteRpsResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.ConsultarNfsePorRps) Then
                        Dim consultarNfseRps As New EL_Barreiras_P.ConsultarNfsePorRps()
                        consultarNfseRps.ConsultarNfsePorRpsRequest = New EL_Barreiras_P.input()
                        consultarNfseRps.ConsultarNfsePorRpsRequest.nfseCabecMsg = NfseCabecMsg
                        consultarNfseRps.ConsultarNfsePorRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Barreiras_P.ConsultarNfsePorRpsResponse1() With {
                                                     .ConsultarNfsePorRpsResponse = svc.ConsultarNfsePorRps(consultarNfseRps)
                                                     }.ConsultarNfsePorRpsResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                        Dim cancelarNfse As New EL_Barreiras_P.CancelarNfse()
                        cancelarNfse.CancelarNfseRequest = New EL_Barreiras_P.input()
                        cancelarNfse.CancelarNfseRequest.nfseCabecMsg = NfseCabecMsg
                        cancelarNfse.CancelarNfseRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Barreiras_P.CancelarNfseResponse1() With {
                                                     .CancelarNfseResponse = svc.CancelarNfse(cancelarNfse)
                                                     }.CancelarNfseResponse(1).OuterXml.ToString)


                    End If

                    svc.Close()
                Else
                    ' Outside production Barreiras uses the _H client, with the same four
                    ' operations that Cachoeiro and Petrolina offer.
                    Dim svc = New EL_Barreiras_H.nfseClient()

                    svc.Open()

                    If servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) Then
                        Dim recepcionarLoteRpsSincrono As New EL_Barreiras_H.RecepcionarLoteRpsSincrono()
                        recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest = New EL_Barreiras_H.input()
                        recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseCabecMsg = NfseCabecMsg
                        recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Barreiras_H.RecepcionarLoteRpsSincronoResponse1() With {
                                                     .RecepcionarLoteRpsSincronoResponse = svc.RecepcionarLoteRpsSincrono(recepcionarLoteRpsSincrono)
                                                     }.RecepcionarLoteRpsSincronoResponse(1).OuterXml.ToString)


                    ElseIf servico.Equals(Enumeradores.Servicos.ConsultarLoteRps) Then
                        Dim consultarLoteRps As New EL_Barreiras_H.ConsultarLoteRps()
                        consultarLoteRps.ConsultarLoteRpsRequest = New EL_Barreiras_H.input()
                        consultarLoteRps.ConsultarLoteRpsRequest.nfseCabecMsg = NfseCabecMsg
                        consultarLoteRps.ConsultarLoteRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Barreiras_H.ConsultarLoteRpsResponse1() With {
                                                     .ConsultarLoteRpsResponse = svc.ConsultarLoteRps(consultarLoteRps)
                                                     }.ConsultarLoteRpsResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.ConsultarNfsePorRps) Then
                        Dim consultarNfseRps As New EL_Barreiras_H.ConsultarNfsePorRps()
                        consultarNfseRps.ConsultarNfsePorRpsRequest = New EL_Barreiras_H.input()
                        consultarNfseRps.ConsultarNfsePorRpsRequest.nfseCabecMsg = NfseCabecMsg
                        consultarNfseRps.ConsultarNfsePorRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Barreiras_H.ConsultarNfsePorRpsResponse1() With {
                                                     .ConsultarNfsePorRpsResponse = svc.ConsultarNfsePorRps(consultarNfseRps)
                                                     }.ConsultarNfsePorRpsResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                        Dim cancelarNfse As New EL_Barreiras_H.CancelarNfse()
                        cancelarNfse.CancelarNfseRequest = New EL_Barreiras_H.input()
                        cancelarNfse.CancelarNfseRequest.nfseCabecMsg = NfseCabecMsg
                        cancelarNfse.CancelarNfseRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Barreiras_H.CancelarNfseResponse1() With {
                                                     .CancelarNfseResponse = svc.CancelarNfse(cancelarNfse)
                                                     }.CancelarNfseResponse(1).OuterXml.ToString)

                    End If

                    svc.Close()
                End If
            ElseIf Util.Funcoes.dadosEmpresa.Cidade.Equals("NOVA VENECIA") Then

                ' For Nova Venecia the municipal registration text is replaced by
                ' ChaveAutenticacao before sending. Only elements exactly equal to the built
                ' string change. Example: with IM 12345 and key ABC,
                ' <InscricaoMunicipal>12345</InscricaoMunicipal> becomes
                ' <InscricaoMunicipal>ABC</InscricaoMunicipal>, while an element carrying a prefix
                ' or extra whitespace is left as it is.
                Dim xmlReqString = xmlReq.OuterXml.Replace(String.Format("<InscricaoMunicipal>{0}</InscricaoMunicipal>", Util.Funcoes.dadosEmpresa.IM), String.Format("<InscricaoMunicipal>{0}</InscricaoMunicipal>", Util.Funcoes.dadosConfigurador.ChaveAutenticacao))

                ' With AmbienteProducao False no call is made here, so Retorno stays empty and the
                ' later LoadXml sends the method to the error path returning False.
                If Util.Funcoes.dadosConfigurador.AmbienteProducao Then
                    Dim svc = New EL_Nova_Venecia_P.nfseClient()

                    svc.Open()

                    If servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) Then
                        Dim recepcionarLoteRpsSincrono As New EL_Nova_Venecia_P.RecepcionarLoteRpsSincrono()
                        recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest = New EL_Nova_Venecia_P.input()
                        recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseCabecMsg = NfseCabecMsg
                        recepcionarLoteRpsSincrono.RecepcionarLoteRpsSincronoRequest.nfseDadosMsg = xmlReqString

                        Retorno = NormalizaXmlRespostaEL(New EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse1 With {
                                                     .RecepcionarLoteRpsSincronoResponse = svc.RecepcionarLoteRpsSincrono(recepcionarLoteRpsSincrono)
                                                     }.RecepcionarLoteRpsSincronoResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.EnviarLoteRps) Then
                        Dim recepcionarLoteRps As New EL_Nova_Venecia_P.RecepcionarLoteRps()
                        recepcionarLoteRps.RecepcionarLoteRpsRequest = New EL_Nova_Venecia_P.input()
                        recepcionarLoteRps.RecepcionarLoteRpsRequest.nfseCabecMsg = NfseCabecMsg
                        recepcionarLoteRps.RecepcionarLoteRpsRequest.nfseDadosMsg = xmlReq.OuterXml

                        Retorno = NormalizaXmlRespostaEL(New EL_Nova_Venecia_P.RecepcionarLoteRpsResponse1() With {
                                                     .RecepcionarLoteRpsResponse = svc.RecepcionarLoteRps(recepcionarLoteRps)
                                                     }.RecepcionarLoteRpsResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.ConsultarLoteRps) Then
                        Dim consultarLoteRps As New EL_Nova_Venecia_P.ConsultarLoteRps()
                        consultarLoteRps.ConsultarLoteRpsRequest = New EL_Nova_Venecia_P.input()
                        consultarLoteRps.ConsultarLoteRpsRequest.nfseCabecMsg = NfseCabecMsg
                        consultarLoteRps.ConsultarLoteRpsRequest.nfseDadosMsg = xmlReqString

                        Retorno = NormalizaXmlRespostaEL(New EL_Nova_Venecia_P.ConsultarLoteRpsResponse1() With {
                                                     .ConsultarLoteRpsResponse = svc.ConsultarLoteRps(consultarLoteRps)
                                                     }.ConsultarLoteRpsResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.ConsultarNfsePorRps) Then
                        Dim consultarNfseRps As New EL_Nova_Venecia_P.ConsultarNfsePorRps()
                        consultarNfseRps.ConsultarNfsePorRpsRequest = New EL_Nova_Venecia_P.input()
                        consultarNfseRps.ConsultarNfsePorRpsRequest.nfseCabecMsg = NfseCabecMsg
                        consultarNfseRps.ConsultarNfsePorRpsRequest.nfseDadosMsg = xmlReqString

                        Retorno = NormalizaXmlRespostaEL(New EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse1() With {
                                                     .ConsultarNfsePorRpsResponse = svc.ConsultarNfsePorRps(consultarNfseRps)
                                                     }.ConsultarNfsePorRpsResponse(1).OuterXml.ToString)

                    ElseIf servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                        Dim cancelarNfse As New EL_Nova_Venecia_P.CancelarNfse()
                        cancelarNfse.CancelarNfseRequest = New EL_Nova_Venecia_P.input()
                        cancelarNfse.CancelarNfseRequest.nfseCabecMsg = NfseCabecMsg
                        cancelarNfse.CancelarNfseRequest.nfseDadosMsg = xmlReqString

                        Retorno = NormalizaXmlRespostaEL(New EL_Nova_Venecia_P.CancelarNfseResponse1() With {
                                                     .CancelarNfseResponse = svc.CancelarNfse(cancelarNfse)
                                                     }.CancelarNfseResponse(1).OuterXml.ToString)

                    End If

                    svc.Close()
                End If
            Else
                ' The operation name from PadraoAbrasf drives three things below: the body element
                ' name, the {name}Request wrapper and the SOAPAction URI.
                Dim nomeMetodo = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)

                xmlReq.Load(pathArquivoAssinado)

                Dim envelopeSoap As String = String.Format("<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                                <Body>
                                    <{0} xmlns=""http://nfse.abrasf.org.br"">
                                        <{1}Request xmlns="""">
                                            <nfseCabecMsg><![CDATA[{2}]]></nfseCabecMsg>
                                            <nfseDadosMsg><![CDATA[{3}]]></nfseDadosMsg>
                                        </{4}Request>
                                    </{5}>
                                </Body>
                            </Envelope>", nomeMetodo, nomeMetodo, NfseCabecMsg, xmlReq.OuterXml, nomeMetodo, nomeMetodo)

                If Not Util.Funcoes.RequisicaoWebServiceRestSharp(servico, String.Format("http://nfse.abrasf.org.br/{0}", nomeMetodo), Util.Funcoes.dadosConfigurador.UrlWebService, envelopeSoap, Retorno, certificado, True, Nothing, True, False, False, False, Nothing, "") Then Throw New Exception("Falha ao realizar requisição.")

                ' A call that succeeds but brings back a blank reply is reported as a proxy,
                ' firewall, network or service problem. It returns False directly instead of going
                ' through the catch, so finalizarSqlTransaction is not called on this path.
                If String.IsNullOrWhiteSpace(Retorno) Then
                    MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbCrLf &
                           "- Bloqueio por Proxy ou FireWall;" & vbCrLf &
                           "- Problemas com a conexão;" & vbCrLf &
                           "- Problemas com o WebService;",
                           MsgBoxStyle.Critical, "Informação")
                    Return False
                End If

            End If

            Dim xmlRet As New XmlDocument()

            ' Parsing first checks that the reply is XML. A non-XML reply throws into the catch,
            ' where the non-empty Retorno is stored through GravarRetornoWsXmlPadrao and the
            ' method still returns True.
            xmlRet.LoadXml(Retorno)

            ' The test is a plain substring check. When it matches, the inner markup of the first
            ' outputXML element replaces Retorno and is parsed again, so the saved file holds only
            ' that inner document.
            If Retorno.Contains("outputXML") Then Retorno = xmlRet.GetElementsByTagName("outputXML")(0).InnerXml

            xmlRet.LoadXml(Retorno)

            ' Save writes the reply to PathRetorno, overwriting any earlier reply with the same
            ' file name.
            xmlRet.Save(PathRetorno)
        Catch ex As Exception
            ' A non-empty Retorno means the server answered. Even when parsing or saving failed,
            ' the text is recorded with the ABRASF message tag names and the call counts as a
            ' success.
            If Not String.IsNullOrWhiteSpace(Retorno) Then
                Util.Funcoes.GravarRetornoWsXmlPadrao(servico, Retorno, PathRetorno, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            Else
                '' Garantir que qualquer transação que possa ser realizada no decorrer da rotina de geração dos arquivos seja desfeita
                Util.Funcoes.finalizarSqlTransaction()
                ' The service appears as its integer enum value in the message, identifying which
                ' operation failed.
                MsgBox(Util.Funcoes.GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & CInt(servico)), MsgBoxStyle.Critical, "Erro")
                Return False
            End If

        End Try

        ' Reached only after the reply was parsed and saved without error.
        Return True

    End Function

    ''' <summary>
    ''' Delegates parsing of a saved reply to the shared PadraoAbrasf V200 routine with its final
    ''' flag fixed at False. The optional RPS number, series and NFS-e number default to empty
    ''' strings and are passed through unchanged.
    ''' </summary>
    Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos,
                                              ByVal arquivoResposta As String,
                                              Optional ByVal numeroRps As String = "",
                                              Optional ByVal serieRps As String = "",
                                              Optional ByVal numeroNfse As String = "") As DataTable

        Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, False)

    End Function

    ''' <summary>
    ''' Gera o arquivo de consulta de NFS-e por RPS
    ''' </summary>
    ''' <param name="codigoEmpresa">Código da Empresa</param>
    ''' <param name="numeroRps">Número do RPS</param>
    ''' <returns>Path físico do arquivo</returns>
    ''' <remarks></remarks>
    Public Shared Function ConsultarNfsePorRps(ByVal codigoEmpresa As Integer, ByVal numeroRps As String, ByVal serie As String, ByVal numeroLote As String) As String

        ' The path is built from the lot, RPS number, series and company code. If writing the
        ' request throws, the error is shown and the empty string tells the caller no file is
        ' ready.
        Dim Arquivo = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codigoEmpresa, "", False)
        Try
            PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(Arquivo, numeroRps, serie, "http://www.abrasf.org.br/nfse.xsd", Nothing)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarNfsePorRps"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try

        Return Arquivo

    End Function

    ''' <summary>
    ''' Gera o arquivo de consulta do lote de RPS
    ''' </summary>
    ''' <param name="numeroLote">Código de controle do lote de envio.</param>
    ''' <returns>Path físico do arquivo</returns>
    ''' <remarks></remarks>
    Public Shared Function ConsultarLoteRps(ByVal numeroLote As String, ByVal protocolo As String, ByVal codEmpresa As String) As String

        ' The path uses numeroLote with the shared vSERIE and vCODEMPRESA values and 0 for both
        ' RPS numbers. The generator receives only protocolo and the namespace.
        Dim Arquivo As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps,
                                                               False, numeroLote, 0, 0, Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, "", False)

        Try
            PadraoAbrasf.GerarXmlConsultaLoteRpsV200(Arquivo, protocolo, "http://www.abrasf.org.br/nfse.xsd", Nothing)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarLoteRps"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try

        Return Arquivo

    End Function

    ''' <summary>
    ''' Builds the range query for one NFS-e number, naming the file with the shared lot number and
    ''' series. It returns the path, or an empty string after showing the error.
    ''' </summary>
    Public Shared Function ConsultarNfseFaixa(ByVal codEmpresa As String, ByVal numeroNfse As String) As String

        Dim Arquivo As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfseFaixa,
                                                               False, Util.Funcoes.vNUMEROLOTE, 0, 0, Util.Funcoes.vSERIE, codEmpresa, numeroNfse, False)

        Try
            PadraoAbrasf.GerarXmlConsultaNfseFaixaV200(Arquivo, numeroNfse, "http://www.abrasf.org.br/nfse.xsd", Nothing)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarNfseFaixa"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try

        Return Arquivo

    End Function

    Public Shared Function CancelarNfse(ByVal codEmpresa As Integer,
                                        ByVal nfse As String,
                                        ByVal codCancelamento As String) As String

        ' The path uses lot 0, no RPS numbers, an empty series and the NFS-e number, and the
        ' generator receives the note number together with the cancellation code.
        Dim Arquivo As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse,
                                                               False, 0, 0, 0, String.Empty, codEmpresa, nfse, False)

        Try
            PadraoAbrasf.GerarXmlCancelamentoNfseV200(Arquivo, nfse, codCancelamento, "http://www.abrasf.org.br/nfse.xsd", Nothing, False)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try

        Return Arquivo

    End Function

    Public Shared Function GerarXml(ByVal listaNotas As List(Of Models.NotaDados)) As String

        ' The batch path comes from the shared lot number, the first and last note numbers
        ' (vNOTAi, vNOTAf), the series and the company code.
        Dim path As String =
            Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps,
                                               False, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf,
                                               Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, "", False)

        ' Any file already at this path is deleted before the new batch is written.
        If System.IO.File.Exists(path) Then
            System.IO.File.Delete(path)
        End If

        Try

            ' MontarXml has already shown its own message, so this just returns an empty path. It
            ' exits before reaching the catch, so finalizarSqlTransaction is not called here.
            If Not MontarXml(listaNotas, path) Then Return String.Empty

            ' After the batch file exists, each note is generated again on its own and stored per
            ' RPS through GravarXmlRps. An exception inside this loop clears path, so the whole
            ' batch is reported as failed even though its file was written.
            listaNotas.ForEach(
                Sub(x)
                    ' Example: RPS 15 with series A gives <StartupPath>\TempEl15_A.xml. The file
                    ' is written, recorded under the shared lot number and then deleted, so only
                    ' the stored copy remains.
                    Dim caminhoXml As String = String.Format("{0}\TempEl{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)

                    MontarXml(New List(Of Models.NotaDados) From {x}, caminhoXml)

                    Util.Funcoes.GravarXmlRps(caminhoXml, Util.Funcoes.dadosEmpresa.CodEmpresa, Util.Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)

                    System.IO.File.Delete(caminhoXml)
                End Sub)
        Catch ex As Exception
            ' Clearing path makes the caller see the same empty-string failure that a MontarXml
            ' failure produces.
            path = String.Empty
            '' Garantir que qualquer transação que possa ser realizada no decorrer da rotina de geração dos arquivos seja desfeita
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")

        End Try

        Return path

    End Function

    ''' <summary>
    ''' Cleans an EL reply: entity-escaped markup is unescaped, the standalone UTF-8 declaration is
    ''' dropped, and Endereco elements are removed through Util.Assinatura.RemoverElemento.
    ''' </summary>
    Private Shared Function NormalizaXmlRespostaEL(ByVal xml As String) As String
        'Normaliza xml de resposta
        Try
            'Limpar xml removendo o elemento Endereco
            xml = xml.Replace("&lt;", "<").Replace("&gt;", ">").Replace("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>", String.Empty)
            ' If RemoverElemento throws, xml already holds the unescaped text from the line above,
            ' and that text is what the fallback parses.
            xml = Util.Assinatura.RemoverElemento(xml, "Endereco")
        Catch ex As Exception
            ' The fallback reparses the text and writes it back without formatting, so the tag
            ' pairs matched below appear with no whitespace between them. Text that cannot be
            ' parsed throws out of this method.
            xml = System.Xml.Linq.XElement.Parse(xml).ToString(System.Xml.Linq.SaveOptions.DisableFormatting)
            ' Instead of removing addresses, the fallback renames the inner address element to
            ' Rua. Example: <Endereco><Endereco>Av X</Endereco><Numero>10</Numero> becomes
            ' <Endereco><Rua>Av X</Rua><Numero>10</Numero>. The CodigoPais and Bairro patterns
            ' cover an inner address that follows a country code or precedes a neighbourhood.
            xml = xml.Replace("<Endereco><Endereco>", "<Endereco><Rua>").Replace("</Endereco><Numero>", "</Rua><Numero>").Replace("</Endereco><Numero/>", "</Rua><Numero/>").Replace("</CodigoPais><Endereco>", "</CodigoPais><Rua>").Replace("</Endereco><Bairro>", "</Rua><Bairro>")
        End Try

        ' The caller builds Retorno from this text and later loads it as XML.
        Return xml
    End Function

End Class
End Namespace
