' Writes the results a municipal NFS-e service returns for an RPS back into the RPS table, and
' supplies helpers for lot bookkeeping, XML clean-up, writing amounts in Portuguese words, phone
' splitting and license-key checks. The update methods find one RPS row by lot, company,
' environment, RPS number and series. They build their SQL with optional SET fragments, so columns
' whose argument is blank keep their stored values. All database calls run on the shared strConn1
' connection, which is never opened here and so must already be open. vNUMEROLOTE and
' dadosConfigurador must be filled before any update or lot check runs.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms
Imports System.Runtime.Versioning
Imports Inside.Service.Arquivos
Imports System.ServiceModel
Imports System.DirectoryServices.AccountManagement
Imports System.Globalization
Imports System.Xml
Imports ServiceNFSe.Entidades
Imports System.Deployment.Application
Imports Inside.Email
Imports Inside.Service.Commons
Imports System.Data.Common
Imports Newtonsoft.Json.Linq
Imports DevExpress.XtraEditors


Namespace Util
Partial Module Funcoes


    ''' <summary>
    ''' Holds the current lot number as text. The seven-argument UPDATE_RPS, UPDATE_RPS_JSON and
    ''' UpdateLote pass it through Val before filtering, so a non-numeric value becomes 0 and that 0
    ''' is used as the lot filter.
    ''' </summary>
    Public vNUMEROLOTE As String
    Public vSERIE As String

    ''' <summary>
    ''' AmbienteProducao from this object fills every RPSProducao/LoteProducao filter, and
    ''' ConciliaLote chooses how companies are grouped in VerificarExistenciaLotesPendentes. If it
    ''' is still Nothing, those methods fail with NullReferenceException.
    ''' </summary>
    Public dadosConfigurador As Models.ConfiguracaoEmpresa


    ''' <summary>
    ''' Records the NFS-e number, verification code, optional URL and dates on the RPS of the lot
    ''' held in vNUMEROLOTE. Failures are shown in a message box and not rethrown, so the caller
    ''' cannot tell whether the row changed.
    ''' </summary>
    Public Sub UPDATE_RPS(ByVal numeroNfse As String,
                          ByVal codVerificacao As String,
                          ByVal urlNfse As String,
                          ByVal dataEmissaoNfse As DateTime,
                          ByVal competencia As String,
                          ByVal numeroRps As String,
                          ByVal serieRps As String)
        Try

            ' The Using disposes only the command. The shared connection stays as it was, so other
            ' methods can keep using it.
            Using comando As New SqlCommand
                Dim condicaoUrlNfse As String

                ' The fragment ends with a comma so that DataEmissaoNFSe can follow it. An empty
                ' fragment leaves the SET list valid and keeps the stored URL.
                If Not String.IsNullOrWhiteSpace(urlNfse) Then
                    condicaoUrlNfse = "UrlNFSe = @UrlNfse,"
                Else
                    condicaoUrlNfse = String.Empty
                End If

                comando.CommandText = String.Format("UPDATE RPS 
                                           SET NumeroNFSe = @NumeroNFSe, 
                                               CodigoVerificacao = @CodigoVerificacao, 
                                               {0}
                                               DataEmissaoNFSe = @DataEmissaoNFSe, 
                                               DataCompetencia = @DataCompetencia 
                                        WHERE NumeroLote = @NumeroLote 
                                          AND CodEmpresa = @CodEmpresa 
                                          AND RPSProducao = @Ambiente 
                                          AND NumeroRPS = @NumeroRPS 
                                          AND SerieRPS = @Serie",
                                          condicaoUrlNfse
                                          )


                comando.Connection = strConn1
                ' Val reads leading digits, so "00123" gives 123, "12A" gives 12 and an empty
                ' string gives 0.
                comando.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfse))
                comando.Parameters.AddWithValue("@CodigoVerificacao", codVerificacao)

                ' This test must match the one that builds the fragment. Otherwise the SQL would
                ' reference @UrlNfse with no value bound and the command would fail.
                If Not String.IsNullOrWhiteSpace(urlNfse) Then
                    comando.Parameters.AddWithValue("@UrlNfse", urlNfse)
                End If

                comando.Parameters.AddWithValue("@DataEmissaoNFSe", dataEmissaoNfse)
                ' The competence arrives as a string, and converting it to the column's type is
                ' left to SQL Server.
                comando.Parameters.AddWithValue("@DataCompetencia", competencia)
                comando.Parameters.AddWithValue("@NumeroLote", Val(vNUMEROLOTE))
                comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                ' Filtering on the environment keeps a row of the other environment with the same
                ' lot and RPS number untouched.
                comando.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                comando.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                comando.Parameters.AddWithValue("@Serie", serieRps)
                ' The affected-row count is ignored, so a filter that matches nothing passes
                ' silently.
                comando.ExecuteNonQuery()

            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "UPDATE_RPS"), vbInformation, "Atenção")
        End Try
    End Sub

    ''' <summary>
    ''' Same filter as the seven-argument UPDATE_RPS, but it sets only the NFS-e number and the two
    ''' dates. The verification code and URL columns are left unchanged.
    ''' </summary>
    Public Sub UPDATE_RPS_JSON(ByVal numeroNfse As String,
                          ByVal dataEmissaoNfse As DateTime,
                          ByVal competencia As String,
                          ByVal numeroRps As String,
                          ByVal serieRps As String)
        Try

            Using comando As New SqlCommand

                comando.CommandText = "UPDATE RPS 
                                           SET NumeroNFSe = @NumeroNFSe,
                                               DataEmissaoNFSe = @DataEmissaoNFSe, 
                                               DataCompetencia = @DataCompetencia 
                                        WHERE NumeroLote = @NumeroLote 
                                          AND CodEmpresa = @CodEmpresa 
                                          AND RPSProducao = @Ambiente 
                                          AND NumeroRPS = @NumeroRPS 
                                          AND SerieRPS = @Serie"


                comando.Connection = strConn1
                comando.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfse))
                comando.Parameters.AddWithValue("@DataEmissaoNFSe", dataEmissaoNfse)
                comando.Parameters.AddWithValue("@DataCompetencia", competencia)
                comando.Parameters.AddWithValue("@NumeroLote", Val(vNUMEROLOTE))
                comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                comando.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                comando.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                comando.Parameters.AddWithValue("@Serie", serieRps)
                comando.ExecuteNonQuery()

            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "UPDATE_RPS"), vbInformation, "Atenção")
        End Try
    End Sub

    Public Sub UPDATE_RPS(ByVal numeroNfse As String,
                          ByVal codVerificacao As String,
                          ByVal urlNfse As String,
                          ByVal dataEmissaoNfse As DateTime,
                          ByVal competencia As String,
                          ByVal numeroRps As String,
                          ByVal serieRps As String,
                          ByVal numeroLote As Integer,
                          ByVal codTomLocalPrestacao As String,
                          Optional XmlNfsePref As String = "",
                          Optional XmlNfsePrefZip As Byte() = Nothing)
        Try
            ' The command starts with empty text and gets its real SQL on the next statement.
            Using comando As New SqlCommand(String.Empty, strConn1)

                comando.CommandText = String.Format("UPDATE RPS SET 
                                NumeroNFSe=@NumeroNFSe, 
                                CodigoVerificacao=@CodigoVerificacao, 
                                {0}
                                {1}
                                {2}
                                {3}
                                DataEmissaoNFSe=@DataEmissaoNFSe, 
                                DataCompetencia=@DataCompetencia
                          WHERE NumeroLote=@NumeroLote AND 
                                  CodEmpresa =@CodEmpresa AND 
                                  RPSProducao =@Ambiente AND 
                                  NumeroRPS =@NumeroRPS AND 
                                  SerieRPS=@Serie",
                                  If(Not String.IsNullOrWhiteSpace(urlNfse), "UrlNFSe=@UrlNfse, ", String.Empty),
                                  If(Not String.IsNullOrWhiteSpace(codTomLocalPrestacao), "CodTomLocalPrestacao=@CodTomLocalPrestacao, ", String.Empty),
                                  If(Not String.IsNullOrWhiteSpace(XmlNfsePref), "XmlNfsePref=@XmlNfsePref, ", String.Empty),
                                  If(XmlNfsePrefZip IsNot Nothing, "XmlNfsePrefZip=@XmlNfsePrefZip, ", String.Empty)
                                  )

                comando.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfse))
                comando.Parameters.AddWithValue("@CodigoVerificacao", codVerificacao)
                comando.Parameters.AddWithValue("@DataEmissaoNFSe", dataEmissaoNfse)
                comando.Parameters.AddWithValue("@DataCompetencia", competencia)
                ' The lot number is bound as given, with no Val conversion.
                comando.Parameters.AddWithValue("@NumeroLote", numeroLote)
                comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                comando.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                comando.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                comando.Parameters.AddWithValue("@Serie", serieRps)

                If Not String.IsNullOrWhiteSpace(urlNfse) Then
                    comando.Parameters.AddWithValue("@UrlNfse", urlNfse)
                End If

                If Not String.IsNullOrWhiteSpace(codTomLocalPrestacao) Then
                    comando.Parameters.AddWithValue("@CodTomLocalPrestacao", codTomLocalPrestacao)
                End If

                If Not String.IsNullOrWhiteSpace(XmlNfsePref) Then
                    comando.Parameters.AddWithValue("@XmlNfsePref", XmlNfsePref)
                End If

                ' Only Nothing skips the zipped column. A zero-length array is still written.
                If XmlNfsePrefZip IsNot Nothing Then
                    comando.Parameters.AddWithValue("@XmlNfsePrefZip", XmlNfsePrefZip)
                End If

                comando.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "UPDATE_RPS"), vbCritical, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' This overload also stores the service classification fields, the zipped XML and the
    ''' description XML. Each of the eight placeholders is filled by the If argument at the same
    ''' position, so any new column needs both a placeholder and a matching argument in the same
    ''' order.
    ''' </summary>
    Public Sub UPDATE_RPS(ByVal numeroNfse As String,
                      ByVal codVerificacao As String,
                      ByVal urlNfse As String,
                      ByVal dataEmissaoNfse As DateTime,
                      ByVal competencia As String,
                      ByVal numeroRps As String,
                      ByVal serieRps As String,
                      ByVal numeroLote As Integer,
                      ByVal codigoTributacaoMunicipio As String,
                      ByVal cnaeServico As String,
                      ByVal naturezaOperacao As String,
                      ByVal itemListaServico As String,
                      ByVal ibgeLocalPrestacao As String,
                      Optional XmlNfsePrefZip As Byte() = Nothing,
                      Optional discriminacaoXml As String = "")
        Try
            Using comando As New SqlCommand(String.Empty, strConn1)

                comando.CommandText = String.Format("UPDATE RPS SET 
                                NumeroNFSe=@NumeroNFSe, 
                                CodigoVerificacao=@CodigoVerificacao, 
                                {0}
                                {1}
                                {2}
                                {3}
                                {4}
                                {5}
                                {6}
                                {7}
                                DataEmissaoNFSe=@DataEmissaoNFSe, 
                                DataCompetencia=@DataCompetencia
                          WHERE NumeroLote=@NumeroLote AND 
                                  CodEmpresa =@CodEmpresa AND 
                                  RPSProducao =@Ambiente AND 
                                  NumeroRPS =@NumeroRPS AND 
                                  SerieRPS=@Serie",
                                  If(Not String.IsNullOrWhiteSpace(urlNfse), "UrlNFSe=@UrlNfse, ", String.Empty),
                                  If(Not String.IsNullOrWhiteSpace(codigoTributacaoMunicipio), "CodigoTributacaoMunicipio=@CodigoTributacaoMunicipio, ", String.Empty),
                                  If(Not String.IsNullOrWhiteSpace(naturezaOperacao), "TipoIssNFSe=@TipoIssNFSe, ", String.Empty),
                                  If(Not String.IsNullOrWhiteSpace(itemListaServico), "ItemListaServico=@ItemListaServico, ", String.Empty),
                                  If(Not String.IsNullOrWhiteSpace(ibgeLocalPrestacao), "IbgeLocalPrestacao=@IbgeLocalPrestacao, ", String.Empty),
                                  If(Not String.IsNullOrWhiteSpace(cnaeServico), "CnaeServico=@CnaeServico, ", String.Empty),
                                  If(XmlNfsePrefZip IsNot Nothing, "XmlNfsePrefZip=@XmlNfsePrefZip, ", String.Empty),
                                  If(Not String.IsNullOrEmpty(discriminacaoXml), "discriminacaoXml=@discriminacaoXml, ", String.Empty)
                                  )

                comando.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfse))
                comando.Parameters.AddWithValue("@CodigoVerificacao", codVerificacao)
                comando.Parameters.AddWithValue("@DataEmissaoNFSe", dataEmissaoNfse)
                comando.Parameters.AddWithValue("@DataCompetencia", competencia)
                comando.Parameters.AddWithValue("@NumeroLote", numeroLote)
                comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                comando.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                comando.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                comando.Parameters.AddWithValue("@Serie", serieRps)

                If Not String.IsNullOrWhiteSpace(urlNfse) Then
                    comando.Parameters.AddWithValue("@UrlNfse", urlNfse)
                End If

                If Not String.IsNullOrWhiteSpace(codigoTributacaoMunicipio) Then
                    comando.Parameters.AddWithValue("@CodigoTributacaoMunicipio", codigoTributacaoMunicipio)
                End If

                ' The nature of the operation is stored in the TipoIssNFSe column.
                If Not String.IsNullOrWhiteSpace(naturezaOperacao) Then
                    comando.Parameters.AddWithValue("@TipoIssNFSe", naturezaOperacao)
                End If

                If Not String.IsNullOrWhiteSpace(itemListaServico) Then
                    comando.Parameters.AddWithValue("@ItemListaServico", itemListaServico)
                End If

                If Not String.IsNullOrWhiteSpace(ibgeLocalPrestacao) Then
                    comando.Parameters.AddWithValue("@IbgeLocalPrestacao", ibgeLocalPrestacao)
                End If

                If Not String.IsNullOrWhiteSpace(cnaeServico) Then
                    comando.Parameters.AddWithValue("@CnaeServico", cnaeServico)
                End If

                If XmlNfsePrefZip IsNot Nothing Then
                    comando.Parameters.AddWithValue("@XmlNfsePrefZip", XmlNfsePrefZip)
                End If

                ' This test uses IsNullOrEmpty while the others use IsNullOrWhiteSpace, so a
                ' description made only of spaces is still written.
                If Not String.IsNullOrEmpty(discriminacaoXml) Then
                    comando.Parameters.AddWithValue("@discriminacaoXml", discriminacaoXml)
                End If

                comando.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "UPDATE_RPS"), vbCritical, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' Stores only the zipped XML. Every key except the environment comes from the arguments; the
    ''' RPS number and lot are bound as strings and SQL Server converts them to the column types.
    ''' </summary>
    Public Sub UPDATE_RPS_XMLNfsePrefZip(ByVal numeroRps As String,
                                         ByVal numeroNFSe As String,
                                         ByVal serie As String,
                                         ByVal numeroLote As String,
                                         ByVal codEmpresa As Integer,
                                         ByVal xmlNfsePrefZip As Byte())
        Try
            ' The filter includes RPSProducao, so only rows of the configured environment are
            ' updated.
            Using command As New SqlCommand("UPDATE RPS SET XmlNfsePrefZip=@XmlNfsePrefZip WHERE NumeroRPS=@NumeroRPS AND SerieRPS=@SerieRPS AND NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente",
                                            strConn1)
                ' Parameter order does not matter here because SqlClient binds by name.
                command.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                command.Parameters.AddWithValue("@XmlNfsePrefZip", xmlNfsePrefZip)
                command.Parameters.AddWithValue("@NumeroRPS", numeroRps)
                command.Parameters.AddWithValue("@SerieRPS", serie)
                command.Parameters.AddWithValue("@NumeroLote", numeroLote)
                command.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                command.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "UPDATE_RPS_XMLNfsePrefZip"), vbCritical, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' Moves one RPS from the current lot to the lot number the municipality assigned. Afterwards
    ''' the row no longer matches vNUMEROLOTE, so later updates reach it only through the overloads
    ''' that take a lot number, or after vNUMEROLOTE is changed.
    ''' </summary>
    Public Sub UpdateLote(ByVal numeroRps As String,
                          ByVal serie As String,
                          ByVal codEmpresa As Integer,
                          ByVal numeroLotePrefeitura As String)
        Try
            ' Only the row of the current lot (vNUMEROLOTE) and environment receives the new lot
            ' number.
            Using command As New SqlCommand("UPDATE RPS SET NumeroLote=@NumeroLotePrefeitura WHERE NumeroRPS=@NumeroRPS AND SerieRPS=@SerieRPS AND CodEmpresa=@CodEmpresa AND NumeroLote=@NumeroLote AND RPSProducao=@Ambiente",
                                            strConn1)
                command.Parameters.AddWithValue("@NumeroLote", Val(vNUMEROLOTE))
                command.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                command.Parameters.AddWithValue("@NumeroRPS", numeroRps)
                command.Parameters.AddWithValue("@SerieRPS", serie)
                command.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                command.Parameters.AddWithValue("@NumeroLotePrefeitura", numeroLotePrefeitura)
                command.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "UpdateLote"), vbCritical, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the web-service XML as one unindented line, with namespaces removed and, on request,
    ''' address tags fixed and Contato elements dropped. Invalid XML makes XElement.Parse throw, and
    ''' nothing here catches it. A Nothing argument fails at the Contains call.
    ''' </summary>
    Public Function NormalizaXml(ByVal xmlRetornoWs As String,
                                 Optional ByVal ajustaElementoEndereco As Boolean = False,
                                 Optional ByVal removeElementoContato As Boolean = False) As String


        ' This is a plain text test. Any occurrence of "xmlns" triggers the walk, and the walk
        ' changes only names that actually carry a namespace.
        If xmlRetornoWs.Contains("xmlns") Then
            Dim xmlItens As XElement = XElement.Parse(xmlRetornoWs)

            For Each desc As XElement In xmlItens.DescendantsAndSelf()
                ' Remove namespaces from element names
                If desc.Name.Namespace <> XNamespace.None Then
                    desc.Name = XNamespace.None.GetName(desc.Name.LocalName)
                End If
                ' Remove namespace attributes themselves and convert from `foo:bar=''baz''` to simple `bar=''baz''` format
                If desc.Attributes().Any(Function(attr As XAttribute) attr.IsNamespaceDeclaration OrElse
                    attr.Name.Namespace <> XNamespace.None) Then
                    ' Namespace declarations are dropped and prefixed attributes are rebuilt under
                    ' their local name with the same value, so xsi:type="x" becomes type="x". If
                    ' an element already has an unprefixed attribute with that local name, the new
                    ' set contains a duplicate and XElement throws.
                    desc.ReplaceAttributes(From attr As XAttribute In desc.Attributes()
                                           Where Not (attr.IsNamespaceDeclaration) _
                                           Select If(attr.Name.Namespace <> XNamespace.None,
                                               New XAttribute(XNamespace.None.GetName(attr.Name.LocalName), attr.Value),
                                               attr))
                End If
            Next
            ' ToString produces indented text here. The reparse below removes that layout.
            xmlRetornoWs = xmlItens.ToString
        End If

        ' Parsing discards the whitespace between tags, and DisableFormatting writes the result
        ' without adding any. The replacements below rely on tags sitting directly next to each
        ' other. For example, "<Endereco><Endereco>Rua A</Endereco><Numero>" becomes
        ' "<Endereco><Rua>Rua A</Rua><Numero>".
        xmlRetornoWs = XElement.Parse(xmlRetornoWs).ToString(SaveOptions.DisableFormatting)

        ' Ajusta elemento de endereço para prefeituras que caem com namespace
        xmlRetornoWs = If(ajustaElementoEndereco,
          xmlRetornoWs.Replace("<Endereco><Endereco>", "<Endereco><Rua>").
            Replace("</Endereco><Numero>", "</Rua><Numero>").
            Replace("</Endereco><Numero/>", "</Rua><Numero/>").
            Replace("</Endereco><Numero />", "</Rua><Numero />").
            Replace("</CodigoPais><Endereco>", "</CodigoPais><Rua>").
            Replace("</Endereco><Bairro>", "</Rua><Bairro>").
            Replace("</Endereco><Complemento>", "</Rua><Complemento>").
            Replace("</Endereco><Complemento />", "</Rua><Complemento />").
            Replace("<EnderecoPrestadorServico><Endereco>", "<EnderecoPrestadorServico><Rua>").
            Replace("<Nfse><Nfse>", "<Nfse><InfNfse>").
            Replace("</Nfse></Nfse></NFSE>", "</InfNfse></Nfse></NFSE>"),
          xmlRetornoWs
      )

        ' The Contato removal goes through an XmlDocument, and InnerXml gives the edited document
        ' back as text.
        If removeElementoContato Then
            Dim NewXml As New XmlDocument
            NewXml.LoadXml(xmlRetornoWs)
            RemoveElementoXML(NewXml, "Contato")
            xmlRetornoWs = NewXml.InnerXml
        End If

        Return xmlRetornoWs
    End Function

    ''' <summary>
    ''' Turns SQL Server error 8152, which is raised when string data would be truncated, into a
    ''' message about the e-mail subject (255 characters) and body (4000 characters). For example, a
    ''' 300-character subject with a 100-character body gives the subject-only message. Other errors
    ''' are shown in a message box and an empty string is returned.
    ''' </summary>
    Public Function TratarExcecaoAtualizacaoCamposEmail(ex As Exception,
                                                        assuntoEmail As String,
                                                        mensagemEmail As String) As String
        Dim retorno As String = String.Empty

        If TypeOf ex Is SqlException Then
            If CType(ex, SqlException).Number = 8152 Then
                ' When both limits are exceeded, the combined message is chosen first. If 8152
                ' arises while both lengths are within their limits, no branch matches and the
                ' result stays empty.
                If assuntoEmail.Length > 255 AndAlso mensagemEmail.Length > 4000 Then
                    retorno = "Os campos ""Assunto"" e ""Mensagem"" do E-mail excederam a quantidade máxima de caracteres." + vbNewLine +
                              "Assunto: 255 caracteres;" + vbNewLine +
                              "Mensagem, com as tag's HTML: 4000 caracteres"
                ElseIf assuntoEmail.Length > 255 Then
                    retorno = "O campo Assunto do E-mail excedeu a quantidade máxima de 255 caracteres."
                ElseIf mensagemEmail.Length > 4000 Then
                    retorno = "O campos Mensagem do E-mail, com as tag's HTML,  excedeu a quantidade máxima de 4000 caracteres."
                End If
            Else
                MsgBox(ex.Message, vbCritical, "Informação")
            End If
        Else
            MsgBox(ex.Message, vbCritical, "Informação")
        End If

        Return retorno
    End Function

    ''' <summary>
    ''' Returns True when at least one lot of the configured environment has a status containing
    ''' neither "NFS-E GERADA" nor "PROCESSADO COM SUCESSO". The comparison ignores case, and a null
    ''' status counts as pending. For example, statuses "NFS-e Gerada", "Aguardando" and null give a
    ''' count of 2, so the result is True.
    ''' </summary>
    Public Function VerificarExistenciaLotesPendentes(codEmpresa As Integer) As Boolean
        Dim cnpjEmpresaPrincipal As String = String.Empty
        Dim strFiliais As String = String.Empty

        ' With ConciliaLote set, every company sharing the CNPJ (column CGC) of the given company
        ' is checked through a subquery. Otherwise only the given company is checked.
        If dadosConfigurador.ConciliaLote Then
            cnpjEmpresaPrincipal = NZ(pesquisa("CGC", "Empresas", String.Format("CodEmpresa = {0}", codEmpresa)), "")
            ' Quotes are doubled because the CNPJ is placed inside a SQL string literal. If(…,
            ' String.Empty) stops a Nothing value from failing at Replace.
            strFiliais = String.Format("SELECT CodEmpresa FROM Empresas WHERE CGC = '{0}'", If(cnpjEmpresaPrincipal, String.Empty).Replace("'", "''"))
        Else
            strFiliais = codEmpresa.ToString
        End If

        Dim qtdeNaoProcessados As Integer = dCount("1", "EnviosLoteRps", String.Format("(NOT(UPPER(ISNULL(Status, '')) LIKE '%NFS-E GERADA%' OR  UPPER(ISNULL(Status, '')) LIKE '%PROCESSADO COM SUCESSO%')) AND LoteProducao =  '{0}'  AND CodEmpresa IN ({1})",
                  dadosConfigurador.AmbienteProducao,
                  strFiliais))
        Return qtdeNaoProcessados > 0
    End Function

    ''' <summary>
    ''' Rolls the lot counter back when the deleted lot failed and is the most recently issued
    ''' number. For example, if UltimoNumeroLoteDisponivel returns 15, the last issued number is 14;
    ''' deleting lot 14 passes 13 to atualizaNumeroLote, while deleting lot 12 changes nothing.
    ''' </summary>
    Public Sub VoltarNumeracaoUltimoLoteRPS(codEmpresa As Integer,
                                            numeroLoteExclusao As Integer,
                                            statusLote As String)
        ' Lots whose status shows success never roll the counter back. A Nothing status throws at
        ' ToUpper.
        If Not statusLote.ToUpper.Contains("NFS-E GERADA") AndAlso
           Not statusLote.ToUpper.Contains("PROCESSADO COM SUCESSO") Then
            Dim numeroLote As Integer = UltimoNumeroLoteDisponivel(codEmpresa) - 1

            If numeroLoteExclusao = numeroLote Then
                numeroLote -= 1
                atualizaNumeroLote(codEmpresa, numeroLote)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a currency amount in Portuguese words, in reais and centavos. The value is cut to two
    ''' decimals, not rounded, so 10.999 is treated as 10.99.
    ''' </summary>
    Public Function ValorPorExtenso(ByVal valorRef As Decimal) As String
        valorRef = CDec((Math.Truncate(valorRef * 100) / 100).ToString("F2", New CultureInfo("pt-br")))

        ' Every word fragment in these tables starts with " e ", and the final step strips the
        ' leading one.
        Dim UNIDADE() As String = {"", " e um", " e dois", " e três", " e quatro", " e cinco", " e seis", " e sete", " e oito", " e nove"}
        Dim DEZENA() As String = {"", " e onze", " e doze", " e treze", " e quatorze", " e quinze", " e dezesseis", " e dezessete", " e dezoito", " e dezenove"}
        Dim DEZENA2() As String = {"", " e dez", " e vinte", " e trinta", " e quarenta", " e cinquenta", " e sessenta", " e setenta", " e oitenta", " e noventa"}
        Dim CENTENA() As String = {"", " e cento", " e duzentos", " e trezentos", " e quatrocentos", " e quinhentos", " e seiscentos", " e setecentos", " e oitocentos", " e novecentos"}
        Dim MATRIZ() As String = {" bilhões", " milhões", " mil", ""}
        Dim MATRIZSingular() As String = {" bilhão", " milhão", " mil", ""}
        Dim valorTxt As String = ""
        Dim valorPart As String = ""
        Dim bytesParaPos As Integer = 12

        ' Keeping only the digits and padding to 14 gives four three-digit groups (billions,
        ' millions, thousands, units) followed by two cent digits. This relies on the value
        ' carrying two decimal places. For example, 1234.56 becomes "00000000123456", giving
        ' groups "000", "000", "001", "234" and cents "56".
        Dim valorInteiro As String = valorRef.ToString.Replace(",", "").Replace(".", "").Replace("-", "").Replace(" ", "").PadLeft(14, "0")

        If Math.Abs(Math.Truncate(valorRef)) > 0 Then   'parte inteira

            For i As Integer = 0 To 3
                valorPart = valorInteiro.Substring(i * 3, 3)
                ' A group of "000" converts to False and is skipped, so empty thousands or
                ' millions add no words.
                If Integer.Parse(valorPart) Then

                    ' Exactly 100 is "cem". Other hundreds use the CENTENA table, so 101 becomes
                    ' "cento e um".
                    If Integer.Parse(valorPart.Substring(0, 3)) = 100 Then
                        valorTxt &= " e cem"
                    Else

                        valorTxt &= CENTENA(Integer.Parse(valorPart.Substring(0, 1)))
                        ' Only 11 to 19 use the irregular words. Ten and the multiples of ten come
                        ' from DEZENA2 followed by an empty unit.
                        If (Integer.Parse(valorPart.Substring(1, 2)) > 10) AndAlso (Integer.Parse(valorPart.Substring(1, 2)) < 20) Then
                            valorTxt &= DEZENA(Integer.Parse(valorPart.Substring(2, 1)))
                        Else
                            valorTxt &= DEZENA2(Integer.Parse(valorPart.Substring(1, 1)))
                            valorTxt &= UNIDADE(Integer.Parse(valorPart.Substring(2, 1)))
                        End If

                    End If

                    ' A group equal to 1 takes the singular scale ("milhão"), and a larger group
                    ' takes the plural. Thousands read " mil" in both forms.
                    valorTxt &= If(Integer.Parse(valorPart) > 1, MATRIZ(i), MATRIZSingular(i))
                End If
            Next

            ' Only an integer part of exactly 1 gives "real". In the 1234.56 example the text so
            ' far is " e um mil e duzentos e trinta e quatro reais".
            valorTxt &= If(Math.Abs(Math.Truncate(valorRef)) > 1, " reais", " real")
        End If

        ' Position 12 is just past the twelve integer digits, so this reads the two cent digits.
        valorPart = valorInteiro.Substring(bytesParaPos, 2)

        If Not String.IsNullOrWhiteSpace(valorPart) Then
            If Integer.Parse(valorPart) > 0 Then
                If (Integer.Parse(valorPart.Substring(0, 2)) > 10) AndAlso (Integer.Parse(valorPart.Substring(0, 2)) < 20) Then
                    valorTxt &= DEZENA(Integer.Parse(valorPart.Substring(1, 1)))
                Else
                    valorTxt &= DEZENA2(Integer.Parse(valorPart.Substring(0, 1)))
                    valorTxt &= UNIDADE(Integer.Parse(valorPart.Substring(1, 1)))
                End If

                valorTxt &= If(Integer.Parse(valorPart) > 1, " centavos", " centavo")
            End If
        End If

        If Not String.IsNullOrEmpty(valorTxt) Then
            ' The minus sign was removed with the other symbols, so a negative amount is marked
            ' only by this suffix.
            valorTxt &= If(valorRef < 0, " (negativo)", String.Empty)
        End If

        ' Dropping the first three characters removes the leading " e " and capitalises the next
        ' letter. The 1234.56 example ends as "Um mil e duzentos e trinta e quatro reais e
        ' cinquenta e seis centavos", and 0.05 becomes "Cinco centavos". A zero amount returns an
        ' empty string.
        valorTxt = If(
            Not String.IsNullOrEmpty(valorTxt),
            $"{valorTxt.Substring(3, 1).ToUpper()}{valorTxt.Substring(4)}",
            String.Empty
        )

        Return valorTxt
    End Function

    ''' <summary>
    ''' Text with no angle brackets is treated as plain text and its CR+LF line breaks become
    ''' &lt;br/&gt;. Any text containing "&lt;" or "&gt;" is treated as HTML and returned unchanged.
    ''' A lone LF is not converted, because vbNewLine is CR+LF.
    ''' </summary>
    Public Function FormataTextoNormalEmHtml(ByVal texto As String) As String
        Dim str As String = String.Empty

        If Not texto.Contains("<") AndAlso
           Not texto.Contains(">") AndAlso
           Not texto.Contains("</") Then
            str += texto.Replace(vbNewLine, "<br/>")
        Else
            str = texto
        End If

        Return str
    End Function

    ''' <summary>
    ''' Input of at least ten characters is split into a two-character area code, left-padded with a
    ''' space to three characters, and the rest. For example, "11987654321" gives DDD " 11" and
    ''' Numero "987654321". Shorter input keeps the whole text as the number, including Nothing,
    ''' with no cleaning applied.
    ''' </summary>
    Public Function SepararNumeroTelefone(ByVal texto As String) As Telefone
        Dim telefoneSeparado As New Telefone
        If Not String.IsNullOrWhiteSpace(texto) AndAlso
           texto.Length >= 10 Then
            telefoneSeparado.DDD = Left(texto, 2).PadLeft(3)
            telefoneSeparado.Numero = Mid(texto, 3, texto.Length)
        Else
            telefoneSeparado.DDD = String.Empty
            telefoneSeparado.Numero = texto
        End If

        Return telefoneSeparado
    End Function

    ''' <summary>
    ''' Compares the decrypted key stored for the company with its CNPJ after LimpaCaracteres. A
    ''' match returns True without any user interface. On a mismatch the menus are disabled and the
    ''' key form opens modally, and the result then depends on whether that form's Registrou is set.
    ''' Menus are not re-enabled here.
    ''' </summary>
    Public Function VerificarChaveLiberacao(codEmpresa As Integer) As Boolean
        Dim chaveConfigurada As String = NZ(pesquisa("Chave", "ParametrosNFSe", String.Format("CodEmpresa = {0}", codEmpresa)),
                                            String.Empty).ToString
        chaveConfigurada = decrypt(chaveConfigurada)
        Dim cnpjEmpresa As String = LimpaCaracteres(NZ(pesquisa("CGC", "Empresas", String.Format("CodEmpresa = {0}", codEmpresa)),
                                                   String.Empty).ToString)

        If chaveConfigurada <> cnpjEmpresa Then
            ativarDesativarMenus(False)
            MsgBox("Chave de liberação inválida, informe a chave de liberação correta!", vbInformation, "Informação")
            Dim frmChave As New Forms.FrmChaveLiberacao With {.CodEmpresa = codEmpresa,
                                                              .CNPJEmpresa = cnpjEmpresa}
            frmChave.ShowDialog()

            If Not frmChave.Registrou Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Spaces become underscores, dots are removed and the result is upper-cased, so "Abc
    ''' Web.Service" becomes "ABC_WEBSERVICE".
    ''' </summary>
    Public Function PadronizarNomePrestadora(ByVal Prestadora As String) As String
        Return Prestadora.Replace(" ", "_").Replace(".", String.Empty).ToUpper
    End Function

    ''' <summary>
    ''' Marks a sent lot as "NFS-e Gerada" only when every RPS of the lot for the current company
    ''' has a nonzero NFS-e number. Otherwise the lot is marked "Processado com Erro" with an
    ''' explanatory message. The update itself filters only on CodEnvioLoteRPS.
    ''' </summary>
    Public Sub VerificaEAtualizaStatusLoteNFSeGerada(codEnvioLoteRPS As Integer)
        Dim mensagemErro As String = String.Empty
        Dim status As String = String.Empty
        Using comando As New SqlCommand("SELECT COUNT(1) FROM RPS WHERE CodEnvioLoteRPS = @CodEnvioLoteRPS AND CodEmpresa = @CodEmpresa AND (NumeroNFSe IS NULL OR NumeroNFSe = 0)",
                                        strConn1)
            comando.Parameters.AddWithValue("@CodEnvioLoteRPS", codEnvioLoteRPS)
            comando.Parameters.AddWithValue("@CodEmpresa", dadosEmpresa.CodEmpresa)
            ' The count is converted to Boolean, so any nonzero count, such as 3 RPS still without
            ' a number, means True.
            Dim possuiNotasNaoConvertidas As Boolean = comando.ExecuteScalar

            mensagemErro = If(possuiNotasNaoConvertidas, "Lote contém RPS que não foi convertido em NFS-e", String.Empty)
            status = If(possuiNotasNaoConvertidas, "Processado com Erro", "NFS-e Gerada")

            Using comando2 As New SqlCommand("UPDATE EnviosLoteRPS SET Status=@Status, MensagemErro=@MensagemErro WHERE CodEnvioLoteRPS=@CodEnvioLoteRPS",
                                              strConn1)
                comando2.Parameters.AddWithValue("@Status", status)
                comando2.Parameters.AddWithValue("@MensagemErro", mensagemErro)
                comando2.Parameters.AddWithValue("@CodEnvioLoteRPS", codEnvioLoteRPS)
                comando2.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The certificate is passed ByRef, so an empty caller variable is filled from
    ''' Certificados.RetornarCertificado. A certificate already present is kept. The result tells
    ''' whether one is now available.
    ''' </summary>
    Public Function PossuiCertificado(ByRef certificado As X509Certificate2) As Boolean
        If certificado Is Nothing Then
            certificado = Certificados.RetornarCertificado()
        End If

        Return certificado IsNot Nothing
    End Function

    ''' <summary>
    ''' Returns the text before the first comma, so "Rua A, 100" becomes "Rua A", and an address
    ''' with no comma is returned whole. Replace acts as a cut here, because the removed tail begins
    ''' at the first comma and cannot occur earlier. A Nothing address throws.
    ''' </summary>
    Public Function RetornaEnderecoSemNumero(ByVal endereco As String) As String
        If endereco.IndexOf(",") < 0 Then Return endereco
        Return (endereco.Replace(endereco.Substring(endereco.IndexOf(","), endereco.Length - endereco.IndexOf(",")), String.Empty))
    End Function

End Module
End Namespace
