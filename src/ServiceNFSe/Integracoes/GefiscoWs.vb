' Builds, sends and reads back NFS-e exchanges with the Gefisco municipal web service. NotaDados
' records become Gefisco Nota objects, are wrapped in a ListaNota, serialized to XML files and
' later replayed to the service. GerarXml writes the batch file plus one temporary file per RPS,
' while ConsultarNfsePorRps and CancelarNfse write one-entry request files. TransmitirServicos
' loads a signed file, calls the matching service method and saves the reply under PATH_Respostas
' with the same file name, which ProcessarRespostas then turns into DataTables and database
' updates. State is shared through globals such as dadosEmpresa, dadosConfigurador, vNUMEROLOTE
' and vSERIE, which must describe the current company and batch before any of these calls.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient
Imports ServiceNFSe.GEFISCO_Camboriu_P
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports System.Security.Cryptography
Imports ServiceNFSe.Enumeradores


Namespace Integracoes
    Public Class GefiscoWs

        Private Shared _gravando As Boolean = False

#Region "Rotinas Precisa para Geração ===> "

        ''' <summary>
        ''' Serializes the given notes as one ListaNota and saves it to path. It returns False
        ''' instead of throwing, so callers must check the result.
        ''' </summary>
        Private Shared Function MontarXml(lista As List(Of NotaDados), path As String) As Boolean

            Try

                Dim listaNotas As New List(Of GEFISCO_Camboriu_P.Nota)

                Dim doc As New XmlDocument

                For Each nota In lista
                    ' Notes are converted in list order. AdicionaNota also rewrites
                    ' DiscriminacaoServico and ObservacoesServico on the source object, so a later
                    ' call on the same object sees the altered text.
                    listaNotas.Add(AdicionaNota(nota))
                Next

                ' The whole ListaNota becomes a string and is parsed before Save, so a
                ' serialization failure throws before anything is written to path.
                doc.LoadXml(transformarObject_em_stringXML(New ListaNota(listaNotas.ToArray()), Nothing))

                doc.Save(path)

            Catch ex As Exception
                ' Any failure while building or saving closes the pending SQL transaction and
                ' shows the error to the user.
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "MontarXml"), vbInformation, "Informacao")
                Return False
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Maps one NotaDados to a Gefisco Nota. It picks the tax code, fills the header and money
        ''' fields, then delegates the taker, the single service item and the observation slots to
        ''' the three helpers below.
        ''' </summary>
        Private Shared Function AdicionaNota(nota As NotaDados) As GEFISCO_Camboriu_P.Nota


            ' Se for 'T', quer dizer que não existe substituição por lei municipal
            ' AREA = INCIDENCIA DO ISS
            Dim isConsignadoAreaIncidencia As Boolean = (dadosEmpresa.TipoISS = "T" And nota.DeduzISS)

            ' The branches are tried in order and the first match wins. Example: a company that is
            ' not Simples, with DeduzISS False and nature "2", gets "P". The same note with
            ' DeduzISS True and nature "2" matches nothing and falls to "N".
            Dim areaIncidencia As String = String.Empty

            'T - Consignado Dentro A área de atuação
            'R - Consignado Dentro A área de colocação (Média)
            'P - Consignado Fora A área de colocação
            'S - Código de serviço do simples nacional
            'N - Outros casos


            If isConsignadoAreaIncidencia And
                Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss) Then

                areaIncidencia = "T"

            ElseIf dadosEmpresa.OptanteSimples Then

                ' Simples is checked only after the "T" rule, so a Simples company that meets the
                ' "T" conditions still sends "T".
                areaIncidencia = "S"

            ElseIf nota.DeduzISS And
                nota.ClienteNaturezaOperacao = "1" Then

                ' "R" needs ISS deducted together with nature "1", and "P" needs ISS not deducted
                ' together with nature "2". Other combinations fall through to "N".
                areaIncidencia = "R"

            ElseIf Not nota.DeduzISS And
                nota.ClienteNaturezaOperacao = "2" Then

                areaIncidencia = "P"

            Else

                areaIncidencia = "N"

            End If

            ' Several fields are fixed rather than taken from the note: the receipt date is today,
            ' the series is "NE" (the same series CancelarNfse sends), and the NFS-e number and
            ' verification code start empty for the service to fill.
            Dim notaGefisco As New GEFISCO_Camboriu_P.Nota

            'contribuinte 

            notaGefisco.sRetorno = ""

            'Código CNPJ do Prestador
            notaGefisco.sContribuinte = dadosEmpresa.CNPJ

            ' Numero Recibo (RPS)
            notaGefisco.iRecibo = nota.NumeroRps

            ' data recibo (RPS)
            notaGefisco.dDataRecibo = DateTime.Now.ToString("yyyy-MM-dd")

            'Numero da NFS-e - Deixa zerado
            notaGefisco.iNota = 0

            ' Numero serie da tag do xml
            notaGefisco.sSerie = "NE"

            ' data da nota Fiscal
            notaGefisco.dDataEmissao = CType(nota.DataEmissao, Date).ToString("yyyy-MM-dd")

            ' Codigo de verificacao: deixar em branco.
            notaGefisco.sCodigoVerificador = ""

            ' situacao da nota: N = normal, C = cancelada
            notaGefisco.sSituacao = "N"

            ' Situação da recepçao da nota - sempre sai N
            notaGefisco.sSt = "N"

            ' Veio do sistema
            notaGefisco.sTributacao = areaIncidencia

            'Processa valores do serviço            
            notaGefisco.nValorTotal = nota.ValorLiquido.ToString("F2", CultureInfoBr)

            'nota.ValorISS traz o valor total do ISSQN
            notaGefisco.nValorIss = nota.ValorISS.ToString("F2", CultureInfoBr)

            ' nota.BaseISS é o valor da base de calculo
            notaGefisco.nValorBaseCalculo = nota.BaseISS.ToString("F2", CultureInfoBr)

            ''Seta Valores do Tomador
            AdicionaNotaTomador(nota, notaGefisco)


            'dados servicos é feito 1 por 1
            'Não existe no xml dedução como campo da nota

            'será 1 sempre
            notaGefisco.iLinhas = 1 'número de itens que terá esta nota fiscal

            ' The IRRF rate goes out unformatted. The money values around it are sent as text with
            ' two decimals in the culture held by CultureInfoBr.
            notaGefisco.nIrAliquota = nota.AliquotaIRRF
            ' dados IRRF: apenas o total
            notaGefisco.nIrValor = nota.ValorIR.ToString("F2", CultureInfoBr)
            notaGefisco.nPisPasep = nota.ValorPIS.ToString("F2", CultureInfoBr)
            notaGefisco.nCofins = nota.ValorCOFINS.ToString("F2", CultureInfoBr)
            notaGefisco.nInss = nota.ValorINSS.ToString("F2", CultureInfoBr)

            notaGefisco.nCsll = nota.ValorCSLL.ToString("F2", CultureInfoBr)

            'Seta Valores do Servico da Nota 
            AdicionaNotaServico(nota, notaGefisco)

            ''Processa as Observações
            AdicionaNotaObservacoes(nota, notaGefisco)

            ' The returned note always carries exactly one item and all ten observation fields,
            ' some of which may be empty strings.
            Return notaGefisco

        End Function

        ''' <summary>
        ''' Builds the taker block. Where both exist, the ISS-location city and state take
        ''' precedence over the client's own.
        ''' </summary>
        Private Shared Sub AdicionaNotaTomador(nota As NotaDados, notaGefisco As GEFISCO_Camboriu_P.Nota)

            notaGefisco.tTomador = New Tomador

            ' Strips the "Cnpj" and "Cpf" markers from the document text, so "Cpf123" is sent as
            ' "123".
            notaGefisco.tTomador.sCPFTomador = nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", "")
            notaGefisco.tTomador.sNomeTomador = nota.ClienteRazao

            ''Cidade
            notaGefisco.tTomador.sCidadeTomador = If(Not String.IsNullOrWhiteSpace(nota.MunicipioIss), nota.MunicipioIss, nota.ClienteCidade) & "/BRASIL"

            Dim tagNumero As String = ""
            ' The street number is added only when the configurator allows sending it. Otherwise
            ' tagNumero stays empty and the number is left out.
            If dadosConfigurador.FormaEnvioNumeroEndereco <> FormaEnvioNumeroEndereco.NaoEnviar Then
                tagNumero = String.Format("- N: {0} ", nota.ClienteEnderecoNumero)
            End If

            ' Example: street "Rua A", number 10, district "Centro" and no complement give "Rua A
            ' - N: 10 - Bairro: Centro ", with a trailing space. Without the number it becomes
            ' "Rua A - Bairro: Centro ".
            notaGefisco.tTomador.sEnderecoTomador = String.Format("{0} {1}- Bairro: {2} {3}",
                                                 nota.ClienteEndereco,
                                                 tagNumero,
                                                 nota.ClienteBairro,
                                                 If(Not String.IsNullOrWhiteSpace(nota.ClienteComplementoEndereco),
                                                     String.Format("- Complemento: {0}", nota.ClienteComplementoEndereco), ""))

            notaGefisco.tTomador.sEmailTomador = nota.ClienteEmailNotaDigital

            ' Uses EstadoIss when it has text and otherwise the client's state, mirroring the city
            ' rule above.
            notaGefisco.tTomador.sUfTomador = If(Not String.IsNullOrWhiteSpace(nota.EstadoIss),
                                                  nota.EstadoIss,
                                                  nota.ClienteEstado)

        End Sub

        ''' <summary>
        ''' Fills the single service item. When SeparaServicos is set, the description is first
        ''' rewritten from the note's item lists. These changes are made on nota itself, which is
        ''' why GerarXml restores the original description before each rebuild.
        ''' </summary>
        Private Shared Sub AdicionaNotaServico(nota As NotaDados, notaGefisco As GEFISCO_Camboriu_P.Nota)

            If dadosConfigurador.SeparaServicos Then

                ' Service-order notes have their description replaced outright by one "description
                ' - R$: value" line per OS item, with values shaped by the "0.00" pattern.
                If nota.Operacao.Contains("OS") Then

                    nota.DiscriminacaoServico = String.Empty
                    nota.DiscriminacaoServico = String.Join(vbNewLine, nota.ListaItensOS.
                Select(Function(x) String.Format("{0} - R$: {1}", x.Descricao, Format(x.ValorTotal, "0.00"))))

                ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then

                    ' Batch and standalone billing notes keep their description and get one extra
                    ' line per additional service appended, so running this twice on the same
                    ' object would duplicate those lines.
                    nota.DiscriminacaoServico += vbNewLine & String.Join(vbNewLine, nota.ListaItensServicosAdicionais.Select(Function(x) String.Format("{0} - R$: {1}", x.Descricao, Format(x.ValorTotal, "0.00"))))
                End If


            End If

            ' The due date is appended directly after the existing text, with no line break in
            ' front of it.
            If dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then
                nota.DiscriminacaoServico += "Vencimento: " + nota.DataVencimento
            End If

            Dim item As New GEFISCO_Camboriu_P.Itens

            item.iSequencia = 1 'Apenas um item por nota
            item.iServico = nota.ItemListaServico
            ' The municipal taxation code is preferred, and the CNAE is used only when that code
            ' is blank.
            item.sCNAE = If(Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio), nota.CodigoTributacaoMunicipio, nota.CodigoCnae)
            item.nValorServico = nota.ValorServicos.ToString("F2", CultureInfoBr)
            ' Only the first 140 characters of the description are sent, so long item lists or due
            ' dates added above can be cut off.
            item.sDescricao = Left(nota.DiscriminacaoServico, 140)
            ' The rate is multiplied by 100, so a rate stored as 0.05 is sent as 5.
            item.nAliquota = nota.AliquotaISS * 100
            item.nValorIss = nota.ValorISS.ToString("F2", CultureInfoBr)
            item.nValorTotal = nota.ValorLiquido.ToString("F2", CultureInfoBr)


            ' iLinhas is fixed at 1 in AdicionaNota, and this one-element array keeps the item
            ' list consistent with that count.
            notaGefisco.tItens = {item}


        End Sub


        ''' <summary>
        ''' Splits the observations into ten fixed 100-character fields.
        ''' </summary>
        Private Shared Sub AdicionaNotaObservacoes(nota As NotaDados, notaGefisco As GEFISCO_Camboriu_P.Nota)


            ' Pads and cuts the text to exactly 1000 characters, so every Substring below stays in
            ' range. Example: 250 characters fill fields 1 to 3 (the third holding characters 200
            ' to 249, trimmed), and fields 4 to 10 become empty.
            nota.ObservacoesServico = Left(nota.ObservacoesServico.PadRight(1000, " "), 1000)

            notaGefisco.sObservacao1 = nota.ObservacoesServico.Substring(0, 100).Trim
            notaGefisco.sObservacao2 = nota.ObservacoesServico.Substring(100, 100).Trim
            notaGefisco.sObservacao3 = nota.ObservacoesServico.Substring(200, 100).Trim
            notaGefisco.sObservacao4 = nota.ObservacoesServico.Substring(300, 100).Trim
            notaGefisco.sObservacao5 = nota.ObservacoesServico.Substring(400, 100).Trim
            notaGefisco.sObservacao6 = nota.ObservacoesServico.Substring(500, 100).Trim
            notaGefisco.sObservacao7 = nota.ObservacoesServico.Substring(600, 100).Trim
            notaGefisco.sObservacao8 = nota.ObservacoesServico.Substring(700, 100).Trim
            notaGefisco.sObservacao9 = nota.ObservacoesServico.Substring(800, 100).Trim
            notaGefisco.sObservacao10 = nota.ObservacoesServico.Substring(900, 100).Trim


        End Sub


#End Region


#Region "Classe para totalizar itens à serem transformados em xml"

        ''' <summary>
        ''' One container serves both operations. The constructor used decides whether Notas or
        ''' NotasCancelamento is filled, and the other stays Nothing. ProcessarRespostas relies on
        ''' this to tell a send or query reply from a cancellation reply.
        ''' </summary>
        Public Class ListaNota

            ''' <summary>For XmlSerializer, which builds the list when it reads one back.</summary>
            Public Sub New()
            End Sub

            ''' <summary>
            ''' Used for batch sends and RPS queries.
            ''' </summary>
            Public Sub New(notas As GEFISCO_Camboriu_P.Nota())
                Me.Notas = notas
            End Sub

            ''' <summary>
            ''' Used for cancellations, which always carry a single entry here.
            ''' </summary>
            Public Sub New(notasCancelamento As GEFISCO_Camboriu_P.CancelamentoNota())
                Me.NotasCancelamento = notasCancelamento
            End Sub

            Public Property Notas As GEFISCO_Camboriu_P.Nota()
            Public Property NotasCancelamento As GEFISCO_Camboriu_P.CancelamentoNota()

        End Class

#End Region

#Region "Processo Consultas Manifestações A Disposição do Fisco - Oficiais"

        ''' <summary>
        ''' Writes a one-note query file holding only the RPS number and receipt date. It returns
        ''' the file path, or an empty string on failure. TransmitirServicos later reads the first
        ''' note back to call the query service.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(codigoEmpresa As Integer, numeroRps As String, serie As String, numeroLote As String, dataEmissao As String) As String

            Dim path As String = RetornaPathPorServico(Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codigoEmpresa, "", False)

            Dim doc As New XmlDocument

            Try

                Dim nota As New GEFISCO_Camboriu_P.Nota
                nota.iRecibo = numeroRps

                ' A blank date becomes Date.MinValue. A non-blank one must be parseable by CDate
                ' in the current culture, or the catch below handles it.
                nota.dDataRecibo = If(String.IsNullOrWhiteSpace(dataEmissao), Date.MinValue, CDate(dataEmissao))

                'iNota fica em branco porque é ela que sera retornada
                Dim listaNota As New ListaNota(New GEFISCO_Camboriu_P.Nota() {nota})
                ' Serializing the query as an ordinary ListaNota lets TransmitirServicos read
                ' every request file the same way.
                doc.LoadXml(transformarObject_em_stringXML(listaNota, Nothing))
                doc.Save(path)

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ConsultarNfsePorRps"), vbCritical, "Erro")
                Return String.Empty
            End Try

            Return path

        End Function

        ''' <summary>
        ''' Writes a one-entry cancellation file for the given NFS-e number and returns its path, or
        ''' an empty string on failure.
        ''' </summary>
        Public Shared Function CancelarNfse(numeroNfse As String, codigoEmpresa As Integer, mensagemCancelamento As String) As String

            Dim path As String = RetornaPathPorServico(Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroNfse, False)

            Dim doc As New XmlDocument

            Try
                Dim notaCancel As New GEFISCO_Camboriu_P.CancelamentoNota
                notaCancel.sRetornoCanc = ""
                notaCancel.sContribuinteCanc = dadosEmpresa.CNPJ
                notaCancel.iNotaCanc = numeroNfse
                notaCancel.sSerieCanc = "NE"
                ' The cancellation is stamped with the current local time. ProcessarRespostas
                ' later stores whatever date the service echoes back.
                notaCancel.dDataCancelamento = DateTime.Now
                notaCancel.sMotivoCanc = mensagemCancelamento

                ' Uses the cancellation constructor, so Notas stays Nothing in this file.
                doc.LoadXml(transformarObject_em_stringXML(New ListaNota(New GEFISCO_Camboriu_P.CancelamentoNota() {notaCancel}), Nothing))
                doc.Save(path)

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "CancelarNfse"), vbCritical, "Erro")
                Return String.Empty
            End Try

            Return path

        End Function

#End Region


#Region "Processo Transmissão - Oficiais"


        ''' <summary>
        ''' Sends a previously written and signed request file, replaces the request arrays with the
        ''' service's answers, and saves the result under PATH_Respostas with the same file name. It
        ''' returns True only when every step succeeds.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Servicos, pathArquivoAssinado As String) As Boolean


            Try


                ' The Using block disposes the service client on every path, including the
                ' exception path.
                Using ws As New GEFISCO_Camboriu_P.NFSePrefeituraCamboriu

                    ConfigurarPROXY(ws)
                    ws.Url = dadosConfigurador.UrlWebService
                    ws.Timeout = dadosConfigurador.Timeout

                    Dim doc As XmlDocument = New XmlDocument()

                    doc.Load(pathArquivoAssinado)

                    ' The stored password is decrypted only in memory, right before each call.
                    Dim senha As String = decrypt(dadosConfigurador.Senha)
                    ' The signed file is deserialized back into ListaNota, so its root must still
                    ' match the shape written by GerarXml, ConsultarNfsePorRps or CancelarNfse.
                    Dim lista As ListaNota = TransformarStringXML_Em_OBJ(doc.OuterXml, GetType(ListaNota))

                    Select Case servico

                        Case Servicos.EnviarLoteRps

                            ' The service returns the notes with its own fields filled in. Those
                            ' replace the sent array, so the saved reply holds the service's view
                            ' of each RPS.
                            Dim notas As GEFISCO_Camboriu_P.Nota() = ws.LeRPSeGravaNota(lista.Notas, dadosEmpresa.IM.Trim(), dadosConfigurador.Usuario, senha)
                            lista.Notas = notas

                        Case Servicos.ConsultarNfsePorRps

                            ' Any query failure is replaced by a message naming the RPS. The outer
                            ' catch then shows that message and returns False.
                            Try
                                Dim notas As GEFISCO_Camboriu_P.Nota() = ws.ConsultaNotaporRPS(dadosEmpresa.IM.Trim(), dadosConfigurador.Usuario, senha,
                                                                                       lista.Notas(0).iRecibo,
                                                                                       dadosEmpresa.CNPJ, lista.Notas(0).dDataRecibo.Date)
                                lista.Notas = notas

                            Catch ex As Exception
                                Throw New Exception(String.Format("Falha ao consultar RPS {0} na prefeitura.", lista.Notas(0).iRecibo))
                            End Try

                        Case Servicos.CancelarNfse

                            ' Cancellation answers replace NotasCancelamento in the same way,
                            ' leaving Notas untouched.
                            Dim notasCancelamento As GEFISCO_Camboriu_P.CancelamentoNota() = ws.CancelarNota(lista.NotasCancelamento, dadosEmpresa.IM.Trim(), dadosConfigurador.Usuario, senha)
                            lista.NotasCancelamento = notasCancelamento

                    End Select

                    ' Any other service value reaches this point with the list unchanged, so the
                    ' reply file is just the request re-serialized.
                    doc.LoadXml(transformarObject_em_stringXML(lista, Nothing))
                    doc.Save(PATH_Respostas & Path.GetFileName(pathArquivoAssinado))

                End Using

            Catch ex As Exception
                ' Errors from loading, deserializing or calling the service are shown to the user
                ' and reported as False, and no reply file is written.
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos"), vbCritical, "Falha")
                Return False
            End Try

            Return True

        End Function


#End Region


#Region " Gerar Xml e tunel de leitura "

        ''' <summary>
        ''' Produces the batch request file for the current lot and stores a separate XML for each
        ''' RPS through GravarXmlRps. It returns the batch path, or an empty string when any step
        ''' fails.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Dim path As String = RetornaPathPorServico(Servicos.EnviarLoteRps, False,
                                                      vNUMEROLOTE, vNOTAi,
                                                      vNOTAf, vSERIE,
                                                      vCODEMPRESA, "", False)

            ' Removes a leftover file from an earlier run so the batch file is always freshly
            ' written.
            If File.Exists(path) Then File.Delete(path)

            ' Descriptions as received, so each per-RPS build starts from the same text as the batch.
            Dim descricoesOriginais As List(Of String) = listaNotas.Select(Function(n) n.DiscriminacaoServico).ToList()
            ' indiceNota walks descricoesOriginais in step with ForEach. Both follow list order,
            ' so entry n of the list gets description n.
            Dim indiceNota As Integer = 0

            Try

                ' The full batch is built first. If this fails, no per-RPS files are produced.
                If Not MontarXml(listaNotas, path) Then
                    Return String.Empty
                End If

                listaNotas.ForEach(
                    Sub(x)
                        ' The temporary file lives in the application folder and is named by RPS
                        ' number and series, e.g. TempGefisco15_1.xml.
                        Dim pathRps As String = String.Format("{0}\TempGefisco{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                        ' Building the batch already rewrote each description. Restoring it here
                        ' makes the per-RPS XML match the batch instead of repeating appended
                        ' lines.
                        x.DiscriminacaoServico = descricoesOriginais(indiceNota)
                        indiceNota += 1
                        Try
                            MontarXml(New List(Of NotaDados) From {x}, pathRps)
                            GravarXmlRps(pathRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                        Finally
                            ' The temporary file is deleted even when building or storing it
                            ' fails. That exception then reaches the outer catch.
                            IO.File.Delete(pathRps)
                        End Try
                    End Sub)

            Catch ex As Exception

                ' Clearing path signals failure to the caller, even though the batch file may
                ' already exist on disk.
                path = String.Empty
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), vbCritical, "Erro")

            End Try

            Return path

        End Function

#End Region

#Region " Processar Respostas Envios "

        ''' <summary>
        ''' Reads a reply file written by TransmitirServicos and returns a DataTable. Error rows are
        ''' returned when the service reports an error; otherwise it builds the result for the given
        ''' service and updates the lot, RPS and cancellation records.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable

            Dim dt As New DataTable
            Dim ds As New DataSet
            Dim dr As DataRow = Nothing

            Try

                ' The file goes through a DataSet and back to XML text before being deserialized
                ' into ListaNota.
                ds.ReadXml(arquivoResposta)
                Dim lista As ListaNota = TransformarStringXML_Em_OBJ(ds.GetXml, GetType(ListaNota))


                ' When Notas is Nothing, the comparison yields Nothing, which the If treats as
                ' False, so control moves to the cancellation check.
                If lista.Notas?.Count > 0 Then

                    ' Notes are flagged only when sRetorno contains " ERRO " with spaces on both
                    ' sides. A successful reply skips this block and continues to the Select
                    ' below.
                    If lista.Notas.ToList.Exists(Function(x) x.sRetorno.ToUpper.Contains(" ERRO ")) Then

                        If Not dt.Columns.Contains("NumeroLote") Then dt.Columns.Add("NumeroLote", GetType(String))
                        If Not dt.Columns.Contains("Situacao") Then dt.Columns.Add("Situacao", GetType(String))
                        If Not dt.Columns.Contains("Mensagem") Then dt.Columns.Add("Mensagem", GetType(String))

                        ' Every note in the reply becomes an error row, whether or not its own
                        ' sRetorno holds the marker.
                        For Each erro In lista.Notas

                            dr = dt.NewRow
                            dr("NumeroLote") = vNUMEROLOTE
                            dr("Situacao") = "Processado com Erro"
                            dr("Mensagem") = erro.sRetorno
                            dt.Rows.Add(dr)

                        Next

                        Return dt
                    End If

                ElseIf lista.NotasCancelamento IsNot Nothing AndAlso lista.NotasCancelamento.Count > 0 AndAlso lista.NotasCancelamento(0).sRetornoCanc.ToUpper.Contains("ERRO") Then

                    ' Cancellation replies are checked for "ERRO" with no surrounding spaces, and
                    ' only in the first entry.
                    If Not dt.Columns.Contains("NumeroLote") Then dt.Columns.Add("NumeroLote", GetType(String))
                    If Not dt.Columns.Contains("Situacao") Then dt.Columns.Add("Situacao", GetType(String))
                    If Not dt.Columns.Contains("Mensagem") Then dt.Columns.Add("Mensagem", GetType(String))

                    ''Adiciona erros nas linhas referente as notas enviadas que falharam em virtude do erro no arquivo
                    Dim notasCancelamento = lista.NotasCancelamento(0).sRetornoCanc


                    dr = dt.NewRow
                    dr("NumeroLote") = vNUMEROLOTE
                    dr("Situacao") = "Processado com Erro"
                    dr("Mensagem") = notasCancelamento
                    dt.Rows.Add(dr)

                    ' Besides returning the error row, the lot record is updated with the service
                    ' message.
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, DateTime.Now, vPROTOCOLO,
                                         "Processado com Erro",
                                         notasCancelamento, False)

                    Return dt

                End If

                ' Reached only when no error was detected above. Each branch assumes the array for
                ' its service is present and has at least one entry.
                Select Case servico
                    Case Servicos.EnviarLoteRps

                        ' The first note's emission date stands in for the receipt date, since the
                        ' reply carries none.
                        Dim dataRecebimento As String = lista.Notas(0).dDataEmissao.ToString ' Não existe data de recebimento no retorno

                        If Not dt.Columns.Contains("NumeroLote") Then dt.Columns.Add("NumeroLote", GetType(String))
                        If Not dt.Columns.Contains("Situacao") Then dt.Columns.Add("Situacao", GetType(String))
                        If Not dt.Columns.Contains("DataRecebimento") Then dt.Columns.Add("DataRecebimento", GetType(String))

                        Dim situacao As String = "NFS-e Gerada"

                        'Adicionado manualmente. Gefisco não permite consulta de lote
                        dr = dt.NewRow
                        dr("NumeroLote") = vNUMEROLOTE
                        dr("Situacao") = situacao
                        dr("DataRecebimento") = dataRecebimento
                        dt.Rows.Add(dr)
                        ' Only one lot-level row is returned for a send. The per-RPS details go to
                        ' the database through dtRps.
                        UPDATE_EnviosLoteRps(vNUMEROLOTE, dataRecebimento, vPROTOCOLO, situacao, "", False)



                        ' dtRps holds one row per returned note with the columns UPDATE_RPS
                        ' expects. The series comes from vSERIE instead of the reply.
                        Using dtRps As New DataTable

                            dtRps.Columns.Add("Lote", GetType(String))
                            dtRps.Columns.Add("NFS-e", GetType(String))
                            dtRps.Columns.Add("Autenticidade", GetType(String))
                            dtRps.Columns.Add("Série RPS", GetType(String))
                            dtRps.Columns.Add("Número RPS", GetType(String))
                            dtRps.Columns.Add("Tomador", GetType(String))
                            dtRps.Columns.Add("Data Emissão NFS-e", GetType(String))

                            For Each notaProcessada In lista.Notas
                                dr = dtRps.NewRow
                                dr("Lote") = vNUMEROLOTE
                                dr("NFS-e") = notaProcessada.iNota
                                dr("Autenticidade") = notaProcessada.sCodigoVerificador.Trim
                                dr("Data Emissão NFS-e") = notaProcessada.dDataEmissao.ToString
                                dr("Tomador") = notaProcessada.tTomador.sNomeTomador
                                dr("Série RPS") = vSERIE 'Serie RPS
                                dr("Número RPS") = notaProcessada.iRecibo
                                dtRps.Rows.Add(dr)
                            Next

                            ' RPS records are updated before the service-order step, so that step
                            ' sees the NFS-e numbers just stored.
                            UPDATE_RPS(dtRps)

                            'INTEGRAÇÃO FULL - ORDEM DE SERVIÇO
                            Dim idOsPrestador As String = String.Empty

                            ' Every RPS of the reply is checked against a service order.
                            For Each linhaRps As DataRow In dtRps.Rows
                                ' idOsPrestador is reset for each row, so a value found for one
                                ' RPS cannot carry over to the next.
                                idOsPrestador = String.Empty
                                If VerificaRPSgeradaOS(linhaRps("Número RPS"), vSERIE, idOsPrestador) Then
                                    RegistraEventoEmissaoNFSeOS(linhaRps("NFS-e"), vSERIE, linhaRps("Número RPS"), idOsPrestador)
                                End If
                            Next

                        End Using

                    ' Query results go straight into the returned table. Unlike the send branch,
                    ' the series comes from the note itself.
                    Case Servicos.ConsultarNfsePorRps

                        If Not dt.Columns.Contains("Lote") Then dt.Columns.Add("Lote", GetType(String))
                        If Not dt.Columns.Contains("NFS-e") Then dt.Columns.Add("NFS-e", GetType(String))
                        If Not dt.Columns.Contains("Autenticidade") Then dt.Columns.Add("Autenticidade", GetType(String))
                        If Not dt.Columns.Contains("Série RPS") Then dt.Columns.Add("Série RPS", GetType(String))
                        If Not dt.Columns.Contains("Número RPS") Then dt.Columns.Add("Número RPS", GetType(String))
                        If Not dt.Columns.Contains("Tomador") Then dt.Columns.Add("Tomador", GetType(String))
                        If Not dt.Columns.Contains("Data Emissão NFS-e") Then dt.Columns.Add("Data Emissão NFS-e", GetType(String))


                        For Each notasAtualizada In lista.Notas
                            dr = dt.NewRow
                            dr("Lote") = vNUMEROLOTE
                            dr("NFS-e") = notasAtualizada.iNota
                            dr("Autenticidade") = notasAtualizada.sCodigoVerificador.Trim
                            dr("Data Emissão NFS-e") = notasAtualizada.dDataEmissao.ToString
                            dr("Tomador") = notasAtualizada.tTomador.sNomeTomador
                            dr("Série RPS") = notasAtualizada.sSerie
                            dr("Número RPS") = notasAtualizada.iRecibo

                            ' A note the service reports as "C" is also marked cancelled locally.
                            ' It uses the numeroRps passed by the caller and the current time, not
                            ' a date from the reply.
                            If notasAtualizada.sSituacao = "C" Then
                                CancelamentoNota(DateTime.Now, numeroRps, notasAtualizada.iNota)
                            End If

                            dt.Rows.Add(dr)

                        Next


                        ' The same table that is returned is also used to update the RPS records.
                        UPDATE_RPS(dt)

                    Case Servicos.CancelarNfse

                        If Not dt.Columns.Contains("Lote") Then dt.Columns.Add("Lote", GetType(String))
                        If Not dt.Columns.Contains("Número RPS") Then dt.Columns.Add("Número RPS", GetType(String))
                        If Not dt.Columns.Contains("NFS-e") Then dt.Columns.Add("NFS-e", GetType(String))
                        If Not dt.Columns.Contains("Data Hora Cancelamento") Then dt.Columns.Add("Data Hora Cancelamento", GetType(String))

                        ' Only the first cancellation entry is read, matching the single entry
                        ' CancelarNfse writes.
                        Dim resultadoCancel As GEFISCO_Camboriu_P.CancelamentoNota = lista.NotasCancelamento(0)
                        Dim nSerieCanc As String = resultadoCancel.iNotaCanc
                        Dim dataHoraCancelamento As String = resultadoCancel.dDataCancelamento.ToString()

                        dr = dt.NewRow

                        dr("Lote") = vNUMEROLOTE
                        dr("Número RPS") = numeroRps
                        dr("NFS-e") = nSerieCanc
                        dr("Data Hora Cancelamento") = dataHoraCancelamento


                        dt.Rows.Add(dr)
                        ' The date string produced by ToString above is parsed again by CDate in
                        ' CancelamentoNota, so both use the current culture.
                        CancelamentoNota(dataHoraCancelamento, numeroRps, nSerieCanc)
                End Select

            Catch ex As Exception
                ' Failures are only shown to the user. The caller receives whatever the table held
                ' at that point, possibly with no columns.
                MsgBox(GetExceptionInfo(ex, "processarRespostas. Serviço: " & servico), vbCritical, "Falha")
            End Try

            Return dt

        End Function

        ''' <summary>
        ''' Marks one RPS row as cancelled ("C") with the given date. The row is matched by lot, RPS
        ''' number, series, NFS-e number, company and environment, all but two of which come from
        ''' globals.
        ''' </summary>
        Private Shared Sub CancelamentoNota(dataHoraCancelamento As String, numeroRps As String, nfse As String)

            Using cmd As New SqlCommand
                cmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND SerieRps=@Serie AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente;"
                cmd.Connection = strConn1
                ' The date is rewritten as "yyyy/MM/dd HH:mm:ss" after CDate parsing, so an
                ' unparseable string throws here.
                cmd.Parameters.AddWithValue("@DataCancelamento", Format(CDate(dataHoraCancelamento), "yyyy/MM/dd HH:mm:ss"))
                cmd.Parameters.AddWithValue("@Status", "C")
                ' Val reads the leading number of each string, e.g. "12a" gives 12 and an empty
                ' string gives 0, so a bad value matches no row instead of failing.
                cmd.Parameters.AddWithValue("@NumeroLote", Val(vNUMEROLOTE))
                cmd.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                cmd.Parameters.AddWithValue("@NumeroNFSe", Val(nfse))
                cmd.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                cmd.Parameters.AddWithValue("@Serie", vSERIE)
                ' Matching on the environment keeps production and test records of the same RPS
                ' apart.
                cmd.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                cmd.ExecuteNonQuery()
            End Using


        End Sub

#End Region

    End Class
End Namespace
