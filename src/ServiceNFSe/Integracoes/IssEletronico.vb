' Builds the XML requests for an ISS Eletrônico NFS-e web service and handles its replies.
' GerarXml writes a batch file of RPS notes through MontarXml, then rebuilds one temporary file
' per note and stores it with GravarXmlRps; CancelarNfSe writes a cancellation request.
' TransmitirServicos sends a signed file through the Santa Isabel proxy only when the company city
' is SANTA ISABEL, normalises the reply and saves it under PATH_Respostas, and ProcessarRespostas
' reads that saved reply into a DataTable while updating batch, RPS or cancellation records.
' Company data, configuration and batch values such as vNUMEROLOTE, vSERIE and vCODEMPRESA are
' shared state read from Util.Funcoes, so they must be set before these calls.
Imports System.Xml
Imports ServiceNFSe.Util.Funcoes
Imports ServiceNFSe.ISS_ELETRONICO_SantaIsabelP
Imports System.Text.RegularExpressions
Imports System.IO

Namespace Integracoes

    Public Class IssEletronico

        ''' <summary>
        ''' Writes one NFEEletronica document to path with a DadosNotaFiscal element per note and
        ''' returns True; any exception inside the Try closes the writer, calls
        ''' finalizarSqlTransaction and returns False. Each note's DiscriminacaoServico is changed
        ''' in place (items, due date and tax text are appended), so a second call on the same note
        ''' object appends again; GerarXml saves the descriptions beforehand and restores them
        ''' before each single-note build.
        ''' </summary>
        Private Shared Function MontarXml(ByVal listaNotas As List(Of Models.NotaDados), ByVal path As String) As Boolean

            ' The constructor creates or overwrites the file before the Try, so an exception
            ' raised here propagates to the caller instead of returning False; GerarXml catches it
            ' in its own handler.
            Dim arquivo As New XmlTextWriter(path, System.Text.Encoding.UTF8)
            arquivo.Formatting = Formatting.Indented

            Try

                '***************************************************************
                'Montar o Xml
                '***************************************************************
                arquivo.WriteStartDocument()

                'NFEEletronica (SubNodo)
                arquivo.WriteStartElement("NFEEletronica")
                arquivo.WriteAttributeString("xsi:noNamespaceSchemaLocation", "XSDNFEletronica.xsd")
                arquivo.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")

                'Chave (SubNodo)
                Dim chave As String = ObterChavePrestadora()

                'Header (SubNodo)
                arquivo.WriteStartElement("Header")
                ' Version "002" matches the version argument that TransmitirServicos passes to
                ' EnviarLoteNotaFiscal and EnviarLoteNotaFiscalDeTeste.
                arquivo.WriteElementString("Versao", "002")
                arquivo.WriteElementString("CNPJCPFPrestador", dadosEmpresa.CNPJ)
                arquivo.WriteElementString("Chave", chave)
                arquivo.WriteEndElement() 'Header

                'DadosNotaFiscal (SubNodo)
                For Each n As Models.NotaDados In listaNotas

                    ' With SeparaServicos on, the description is rebuilt from the item lists and
                    ' its previous text is discarded. Each entry ends in the literal four
                    ' characters backslash, s, backslash, n, since VB strings have no escape
                    ' sequences. Values use Format with "0.00", so the decimal separator follows
                    ' the current culture; items "A" at 10 and "B" at 5.5 give "A - R$:
                    ' 10<sep>00\s\nB - R$: 5<sep>50\s\n".
                    If dadosConfigurador.SeparaServicos Then
                        ' Contains is a case-sensitive substring test and the OS test runs first,
                        ' so an operation containing both "OS" and "FatLote" takes the OS branch;
                        ' an operation matching neither keeps its original description.
                        If n.Operacao.Contains("OS") Then
                            n.DiscriminacaoServico = ""
                            Dim itemOs As New Models.ItemOS
                            For i As Integer = 0 To n.ListaItensOS.Count - 1
                                itemOs = n.ListaItensOS(i)
                                n.DiscriminacaoServico += itemOs.Descricao + " - R$: " + Format(itemOs.ValorTotal, "0.00") + "\s\n"
                            Next
                        ElseIf (n.Operacao.Contains("FatLote")) Or (n.Operacao.Contains("FatAvulso")) Then
                            n.DiscriminacaoServico = ""
                            Dim itemServ As New Models.ItemServicosAdicionais
                            For i As Integer = 0 To n.ListaItensServicosAdicionais.Count - 1
                                itemServ = n.ListaItensServicosAdicionais(i)
                                ' Count - 1 = 0 means exactly one additional service; that single
                                ' entry is written without its value, while two or more entries
                                ' each carry the unit value.
                                If n.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                    n.DiscriminacaoServico += itemServ.Descricao + "\s\n"
                                Else
                                    n.DiscriminacaoServico += itemServ.Descricao + " - R$: " + Format(itemServ.ValorUnitario, "0.00") + "\s\n"
                                End If
                            Next
                        End If
                    End If

                    ' VB string comparison treats Nothing as equal to String.Empty, so a Nothing
                    ' due date is skipped as well. Under SeparaServicos no separator is prefixed,
                    ' because the item branches already leave the text ending in one; otherwise
                    ' the separator is placed before "VENCIMENTO: ".
                    If (dadosConfigurador.ExibeVencimentoNota = True) And (n.DataVencimento <> String.Empty) Then
                        If dadosConfigurador.SeparaServicos Then
                            n.DiscriminacaoServico += "VENCIMENTO: " + n.DataVencimento
                        Else
                            n.DiscriminacaoServico += "\s\n" + "VENCIMENTO: " + n.DataVencimento
                        End If

                    End If

                    ' The approximate tax text uses percentualPadrao when tipoIndiceUtilizado is
                    ' "0" and percentualServico with "Fonte IBPT" for any other value; both are
                    ' converted with ToString in the current culture.
                    If (n.usaTransparenciaImpostos = "1") Then
                        If (n.tipoIndiceUtilizado = "0") Then
                            n.DiscriminacaoServico += " Valor aproximado dos tributos: R$ " + n.percentualPadrao.ToString
                        Else
                            n.DiscriminacaoServico += " Valor aproximado dos tributos: R$ " + n.percentualServico.ToString + " Fonte IBPT"
                        End If
                    End If

                    With arquivo

                        .WriteStartElement("DadosNotaFiscal")
                        ' Val reads the leading numeric part of the RPS number, so "00123" is
                        ' written as "123" and "12A" as "12"; ProcessarRespostas later reads this
                        ' ID back from the reply as the RPS number.
                        .WriteElementString("ID", Val(n.NumeroRps))
                        ' A new RPS is sent with zero-filled NumeroNF and NFSubstituta and a fixed
                        ' 1900-01-01 Emissao; the real note number (NumeroNF) and ChaveValidacao
                        ' are read from the reply in ProcessarRespostas.
                        .WriteElementString("NumeroNF", "0000000000")
                        .WriteElementString("SituacaoNF", "N") 'N = Normal, S = Substituta
                        .WriteElementString("TipoNF", "P") 'P = Prestador, T = Tomador, I = Intermediario
                        .WriteElementString("Emissao", "1900-01-01")
                        ' Removes the literal markers "Cpf" and "Cnpj" from the document number;
                        ' the match is case-sensitive, so "CPF" would be kept.
                        .WriteElementString("CNPJCPFTomador", n.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        ' Left trims to the element's maximum length and returns an empty string
                        ' for Nothing, so missing tomador fields become empty elements rather than
                        ' raising errors.
                        .WriteElementString("NomeTomador", Left(n.ClienteRazao, 60))
                        .WriteElementString("UFTomador", n.Estado)
                        .WriteElementString("CidadeTomador", n.IbgeNotaFiscal)
                        .WriteElementString("EnderecoTomador", Left(n.Endereco, 60))
                        ' Under NaoEnviar the NumeroTomador element is left out entirely; every
                        ' other mode writes the same value, truncated to ten characters.
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("NumeroTomador", Left(n.EnderecoNumero, 10))
                        End If
                        .WriteElementString("ComplementoTomador", Left(n.ComplementoEndereco, 60))
                        .WriteElementString("BairroTomador", Left(n.Bairro, 40))
                        ' The CEP is rebuilt as first five plus hyphen plus last three characters:
                        ' "12345678" gives "12345-678", and an already formatted "12345-678" gives
                        ' the same result.
                        .WriteElementString("CEPTomador", Left(n.Cep, 5) + "-" + Right(n.Cep, 3))
                        .WriteElementString("EmailTomador", Left(n.ClienteEmailNotaDigital, 50))
                        .WriteElementString("Observacao", Left(n.ObservacoesServico, 200))
                        .WriteElementString("NFSubstituta", "0000000000")
                        ' AliquotaISS is held as a fraction and sent as a percentage with two
                        ' decimals and a dot, so 0.025 becomes "2.50".
                        If dadosEmpresa.OptanteSimples = True Then
                            .WriteElementString("ValorAliquotaSimplesNacional", (n.AliquotaISS * 100).ToString("F2", Globalization.CultureInfo.InvariantCulture))
                        End If

                        ' The note's own service location IBGE takes precedence, and the client's
                        ' general IBGE is used when it is blank or whitespace.
                        Dim ibgeLocalPrestacao As String = If(Not String.IsNullOrWhiteSpace(n.IbgePrestacaoServico), n.IbgePrestacaoServico, n.IbgeClienteDadosGerais)
                        ' "1" is written when the service location equals the company's IBGE and
                        ' "4" otherwise; the branch below is chosen by the same comparison.
                        .WriteElementString("LocalPrestacao", If(ServiceNFSe.Util.Funcoes.dadosEmpresa.IBGE = ibgeLocalPrestacao, "1", "4"))
                        .WriteElementString("DescricaoLocalPrestacao", "")
                        .WriteElementString("DescricaoLocalPrestacaoComplementar", "")
                        .WriteElementString("InscricaoImovel", 0)
                        ' This branch is chosen by the same service location IBGE as the
                        ' LocalPrestacao value computed above.
                        If dadosEmpresa.IBGE <> ibgeLocalPrestacao Then
                            ' The location address fields reuse the tomador's address, state and
                            ' CEP and, unlike the tomador elements, are not cut to a maximum
                            ' length.
                            .WriteElementString("UFLocalPrestacao", n.Estado)
                            .WriteElementString("CidadeLocalPrestacao", ibgeLocalPrestacao)
                            .WriteElementString("EnderecoLocalPrestacao", n.Endereco)
                            If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                                .WriteElementString("NumeroLocalPrestacao", n.EnderecoNumero)
                            End If
                            .WriteElementString("ComplementoLocalPrestacao", n.ComplementoEndereco)
                            .WriteElementString("BairroLocalPrestacao", n.Bairro)
                            .WriteElementString("CEPLocalPrestacao", Left(n.Cep, 5) + "-" + Right(n.Cep, 3))
                        Else
                            .WriteElementString("UFLocalPrestacao", n.Estado)
                            .WriteElementString("CidadeLocalPrestacao", ibgeLocalPrestacao)
                            .WriteElementString("EnderecoLocalPrestacao", n.Endereco)
                            If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                                .WriteElementString("NumeroLocalPrestacao", n.EnderecoNumero)
                            End If
                            .WriteElementString("ComplementoLocalPrestacao", n.ComplementoEndereco)
                            .WriteElementString("BairroLocalPrestacao", n.Bairro)
                            .WriteElementString("CEPLocalPrestacao", Left(n.Cep, 5) + "-" + Right(n.Cep, 3))
                        End If
                        .WriteElementString("MotivoCancelamento", "")
                        .WriteElementString("TipoDocumento", "009")

                        'DadosItensNotaFiscal (Sub-SubNodo)
                        .WriteStartElement("DadosItensNotaFiscal")
                        ' Each note is sent as one item: the full description and the total
                        ' service value go into a single DadosItensNotaFiscal element.
                        .WriteElementString("ItemAtividade", n.CodigoTributacaoMunicipio)

                        ' For Unidade "454", a summary of base, rate and ISS value formatted with
                        ' CultureInfoBr is appended to the item text on a new line; other units
                        ' send the description alone.
                        If dadosEmpresa.Unidade = "454" Then
                            Dim _baseISS As String = n.BaseISS.ToString("F2", CultureInfoBr)
                            ' The rate is formatted with four decimals, parsed back in the same
                            ' culture and multiplied by 100; in a comma-decimal culture, 0.025
                            ' goes to "0,0250", then 0.025, then 2.5, and is written as "2,5".
                            Dim _aliquotaISS As String = (Double.Parse(n.AliquotaISS.ToString("F4", CultureInfoBr), CultureInfoBr) * 100).ToString(CultureInfoBr)
                            Dim _valorISS As String = n.ValorISS.ToString("F2", CultureInfoBr)
                            .WriteElementString("TextoItem", n.DiscriminacaoServico + vbCrLf + "Base de cálculo: R$ " + _baseISS + " - Alíquota: " + _aliquotaISS + "% - Valor ISSQN: R$ " + _valorISS)
                        Else
                            .WriteElementString("TextoItem", n.DiscriminacaoServico)
                        End If
                        ' Amounts in numeric elements use the invariant culture, so 1234.5 is
                        ' written as "1234.50" whatever the machine culture.
                        .WriteElementString("ValorItem", n.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducao", "0.00")
                        ' Retido follows DeduzISS only; the other withheld taxes are reported
                        ' solely through the DadosImpostosNotaFiscal elements below.
                        .WriteElementString("Retido", If(n.DeduzISS = True, "S", "N"))
                        .WriteElementString("Pais", "")
                        .WriteEndElement()

                        'Generate elements according with values retidos on payment note
                        If (n.DeduzISS = True) Then
                            .WriteStartElement("DadosImpostosNotaFiscal")
                            .WriteElementString("Imposto", "ISS")
                            .WriteElementString("ValorImposto", n.ValorISS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                            .WriteEndElement()
                        End If

                        If (n.DeduzPIS = True) Then
                            .WriteStartElement("DadosImpostosNotaFiscal")
                            .WriteElementString("Imposto", "PIS")
                            .WriteElementString("ValorImposto", n.ValorPIS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                            .WriteEndElement()
                        End If

                        If (n.DeduzINSS = True) Then
                            .WriteStartElement("DadosImpostosNotaFiscal")
                            .WriteElementString("Imposto", "INSS")
                            .WriteElementString("ValorImposto", n.ValorINSS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                            .WriteEndElement()
                        End If

                        If (n.DeduzCOFINS = True) Then
                            .WriteStartElement("DadosImpostosNotaFiscal")
                            .WriteElementString("Imposto", "COFINS")
                            .WriteElementString("ValorImposto", n.ValorCOFINS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                            .WriteEndElement()
                        End If

                        If (n.DeduzCSLL = True) Then
                            .WriteStartElement("DadosImpostosNotaFiscal")
                            .WriteElementString("Imposto", "CSLL")
                            .WriteElementString("ValorImposto", n.ValorCSLL.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                            .WriteEndElement()
                        End If
                        ' Closes DadosNotaFiscal; the NFEEletronica root stays open for the next
                        ' note.
                        .WriteEndElement()
                    End With
                Next

                ' XmlTextWriter.Close closes any elements still open, here the NFEEletronica root,
                ' and then flushes and closes the file.
                arquivo.Close()

            Catch ex As Exception
                ' On failure the writer is closed, leaving whatever was already written on disk;
                ' GerarXml returns an empty path in that case, so that file is not handed on.
                arquivo.Close()
                finalizarSqlTransaction()
                Return False
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Returns the path of the batch file, or an empty string when the batch build fails or any
        ''' per-note step throws. A failure inside MontarXml returns quietly here, because MontarXml
        ''' has already done its own cleanup; exceptions thrown here are shown in a message box.
        ''' </summary>
        Public Shared Function GerarXml(ByVal listaNotas As List(Of Models.NotaDados)) As String

            Dim PATH_File As String
            ' The file location comes from RetornaPathPorServico using the shared batch number,
            ' note range, series and company code, so those variables must be set before the call.
            PATH_File = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

            Try
                ' Any earlier file at the same path is deleted so the new batch starts from an
                ' empty file.
                If System.IO.File.Exists(PATH_File) Then
                    System.IO.File.Delete(PATH_File)
                End If

                ' Takes the descriptions before MontarXml appends to them; ConvertAll keeps list
                ' order, which the index below relies on to pair each note with its own saved
                ' text.
                Dim descricoesOriginais As List(Of String) = listaNotas.ConvertAll(Function(nota) nota.DiscriminacaoServico)

                If Not MontarXml(listaNotas, PATH_File) Then
                    Return String.Empty
                End If

                ' Runs after the batch file, on the same note objects. Each description is first
                ' restored to the text it held before the batch was built, so each stored
                ' single-note XML matches the batch. A failed build of the temporary file ends
                ' the generation.
                Dim indiceNota As Integer = 0
                ' An exception thrown inside this lambda leaves ForEach and reaches the Catch
                ' below, so notes after a failing one are not stored.
                listaNotas.ForEach(Sub(x)
                                       ' Each temporary file is named by RPS number and series in
                                       ' the application start folder and is deleted once
                                       ' GravarXmlRps has stored it.
                                       Dim pathReceitaTemp As String = $"{Application.StartupPath}\TempIssEletronico{x.NumeroRps}_{x.SerieRps}.xml"
                                       x.DiscriminacaoServico = descricoesOriginais(indiceNota)
                                       indiceNota += 1
                                       If Not MontarXml(New List(Of Models.NotaDados) From {x}, pathReceitaTemp) Then
                                           Throw New Exception("Falha ao montar o XML do RPS " & x.NumeroRps)
                                       End If
                                       GravarXmlRps(pathReceitaTemp, CInt(dadosEmpresa.CodEmpresa), vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                       IO.File.Delete(pathReceitaTemp)
                                   End Sub)

            Catch ex As Exception
                PATH_File = String.Empty
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return PATH_File

        End Function

        ''' <summary>
        ''' Writes an ISSECancelaNFe request for one NFS-e to the path given by
        ''' RetornaPathPorServico and returns that path, or an empty string after showing the error
        ''' message. The note number and verification key identify the NFS-e in the Filtro element.
        ''' </summary>
        Public Shared Function CancelarNfSe(numeroNota As String, codigoVerificacao As String, motivoCancelamento As String) As String

            Dim pathXml As String
            ' Batch values are passed as zeros and an empty series; the note number is passed to
            ' RetornaPathPorServico along with the company code.
            pathXml = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, vCODEMPRESA, numeroNota, False)

            'Iniciando a DadosXmlNotas
            Dim arquivo As New XmlTextWriter(pathXml, System.Text.Encoding.UTF8)
            arquivo.Formatting = Formatting.Indented
            arquivo.WriteStartDocument()

            'Chave (SubNodo)
            Dim chave As String = ObterChavePrestadora()

            Try
                arquivo.WriteStartElement("ISSECancelaNFe")
                arquivo.WriteAttributeString("xsi:noNamespaceSchemaLocation", "XSDISSECancelaNFe.xsd")
                arquivo.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")

                'Header (SubNodo)
                arquivo.WriteStartElement("Header")
                ' Version "004" matches the argument TransmitirServicos passes to
                ' CancelarNotaFiscalEletronica.
                arquivo.WriteElementString("Versao", "004")
                arquivo.WriteElementString("CNPJCPFPrestador", dadosEmpresa.CNPJ)
                arquivo.WriteElementString("Chave", chave)
                arquivo.WriteEndElement()

                'Filtro (SubNodo)
                With arquivo
                    .WriteStartElement("Filtro")
                    .WriteElementString("NumeroNF", numeroNota)
                    .WriteElementString("ChaveValidacao", codigoVerificacao)
                    .WriteElementString("MotivoCancelamento", motivoCancelamento)
                    .WriteEndElement()
                    ' The second WriteEndElement closes the ISSECancelaNFe root before Close
                    ' flushes the file.
                    .WriteEndElement()
                    .Close()
                End With
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & "Método: cancelarNfse", MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            End Try

            Return pathXml

        End Function

        ''' <summary>
        ''' Returns the configured ChaveAutenticacao when it is not blank or whitespace. Otherwise a
        ''' built-in key is chosen by the pair Unidade and vCODEMPRESA, where units "454" and "1211"
        ''' map to the same two keys. Any other pair returns the blank configured value unchanged,
        ''' which is then written into the Header element.
        ''' </summary>
        Private Shared Function ObterChavePrestadora() As String

            Dim chave As String = dadosConfigurador.ChaveAutenticacao
            If (String.IsNullOrWhiteSpace(chave)) Then
                If (dadosEmpresa.Unidade = "454") And (vCODEMPRESA = 1) Then
                    chave = "CHAVE_PRESTADORA_1"
                ElseIf (dadosEmpresa.Unidade = "454") And (vCODEMPRESA = 2) Then
                    chave = "CHAVE_PRESTADORA_2"
                ElseIf (dadosEmpresa.Unidade = "605") And (vCODEMPRESA = 1) Then
                    chave = "CHAVE_PRESTADORA_3"
                ElseIf (dadosEmpresa.Unidade = "605") And (vCODEMPRESA = 2) Then
                    chave = "CHAVE_PRESTADORA_4"
                ElseIf (dadosEmpresa.Unidade = "1211") And (vCODEMPRESA = 1) Then
                    chave = "CHAVE_PRESTADORA_1"
                ElseIf (dadosEmpresa.Unidade = "1211") And (vCODEMPRESA = 2) Then
                    chave = "CHAVE_PRESTADORA_2"
                End If
            End If

            Return chave

        End Function

        ''' <summary>
        ''' Sends the signed file and saves the reply to PATH_Respostas plus the file name,
        ''' returning True once a reply has been saved. Only the city "SANTA ISABEL" triggers a web
        ''' service call; for any other city the reply stays empty, the no-response message is shown
        ''' and False is returned.
        ''' </summary>
        Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal pathArquivoAssinado As String) As Boolean

            Dim webservice As String = dadosConfigurador.UrlWebService
            Dim response As String
            Dim fileName As String = IO.Path.GetFileName(pathArquivoAssinado)
            ' The file name is appended directly, so PATH_Respostas must already end with a
            ' directory separator.
            Dim pathArquivoResposta As String = PATH_Respostas + fileName
            response = ""
            Dim cnpj As String = dadosEmpresa.CNPJ
            Dim arquivoXML As XmlDocument
            Dim xmlResposta As XmlDocument

            Try

                arquivoXML = New XmlDocument
                ' A file that cannot be loaded throws while the reply is still empty, which leads
                ' to the False branch of the Catch.
                arquivoXML.Load(pathArquivoAssinado)

                If (dadosEmpresa.Cidade = "SANTA ISABEL") Then
                    ' These ServicePointManager settings are process-wide and stay in effect for
                    ' every later HTTP request in the process.
                    System.Net.ServicePointManager.Expect100Continue = False
                    ' The callback accepts a server certificate only when sslPolicyErrors is None.
                    System.Net.ServicePointManager.ServerCertificateValidationCallback = Function(s, certificate, chain, sslPolicyErrors) sslPolicyErrors = Net.Security.SslPolicyErrors.None
                    ' Assigning Tls12 alone replaces any other protocols that were enabled.
                    System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

                    Dim ISSEletronico_SantaIsabelP As New ISS_ELETRONICO_SantaIsabelP.wsISSEletronico
                    ISSEletronico_SantaIsabelP.Timeout = dadosConfigurador.Timeout
                    ConfigurarPROXY(ISSEletronico_SantaIsabelP)

                    ' In production, GerarNfse and CancelarNfse map to their own service methods,
                    ' and any other servico value leaves the reply empty. Outside production,
                    ' every servico value is sent to EnviarLoteNotaFiscalDeTeste with version
                    ' "002".
                    If dadosConfigurador.AmbienteProducao Then
                        If servico = Enumeradores.Servicos.GerarNfse Then
                            response = ISSEletronico_SantaIsabelP.EnviarLoteNotaFiscal(cnpj, arquivoXML.OuterXml, "002")
                        ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                            response = ISSEletronico_SantaIsabelP.CancelarNotaFiscalEletronica(cnpj, arquivoXML.OuterXml, "004") 'Cancelamento
                        End If
                    Else
                        response = ISSEletronico_SantaIsabelP.EnviarLoteNotaFiscalDeTeste(cnpj, arquivoXML.OuterXml, "002") 'Homologação
                    End If

                    ISSEletronico_SantaIsabelP.Dispose()

                End If

                If String.IsNullOrWhiteSpace(response) Then
                    MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbCrLf &
                                            "- Bloqueio por Proxy ou FireWall;" & vbCrLf &
                                            "- Problemas com a conexão;" & vbCrLf &
                                            "- Problemas com o WebService;", MsgBoxStyle.Information, "Atenção")
                    Return False
                End If

                ' Removes whitespace between tags, so "<a>\n  <b>" becomes "<a><b>"; the
                ' replacements below only match this compact form.
                Dim regex As Regex = New Regex(">\s*<")
                response = regex.Replace(response, "><")

                ' The reply nests an Erro inside each Erro; the inner one is renamed so that
                ' DataSet.ReadXml gives an Erros column. "<Erro><ID>1</ID><Erro>msg</Erro></Erro>"
                ' becomes "<Erro><ID>1</ID><Erros>msg</Erros></Erro>", which ProcessarRespostas
                ' reads as ID and Erros.
                If (response.Contains("<Erro>")) Then
                    response = response.Replace("</ID><Erro>", "</ID><Erros>")
                    response = response.Replace("</Erro></Erro>", "</Erros></Erro>")
                End If

                xmlResposta = New XmlDocument
                ' LoadXml throws on a reply that is not valid XML; the Catch then stores the raw
                ' reply through GravarRetornoWsXmlPadrao.
                xmlResposta.LoadXml(response)
                xmlResposta.Save(pathArquivoResposta)

                Return True

            Catch ex As Exception

                ' A non-empty reply that failed to parse or save still counts as transmitted and
                ' returns True; only a failure before any reply returns False.
                If Not String.IsNullOrWhiteSpace(response) Then
                    GravarRetornoWsXmlPadrao(servico, response, pathArquivoResposta, "Erro", "Erros", "ListaMensagemRetorno")
                    Return True
                Else
                    finalizarSqlTransaction()
                    MsgBox(GetExceptionInfo(ex, ("TransmitirServicos. Serviço: " + CInt(servico).ToString)), MsgBoxStyle.Information, "Atenção")
                    Return False
                End If

            End Try

        End Function

        ''' <summary>
        ''' Reads the saved reply into a DataSet, whose tables are inferred from element names, and
        ''' returns a table whose columns depend on the branch taken. An Erro table is checked
        ''' first, so errors win over the requested service. On an exception the message is shown
        ''' and the table built so far, possibly empty, is returned.
        ''' </summary>
        Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos, ByVal arquivoResposta As String, ByVal numeroRps As String, Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable

            Dim tabRetorno As New DataTable
            Dim ds As New DataSet
            Dim linha As DataRow = Nothing

            Try
                Dim motivo As String
                Dim codigo As String
                ds.ReadXml(arquivoResposta)

                If ds.Tables.Contains("Erro") Then

                    motivo = String.Empty

                    If Not tabRetorno.Columns.Contains("NumeroLote") Then
                        tabRetorno.Columns.Add("NumeroLote", GetType(String))
                    End If

                    If Not tabRetorno.Columns.Contains("Situacao") Then
                        tabRetorno.Columns.Add("Situacao", GetType(String))
                    End If

                    If Not tabRetorno.Columns.Contains("Codigo") Then
                        tabRetorno.Columns.Add("Codigo", GetType(String))
                    End If

                    If Not tabRetorno.Columns.Contains("Mensagem") Then
                        tabRetorno.Columns.Add("Mensagem", GetType(String))
                    End If


                    Dim m As String

                    ' Each Erro row gives one result row; the text for the batch record is built
                    ' up across all rows.
                    For i As Integer = 0 To ds.Tables("Erro").Rows.Count - 1

                        codigo = retornarCampoXml(ds, "Erro", i, "ID", False)
                        m = retornarCampoXml(ds, "Erro", i, "Erros", False)
                        ' For example, codigo "12" and m "abc" give "12: abc; ". The value is
                        ' accumulated on each pass.
                        motivo += String.Format("{0}: {1}; ", codigo, m)

                        linha = tabRetorno.NewRow
                        linha("NumeroLote") = vNUMEROLOTE
                        linha("Situacao") = "Processado com Erro"
                        linha("Codigo") = codigo
                        linha("Mensagem") = m

                        tabRetorno.Rows.Add(linha)
                    Next

                    ' Runs after the loop, so the batch is recorded with the situation of the last
                    ' error and the messages of all errors.
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, CStr(linha("Situacao")), motivo, False)

                ElseIf servico = Enumeradores.Servicos.GerarNfse Then

                    If Not tabRetorno.Columns.Contains("Lote") Then
                        tabRetorno.Columns.Add("Lote", GetType(String))
                    End If
                    If Not tabRetorno.Columns.Contains("NFS-e") Then
                        tabRetorno.Columns.Add("NFS-e", GetType(String))
                    End If
                    If Not tabRetorno.Columns.Contains("Autenticidade") Then
                        tabRetorno.Columns.Add("Autenticidade", GetType(String))
                    End If
                    If Not tabRetorno.Columns.Contains("Emissao") Then
                        tabRetorno.Columns.Add("Emissao", GetType(String))
                    End If
                    If Not tabRetorno.Columns.Contains("RPS") Then
                        tabRetorno.Columns.Add("RPS", GetType(String))
                    End If

                    ' A reply with no NotaFiscal table makes this lookup Nothing and raises an
                    ' exception, which the Catch reports. The RPS column comes from the ID
                    ' element, which MontarXml filled from the RPS number.
                    For i As Integer = 0 To ds.Tables("NotaFiscal").Rows.Count - 1

                        linha = tabRetorno.NewRow
                        linha("Lote") = vNUMEROLOTE
                        linha("NFS-e") = retornarCampoXml(ds, "NotaFiscal", i, "NumeroNF", False)
                        linha("Autenticidade") = retornarCampoXml(ds, "NotaFiscal", i, "ChaveValidacao", False)
                        ' Emissao is the local time of processing, not a value read from the
                        ' reply.
                        linha("Emissao") = Now
                        linha("RPS") = retornarCampoXml(ds, "NotaFiscal", i, "ID", False)


                        tabRetorno.Rows.Add(linha)

                        ' The competence is the current month and four-digit year joined by a
                        ' hyphen, taken from now rather than from the reply.
                        Dim competencia = Now.ToString("MM-yyyy")

                        ' The shared vSERIE is used as the series for every row, not a series read
                        ' from the reply.
                        UPDATE_RPS(linha("NFS-e"), linha("Autenticidade"), String.Empty, linha("Emissao"), competencia, linha("RPS"), vSERIE)

                        Dim idOs As String = String.Empty
                        ' idOs starts empty; when VerificaRPSgeradaOS returns True, the idOs value
                        ' held after that call is passed to the event record.
                        If VerificaRPSgeradaOS(linha("RPS"), vSERIE, idOs) Then
                            RegistraEventoEmissaoNFSeOS(linha("NFS-e"), vSERIE, linha("RPS"), idOs)
                        End If

                        ' The batch is marked "NFS-e Gerada" only when the last row is handled, so
                        ' a reply with no NotaFiscal rows leaves the batch status unchanged.
                        If i = ds.Tables("NotaFiscal").Rows.Count - 1 Then
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, False)
                        End If
                    Next

                ElseIf servico = Enumeradores.Servicos.CancelarNfse Then

                    ' Only the first NotaFiscal row is read. CodigoResultado "1" gives the success
                    ' message and marks the RPS given by numeroRps as cancelled; any other value,
                    ' including an empty one, gives the failure message and no update.
                    Dim codResultado As String = retornarCampoXml(ds, "NotaFiscal", 0, "CodigoResultado", False)

                    If Not tabRetorno.Columns.Contains("NFS-e") Then
                        tabRetorno.Columns.Add("NFS-e", GetType(String))
                    End If
                    If Not tabRetorno.Columns.Contains("Autenticidade") Then
                        tabRetorno.Columns.Add("Autenticidade", GetType(String))
                    End If
                    If Not tabRetorno.Columns.Contains("Mensagem") Then
                        tabRetorno.Columns.Add("Mensagem", GetType(String))
                    End If

                    linha = tabRetorno.NewRow
                    linha("NFS-e") = retornarCampoXml(ds, "NotaFiscal", 0, "NumeroNF", False)
                    linha("Autenticidade") = retornarCampoXml(ds, "NotaFiscal", 0, "ChaveValidacao", False)
                    linha("Mensagem") = If(codResultado = "1", "Cancelada com sucesso.", "Não foi possível cancelar a NFS-e.")

                    tabRetorno.Rows.Add(linha)

                    If codResultado = "1" Then AtualizarRpsCancelado(Date.Now, numeroRps, linha("NFS-e"), "", "")

                End If

            Catch ex As Exception
                ' Exceptions from any branch end here, so rows added before the failure are still
                ' returned to the caller.
                MsgBox(GetExceptionInfo(ex, ("processarRespostas. Serviço: " + CInt(servico).ToString)), MsgBoxStyle.Information, "Atenção")
            End Try

            Return tabRetorno

        End Function

    End Class

End Namespace
