' Builds, sends and reads back SIAPPA NFS-e web service calls for issuing, cancelling and querying
' notes, and builds requests only when the company's city is ITUPEVA. Each request is filled into
' a typed object with an empty password, serialized and saved as an XML file at a path from
' RetornaPathPorServico. TransmitirServicos reloads that file, sets the decrypted password, calls
' the matching client and saves the reply under PATH_Respostas with the same file name.
' ProcessarRespostas reads that reply into a DataTable and writes status to the RPS, EnviosLoteRPS
' and SIAPPA block records. Lot, note, series, company and protocol come from shared values
' declared outside this class (vNUMEROLOTE, vNOTAi, vSERIE, vCODEMPRESA, vPROTOCOLO), so build,
' transmit and process must run in that order for the same lot.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes
Imports Enumeradores


Namespace Integracoes

    ''' <summary>
    ''' Only RetornarListaParametros is an instance member. Many methods catch errors, show them in
    ''' a message box and then return an empty string, False or an empty table rather than
    ''' rethrowing. Callers must check those results, because no exception will reach them.
    ''' </summary>
    Public Class Siappa

        ''' <summary>
        ''' The prestador's insc seq: a fixed code for unit 430 with company 0002, otherwise the
        ''' integer in the configuration's Usuario field, or 0 when it is empty.
        ''' </summary>
        Private Shared Function InscSeq() As Integer
            ' The fixed-code case is checked first, so for that unit and company the Usuario field
            ' is never read or validated.
            If dadosEmpresa.Unidade = "430" AndAlso dadosEmpresa.CodEmpresa = "0002" Then Return 12597
            If String.IsNullOrWhiteSpace(dadosConfigurador.Usuario) Then Return 0
            ' Text that Convert.ToInt32 rejects, such as "12a", or a number too large for Int32,
            ' is replaced by an exception asking the user to fill the field. GerarXml catches it
            ' and shows it. CancelarNota and ConsultarNfseServicoPrestado have no Try, so it
            ' reaches their callers.
            Try
                Return Convert.ToInt32(dadosConfigurador.Usuario)
            Catch ex As Exception
                Throw New Exception("Informe a Insc Seq no campo Usuario da configuração!")
            End Try
        End Function

        ''' <summary>
        ''' Returns an empty string when an error was caught and shown. Returns the request path
        ''' when the city is not ITUPEVA, in which case the file may not exist.
        ''' </summary>
        Public Shared Function GerarXml(ByVal lista As List(Of NotaDados)) As String

            ' The path depends on the current lot, first and last note, series and company, so
            ' every call for the same lot and range resolves to the same file.
            Dim pathArquivo As String = RetornaPathPorServico(Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, CStr(vCODEMPRESA), "", False)

            ' Removing any earlier file first means a request from a previous run is never
            ' mistaken for a new one. For cities other than ITUPEVA nothing recreates the file,
            ' yet the path is still returned.
            If File.Exists(pathArquivo) Then
                File.Delete(pathArquivo)
            End If

            Dim dadosXml As NotaDados = Nothing

            If dadosEmpresa.Cidade.Equals("ITUPEVA") Then

                Dim xmlNFSE As SIAPPA_Itupeva_Envio.sdt_ws_001_in_gera_nfse_x_pnfse = Nothing

                Try
                    ' Every pass saves to the same pathArquivo, so with several notes the file
                    ' left on disk holds only the last note's request. Each note is also archived
                    ' through GravarXml as it is built.
                    For i As Integer = 0 To lista.Count - 1
                        dadosXml = lista(i)

                        ' Block and record sequence are required because they are later converted
                        ' with Convert.ToInt32. A missing value throws, the catch below shows the
                        ' message and the method returns an empty string, even if earlier notes
                        ' were already saved.
                        If String.IsNullOrWhiteSpace(dadosXml.SIAPPA_bloco) OrElse String.IsNullOrWhiteSpace(dadosXml.SIAPPA_sequenciaRegistro) Then
                            Throw New Exception("Os dados referentes a prestadora SIAPPA não foram preechidos, contate o suporte!")
                        End If

                        Dim xDoc As New XmlDocument

                        xmlNFSE = New SIAPPA_Itupeva_Envio.sdt_ws_001_in_gera_nfse_x_pnfse()

                        ' InscSeq is evaluated again for each note. An invalid Usuario therefore
                        ' fails on the first note, before anything is saved for this lot.
                        Dim vCodigo As Integer = InscSeq()

                        ' Alteração do campo para discriminar o vencimento
                        If dadosConfigurador.ExibeVencimentoNota And dadosXml.DataVencimento <> String.Empty Then
                            dadosXml.DiscriminacaoServico += "Vencimento: " & dadosXml.DataVencimento
                        End If

                        ' With tax transparency on, index type "0" appends percentualPadrao
                        ' without a source suffix, and any other type appends percentualServico
                        ' followed by " Fonte IBPT". Both texts go after the due date text, if one
                        ' was added.
                        If dadosXml.usaTransparenciaImpostos = "1" Then
                            If dadosXml.tipoIndiceUtilizado = "0" Then 'Verifica se o tipo do indice utilizado é percentual Padrao [0]
                                dadosXml.DiscriminacaoServico += " Valor aproximado dos tributos: R$ " & dadosXml.percentualPadrao.ToString()
                            Else
                                dadosXml.DiscriminacaoServico += " Valor aproximado dos tributos: R$ " & dadosXml.percentualServico.ToString() & " Fonte IBPT"
                            End If
                        End If

                        Dim ValorAliquota As String = Nothing

                        ValorAliquota = Format(CDec(dadosXml.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", ".")

                        ' The password is left blank on purpose. TransmitirServicos reads this
                        ' file back and sets the decrypted password just before the call, so the
                        ' password never reaches the saved request file or the GravarXml archive
                        ' copy.
                        xmlNFSE.ws_001_in_prest_insc_seq = vCodigo
                        xmlNFSE.ws_001_in_prest_cnpj = dadosEmpresa.CNPJ
                        xmlNFSE.ws_001_in_pnfse_senha = "" ' sera definido na transmissao
                        ' Both conversions throw on non-numeric text. That lands in the outer
                        ' catch, and the method returns an empty string.
                        xmlNFSE.ws_001_in_pnfse_bloco_seq = Convert.ToInt32(dadosXml.SIAPPA_bloco)
                        xmlNFSE.ws_001_in_pnfse_det_seq = Convert.ToInt32(dadosXml.SIAPPA_sequenciaRegistro)
                        xmlNFSE.ws_001_in_pnfse_det_cod_val = dadosXml.SIAPPA_verificador
                        ' CnpjCpf carries a "Cnpj" or "Cpf" marker in front of the digits. For
                        ' example, "Cnpj12345678000199" gives nature "J" and number
                        ' "12345678000199". Anything without "Cnpj", including a "Cpf" value, is
                        ' sent as "F".
                        xmlNFSE.ws_001_in_tom_nat = If(dadosXml.CnpjCpf.Contains("Cnpj"), "J", "F")
                        xmlNFSE.ws_001_in_tom_cpf_cnpj = dadosXml.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "")
                        ' Left cuts each text to a fixed length (50, 20, 100 or 1000 characters),
                        ' so longer names, addresses and descriptions are truncated silently
                        ' rather than rejected.
                        xmlNFSE.ws_001_in_tom_nome_rso = Left(dadosXml.ClienteRazao, 50)
                        ' The street type is guessed from the address text: "Av." anywhere gives
                        ' "Av", and everything else, including roads of other kinds, gives "Rua".
                        xmlNFSE.ws_001_in_tom_end_log_tip = If(dadosXml.Endereco.Contains("Av."), "Av", "Rua")
                        xmlNFSE.ws_001_in_tom_end_log_des = Left(dadosXml.Endereco, 50)
                        ' When the configuration says not to send the house number, the field is
                        ' left at its default on the new object.
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> FormaEnvioNumeroEndereco.NaoEnviar Then xmlNFSE.ws_001_in_tom_end_nro = dadosXml.EnderecoNumero
                        xmlNFSE.ws_001_in_tom_end_compl = Left(dadosXml.ComplementoEndereco, 20)
                        xmlNFSE.ws_001_in_tom_end_bairro = Left(dadosXml.Bairro, 20)
                        xmlNFSE.ws_001_in_tom_end_cidade = Left(dadosXml.Cidade, 50)
                        xmlNFSE.ws_001_in_tom_end_uf = dadosXml.Estado
                        xmlNFSE.ws_001_in_tom_end_cep = dadosXml.Cep
                        xmlNFSE.ws_001_in_tom_e_mail = Left(dadosXml.ClienteEmailNotaDigital, 100)
                        ' CType to Short throws if ItemListaServico is not a whole number within
                        ' Short range. The outer catch shows the error and the method returns an
                        ' empty string.
                        xmlNFSE.ws_001_in_nfse_cod_atividade = CType(dadosXml.ItemListaServico, Short)
                        ' The same discrimination text feeds both fields. The summary is cut at
                        ' 100 characters and the detailed field at 1000.
                        xmlNFSE.ws_001_in_nfse_desc_resumida = Left(dadosXml.DiscriminacaoServico, 100)
                        xmlNFSE.ws_001_in_nfse_desc_detalhada = Left(dadosXml.DiscriminacaoServico, 1000)
                        xmlNFSE.ws_001_in_nfse_valor_bruto = dadosXml.ValorServicos.ToString("F2", CultureInfoBr)
                        Dim local_retencao As String = ""
                        ' ClienteNaturezaOperacao "1" maps to "S" and "2" maps to "N". Any other
                        ' value sends an empty string.
                        If dadosXml.ClienteNaturezaOperacao = "1" Then
                            local_retencao = "S"
                        ElseIf dadosXml.ClienteNaturezaOperacao = "2" Then
                            local_retencao = "N"
                        End If
                        xmlNFSE.ws_001_in_nfse_local_retencao = local_retencao
                        ' The applied rate is filled only for "N". AliquotaISS is multiplied by
                        ' 100 first, so a stored 0.05 is sent as 5 with two decimals, formatted by
                        ' CultureInfoBr.
                        If local_retencao = "N" Then
                            xmlNFSE.ws_001_in_nfse_aliquota_aplicada = (dadosXml.AliquotaISS * 100).ToString("F2", CultureInfoBr)
                        End If
                        xmlNFSE.ws_001_in_nfse_opcao_envio_e_mail = "S"
                        ' A production environment sends execution option "D"; anything else sends
                        ' "T". The same mapping is used when building the cancellation request.
                        xmlNFSE.ws_001_in_opcao_execucao = If(dadosConfigurador.AmbienteProducao, "D", "T")

                        ' The object is serialized to a string and parsed into an XmlDocument
                        ' before saving. Because of that, malformed serializer output throws here,
                        ' inside the Try, instead of being written to disk.
                        xDoc.LoadXml(transformarObject_em_stringXML(xmlNFSE, Nothing))
                        xDoc.Save(pathArquivo)

                        ' A False result stops the loop and returns an empty string, so later
                        ' notes in the list are not built. GravarXml has already shown its own
                        ' message by then.
                        If Not GravarXml(xmlNFSE, dadosXml.NumeroRps, dadosXml.SerieRps) Then
                            Return String.Empty
                        End If

                        ' The half-second pause runs after each note, so a list of n notes takes
                        ' at least n × 0.5 seconds.
                        Threading.Thread.Sleep(500)
                    Next

                Catch ex As Exception
                    ' Any failure for any note ends the whole batch: the error is shown and an
                    ' empty string is returned, the signal the caller uses for a failed build.
                    MsgBox(GetExceptionInfo(ex, "GerarXml"), vbCritical, "Erro")
                    Return String.Empty
                End Try

            End If

            Return pathArquivo

        End Function

        ''' <summary>
        ''' Serializes the request object to a temporary file in the application folder and hands
        ''' that file to GravarXmlRps, which stores it for the current lot, note and series. The
        ''' file is then deleted. It returns True only when the file existed after saving and
        ''' GravarXmlRps did not throw.
        ''' </summary>
        Public Shared Function GravarXml(objeto As Object, nota As String, serie As String) As Boolean

            ' The temporary file name is fixed, so every call reuses the same file. Deleting it
            ' first keeps the File.Exists check below from passing because of an older copy.
            Dim PATH As String = Application.StartupPath + "\xmlNfseLONDRINA.xml"
            If File.Exists(PATH) Then
                File.Delete(PATH)
            End If

            Try

                Dim xDoc As New XmlDocument

                xDoc.LoadXml(transformarObject_em_stringXML(objeto, Nothing))
                xDoc.Save(PATH)

                Threading.Thread.Sleep(500)

                If File.Exists(PATH) Then
                    ' CDec(nota) throws on a non-numeric note number. Like any failure in
                    ' GravarXmlRps, that goes to the catch, which ends the SQL transaction and
                    ' returns False.
                    Util.Funcoes.GravarXmlRps(PATH, vCODEMPRESA, vNUMEROLOTE, CDec(nota), serie)
                    File.Delete(PATH)
                Else
                    Return False
                End If

                Return True

            Catch ex As Exception
                PATH = ""
                ' finalizarSqlTransaction runs before the message is shown. Any open transaction
                ' is closed whatever the cause of the error.
                finalizarSqlTransaction()
                MsgBox(ex.Message & vbNewLine & "Método: gravarXml.", vbCritical, "Informação")
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Builds the cancellation request file for one NFS-e and returns its path for
        ''' TransmitirServicos with Servicos.CancelarNfse. There is no Try here, so conversion
        ''' errors and InscSeq errors reach the caller.
        ''' </summary>
        Public Shared Function CancelarNota(ByVal numeroNfse As String, ByVal codEmpresa As Integer, ByVal verificador As String, ByVal motivo As String) As String
            Dim pathArquivo As String = RetornaPathPorServico(Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, CStr(codEmpresa), numeroNfse, False)

            Dim registroBlocoSIAPPA As New RegistroBlocoSIAPPA

            If File.Exists(pathArquivo) Then
                File.Delete(pathArquivo)
            End If

            ' Carrega as configurações do SIAPPA
            registroBlocoSIAPPA.CarregarConfiguracoesSIAPPA_Cancelamento(codEmpresa, verificador)

            If dadosEmpresa.Cidade.Equals("ITUPEVA") Then

                Dim xmlNFSE As New SIAPPA_Itupeva_Cancelamento.sdt_ws_002_in_canc_nfse_x_pnfse()
                Dim xDoc As New XmlDocument

                Dim vCodigo As Integer = InscSeq()

                xmlNFSE.ws_002_in_prest_insc_seq = vCodigo
                xmlNFSE.ws_002_in_prest_cnpj = dadosEmpresa.CNPJ
                xmlNFSE.ws_002_in_pnfse_senha = "" ' sera definido na transmissao
                ' Block, sequence, validation code, species, activity and period all come from the
                ' stored block record. The period is the month and year that ProcessarRespostas
                ' saved after the note was issued.
                xmlNFSE.ws_002_in_pnfse_bloco_seq = registroBlocoSIAPPA.Bloco
                xmlNFSE.ws_002_in_pnfse_det_seq = registroBlocoSIAPPA.SequenciaRegistro
                xmlNFSE.ws_002_in_pnfse_det_cod_val = CStr(registroBlocoSIAPPA.CodigoValidacao)
                ' CLng throws on a non-numeric NFS-e number. CShort and CSByte throw if the stored
                ' values do not fit; for example, a month outside −128 to 127 fails CSByte.
                xmlNFSE.ws_002_in_nfse_numero = CLng(numeroNfse)
                xmlNFSE.ws_002_in_nfse_codigo_especie = CShort(registroBlocoSIAPPA.CodigoEspecie)
                xmlNFSE.ws_002_in_nfse_cod_atividade = CShort(registroBlocoSIAPPA.AtividadeNfse)
                ' The validation code is the verificador argument as given. The same value was
                ' also used above to find the block record.
                xmlNFSE.ws_002_in_nfse_codigo_validacao = verificador
                xmlNFSE.ws_002_in_nfse_mes_p_a = CSByte(registroBlocoSIAPPA.MesApuracao)
                xmlNFSE.ws_002_in_nfse_ano_p_a = CShort(registroBlocoSIAPPA.AnoApuracao)
                xmlNFSE.ws_002_in_opcao_execucao = If(dadosConfigurador.AmbienteProducao, "D", "T")

                xDoc.LoadXml(Util.Funcoes.transformarObject_em_stringXML(xmlNFSE, Nothing))
                xDoc.Save(pathArquivo)
            End If

            ' The pause runs for every city. The returned path may not point to a file when the
            ' city is not ITUPEVA.
            Threading.Thread.Sleep(500)

            Return pathArquivo
        End Function

        ''' <summary>
        ''' Builds the query request that retrieves a note by RPS and returns its path.
        ''' TransmitirServicos handles this request under Servicos.ConsultarNfsePorRps, even though
        ''' the path is computed with ConsultarLoteRps from the lot and series.
        ''' </summary>
        Public Shared Function ConsultarNfseServicoPrestado(codEmpresa As Integer, numeroRps As String, serieRPS As String, numeroLote As String) As String
            Dim pathArquivo As String = RetornaPathPorServico(Servicos.ConsultarLoteRps, False, CStr(numeroLote), 0, 0, serieRPS, CStr(codEmpresa), "", False)
            Dim registroBlocoSIAPPA As New RegistroBlocoSIAPPA

            If File.Exists(pathArquivo) Then
                File.Delete(pathArquivo)
            End If

            ' Carrega as configurações do SIAPPA
            registroBlocoSIAPPA.CarregarConfiguracoesSIAPPA_Consulta(codEmpresa, numeroRps, numeroLote)

            If dadosEmpresa.Cidade.Equals("ITUPEVA") Then

                ' This method has no outer Try, so an invalid Usuario goes to the caller.
                Dim vCodigo As Integer = InscSeq()

                Dim senha As String = decrypt(NZ(dadosConfigurador.Senha, ""))

                Dim xmlNFSE As New SIAPPA_Itupeva_Consulta.sdt_ws_003_in_cons_nfse_x_pnfse()
                Dim xDoc As New XmlDocument

                xmlNFSE.ws_003_in_prest_insc_seq = vCodigo
                xmlNFSE.ws_003_in_prest_cnpj = dadosEmpresa.CNPJ
                xmlNFSE.ws_003_in_pnfse_senha = "" ' sera definido na transmissao
                ' Only the provider identity and the stored block, sequence and validation code
                ' identify the note. No NFS-e or RPS number is sent in this request.
                xmlNFSE.ws_003_in_pnfse_bloco_seq = registroBlocoSIAPPA.Bloco
                xmlNFSE.ws_003_in_pnfse_det_seq = registroBlocoSIAPPA.SequenciaRegistro
                xmlNFSE.ws_003_in_pnfse_det_cod_val = CStr(registroBlocoSIAPPA.CodigoValidacao)
                xmlNFSE.ws_003_in_nfse_opcao_envio_e_mail = "S"

                xDoc.LoadXml(Util.Funcoes.transformarObject_em_stringXML(xmlNFSE, Nothing))
                xDoc.Save(pathArquivo)
            End If


            Threading.Thread.Sleep(500)

            Return pathArquivo
        End Function

        ''' <summary>
        ''' Reloads a saved request file, restores its typed object, sets the password, calls the
        ''' service for the given operation and saves the reply. Only GerarNfse, CancelarNfse and
        ''' ConsultarNfsePorRps are handled, and only for ITUPEVA. Any other combination returns
        ''' True without calling anything or writing a reply file.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Servicos, pathArquivoAssinado As String) As Boolean
            Dim URL As String = dadosConfigurador.UrlWebService
            ' Decrypting the password and loading the request file both happen outside the Try. A
            ' missing or malformed file throws to the caller, with no message box and no
            ' transaction cleanup.
            Dim senha As String = decrypt(dadosConfigurador.Senha)

            Dim nomeArquivoRetorno As String = Path.GetFileName(pathArquivoAssinado)
            ' The reply takes the request's file name inside PATH_Respostas. ProcessarRespostas
            ' expects to be given this path.
            Dim pathArquivoRetorno As String = PATH_Respostas & nomeArquivoRetorno

            Dim xmlRetorno As New XmlDocument()

            Dim xmlEnvio As New XmlDocument()
            xmlEnvio.Load(pathArquivoAssinado)

            Try
                Select Case servico
                    Case Servicos.GerarNfse
                        If dadosEmpresa.Cidade.Equals("ITUPEVA") Then

                            Dim client As New SIAPPA_Itupeva_Envio.ws_gera_nfse_x_pnfse
                            Dim objRecebeXml As New SIAPPA_Itupeva_Envio.sdt_ws_001_in_gera_nfse_x_pnfse
                            Dim objEnviarXml As New SIAPPA_Itupeva_Envio.sdt_ws_001_out_gera_nfse_x_pnfse
                            ' LastChild of the loaded document is its root element; an XML
                            ' declaration, if present, comes before it. Only that element's markup
                            ' is deserialized back into the request type that GerarXml serialized.
                            objRecebeXml = TransformarStringXML_Em_OBJ(xmlEnvio.LastChild.OuterXml, objRecebeXml.GetType)
                            client.Timeout = dadosConfigurador.Timeout

                            Util.Funcoes.ConfigurarPROXY(client)

                            ' The password is set only on the in-memory object after reloading, so
                            ' the request file on disk keeps its blank password.
                            objRecebeXml.ws_001_in_pnfse_senha = senha

                            objEnviarXml = client.Execute(objRecebeXml)

                            ' The validation code returned by the issue call is stored in
                            ' vPROTOCOLO. The error branches of ProcessarRespostas later write
                            ' that value to EnviosLoteRPS.
                            vPROTOCOLO = objEnviarXml.ws_001_out_nfse_codigo_validacao.ToString

                            xmlRetorno.LoadXml(transformarObject_em_stringXML(objEnviarXml, Nothing))
                            xmlRetorno.Save(pathArquivoRetorno)
                        End If
                    Case Servicos.CancelarNfse
                        If dadosEmpresa.Cidade.Equals("ITUPEVA") Then

                            Dim client As New SIAPPA_Itupeva_Cancelamento.ws_cancela_nfse_x_pnfse()
                            Dim objRecebeXml As New SIAPPA_Itupeva_Cancelamento.sdt_ws_002_in_canc_nfse_x_pnfse
                            Dim objEnviarXml As New SIAPPA_Itupeva_Cancelamento.sdt_ws_002_out_canc_nfse_x_pnfse
                            objRecebeXml = TransformarStringXML_Em_OBJ(xmlEnvio.LastChild.OuterXml, objRecebeXml.GetType)
                            client.Timeout = dadosConfigurador.Timeout

                            Util.Funcoes.ConfigurarPROXY(client)

                            objRecebeXml.ws_002_in_pnfse_senha = senha

                            objEnviarXml = client.Execute(objRecebeXml)

                            xmlRetorno.LoadXml(transformarObject_em_stringXML(objEnviarXml, Nothing))
                            xmlRetorno.Save(pathArquivoRetorno)
                        End If
                    Case Servicos.ConsultarNfsePorRps
                        If dadosEmpresa.Cidade.Equals("ITUPEVA") Then

                            Dim client As New SIAPPA_Itupeva_Consulta.ws_consulta_nfse_x_pnfse()
                            Dim objRecebeXml As New SIAPPA_Itupeva_Consulta.sdt_ws_003_in_cons_nfse_x_pnfse
                            Dim objEnviarXml As New SIAPPA_Itupeva_Consulta.sdt_ws_003_out_cons_nfse_x_pnfse
                            objRecebeXml = TransformarStringXML_Em_OBJ(xmlEnvio.LastChild.OuterXml, objRecebeXml.GetType)
                            client.Timeout = dadosConfigurador.Timeout

                            Util.Funcoes.ConfigurarPROXY(client)

                            objRecebeXml.ws_003_in_pnfse_senha = senha

                            objEnviarXml = client.Execute(objRecebeXml)

                            xmlRetorno.LoadXml(transformarObject_em_stringXML(objEnviarXml, Nothing))
                            xmlRetorno.Save(pathArquivoRetorno)
                        End If
                End Select

                Return True
            Catch ex As Exception
                finalizarSqlTransaction()
                If ex.Message.Contains("The request failed with HTTP status 403: Forbidden.") Then
                    MsgBox(ex.Message & vbNewLine & "Não autorizado: acesso negado." & vbNewLine & "O certificado utilizado não foi aceito pelo WebService!", vbCritical, "Informação")
                ElseIf ex.Message.Contains("Unable to connect to the remote server") Then
                    MsgBox("Não foi possível conectar-se ao Servidor remoto!", vbCritical, "Informação")
                ElseIf ex.Message.Contains("The request failed with HTTP status 404: Not Found.") Then
                    MsgBox("WebService indisponível no momento. Tente mais tarde!", vbCritical, "Informação")
                Else
                    MsgBox(ex.Message, vbCritical, "Informação")
                End If
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Reads a reply file saved by TransmitirServicos and returns a DataTable for display. The
        ''' columns depend on the service and on whether the status field is "S" or "N". Any other
        ''' status, or an unknown service, gives an empty table. Each outcome is also written to the
        ''' database.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As Integer = 0, Optional numeroNfse As Integer = 0) As DataTable

            Dim dt As New DataTable
            Dim ds As New DataSet

            Dim dr As DataRow = Nothing

            Try

                ' ReadXml turns the reply's elements into DataSet tables. retornarCampoXml then
                ' reads named columns from row 0 of the table named after the reply type.
                ds.ReadXml(arquivoResposta)

                ' Every column is checked before it is added. The table is new on each call and
                ' each branch adds a single row, so only one layout is ever present.
                If servico = Servicos.GerarNfse Then
                    Dim statusRetorno As String = retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_status_retorno", False)
                    If statusRetorno = "N" Then  'ERRO
                        'Insere colunas
                        If Not dt.Columns.Contains("Lote") Then dt.Columns.Add("Lote", GetType(String))
                        If Not dt.Columns.Contains("Situacao") Then dt.Columns.Add("Situacao", GetType(String))
                        If Not dt.Columns.Contains("Codigo") Then dt.Columns.Add("Codigo", GetType(String))
                        If Not dt.Columns.Contains("Mensagem") Then dt.Columns.Add("Mensagem", GetType(String))

                        dr = dt.NewRow()
                        dr.Item("Lote") = vNUMEROLOTE
                        dr.Item("Situacao") = "Processado com Erro"
                        dr.Item("Codigo") = retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_codigo_retorno", False)
                        dr.Item("Mensagem") = retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_msg_retorno", False)
                        dt.Rows.Add(dr)

                        ' On an error reply the lot is marked "Processado com Erro" with the
                        ' message "Codigo-Mensagem". For example, code 12 with text "x" is stored
                        ' as "12-x", next to the vPROTOCOLO value saved during transmission.
                        Util.Funcoes.UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now.ToString, vPROTOCOLO, "Processado com Erro", dr.Item("Codigo") & "-" & dr.Item("Mensagem"), False)
                    ElseIf statusRetorno = "S" Then  'SUCESSO
                        If Not dt.Columns.Contains("Lote") Then dt.Columns.Add("Lote", GetType(String))
                        If Not dt.Columns.Contains("NFS-e") Then dt.Columns.Add("NFS-e", GetType(String))
                        If Not dt.Columns.Contains("Autenticidade") Then dt.Columns.Add("Autenticidade", GetType(String))
                        If Not dt.Columns.Contains("RPS") Then dt.Columns.Add("RPS", GetType(String))
                        If Not dt.Columns.Contains("Emissão") Then dt.Columns.Add("Emissão", GetType(String))
                        If Not dt.Columns.Contains("ISS") Then dt.Columns.Add("ISS", GetType(String))
                        If Not dt.Columns.Contains("URL NFS-e") Then dt.Columns.Add("URL NFS-e", GetType(String))

                        dr = dt.NewRow
                        dr.Item("Lote") = vNUMEROLOTE
                        dr.Item("NFS-e") = retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_numero", False)
                        dr.Item("Autenticidade") = retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_codigo_validacao", False)
                        ' The RPS column holds vNOTAi, the first note of the current range, not a
                        ' number read from the reply.
                        dr.Item("RPS") = vNOTAi
                        ' The emission timestamp's "T" separator is replaced with a space before
                        ' display and storage.
                        dr.Item("Emissão") = retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_data_hora", False).Replace("T", " ")
                        dr.Item("ISS") = retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_valor_issqn", False)
                        dr.Item("URL NFS-e") = retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_url_emissao", False)

                        ' Instancia o registro que será utilizado
                        Dim registroBlocoSIAPPA As New RegistroBlocoSIAPPA
                        ' Carrega os dados do blocoSIAPPA para serem usados na atualização
                        registroBlocoSIAPPA.CarregarConfiguracoesSIAPPA_Consulta(vCODEMPRESA, CInt(vNOTAi), vNUMEROLOTE)

                        registroBlocoSIAPPA.CodigoEspecie = CInt(retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_numero", False))
                        registroBlocoSIAPPA.CodigoEspecie = CInt(retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_codigo_especie", False))
                        registroBlocoSIAPPA.AtividadeNfse = CInt(retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_codigo_atividade", False))
                        registroBlocoSIAPPA.MesApuracao = CInt(retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_mes_p_a", False))
                        registroBlocoSIAPPA.AnoApuracao = CInt(retornarCampoXml(ds, "sdt_ws_001_out_gera_nfse_x_pnfse", 0, "ws_001_out_nfse_ano_p_a", False))
                        ' StatusSeq is set True before saving, marking this block sequence's
                        ' record with a successful issue.
                        registroBlocoSIAPPA.StatusSeq = True
                        dt.Rows.Add(dr)
                        ' Atualiza o registro
                        UPDATE_VALIDACAO(vCODEMPRESA, registroBlocoSIAPPA)

                        ' The competence is built as a zero-padded month, a dash and the year;
                        ' month 3 gives "03-" followed by the year.
                        Util.Funcoes.UPDATE_RPS(dr.Item("NFS-e"), dr.Item("Autenticidade"), dr.Item("URL NFS-e"), dr.Item("Emissão"), String.Format("{0}-{1}", registroBlocoSIAPPA.MesApuracao.ToString.PadLeft(2, "0"c), registroBlocoSIAPPA.AnoApuracao.ToString), vNOTAi, vSERIE)
                        Util.Funcoes.UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now.ToString, dr.Item("Autenticidade"), "NFS-e Gerada", "", False)

                        Dim Pedido As String = String.Empty
                        ' If the RPS is linked to an order, the issued NFS-e number is recorded
                        ' against the Pedido value passed through this call.
                        If VerificaRPSgeradaOS(vNOTAi, vSERIE, Pedido) = True Then
                            RegistraEventoEmissaoNFSeOS(dr.Item("NFS-e"), vSERIE, vNOTAi, Pedido)
                        End If
                    End If
                ElseIf servico = Servicos.ConsultarNfsePorRps Then
                    Dim statusRetorno As String = retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_status_retorno", False)
                    If statusRetorno = "N" Then  'ERRO
                        'Insere colunas
                        If Not dt.Columns.Contains("Lote") Then dt.Columns.Add("Lote", GetType(String))
                        If Not dt.Columns.Contains("Situacao") Then dt.Columns.Add("Situacao", GetType(String))
                        If Not dt.Columns.Contains("Codigo") Then dt.Columns.Add("Codigo", GetType(String))
                        If Not dt.Columns.Contains("Mensagem") Then dt.Columns.Add("Mensagem", GetType(String))

                        dr = dt.NewRow()
                        dr.Item("Lote") = vNUMEROLOTE
                        dr.Item("Situacao") = "Processado com Erro"
                        dr.Item("Codigo") = retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_codigo_retorno", False)
                        dr.Item("Mensagem") = retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_msg_retorno", False)
                        dt.Rows.Add(dr)

                        ' As with an issue error, the stored protocol is vPROTOCOLO. If no issue
                        ' reply was processed in this session, that value may come from elsewhere
                        ' or be empty.
                        Util.Funcoes.UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now.ToString, vPROTOCOLO, "Processado com Erro", dr.Item("Codigo") & "-" & dr.Item("Mensagem"), False)
                    ElseIf statusRetorno = "S" Then  'SUCESSO
                        If Not dt.Columns.Contains("Lote") Then dt.Columns.Add("Lote", GetType(String))
                        If Not dt.Columns.Contains("NFS-e") Then dt.Columns.Add("NFS-e", GetType(String))
                        If Not dt.Columns.Contains("Autenticidade") Then dt.Columns.Add("Autenticidade", GetType(String))
                        If Not dt.Columns.Contains("RPS") Then dt.Columns.Add("RPS", GetType(String))
                        If Not dt.Columns.Contains("Emissão") Then dt.Columns.Add("Emissão", GetType(String))
                        If Not dt.Columns.Contains("ISS") Then dt.Columns.Add("ISS", GetType(String))
                        If Not dt.Columns.Contains("URL NFS-e") Then dt.Columns.Add("URL NFS-e", GetType(String))

                        dr = dt.NewRow
                        dr.Item("Lote") = vNUMEROLOTE
                        dr.Item("NFS-e") = retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_numero", False)
                        dr.Item("Autenticidade") = retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_codigo_validacao", False)
                        dr.Item("RPS") = vNOTAi
                        dr.Item("Emissão") = retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_data_hora", False).Replace("T", " ")
                        dr.Item("ISS") = retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_valor_issqn", False)
                        dr.Item("URL NFS-e") = retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_url_emissao", False)
                        ' In this branch the row is added before the block record is updated. A
                        ' conversion failure below still returns the row, but with nothing
                        ' persisted.
                        dt.Rows.Add(dr)

                        ' Carrega as configurações do SIAPPA
                        Dim registroBlocoSIAPPA As New RegistroBlocoSIAPPA
                        registroBlocoSIAPPA.CarregarConfiguracoesSIAPPA_Consulta(vCODEMPRESA, CInt(vNOTAi), vNUMEROLOTE)

                        registroBlocoSIAPPA.CodigoEspecie = CInt(retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_numero", False))
                        registroBlocoSIAPPA.CodigoEspecie = CInt(retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_codigo_especie", False))
                        registroBlocoSIAPPA.AtividadeNfse = CInt(retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_cod_atividade", False))
                        registroBlocoSIAPPA.MesApuracao = CInt(retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_mes_p_a", False))
                        registroBlocoSIAPPA.AnoApuracao = CInt(retornarCampoXml(ds, "sdt_ws_003_out_cons_nfse_x_pnfse", 0, "ws_003_out_nfse_ano_p_a", False))
                        registroBlocoSIAPPA.StatusSeq = True
                        ' Atualiza o registro
                        UPDATE_VALIDACAO(vCODEMPRESA, registroBlocoSIAPPA)

                        ' The competence here comes from converting the emission timestamp into
                        ' "MM-yyyy", not from the month and year fields in the reply as in the
                        ' issue branch. An emission text that CDate cannot parse ends up in the
                        ' catch.
                        Util.Funcoes.UPDATE_RPS(dr.Item("NFS-e"), dr.Item("Autenticidade"), dr.Item("URL NFS-e"), dr.Item("Emissão"), CDate(dr.Item("Emissão")).ToString("MM-yyyy"), vNOTAi, vSERIE)
                        Util.Funcoes.UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now.ToString, dr.Item("Autenticidade"), "NFS-e Gerada", "", False)
                    End If
                ElseIf servico = Servicos.CancelarNfse Then

                    Dim statusRetorno As String = retornarCampoXml(ds, "sdt_ws_002_out_canc_nfse_x_pnfse", 0, "ws_002_out_status_retorno", False)
                    ' A refused cancellation only produces the row with the service message. The
                    ' RPS record is not changed.
                    If statusRetorno.Equals("N") = True Then
                        If Not dt.Columns.Contains("Lote") Then dt.Columns.Add("Lote", GetType(String))
                        If Not dt.Columns.Contains("RPS") Then dt.Columns.Add("RPS", GetType(String))
                        If Not dt.Columns.Contains("NFS-e") Then dt.Columns.Add("NFS-e", GetType(String))
                        If Not dt.Columns.Contains("Mensagem") Then dt.Columns.Add("Mensagem", GetType(String))

                        dr = dt.NewRow()
                        dr.Item("Lote") = vNUMEROLOTE
                        dr.Item("RPS") = numeroRps
                        dr.Item("NFS-e") = numeroNfse
                        dr.Item("Mensagem") = retornarCampoXml(ds, "sdt_ws_002_out_canc_nfse_x_pnfse", 0, "ws_002_out_msg_retorno", False)
                        dt.Rows.Add(dr)
                    ElseIf statusRetorno = "S" Then
                        If Not dt.Columns.Contains("Lote") Then dt.Columns.Add("Lote", GetType(String))
                        If Not dt.Columns.Contains("RPS") Then dt.Columns.Add("RPS", GetType(String))
                        If Not dt.Columns.Contains("NFS-e") Then dt.Columns.Add("NFS-e", GetType(String))
                        If Not dt.Columns.Contains("DataHoraCancelamento") Then dt.Columns.Add("DataHoraCancelamento", GetType(String))

                        ' The cancellation time is the local clock at processing time, not a value
                        ' read from the reply. The same text is shown in the table and stored in
                        ' the database.
                        Dim DataCancelamento As String = Date.Now.ToString
                        dr = dt.NewRow()
                        dr.Item("Lote") = vNUMEROLOTE
                        dr.Item("RPS") = numeroRps
                        dr.Item("NFS-e") = numeroNfse
                        dr.Item("DataHoraCancelamento") = DataCancelamento
                        dt.Rows.Add(dr)

                        Using cmd As New SqlCommand
                            ' The update matches lot, RPS, series, NFS-e, company and environment
                            ' together, so the RPS is marked "C" only when all of them agree with
                            ' the stored record.
                            cmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND SerieRps=@Serie AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente;"

                            ' strConn1 is a shared connection, and ExecuteNonQuery needs it to be
                            ' open already.
                            cmd.Connection = strConn1

                            cmd.Parameters.AddWithValue("@DataCancelamento", Format(CDate(DataCancelamento), "yyyy/MM/dd HH:mm:ss"))
                            cmd.Parameters.AddWithValue("@Status", "C")
                            ' Val reads leading digits and returns 0 for empty text; for example,
                            ' Val("12a") is 12. A malformed value therefore matches a different
                            ' record or none at all, rather than raising an error.
                            cmd.Parameters.AddWithValue("@NumeroLote", Val(vNUMEROLOTE))
                            cmd.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                            cmd.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfse))
                            cmd.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                            cmd.Parameters.AddWithValue("@Serie", serieRps)
                            cmd.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                            cmd.ExecuteNonQuery()
                        End Using

                    End If
                End If
            Catch ex As Exception
                ' The message includes the service's numeric value. The table is returned whatever
                ' it holds at this point, which may be empty or partly filled.
                MsgBox(GetExceptionInfo(ex, "processarRespostas. Serviço: " & CInt(servico)), vbCritical, "Erro")
            End Try

            Return dt
        End Function

        ''' <summary>
        ''' Updates the lot row in EnviosLoteRPS for the current company and environment. It is also
        ''' defined in Util.Funcoes, and the calls in this class use that version. With eConsulta
        ''' False it matches by lot and also sets the receive date and protocol. With True it also
        ''' requires the protocol to match and leaves the receive date alone.
        ''' </summary>
        Public Shared Sub UPDATE_EnviosLoteRps(numeroLote As String, dataRecebimento As String, protocolo As String, situacaoLote As String, mensagemErro As String, Optional eConsulta As Boolean = False)
            Try
                If eConsulta = False Then
                    Using cmd As New SqlCommand

                        cmd.CommandText = "UPDATE EnviosLoteRPS SET DataRecebimento=@DataRecebimento, Protocolo=@Protocolo, Status=@SituacaoLote, NomeUsuario=@Usuario, MensagemErro=@MensagemErro WHERE NumeroLote=@NumeroLote AND LoteProducao=@Ambiente AND CodEmpresa=@CodEmpresa"

                        cmd.Connection = strConn1

                        cmd.Parameters.AddWithValue("@NumeroLote", numeroLote)
                        cmd.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                        cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                        cmd.Parameters.AddWithValue("@DataRecebimento", dataRecebimento)
                        cmd.Parameters.AddWithValue("@Protocolo", protocolo)
                        cmd.Parameters.AddWithValue("@SituacaoLote", situacaoLote)
                        cmd.Parameters.AddWithValue("@Usuario", vNOMEUsuario)
                        cmd.Parameters.AddWithValue("@MensagemErro", mensagemErro)

                        ' An empty receive date becomes the current time, and any other text is
                        ' parsed with CDate, which throws on unparseable text and triggers the
                        ' catch. Any other parameter whose value is empty text is sent as DBNull,
                        ' so blank fields are stored as NULL.
                        For Each p As SqlParameter In cmd.Parameters
                            If p.ParameterName = "@DataRecebimento" Then
                                If p.Value.ToString = String.Empty Then
                                    p.Value = Now
                                Else
                                    p.Value = CDate(dataRecebimento)
                                End If
                            End If

                            If p.Value.ToString = String.Empty Then p.Value = DBNull.Value
                        Next

                        cmd.ExecuteNonQuery()
                    End Using
                Else
                    Using cmd As New SqlCommand
                        cmd.CommandText = "UPDATE EnviosLoteRPS SET Status=@Status, NomeUsuario=@Usuario, MensagemErro=@MensagemErro WHERE NumeroLote=@NumeroLote AND Protocolo=@Protocolo AND LoteProducao=@Ambiente AND CodEmpresa=@CodEmpresa"

                        cmd.Connection = strConn1

                        cmd.Parameters.AddWithValue("@NumeroLote", numeroLote)
                        cmd.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                        cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                        cmd.Parameters.AddWithValue("@Protocolo", protocolo)
                        cmd.Parameters.AddWithValue("@Status", situacaoLote)
                        cmd.Parameters.AddWithValue("@Usuario", vNOMEUsuario)
                        cmd.Parameters.AddWithValue("@MensagemErro", mensagemErro)

                        For Each p As SqlParameter In cmd.Parameters
                            If p.Value.ToString = String.Empty Then p.Value = DBNull.Value
                        Next

                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Catch ex As Exception
                ' Failures are shown and not rethrown, so callers such as ProcessarRespostas carry
                ' on as if the lot row had been updated.
                MsgBox(ex.Message & vbNewLine & "Método: UPDATE_EnviosLoteRPS.", vbCritical, "Informação")
            End Try
        End Sub

        ''' <summary>
        ''' Changes the command's own parameter collection in place, setting empty values to DBNull.
        ''' The same collection it was given is returned.
        ''' </summary>
        Public Function RetornarListaParametros(cmd As SqlCommand) As SqlParameterCollection
            For Each p As SqlParameter In cmd.Parameters
                If p.Value.ToString = String.Empty Then p.Value = DBNull.Value
            Next

            Return cmd.Parameters
        End Function

        ''' <summary>
        ''' Writes the NFS-e number and dates for one RPS in the current lot, company and
        ''' environment. Despite its name, codigoVerificacao is stored in UrlNFSe. The emission date
        ''' is today's date with the time removed, through a round trip to a short date string.
        ''' </summary>
        Public Shared Sub UPDATE_RPS(numeroNfse As String, codigoVerificacao As String, competencia As String, numeroRps As String, serieRps As String)
            Try
                Using Cmd As New SqlCommand
                    Cmd.CommandText = "UPDATE RPS SET NumeroNFSe=@NumeroNFSe, UrlNFSe=@UrlNfse, DataEmissaoNFSe=@DataEmissaoNFSe, DataCompetencia=@DataCompetencia WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente AND NumeroRPS=@NumeroRPS AND SerieRPS=@Serie"

                    Cmd.Connection = strConn1

                    Cmd.Parameters.AddWithValue("@NumeroNFSe", numeroNfse)
                    Cmd.Parameters.AddWithValue("@UrlNfse", codigoVerificacao)
                    Cmd.Parameters.AddWithValue("@DataEmissaoNFSe", CDate(Date.Now.ToShortDateString))
                    ' The competence is rearranged from year-then-month to month-then-year by
                    ' taking the last two and the first four characters. For example, "YYYYMM"
                    ' becomes "MM-YYYY". Any other layout gives a mismatched value.
                    Cmd.Parameters.AddWithValue("@DataCompetencia", Microsoft.VisualBasic.Right(competencia, 2) + "-" + Microsoft.VisualBasic.Left(competencia, 4))
                    Cmd.Parameters.AddWithValue("@NumeroLote", vNUMEROLOTE)
                    Cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                    Cmd.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                    Cmd.Parameters.AddWithValue("@NumeroRPS", numeroRps)
                    Cmd.Parameters.AddWithValue("@Serie", serieRps)

                    Cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & "Método: UPDATE_RPS", vbCritical, "Informação")
            End Try
        End Sub

        ''' <summary>
        ''' Persists the block record through RegistroBlocoSIAPPA and shows any failure instead of
        ''' rethrowing. The processing steps that follow it still run after a failed save.
        ''' </summary>
        Public Shared Sub UPDATE_VALIDACAO(codEmpresa As String, registroSIAPPA As RegistroBlocoSIAPPA)
            Try
                RegistroBlocoSIAPPA.AtualizarRegistroBlocoSIAPPA(codEmpresa, registroSIAPPA)
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & "Método: UPDATE_VALIDACAO", vbCritical, "Informação")
            End Try
        End Sub

    End Class

End Namespace
