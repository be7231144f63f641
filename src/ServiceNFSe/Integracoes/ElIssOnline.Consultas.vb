Imports System.IO
Imports System.Xml
Imports ServiceNFSe.Util

Namespace Integracoes
    Partial Public Class ElIssOnline
        ''' <summary>
        ''' Runs one read-only query against the e-invoice service of the town in
        ''' Funcoes.dadosEmpresa.Cidade and returns the answer as a table whose columns are all
        ''' String. The query is chosen by matching servico against fixed labels such as "Consultar
        ''' Empresa" or "Consultar Último Rps". A city or label that matches none of the branches,
        ''' including a difference in accents or spacing, gets back a new table with no columns and
        ''' no rows. The caller must handle a zero-column table as well as a zero-row one.
        ''' </summary>
        Public Shared Function Consultas(servico As String) As DataTable
            ' This is created before the Try and returned after it, so the function never returns
            ' Nothing. If a call fails midway, the caller gets whatever columns and rows were
            ' added before the exception.
            Dim dtRetorno As New DataTable
            ' drRetorno is shared by every branch and is reassigned with NewRow before any field
            ' is written, so the Nothing it starts with is never dereferenced on the paths below.
            ' It only points at the row being filled. Rows already passed to Rows.Add stay in
            ' dtRetorno when it moves on to a new row.
            Dim drRetorno As DataRow = Nothing

            ' The value from autenticarContribuinte is passed only to finalizarSessao. None of the
            ' query calls below take it.
            Dim codigoAutenticacao As String = ""
            ' One variable serves both the last-batch and the last-RPS queries. It starts at 0,
            ' and that 0 is what lands in the table if the service call leaves it unchanged.
            Dim numeroLote As Integer = 0
            ' xmlRetorno receives the serialized service answer in the list, empresa and
            ' contribuinte branches. Each of those assigns it before comparing it with
            ' String.Empty, so the starting "" matters only to branches that never assign it. The
            ' last-batch and last-RPS branches never read it at all.
            Dim xmlRetorno As String = ""
            ' This line and the two below run outside the Try. An exception while reading the
            ' configuration, cleaning the user name or decrypting the password reaches the caller
            ' directly, with no message box.
            Dim urlWS As String = Funcoes.dadosConfigurador.UrlWebService
            ' The user name is passed through LimpaCaracteres before use. Every call below sends
            ' this cleaned form, not the raw configured value.
            Dim usuarioWS As String = Funcoes.LimpaCaracteres(Funcoes.dadosConfigurador.Usuario)
            ' The password is decrypted once here. It is sent in decrypted form to
            ' autenticarContribuinte and to verificarContribuinte.
            Dim senhaWS As String = Funcoes.decrypt(Funcoes.dadosConfigurador.Senha)
            ' From here on, every failure is caught below and shown as a message box instead of
            ' being thrown. Service faults, timeouts and malformed XML all end the same way.
            Try

                ' Each town has its own generated client type, so each branch builds and calls its
                ' own proxy. The comparison is against upper-case, unaccented names, and only one
                ' branch runs per call.
                If Funcoes.dadosEmpresa.Cidade = "COLATINA" Then
                    'Serviços realizados no Município de Colatina/ES
                    Dim ws As New EL_ISSONLINE_Colatina.RpsServiceService With {
                        .Url = urlWS,
                        .Timeout = 100000
                    }

                    'Configurar Proxy
                    Funcoes.ConfigurarPROXY(ws)

                    ' The client's URL, its 100000 ms (100 s) timeout and the proxy settings are
                    ' all applied before this first request. A configured URL that points at
                    ' another town's service is not detected here. Authentication failure throws,
                    ' and the Catch then returns a table with no columns.
                    codigoAutenticacao = ws.autenticarContribuinte(usuarioWS, senhaWS)
                    ' The session is ended right after it is opened, before any query. The queries
                    ' below identify the taxpayer by user name (plus the password for
                    ' verificarContribuinte), not by this code.
                    ws.finalizarSessao(codigoAutenticacao)

                    If servico = "Consultar Cnae" _
                        OrElse servico = "Listar Serviços LC 116/2003" Then
                    ElseIf servico = "Listar Serviços Municipais do Prestador" Then
                        ' The typed response is serialized to an XML string so that
                        ' DataSet.ReadXml can turn it into tables. A change to the response type
                        ' changes the table and element names read below.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ListarServicosMunicipaisPrestador(usuarioWS), Nothing)

                        ' An empty serialization skips all parsing. The result is then a table
                        ' with no columns.
                        If xmlRetorno <> String.Empty Then
                            ' StringReader presents the in-memory XML as a TextReader so that
                            ' XmlTextReader can feed it to ReadXml without writing a file.
                            ' Malformed XML raises an exception inside ReadXml, and the outer
                            ' Catch turns it into the message box instead of a partial table.
                            Dim reader As New StringReader(xmlRetorno)
                            ' A fresh DataSet is built for each response, so every table and
                            ' column it holds was inferred from this document alone. The
                            ' servicoMunic check below depends entirely on the element names that
                            ' transformarObject_em_stringXML wrote into the string.
                            Dim dat As New DataSet()
                            ' ReadXml infers the schema from this one document. Each repeating
                            ' element becomes a table, and only the child elements actually
                            ' present become columns. A response that leaves out a field for every
                            ' item therefore has no column for that field.
                            dat.ReadXml(New XmlTextReader(reader))

                            ' If the response has no servicoMunic element, no columns are added
                            ' and the returned table has none.
                            If dat.Tables.Contains("servicoMunic") Then
                                ' dtRetorno is new on each call and only one branch runs, so these
                                ' Contains checks never find an existing column today. They keep
                                ' Columns.Add from throwing DuplicateNameException if two column
                                ' blocks ever fill the same table. The order of the Add calls is
                                ' the column order the caller sees.
                                If Not dtRetorno.Columns.Contains("Alíquota") Then
                                    ' The label the caller sees and the XML element it is filled
                                    ' from are kept apart. Alíquota is the column name here, and
                                    ' the loop below fills it from the aliquota element. Renaming
                                    ' the label means changing both the Add call and the
                                    ' assignment that writes it.
                                    dtRetorno.Columns.Add("Alíquota", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Código") Then
                                    ' Código is filled from the codigo element of each item. The
                                    ' columns are created as soon as the servicoMunic table
                                    ' exists, so a response whose table has zero items still
                                    ' returns these five columns, only with no rows.
                                    dtRetorno.Columns.Add("Código", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Descrição") Then
                                    ' Descrição is filled from the denominacao element, not from
                                    ' an element whose name resembles the label. The pairing
                                    ' exists only in the assignment inside the loop, so a search
                                    ' of the response for the label text finds nothing.
                                    dtRetorno.Columns.Add("Descrição", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Retenção") Then
                                    ' Retenção takes the retencao element as text. No conversion
                                    ' to a Boolean or a number happens in this method, so the
                                    ' caller receives whatever string form retornarCampoXml gives
                                    ' back.
                                    dtRetorno.Columns.Add("Retenção", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Serviço") Then
                                    ' Tipo Serviço is the last of the five columns. A column added
                                    ' after it appears to its right in a bound grid and needs a
                                    ' matching assignment in the loop. Without one, its cell stays
                                    ' DBNull in every row.
                                    dtRetorno.Columns.Add("Tipo Serviço", GetType(String))
                                End If
                                ' This makes one output row per servicoMunic row, in document
                                ' order. With zero rows the loop body never runs, and the table
                                ' keeps its five columns but has no rows.
                                For row As Integer = 0 To dat.Tables("servicoMunic").Rows.Count - 1
                                    ' NewRow builds a detached row whose schema is the five
                                    ' columns just added. The row belongs to the result only once
                                    ' Rows.Add runs at the bottom of the loop body, so an
                                    ' exception in between leaves it out.
                                    drRetorno = dtRetorno.NewRow()

                                    ' The third argument is the source row and the fourth is the
                                    ' element name in the response. These names must match the XML
                                    ' letter for letter, because a renamed column here reads a
                                    ' different field.
                                    drRetorno("Alíquota") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "aliquota", False)
                                    ' row indexes the source table, so three servicoMunic items
                                    ' give row = 0, 1 and 2 and three output rows in the same
                                    ' order. The same index is used for all five fields, which
                                    ' keeps each output row built from a single source item.
                                    drRetorno("Código") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "codigo", False)
                                    ' A change to either "Descrição" or "denominacao" on its own
                                    ' breaks the pairing. The first must match a column added
                                    ' above and the second must match an element in the response.
                                    drRetorno("Descrição") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "denominacao", False)
                                    ' Each retornarCampoXml call is independent, so the five
                                    ' fields of one item are read with five separate lookups into
                                    ' the same DataSet row.
                                    drRetorno("Retenção") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "retencao", False)
                                    ' tipoServico is the last field written before the row is
                                    ' attached. Every one of the five columns therefore has a
                                    ' value assigned before Rows.Add.
                                    drRetorno("Tipo Serviço") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "tipoServico", False)
                                    ' Rows.Add attaches the filled row. If one of the five reads
                                    ' above throws, this line is skipped for that item, but the
                                    ' items added in earlier iterations remain, and that partial
                                    ' table is what the function returns after the message box.
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Consultar Último Lote" Then
                        ' The row gets whatever numeroLote holds once this call returns. If
                        ' nothing is written back, the table shows the initial 0.
                        ws.ConsultarUltimoLote(usuarioWS, numeroLote, False)

                        ' The result is a single column with a single row. A String column is used
                        ' even though the value is an Integer.
                        If Not dtRetorno.Columns.Contains("Último Número de Lote Enviado") Then
                            ' The label is the only name the caller can use to find the number.
                            ' Code that reads Rows(0)("Último Número de Lote Enviado") depends on
                            ' this exact string, accents included.
                            dtRetorno.Columns.Add("Último Número de Lote Enviado", GetType(String))
                        End If
                        ' The column and the row are created only after ConsultarUltimoLote
                        ' returns. A call that throws never reaches here, so the caller gets a
                        ' table with no columns rather than a row holding 0.
                        drRetorno = dtRetorno.NewRow()
                        ' Assigning an Integer to the String column stores its text, so 57 becomes
                        ' "57" and 0 becomes "0".
                        drRetorno("Último Número de Lote Enviado") = numeroLote
                        ' After this line the table has exactly one column and one row, however
                        ' large or small the reported number is.
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Último Rps" Then
                        ' The same numeroLote variable receives the RPS number. The branches are
                        ' exclusive, so the batch value never mixes with the RPS value within one
                        ' call.
                        ws.ConsultarUltimaRps(usuarioWS, numeroLote, False)

                        ' The value is an RPS number but arrives through the same numeroLote
                        ' variable as the batch number. Only this column label tells the caller
                        ' which of the two it is reading.
                        If Not dtRetorno.Columns.Contains("Último Número de RPS Enviado") Then
                            ' This column is String as well, so the Integer written below is
                            ' stored as text. The table has this single column.
                            dtRetorno.Columns.Add("Último Número de RPS Enviado", GetType(String))
                        End If
                        ' As in the batch branch, the row exists only if ConsultarUltimaRps
                        ' returned without throwing.
                        drRetorno = dtRetorno.NewRow()
                        drRetorno("Último Número de RPS Enviado") = numeroLote
                        ' The result is one row holding one cell. A caller can read it by position
                        ' as Rows(0)(0) or by this column label.
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Empresa" Then
                        Dim _empresa As New EL_ISSONLINE_Colatina.empresa

                        ' verificarEmpresa is called with the user name only. Its result goes
                        ' through the same serialize-then-ReadXml path as the service list.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarEmpresa(usuarioWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            ' The same reader chain used for the service list is built again here.
                            ' Each branch declares its own reader and DataSet, so nothing parsed
                            ' in one branch is visible to another.
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            ' The tables ReadXml creates are named after elements in the
                            ' serialized empresa object. Whether an empresa table exists therefore
                            ' depends on how that object was written out as XML.
                            dat.ReadXml(New XmlTextReader(reader))

                            ' An answer without an empresa element leaves the table with no
                            ' columns.
                            If dat.Tables.Contains("empresa") Then
                                ' The empresa answer becomes four String columns in the order
                                ' Endereço, Número Dias Conversão RPS, Utiliza Intermediário and
                                ' Utiliza Lista Cnae. That order is what a caller binding by
                                ' position sees.
                                If Not dtRetorno.Columns.Contains("Endereço") Then
                                    dtRetorno.Columns.Add("Endereço", GetType(String))
                                End If
                                ' The element that fills this column is passed below as
                                ' numDiasCoversaoRps, exactly as written. The label and the
                                ' element name are kept separately, and only the element name has
                                ' to match the response.
                                If Not dtRetorno.Columns.Contains("Número Dias Conversão RPS") Then
                                    dtRetorno.Columns.Add("Número Dias Conversão RPS", GetType(String))
                                End If
                                ' This flag is stored as whatever text retornarCampoXml returns
                                ' for utilizaIntermediario. This method does not convert it to a
                                ' Boolean.
                                If Not dtRetorno.Columns.Contains("Utiliza Intermediário") Then
                                    dtRetorno.Columns.Add("Utiliza Intermediário", GetType(String))
                                End If
                                ' Utiliza Lista Cnae is the last of the four columns. Each one is
                                ' assigned exactly once in the reads that follow.
                                If Not dtRetorno.Columns.Contains("Utiliza Lista Cnae") Then
                                    dtRetorno.Columns.Add("Utiliza Lista Cnae", GetType(String))
                                End If

                                ' Only one row is built, from row 0 of the empresa table. Any
                                ' further empresa rows in the response are ignored.
                                drRetorno = dtRetorno.NewRow()

                                ' These four reads are not guarded by a column check. An element
                                ' absent from the response reaches retornarCampoXml as a column
                                ' the inferred table does not have, and what happens then depends
                                ' on that helper, not on this code.
                                drRetorno("Endereço") = Funcoes.retornarCampoXml(dat, "empresa", 0, "endereco", False)
                                ' The index 0 means only the first empresa row is read, and the
                                ' value is written as text into the String column.
                                drRetorno("Número Dias Conversão RPS") = Funcoes.retornarCampoXml(dat, "empresa", 0, "numDiasCoversaoRps", False)
                                ' utilizaIntermediario is read from the same first row as the
                                ' other three fields.
                                drRetorno("Utiliza Intermediário") = Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaIntermediario", False)
                                ' All four fields of the single output row come from row 0 of the
                                ' same source table, so they describe one empresa element.
                                drRetorno("Utiliza Lista Cnae") = Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaListaCnae", False)
                                ' At most one row is added per call. A caller can rely on
                                ' Rows.Count being 0 or 1 for this query.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    ElseIf servico = "Consultar Contribuinte" Then
                        Dim _contribuinte As New EL_ISSONLINE_Colatina.nfseContribuinte

                        ' This is the only query that also sends the decrypted password, not just
                        ' the user name.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarContribuinte(usuarioWS, senhaWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            ' The contribuinte answer goes through the same StringReader,
                            ' XmlTextReader and ReadXml chain as the other XML branches.
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            ' ReadXml infers one table per repeating element. The fields of the
                            ' contribuinte object become columns of an nfseContribuinte table when
                            ' the serializer names the element that way.
                            dat.ReadXml(New XmlTextReader(reader))

                            ' Without an nfseContribuinte element the table stays without columns.
                            If dat.Tables.Contains("nfseContribuinte") Then
                                ' This town and Valença produce 17 columns, including Regime
                                ' Tributação and Site. Simões Filho, Aracruz and Castelo produce
                                ' 15 and leave those two out. A caller that binds by column name
                                ' must expect either set.
                                If Not dtRetorno.Columns.Contains("Bairro") Then
                                    ' The contribuinte columns are added in alphabetical order of
                                    ' their labels, from Bairro through Tipo Logradouro. That
                                    ' order is what a grid bound to the result shows.
                                    dtRetorno.Columns.Add("Bairro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("CEP") Then
                                    ' CEP is filled from the cep element. Like every column here
                                    ' it is String, so the value is not reformatted by this
                                    ' method.
                                    dtRetorno.Columns.Add("CEP", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("E-mail") Then
                                    dtRetorno.Columns.Add("E-mail", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Estado") Then
                                    dtRetorno.Columns.Add("Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Inscrição Municipal") Then
                                    ' Inscrição Municipal is filled from the inscMunic element, a
                                    ' name that does not follow the label. The pairing is visible
                                    ' only in the assignment below.
                                    dtRetorno.Columns.Add("Inscrição Municipal", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Logradouro") Then
                                    dtRetorno.Columns.Add("Logradouro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Município") Then
                                    dtRetorno.Columns.Add("Município", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Natureza Tributação") Then
                                    ' Natureza Tributação is filled from naturezaTributacao and
                                    ' kept as text. No lookup or translation of its value happens
                                    ' in this method.
                                    dtRetorno.Columns.Add("Natureza Tributação", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Nome Fantasia") Then
                                    dtRetorno.Columns.Add("Nome Fantasia", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número") Then
                                    dtRetorno.Columns.Add("Número", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Optante Simples") Then
                                    ' Optante Simples is stored as the text of optanteSimples,
                                    ' without conversion to a Boolean.
                                    dtRetorno.Columns.Add("Optante Simples", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Razão Social") Then
                                    dtRetorno.Columns.Add("Razão Social", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Regime Tributação") Then
                                    ' Regime Tributação is one of the two columns that only this
                                    ' town and Valença add. Code shared across towns cannot assume
                                    ' it exists.
                                    dtRetorno.Columns.Add("Regime Tributação", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Sigla Estado") Then
                                    dtRetorno.Columns.Add("Sigla Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Site") Then
                                    ' Site is the second column unique to the 17-column layout.
                                    ' Its value comes from the site element.
                                    dtRetorno.Columns.Add("Site", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Telefone") Then
                                    dtRetorno.Columns.Add("Telefone", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Logradouro") Then
                                    ' Tipo Logradouro closes the column list. Exactly 17 Add calls
                                    ' run here when the table starts empty, which it always does
                                    ' on this path.
                                    dtRetorno.Columns.Add("Tipo Logradouro", GetType(String))
                                End If

                                ' One row is created for the whole answer, because the
                                ' contribuinte query describes a single taxpayer.
                                drRetorno = dtRetorno.NewRow()

                                ' Every field comes from row 0 only. Like the empresa reads above,
                                ' none of these is guarded against an absent element.
                                drRetorno("Bairro") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "bairro", False)
                                ' Each assignment writes one String cell, and the order of the
                                ' assignments has no effect on the column order, which was fixed
                                ' by the Add calls above.
                                drRetorno("CEP") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "cep", False)
                                drRetorno("E-mail") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "email", False)
                                drRetorno("Estado") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "estado", False)
                                ' The Inscrição Municipal cell receives the text of inscMunic from
                                ' the first source row.
                                drRetorno("Inscrição Municipal") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "inscMunic", False)
                                drRetorno("Logradouro") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "logradouro", False)
                                drRetorno("Município") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "municipio", False)
                                ' naturezaTributacao is passed through exactly as retornarCampoXml
                                ' returns it, with no mapping of codes to descriptions.
                                drRetorno("Natureza Tributação") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "naturezaTributacao", False)
                                drRetorno("Nome Fantasia") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "nomeFantasia", False)
                                drRetorno("Número") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "numero", False)
                                ' optanteSimples arrives as text, e.g. whatever literal the
                                ' service put in that element, and is stored unchanged.
                                drRetorno("Optante Simples") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "optanteSimples", False)
                                drRetorno("Razão Social") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "razaoSocial", False)
                                ' Regime Tributação is assigned here and in Valença, and nowhere
                                ' else in this method.
                                drRetorno("Regime Tributação") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "regimeTributacao", False)
                                drRetorno("Sigla Estado") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "siglaEstado", False)
                                ' The site value is read, like every other field, from row 0 with
                                ' the same fifth argument False.
                                drRetorno("Site") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "site", False)
                                drRetorno("Telefone") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "telefone", False)
                                drRetorno("Tipo Logradouro") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "tipoLogradouro", False)
                                ' Adding the row completes the 17-column, one-row result. If any
                                ' of the reads above throws, no row is added but the 17 columns
                                ' remain.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    End If
                ElseIf Funcoes.dadosEmpresa.Cidade = "VALENCA" Then
                    'Serviços realizados no Município de Valença/BA
                    Dim ws As New EL_ISSONLINE_Valenca.RpsServiceService With {
                        .Url = urlWS,
                        .Timeout = 100000
                    }

                    'Configurar Proxy
                    Funcoes.ConfigurarPROXY(ws)

                    ' The sequence is the same as Colatina's: authenticate, then end the session,
                    ' then run the query, with the same 100 s timeout and proxy setup.
                    codigoAutenticacao = ws.autenticarContribuinte(usuarioWS, senhaWS)
                    ' The code returned by autenticarContribuinte is handed straight back to
                    ' finalizarSessao. If either call throws, the query below never runs and the
                    ' Catch reports the failure.
                    ws.finalizarSessao(codigoAutenticacao)

                    If servico = "Consultar Cnae" Then
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ConsultarCnae(usuarioWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            If dat.Tables.Contains("") Then
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                For row As Integer = 0 To dat.Tables("").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Listar Serviços LC 116/2003" Then
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ListarServicos116Municipal(usuarioWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            If dat.Tables.Contains("") Then
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                For row As Integer = 0 To dat.Tables("").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Listar Serviços Municipais do Prestador" Then
                        ' This is identical to the Colatina service-list read. The output has the
                        ' same five columns, and the behavior on an empty or absent list is the
                        ' same.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ListarServicosMunicipaisPrestador(usuarioWS), Nothing)

                        ' Only a non-empty serialization is parsed. The Valença branch follows the
                        ' same empty-string test as Colatina.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            ' The inferred DataSet is local to this branch and is discarded when
                            ' the function returns. Only dtRetorno carries data back to the
                            ' caller.
                            dat.ReadXml(New XmlTextReader(reader))

                            ' The servicoMunic table must exist before any column is added, which
                            ' is why a response without it returns a table with no columns at all.
                            If dat.Tables.Contains("servicoMunic") Then
                                If Not dtRetorno.Columns.Contains("Alíquota") Then
                                    dtRetorno.Columns.Add("Alíquota", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Código") Then
                                    dtRetorno.Columns.Add("Código", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Descrição") Then
                                    dtRetorno.Columns.Add("Descrição", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Retenção") Then
                                    dtRetorno.Columns.Add("Retenção", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Serviço") Then
                                    dtRetorno.Columns.Add("Tipo Serviço", GetType(String))
                                End If
                                ' The loop upper bound is Rows.Count - 1. With 0 items it is -1,
                                ' so the body never runs and the five columns stay empty.
                                For row As Integer = 0 To dat.Tables("servicoMunic").Rows.Count - 1
                                    ' Each iteration builds a new detached row, so no values carry
                                    ' over from the previous item.
                                    drRetorno = dtRetorno.NewRow()

                                    ' The Alíquota cell is filled from aliquota of the current
                                    ' item, indexed by row.
                                    drRetorno("Alíquota") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "aliquota", False)
                                    drRetorno("Código") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "codigo", False)
                                    drRetorno("Descrição") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "denominacao", False)
                                    drRetorno("Retenção") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "retencao", False)
                                    drRetorno("Tipo Serviço") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "tipoServico", False)
                                    ' Each item adds exactly one row, so the result has as many
                                    ' rows as the servicoMunic table had when every read succeeds.
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Consultar Último Lote" Then
                        ' Same contract as Colatina: the Integer result is stored as text in a
                        ' one-row, one-column table.
                        ws.ConsultarUltimoLote(usuarioWS, numeroLote, False)

                        ' This column is created after ConsultarUltimoLote returns, so a failed
                        ' call yields a table with no columns.
                        If Not dtRetorno.Columns.Contains("Último Número de Lote Enviado") Then
                            dtRetorno.Columns.Add("Último Número de Lote Enviado", GetType(String))
                        End If
                        ' The new row has the single column just added and is filled on the next
                        ' line.
                        drRetorno = dtRetorno.NewRow()
                        ' The Integer in numeroLote is written into a String column and kept as
                        ' its decimal text.
                        drRetorno("Último Número de Lote Enviado") = numeroLote
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Último Rps" Then
                        ' Here too the RPS query writes its result through numeroLote.
                        ws.ConsultarUltimaRps(usuarioWS, numeroLote, False)

                        ' The RPS column label differs from the batch label, which is how a caller
                        ' tells the two one-cell results apart.
                        If Not dtRetorno.Columns.Contains("Último Número de RPS Enviado") Then
                            dtRetorno.Columns.Add("Último Número de RPS Enviado", GetType(String))
                        End If
                        drRetorno = dtRetorno.NewRow()
                        ' numeroLote, not a variable of its own, carries the RPS number into the
                        ' cell.
                        drRetorno("Último Número de RPS Enviado") = numeroLote
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Empresa" Then
                        Dim _empresa As New EL_ISSONLINE_Valenca.empresa

                        ' The user name is the only argument. An empty serialization or an absent
                        ' empresa element returns a table with no columns.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarEmpresa(usuarioWS), Nothing)

                        ' An empty serialization skips parsing and returns a table with no columns
                        ' for this query.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' The four empresa columns are added only when ReadXml produced an
                            ' empresa table.
                            If dat.Tables.Contains("empresa") Then
                                If Not dtRetorno.Columns.Contains("Endereço") Then
                                    dtRetorno.Columns.Add("Endereço", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número Dias Conversão RPS") Then
                                    dtRetorno.Columns.Add("Número Dias Conversão RPS", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Utiliza Intermediário") Then
                                    dtRetorno.Columns.Add("Utiliza Intermediário", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Utiliza Lista Cnae") Then
                                    dtRetorno.Columns.Add("Utiliza Lista Cnae", GetType(String))
                                End If

                                ' A single row is created, filled from the first empresa row only.
                                drRetorno = dtRetorno.NewRow()

                                ' Unguarded reads as in Colatina. Every one of the four element
                                ' names must be present as a column of the inferred empresa table
                                ' for the read to reach a real column.
                                drRetorno("Endereço") = Funcoes.retornarCampoXml(dat, "empresa", 0, "endereco", False)
                                ' The element name numDiasCoversaoRps must match the response as
                                ' written for the read to find its column.
                                drRetorno("Número Dias Conversão RPS") = Funcoes.retornarCampoXml(dat, "empresa", 0, "numDiasCoversaoRps", False)
                                drRetorno("Utiliza Intermediário") = Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaIntermediario", False)
                                drRetorno("Utiliza Lista Cnae") = Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaListaCnae", False)
                                ' The result has the four empresa columns and at most one row.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    ElseIf servico = "Consultar Contribuinte" Then
                        Dim _contribuinte As New EL_ISSONLINE_Valenca.nfseContribuinte

                        ' The decrypted password is sent along with the user name.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarContribuinte(usuarioWS, senhaWS), Nothing)

                        ' Parsing runs only when the serializer produced text. Otherwise the
                        ' contribuinte query returns a table with no columns.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' Columns are added only when an nfseContribuinte table was inferred
                            ' from the response.
                            If dat.Tables.Contains("nfseContribuinte") Then
                                ' This is the same 17-column layout as Colatina, so results from
                                ' the two towns line up column for column.
                                If Not dtRetorno.Columns.Contains("Bairro") Then
                                    dtRetorno.Columns.Add("Bairro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("CEP") Then
                                    dtRetorno.Columns.Add("CEP", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("E-mail") Then
                                    dtRetorno.Columns.Add("E-mail", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Estado") Then
                                    dtRetorno.Columns.Add("Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Inscrição Municipal") Then
                                    ' Inscrição Municipal is filled from inscMunic in this town as
                                    ' in Colatina.
                                    dtRetorno.Columns.Add("Inscrição Municipal", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Logradouro") Then
                                    dtRetorno.Columns.Add("Logradouro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Município") Then
                                    dtRetorno.Columns.Add("Município", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Natureza Tributação") Then
                                    dtRetorno.Columns.Add("Natureza Tributação", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Nome Fantasia") Then
                                    dtRetorno.Columns.Add("Nome Fantasia", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número") Then
                                    dtRetorno.Columns.Add("Número", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Optante Simples") Then
                                    dtRetorno.Columns.Add("Optante Simples", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Razão Social") Then
                                    dtRetorno.Columns.Add("Razão Social", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Regime Tributação") Then
                                    ' Regime Tributação belongs to the 17-column layout shared
                                    ' only with Colatina.
                                    dtRetorno.Columns.Add("Regime Tributação", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Sigla Estado") Then
                                    dtRetorno.Columns.Add("Sigla Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Site") Then
                                    ' Site is the other column absent from the three 15-column
                                    ' towns.
                                    dtRetorno.Columns.Add("Site", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Telefone") Then
                                    dtRetorno.Columns.Add("Telefone", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Logradouro") Then
                                    dtRetorno.Columns.Add("Tipo Logradouro", GetType(String))
                                End If

                                ' One row is built from the first nfseContribuinte row of the
                                ' response.
                                drRetorno = dtRetorno.NewRow()

                                ' Row 0 only, with no check that each element was present in the
                                ' response.
                                drRetorno("Bairro") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "bairro", False)
                                drRetorno("CEP") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "cep", False)
                                drRetorno("E-mail") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "email", False)
                                drRetorno("Estado") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "estado", False)
                                ' inscMunic is read from row 0 and stored as text.
                                drRetorno("Inscrição Municipal") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "inscMunic", False)
                                drRetorno("Logradouro") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "logradouro", False)
                                drRetorno("Município") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "municipio", False)
                                drRetorno("Natureza Tributação") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "naturezaTributacao", False)
                                drRetorno("Nome Fantasia") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "nomeFantasia", False)
                                drRetorno("Número") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "numero", False)
                                drRetorno("Optante Simples") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "optanteSimples", False)
                                drRetorno("Razão Social") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "razaoSocial", False)
                                ' regimeTributacao is read without a check that the element was
                                ' present, as in Colatina.
                                drRetorno("Regime Tributação") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "regimeTributacao", False)
                                drRetorno("Sigla Estado") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "siglaEstado", False)
                                ' The site element, like the rest, is read from row 0 only.
                                drRetorno("Site") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "site", False)
                                drRetorno("Telefone") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "telefone", False)
                                drRetorno("Tipo Logradouro") = Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "tipoLogradouro", False)
                                ' This completes a one-row result with the 17 columns in the same
                                ' order as Colatina.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    End If
                ElseIf Funcoes.dadosEmpresa.Cidade = "SIMOES FILHO" Then
                    'Serviços realizados no Município de Simões Filho/BA
                    Dim ws As New EL_ISSONLINE_SimoesFilho.RpsServiceService With {
                        .Url = urlWS,
                        .Timeout = 100000
                    }

                    'Configurar Proxy
                    Funcoes.ConfigurarPROXY(ws)

                    ' This is the same authenticate-then-close sequence before any query. From
                    ' here on, the empresa and contribuinte reads check each column before using
                    ' it.
                    codigoAutenticacao = ws.autenticarContribuinte(usuarioWS, senhaWS)
                    ' The authentication code returned here is passed only to finalizarSessao. The
                    ' query that follows identifies the taxpayer by the cleaned user name.
                    ws.finalizarSessao(codigoAutenticacao)

                    If servico = "Consultar Cnae" Then
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ConsultarCnae(usuarioWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            If dat.Tables.Contains("") Then
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                For row As Integer = 0 To dat.Tables("").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Listar Serviços LC 116/2003" Then
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ListarServicos116Municipal(usuarioWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            If dat.Tables.Contains("") Then
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                For row As Integer = 0 To dat.Tables("").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Listar Serviços Municipais do Prestador" Then
                        ' The service list is read as in the other towns: five columns, and one
                        ' row per servicoMunic row.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ListarServicosMunicipaisPrestador(usuarioWS), Nothing)

                        ' The service-list answer is parsed only when its serialization is
                        ' non-empty.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' Without a servicoMunic table in the inferred DataSet, no columns are
                            ' added and the caller receives a table with no columns.
                            If dat.Tables.Contains("servicoMunic") Then
                                If Not dtRetorno.Columns.Contains("Alíquota") Then
                                    dtRetorno.Columns.Add("Alíquota", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Código") Then
                                    dtRetorno.Columns.Add("Código", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Descrição") Then
                                    dtRetorno.Columns.Add("Descrição", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Retenção") Then
                                    dtRetorno.Columns.Add("Retenção", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Serviço") Then
                                    dtRetorno.Columns.Add("Tipo Serviço", GetType(String))
                                End If
                                ' The number of output rows equals the number of servicoMunic
                                ' rows, e.g. 4 items give 4 rows.
                                For row As Integer = 0 To dat.Tables("servicoMunic").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    ' The reads in this town's service list are not wrapped in
                                    ' column checks, unlike its empresa and contribuinte reads
                                    ' below.
                                    drRetorno("Alíquota") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "aliquota", False)
                                    drRetorno("Código") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "codigo", False)
                                    drRetorno("Descrição") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "denominacao", False)
                                    drRetorno("Retenção") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "retencao", False)
                                    drRetorno("Tipo Serviço") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "tipoServico", False)
                                    ' Each completed row is attached before the next item is read,
                                    ' so rows from earlier items survive a failure on a later one.
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Consultar Último Lote" Then
                        ' The batch number goes through numeroLote and is stored as text, e.g. 12
                        ' becomes "12".
                        ws.ConsultarUltimoLote(usuarioWS, numeroLote, False)

                        ' The last-batch result uses the same single column label in every town,
                        ' so callers can read it the same way regardless of city.
                        If Not dtRetorno.Columns.Contains("Último Número de Lote Enviado") Then
                            dtRetorno.Columns.Add("Último Número de Lote Enviado", GetType(String))
                        End If
                        drRetorno = dtRetorno.NewRow()
                        ' numeroLote is stored as text, e.g. 0 if the service call left it at its
                        ' starting value.
                        drRetorno("Último Número de Lote Enviado") = numeroLote
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Último Rps" Then
                        ' The RPS number goes through the same variable.
                        ws.ConsultarUltimaRps(usuarioWS, numeroLote, False)

                        ' The RPS result likewise uses one label in every town.
                        If Not dtRetorno.Columns.Contains("Último Número de RPS Enviado") Then
                            dtRetorno.Columns.Add("Último Número de RPS Enviado", GetType(String))
                        End If
                        drRetorno = dtRetorno.NewRow()
                        ' The value written here is whatever numeroLote held when
                        ' ConsultarUltimaRps returned.
                        drRetorno("Último Número de RPS Enviado") = numeroLote
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Empresa" Then
                        Dim _empresa As New EL_ISSONLINE_SimoesFilho.empresa

                        ' verificarEmpresa again takes only the user name.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarEmpresa(usuarioWS), Nothing)

                        ' An empty serialization of the empresa answer skips parsing, as
                        ' elsewhere.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' The empresa table must exist before its four columns are added to
                            ' the result.
                            If dat.Tables.Contains("empresa") Then
                                If Not dtRetorno.Columns.Contains("Endereço") Then
                                    dtRetorno.Columns.Add("Endereço", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número Dias Conversão RPS") Then
                                    dtRetorno.Columns.Add("Número Dias Conversão RPS", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Utiliza Intermediário") Then
                                    dtRetorno.Columns.Add("Utiliza Intermediário", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Utiliza Lista Cnae") Then
                                    dtRetorno.Columns.Add("Utiliza Lista Cnae", GetType(String))
                                End If

                                ' The row is created before the guarded reads, so every cell is
                                ' assigned either a value or an empty string.
                                drRetorno = dtRetorno.NewRow()

                                ' ReadXml creates a column only for elements that appear. This
                                ' check turns an absent endereco into an empty string instead of
                                ' reading a column that does not exist. The three lines below
                                ' follow the same pattern.
                                drRetorno("Endereço") = If(dat.Tables("empresa").Columns.Contains("endereco"), Funcoes.retornarCampoXml(dat, "empresa", 0, "endereco", False), String.Empty)
                                ' If numDiasCoversaoRps was not in the response, the cell becomes
                                ' "" and retornarCampoXml is not called, because the If operator
                                ' evaluates only the chosen branch.
                                drRetorno("Número Dias Conversão RPS") = If(dat.Tables("empresa").Columns.Contains("numDiasCoversaoRps"), Funcoes.retornarCampoXml(dat, "empresa", 0, "numDiasCoversaoRps", False), String.Empty)
                                ' A missing utilizaIntermediario element gives "" rather than
                                ' DBNull, so a caller sees an empty string, not a null, in that
                                ' cell.
                                drRetorno("Utiliza Intermediário") = If(dat.Tables("empresa").Columns.Contains("utilizaIntermediario"), Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaIntermediario", False), String.Empty)
                                ' The guard tests the inferred empresa table for the element's
                                ' column, which exists only when at least one empresa element
                                ' carried that child.
                                drRetorno("Utiliza Lista Cnae") = If(dat.Tables("empresa").Columns.Contains("utilizaListaCnae"), Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaListaCnae", False), String.Empty)
                                ' The result always has four columns and, once this line runs, one
                                ' row.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    ElseIf servico = "Consultar Contribuinte" Then
                        Dim _contribuinte As New EL_ISSONLINE_SimoesFilho.nfseContribuinte

                        ' The decrypted password goes out with this request as in the other towns.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarContribuinte(usuarioWS, senhaWS), Nothing)

                        ' The contribuinte answer is parsed only when the serialization is
                        ' non-empty.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' The 15 columns below are added only when an nfseContribuinte table
                            ' was inferred.
                            If dat.Tables.Contains("nfseContribuinte") Then
                                ' This town produces 15 columns. Regime Tributação and Site are
                                ' never added, so a caller reading them by name finds no such
                                ' column.
                                If Not dtRetorno.Columns.Contains("Bairro") Then
                                    dtRetorno.Columns.Add("Bairro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("CEP") Then
                                    dtRetorno.Columns.Add("CEP", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("E-mail") Then
                                    dtRetorno.Columns.Add("E-mail", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Estado") Then
                                    dtRetorno.Columns.Add("Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Inscrição Municipal") Then
                                    dtRetorno.Columns.Add("Inscrição Municipal", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Logradouro") Then
                                    dtRetorno.Columns.Add("Logradouro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Município") Then
                                    dtRetorno.Columns.Add("Município", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Natureza Tributação") Then
                                    dtRetorno.Columns.Add("Natureza Tributação", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Nome Fantasia") Then
                                    dtRetorno.Columns.Add("Nome Fantasia", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número") Then
                                    dtRetorno.Columns.Add("Número", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Optante Simples") Then
                                    dtRetorno.Columns.Add("Optante Simples", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Razão Social") Then
                                    dtRetorno.Columns.Add("Razão Social", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Sigla Estado") Then
                                    ' Sigla Estado is immediately followed by Telefone here,
                                    ' because Site is not part of this layout.
                                    dtRetorno.Columns.Add("Sigla Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Telefone") Then
                                    dtRetorno.Columns.Add("Telefone", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Logradouro") Then
                                    ' Tipo Logradouro is the fifteenth and last column for this
                                    ' town.
                                    dtRetorno.Columns.Add("Tipo Logradouro", GetType(String))
                                End If

                                ' The row is created once, and each of its 15 cells is assigned by
                                ' the guarded reads that follow.
                                drRetorno = dtRetorno.NewRow()

                                ' Each of these fields falls back to an empty string when its
                                ' element is absent. A fully empty response element still yields
                                ' one row of empty strings as long as the nfseContribuinte table
                                ' exists.
                                drRetorno("Bairro") = If(dat.Tables("nfseContribuinte").Columns.Contains("bairro"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "bairro", False), String.Empty)
                                ' With no cep element in the response, the CEP cell holds ""
                                ' instead of a value read from a missing column.
                                drRetorno("CEP") = If(dat.Tables("nfseContribuinte").Columns.Contains("cep"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "cep", False), String.Empty)
                                drRetorno("E-mail") = If(dat.Tables("nfseContribuinte").Columns.Contains("email"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "email", False), String.Empty)
                                drRetorno("Estado") = If(dat.Tables("nfseContribuinte").Columns.Contains("estado"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "estado", False), String.Empty)
                                ' A missing inscMunic yields an empty Inscrição Municipal instead
                                ' of a call to retornarCampoXml.
                                drRetorno("Inscrição Municipal") = If(dat.Tables("nfseContribuinte").Columns.Contains("inscMunic"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "inscMunic", False), String.Empty)
                                drRetorno("Logradouro") = If(dat.Tables("nfseContribuinte").Columns.Contains("logradouro"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "logradouro", False), String.Empty)
                                drRetorno("Município") = If(dat.Tables("nfseContribuinte").Columns.Contains("municipio"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "municipio", False), String.Empty)
                                ' naturezaTributacao is read only when the inferred table has a
                                ' column of that name.
                                drRetorno("Natureza Tributação") = If(dat.Tables("nfseContribuinte").Columns.Contains("naturezaTributacao"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "naturezaTributacao", False), String.Empty)
                                drRetorno("Nome Fantasia") = If(dat.Tables("nfseContribuinte").Columns.Contains("nomeFantasia"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "nomeFantasia", False), String.Empty)
                                drRetorno("Número") = If(dat.Tables("nfseContribuinte").Columns.Contains("numero"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "numero", False), String.Empty)
                                ' optanteSimples follows the same guard. An absent element gives
                                ' "".
                                drRetorno("Optante Simples") = If(dat.Tables("nfseContribuinte").Columns.Contains("optanteSimples"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "optanteSimples", False), String.Empty)
                                drRetorno("Razão Social") = If(dat.Tables("nfseContribuinte").Columns.Contains("razaoSocial"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "razaoSocial", False), String.Empty)
                                ' Sigla Estado comes from siglaEstado under the same check.
                                drRetorno("Sigla Estado") = If(dat.Tables("nfseContribuinte").Columns.Contains("siglaEstado"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "siglaEstado", False), String.Empty)
                                drRetorno("Telefone") = If(dat.Tables("nfseContribuinte").Columns.Contains("telefone"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "telefone", False), String.Empty)
                                drRetorno("Tipo Logradouro") = If(dat.Tables("nfseContribuinte").Columns.Contains("tipoLogradouro"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "tipoLogradouro", False), String.Empty)
                                ' The result has 15 columns and one row, with "" in every cell
                                ' whose element was absent.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    End If
                ElseIf Funcoes.dadosEmpresa.Cidade = "ARACRUZ" Then
                    'Serviços realizados no Município de Aracruz/ES
                    Dim ws As New EL_ISSONLINE_Aracruz.RpsServiceService With {
                        .Url = urlWS,
                        .Timeout = 100000
                    }

                    'Configurar Proxy
                    Funcoes.ConfigurarPROXY(ws)

                    ' Aracruz uses its own generated client, but the sequence is the same:
                    ' authenticate, end the session, then query.
                    codigoAutenticacao = ws.autenticarContribuinte(usuarioWS, senhaWS)
                    ' The authentication and session end run before the query. A failure in either
                    ' shows the message box and returns a table with no columns.
                    ws.finalizarSessao(codigoAutenticacao)

                    If servico = "Consultar Cnae" Then
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ConsultarCnae(usuarioWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            If dat.Tables.Contains("") Then
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                For row As Integer = 0 To dat.Tables("").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Listar Serviços LC 116/2003" Then
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ListarServicos116Municipal(usuarioWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            If dat.Tables.Contains("") Then
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                For row As Integer = 0 To dat.Tables("").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Listar Serviços Municipais do Prestador" Then
                        ' This uses the same service-list mapping as the other towns. An absent
                        ' servicoMunic element yields no columns.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ListarServicosMunicipaisPrestador(usuarioWS), Nothing)

                        ' The service-list serialization is parsed only when it is non-empty.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' No servicoMunic table means no columns, so the caller receives a
                            ' table with no columns.
                            If dat.Tables.Contains("servicoMunic") Then
                                If Not dtRetorno.Columns.Contains("Alíquota") Then
                                    dtRetorno.Columns.Add("Alíquota", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Código") Then
                                    dtRetorno.Columns.Add("Código", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Descrição") Then
                                    dtRetorno.Columns.Add("Descrição", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Retenção") Then
                                    dtRetorno.Columns.Add("Retenção", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Serviço") Then
                                    dtRetorno.Columns.Add("Tipo Serviço", GetType(String))
                                End If
                                ' With two items the loop runs for row 0 and row 1 and yields two
                                ' rows.
                                For row As Integer = 0 To dat.Tables("servicoMunic").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    ' aliquota is read for the current item without a column
                                    ' check.
                                    drRetorno("Alíquota") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "aliquota", False)
                                    drRetorno("Código") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "codigo", False)
                                    drRetorno("Descrição") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "denominacao", False)
                                    drRetorno("Retenção") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "retencao", False)
                                    drRetorno("Tipo Serviço") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "tipoServico", False)
                                    ' Each item is attached as soon as it is filled.
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Consultar Último Lote" Then
                        ' Same one-row result for the last batch as in the other towns.
                        ws.ConsultarUltimoLote(usuarioWS, numeroLote, False)

                        ' The batch column is added after the service call returns.
                        If Not dtRetorno.Columns.Contains("Último Número de Lote Enviado") Then
                            dtRetorno.Columns.Add("Último Número de Lote Enviado", GetType(String))
                        End If
                        drRetorno = dtRetorno.NewRow()
                        ' numeroLote is stored as text in the single cell.
                        drRetorno("Último Número de Lote Enviado") = numeroLote
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Último Rps" Then
                        ' Same one-row result for the last RPS, again read from numeroLote.
                        ws.ConsultarUltimaRps(usuarioWS, numeroLote, False)

                        ' The RPS column label distinguishes this result from the batch result.
                        If Not dtRetorno.Columns.Contains("Último Número de RPS Enviado") Then
                            dtRetorno.Columns.Add("Último Número de RPS Enviado", GetType(String))
                        End If
                        drRetorno = dtRetorno.NewRow()
                        ' numeroLote carries the RPS number into the cell.
                        drRetorno("Último Número de RPS Enviado") = numeroLote
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Empresa" Then
                        Dim _empresa As New EL_ISSONLINE_Aracruz.empresa

                        ' The user-name-only empresa query, parsed the same way as elsewhere.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarEmpresa(usuarioWS), Nothing)

                        ' An empty empresa serialization skips parsing.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' The four columns are added only when an empresa table exists.
                            If dat.Tables.Contains("empresa") Then
                                If Not dtRetorno.Columns.Contains("Endereço") Then
                                    dtRetorno.Columns.Add("Endereço", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número Dias Conversão RPS") Then
                                    dtRetorno.Columns.Add("Número Dias Conversão RPS", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Utiliza Intermediário") Then
                                    dtRetorno.Columns.Add("Utiliza Intermediário", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Utiliza Lista Cnae") Then
                                    dtRetorno.Columns.Add("Utiliza Lista Cnae", GetType(String))
                                End If

                                ' One row is built from the first empresa row.
                                drRetorno = dtRetorno.NewRow()

                                ' An absent element gives an empty string instead of a call to
                                ' retornarCampoXml, as in Simões Filho.
                                drRetorno("Endereço") = If(dat.Tables("empresa").Columns.Contains("endereco"), Funcoes.retornarCampoXml(dat, "empresa", 0, "endereco", False), String.Empty)
                                ' An absent numDiasCoversaoRps gives "" and skips the helper call.
                                drRetorno("Número Dias Conversão RPS") = If(dat.Tables("empresa").Columns.Contains("numDiasCoversaoRps"), Funcoes.retornarCampoXml(dat, "empresa", 0, "numDiasCoversaoRps", False), String.Empty)
                                drRetorno("Utiliza Intermediário") = If(dat.Tables("empresa").Columns.Contains("utilizaIntermediario"), Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaIntermediario", False), String.Empty)
                                drRetorno("Utiliza Lista Cnae") = If(dat.Tables("empresa").Columns.Contains("utilizaListaCnae"), Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaListaCnae", False), String.Empty)
                                ' The result is four columns and one row.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    ElseIf servico = "Consultar Contribuinte" Then
                        Dim _contribuinte As New EL_ISSONLINE_Aracruz.nfseContribuinte

                        ' The contribuinte query again sends the decrypted password.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarContribuinte(usuarioWS, senhaWS), Nothing)

                        ' The contribuinte serialization is parsed only when non-empty.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' Columns are added only when the nfseContribuinte table exists.
                            If dat.Tables.Contains("nfseContribuinte") Then
                                ' This is the 15-column layout shared with Simões Filho and
                                ' Castelo, without Regime Tributação and Site.
                                If Not dtRetorno.Columns.Contains("Bairro") Then
                                    dtRetorno.Columns.Add("Bairro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("CEP") Then
                                    dtRetorno.Columns.Add("CEP", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("E-mail") Then
                                    dtRetorno.Columns.Add("E-mail", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Estado") Then
                                    dtRetorno.Columns.Add("Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Inscrição Municipal") Then
                                    dtRetorno.Columns.Add("Inscrição Municipal", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Logradouro") Then
                                    dtRetorno.Columns.Add("Logradouro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Município") Then
                                    dtRetorno.Columns.Add("Município", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Natureza Tributação") Then
                                    dtRetorno.Columns.Add("Natureza Tributação", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Nome Fantasia") Then
                                    dtRetorno.Columns.Add("Nome Fantasia", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número") Then
                                    dtRetorno.Columns.Add("Número", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Optante Simples") Then
                                    dtRetorno.Columns.Add("Optante Simples", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Razão Social") Then
                                    dtRetorno.Columns.Add("Razão Social", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Sigla Estado") Then
                                    ' Sigla Estado comes after Razão Social because Regime
                                    ' Tributação is not in this layout.
                                    dtRetorno.Columns.Add("Sigla Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Telefone") Then
                                    dtRetorno.Columns.Add("Telefone", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Logradouro") Then
                                    dtRetorno.Columns.Add("Tipo Logradouro", GetType(String))
                                End If

                                ' One row is created for the single contribuinte.
                                drRetorno = dtRetorno.NewRow()

                                ' Guarded reads from row 0, so any element absent from the answer
                                ' becomes an empty string.
                                drRetorno("Bairro") = If(dat.Tables("nfseContribuinte").Columns.Contains("bairro"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "bairro", False), String.Empty)
                                ' A missing cep element gives "" in the CEP cell.
                                drRetorno("CEP") = If(dat.Tables("nfseContribuinte").Columns.Contains("cep"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "cep", False), String.Empty)
                                drRetorno("E-mail") = If(dat.Tables("nfseContribuinte").Columns.Contains("email"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "email", False), String.Empty)
                                drRetorno("Estado") = If(dat.Tables("nfseContribuinte").Columns.Contains("estado"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "estado", False), String.Empty)
                                ' inscMunic is read only when that column was inferred.
                                drRetorno("Inscrição Municipal") = If(dat.Tables("nfseContribuinte").Columns.Contains("inscMunic"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "inscMunic", False), String.Empty)
                                drRetorno("Logradouro") = If(dat.Tables("nfseContribuinte").Columns.Contains("logradouro"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "logradouro", False), String.Empty)
                                drRetorno("Município") = If(dat.Tables("nfseContribuinte").Columns.Contains("municipio"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "municipio", False), String.Empty)
                                drRetorno("Natureza Tributação") = If(dat.Tables("nfseContribuinte").Columns.Contains("naturezaTributacao"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "naturezaTributacao", False), String.Empty)
                                drRetorno("Nome Fantasia") = If(dat.Tables("nfseContribuinte").Columns.Contains("nomeFantasia"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "nomeFantasia", False), String.Empty)
                                ' numero fills Número when present, otherwise "".
                                drRetorno("Número") = If(dat.Tables("nfseContribuinte").Columns.Contains("numero"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "numero", False), String.Empty)
                                drRetorno("Optante Simples") = If(dat.Tables("nfseContribuinte").Columns.Contains("optanteSimples"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "optanteSimples", False), String.Empty)
                                drRetorno("Razão Social") = If(dat.Tables("nfseContribuinte").Columns.Contains("razaoSocial"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "razaoSocial", False), String.Empty)
                                drRetorno("Sigla Estado") = If(dat.Tables("nfseContribuinte").Columns.Contains("siglaEstado"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "siglaEstado", False), String.Empty)
                                drRetorno("Telefone") = If(dat.Tables("nfseContribuinte").Columns.Contains("telefone"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "telefone", False), String.Empty)
                                drRetorno("Tipo Logradouro") = If(dat.Tables("nfseContribuinte").Columns.Contains("tipoLogradouro"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "tipoLogradouro", False), String.Empty)
                                ' This completes the 15-column, one-row result for Aracruz.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    End If
                ElseIf Funcoes.dadosEmpresa.Cidade = "CASTELO" Then
                    'Serviços realizados no Município de Castelo/ES
                    Dim ws As New EL_ISSONLINE_Castelo.RpsServiceService With {
                        .Url = urlWS,
                        .Timeout = 100000
                    }

                    'Configurar Proxy
                    Funcoes.ConfigurarPROXY(ws)

                    ' Castelo follows the same sequence as the other towns.
                    codigoAutenticacao = ws.autenticarContribuinte(usuarioWS, senhaWS)
                    ' The code is passed back to finalizarSessao at once. Neither call's result is
                    ' used by the queries below.
                    ws.finalizarSessao(codigoAutenticacao)

                    If servico = "Consultar Cnae" Then
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ConsultarCnae(usuarioWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            If dat.Tables.Contains("") Then
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                For row As Integer = 0 To dat.Tables("").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Listar Serviços LC 116/2003" Then
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ListarServicos116Municipal(usuarioWS), Nothing)

                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            If dat.Tables.Contains("") Then
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("") Then
                                    dtRetorno.Columns.Add("", GetType(String))
                                End If
                                For row As Integer = 0 To dat.Tables("").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    drRetorno("") = Funcoes.retornarCampoXml(dat, "", row, "", False)
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Listar Serviços Municipais do Prestador" Then
                        ' Same five-column service list, one row per servicoMunic row.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.ListarServicosMunicipaisPrestador(usuarioWS), Nothing)

                        ' The serialization is parsed only when non-empty.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' No servicoMunic table means a table with no columns.
                            If dat.Tables.Contains("servicoMunic") Then
                                If Not dtRetorno.Columns.Contains("Alíquota") Then
                                    dtRetorno.Columns.Add("Alíquota", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Código") Then
                                    dtRetorno.Columns.Add("Código", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Descrição") Then
                                    dtRetorno.Columns.Add("Descrição", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Retenção") Then
                                    dtRetorno.Columns.Add("Retenção", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Serviço") Then
                                    dtRetorno.Columns.Add("Tipo Serviço", GetType(String))
                                End If
                                ' One output row is produced per servicoMunic row.
                                For row As Integer = 0 To dat.Tables("servicoMunic").Rows.Count - 1
                                    drRetorno = dtRetorno.NewRow()

                                    ' aliquota is read by row index without a column check.
                                    drRetorno("Alíquota") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "aliquota", False)
                                    drRetorno("Código") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "codigo", False)
                                    drRetorno("Descrição") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "denominacao", False)
                                    drRetorno("Retenção") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "retencao", False)
                                    drRetorno("Tipo Serviço") = Funcoes.retornarCampoXml(dat, "ServicoMunic", row, "tipoServico", False)
                                    ' Each filled row is attached before the next iteration.
                                    dtRetorno.Rows.Add(drRetorno)
                                Next
                            End If
                        End If
                    ElseIf servico = "Consultar Último Lote" Then
                        ' The last batch number is stored as text in a single row.
                        ws.ConsultarUltimoLote(usuarioWS, numeroLote, False)

                        ' The batch column exists only when ConsultarUltimoLote returned.
                        If Not dtRetorno.Columns.Contains("Último Número de Lote Enviado") Then
                            dtRetorno.Columns.Add("Último Número de Lote Enviado", GetType(String))
                        End If
                        drRetorno = dtRetorno.NewRow()
                        ' numeroLote becomes the text of the single cell.
                        drRetorno("Último Número de Lote Enviado") = numeroLote
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Último Rps" Then
                        ' The last RPS number is read through numeroLote as elsewhere.
                        ws.ConsultarUltimaRps(usuarioWS, numeroLote, False)

                        ' The RPS column uses the same label as in the other towns.
                        If Not dtRetorno.Columns.Contains("Último Número de RPS Enviado") Then
                            dtRetorno.Columns.Add("Último Número de RPS Enviado", GetType(String))
                        End If
                        drRetorno = dtRetorno.NewRow()
                        ' The cell holds numeroLote as text.
                        drRetorno("Último Número de RPS Enviado") = numeroLote
                        dtRetorno.Rows.Add(drRetorno)
                    ElseIf servico = "Consultar Empresa" Then
                        Dim _empresa As New EL_ISSONLINE_Castelo.empresa

                        ' The empresa query takes only the user name.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarEmpresa(usuarioWS), Nothing)

                        ' An empty empresa serialization skips parsing.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' The empresa table must exist before any columns are added.
                            If dat.Tables.Contains("empresa") Then
                                If Not dtRetorno.Columns.Contains("Endereço") Then
                                    dtRetorno.Columns.Add("Endereço", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número Dias Conversão RPS") Then
                                    dtRetorno.Columns.Add("Número Dias Conversão RPS", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Utiliza Intermediário") Then
                                    dtRetorno.Columns.Add("Utiliza Intermediário", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Utiliza Lista Cnae") Then
                                    dtRetorno.Columns.Add("Utiliza Lista Cnae", GetType(String))
                                End If

                                ' The row is created before its four guarded reads.
                                drRetorno = dtRetorno.NewRow()

                                ' Guarded read, so an absent element yields an empty string.
                                drRetorno("Endereço") = If(dat.Tables("empresa").Columns.Contains("endereco"), Funcoes.retornarCampoXml(dat, "empresa", 0, "endereco", False), String.Empty)
                                ' numDiasCoversaoRps falls back to "" when absent.
                                drRetorno("Número Dias Conversão RPS") = If(dat.Tables("empresa").Columns.Contains("numDiasCoversaoRps"), Funcoes.retornarCampoXml(dat, "empresa", 0, "numDiasCoversaoRps", False), String.Empty)
                                drRetorno("Utiliza Intermediário") = If(dat.Tables("empresa").Columns.Contains("utilizaIntermediario"), Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaIntermediario", False), String.Empty)
                                drRetorno("Utiliza Lista Cnae") = If(dat.Tables("empresa").Columns.Contains("utilizaListaCnae"), Funcoes.retornarCampoXml(dat, "empresa", 0, "utilizaListaCnae", False), String.Empty)
                                ' The result has four columns and one row.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    ElseIf servico = "Consultar Contribuinte" Then
                        Dim _contribuinte As New EL_ISSONLINE_Castelo.nfseContribuinte

                        ' The decrypted password is sent with the user name.
                        xmlRetorno = Funcoes.transformarObject_em_stringXML(ws.verificarContribuinte(usuarioWS, senhaWS), Nothing)

                        ' The contribuinte serialization is parsed only when non-empty.
                        If xmlRetorno <> String.Empty Then
                            Dim reader As New StringReader(xmlRetorno)
                            Dim dat As New DataSet()
                            dat.ReadXml(New XmlTextReader(reader))

                            ' The 15 columns are added only when nfseContribuinte exists.
                            If dat.Tables.Contains("nfseContribuinte") Then
                                ' This is the same 15-column layout as Simões Filho and Aracruz.
                                If Not dtRetorno.Columns.Contains("Bairro") Then
                                    dtRetorno.Columns.Add("Bairro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("CEP") Then
                                    dtRetorno.Columns.Add("CEP", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("E-mail") Then
                                    dtRetorno.Columns.Add("E-mail", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Estado") Then
                                    dtRetorno.Columns.Add("Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Inscrição Municipal") Then
                                    dtRetorno.Columns.Add("Inscrição Municipal", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Logradouro") Then
                                    dtRetorno.Columns.Add("Logradouro", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Município") Then
                                    dtRetorno.Columns.Add("Município", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Natureza Tributação") Then
                                    dtRetorno.Columns.Add("Natureza Tributação", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Nome Fantasia") Then
                                    dtRetorno.Columns.Add("Nome Fantasia", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número") Then
                                    dtRetorno.Columns.Add("Número", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Optante Simples") Then
                                    dtRetorno.Columns.Add("Optante Simples", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Razão Social") Then
                                    dtRetorno.Columns.Add("Razão Social", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Sigla Estado") Then
                                    dtRetorno.Columns.Add("Sigla Estado", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Telefone") Then
                                    dtRetorno.Columns.Add("Telefone", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Tipo Logradouro") Then
                                    ' Tipo Logradouro is the last of the 15 columns for Castelo.
                                    dtRetorno.Columns.Add("Tipo Logradouro", GetType(String))
                                End If

                                ' One row is built from the first nfseContribuinte row.
                                drRetorno = dtRetorno.NewRow()

                                ' Row 0 only, and each field falls back to an empty string when
                                ' its element was not in the response.
                                drRetorno("Bairro") = If(dat.Tables("nfseContribuinte").Columns.Contains("bairro"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "bairro", False), String.Empty)
                                ' A missing cep element gives "" in the CEP cell.
                                drRetorno("CEP") = If(dat.Tables("nfseContribuinte").Columns.Contains("cep"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "cep", False), String.Empty)
                                drRetorno("E-mail") = If(dat.Tables("nfseContribuinte").Columns.Contains("email"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "email", False), String.Empty)
                                drRetorno("Estado") = If(dat.Tables("nfseContribuinte").Columns.Contains("estado"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "estado", False), String.Empty)
                                drRetorno("Inscrição Municipal") = If(dat.Tables("nfseContribuinte").Columns.Contains("inscMunic"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "inscMunic", False), String.Empty)
                                drRetorno("Logradouro") = If(dat.Tables("nfseContribuinte").Columns.Contains("logradouro"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "logradouro", False), String.Empty)
                                ' municipio fills Município when present, otherwise "".
                                drRetorno("Município") = If(dat.Tables("nfseContribuinte").Columns.Contains("municipio"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "municipio", False), String.Empty)
                                drRetorno("Natureza Tributação") = If(dat.Tables("nfseContribuinte").Columns.Contains("naturezaTributacao"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "naturezaTributacao", False), String.Empty)
                                drRetorno("Nome Fantasia") = If(dat.Tables("nfseContribuinte").Columns.Contains("nomeFantasia"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "nomeFantasia", False), String.Empty)
                                drRetorno("Número") = If(dat.Tables("nfseContribuinte").Columns.Contains("numero"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "numero", False), String.Empty)
                                drRetorno("Optante Simples") = If(dat.Tables("nfseContribuinte").Columns.Contains("optanteSimples"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "optanteSimples", False), String.Empty)
                                ' razaoSocial is read only when that column was inferred.
                                drRetorno("Razão Social") = If(dat.Tables("nfseContribuinte").Columns.Contains("razaoSocial"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "razaoSocial", False), String.Empty)
                                drRetorno("Sigla Estado") = If(dat.Tables("nfseContribuinte").Columns.Contains("siglaEstado"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "siglaEstado", False), String.Empty)
                                drRetorno("Telefone") = If(dat.Tables("nfseContribuinte").Columns.Contains("telefone"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "telefone", False), String.Empty)
                                ' tipoLogradouro falls back to "" like the other fields.
                                drRetorno("Tipo Logradouro") = If(dat.Tables("nfseContribuinte").Columns.Contains("tipoLogradouro"), Funcoes.retornarCampoXml(dat, "nfseContribuinte", 0, "tipoLogradouro", False), String.Empty)
                                ' The row completes Castelo's 15-column result, which matches
                                ' Simões Filho and Aracruz column for column.
                                dtRetorno.Rows.Add(drRetorno)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' vbInformation + vbOKOnly is 64 + 0: an information icon with one OK button. The
                ' caption text names the query, e.g. "Consultas. Serviço: Consultar Empresa". The
                ' call blocks until the user closes the box, and the exception is not rethrown.
                MsgBox(Funcoes.GetExceptionInfo(ex, "Consultas. Serviço: " & servico), vbInformation + vbOKOnly, "Atenção")
            End Try

            ' This returns the partial or empty table even after an error. A caller cannot tell a
            ' failed query from an answer with no data except by the message box the user saw.
            Return dtRetorno
        End Function
    End Class
End Namespace
