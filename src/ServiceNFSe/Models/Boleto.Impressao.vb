' Builds bank slip PDFs and the related lookups for a company's receivables batch (planilha).
' CriarDiretoriosBancos maps a bank code to a per-bank folder under vPastaBoletos, and
' GravarLinhaDigitavel appends digitable lines to a text log. For bank code 900,
' GeraImpressaoBoletoInside hands off to RetornaListaBoletos. RetornaListaBoletos reads eligible
' titles from ContasReceber into the caller's list, builds a download URL for each title that has
' a link, and calls BaixarBoletoInside to save it as a PDF, reporting validation and download
' failures through the shared infoEnvio object. VerificaBoletoExistente and RetornaMensagemLivre
' are shared queries on the same tables, and all queries run on strConn1, which must already be
' open.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports ServiceNFSe.Controladores
Imports ServiceNFSe.Util.Funcoes

Namespace Models
    Partial Public Class Boleto

#Region "Métodos"
        ''' <summary>
        ''' Cria os subdiretórios da pasta Boletos for default em System_Avançado.
        ''' </summary>
        ''' <param name="codBanco">Código do banco no diretório de boletos do System.</param>
        Private Function CriarDiretoriosBancos(ByVal codBanco As String) As String

            ' Stays empty when codBanco matches none of the Cases below, so an unknown or null
            ' code returns an empty string and creates no folder.
            Dim strPasta As String = ""

            Try

                ' Each Case follows one pattern: it creates the bank's subfolder under
                ' vPastaBoletos if missing, then returns that path with a trailing backslash so a
                ' file name can be appended directly. For example, "001" yields vPastaBoletos plus
                ' that bank's folder name and "\". Codes are matched as exact three-character
                ' strings, so "1" does not match "001".
                Select Case codBanco
                    Case "001"
                        If Not Directory.Exists(vPastaBoletos & "\Banco Brasil") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Banco Brasil")
                        End If
                        strPasta = vPastaBoletos & "\Banco Brasil\"
                    Case "004"
                        If Not Directory.Exists(vPastaBoletos & "\Banco do Nordeste") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Banco do Nordeste")
                        End If
                        strPasta = vPastaBoletos & "\Banco do Nordeste\"
                    Case "422"
                        If Not Directory.Exists(vPastaBoletos & "\Banco Safra") Then

                            Directory.CreateDirectory(vPastaBoletos & "\Banco Safra")

                        End If

                        strPasta = vPastaBoletos & "\Banco Safra\"
                    Case "033"
                        If Not Directory.Exists(vPastaBoletos & "\Santander") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Santander")
                        End If
                        strPasta = vPastaBoletos & "\Santander\"
                    Case "041"
                        If Not Directory.Exists(vPastaBoletos & "\Banco do Estado do Rio Grande do Sul") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Banco do Estado do Rio Grande do Sul")
                        End If
                        strPasta = vPastaBoletos & "\Banco do Estado do Rio Grande do Sul\"
                    Case "104"
                        If Not Directory.Exists(vPastaBoletos & "\Caixa Economica Federal") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Caixa Economica Federal")
                        End If
                        strPasta = vPastaBoletos & "\Caixa Economica Federal\"
                    Case "237"
                        If Not Directory.Exists(vPastaBoletos & "\Bradesco") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Bradesco")
                        End If
                        strPasta = vPastaBoletos & "\Bradesco\"
                    Case "246"
                        If Not Directory.Exists(vPastaBoletos & "\Banco ABC Brasil SA") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Banco ABC Brasil SA")
                        End If
                        strPasta = vPastaBoletos & "\Banco ABC Brasil SA\"
                    Case "341"
                        If Not Directory.Exists(vPastaBoletos & "\Itaú") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Itaú")
                        End If
                        strPasta = vPastaBoletos & "\Itaú\"
                    Case "356"
                        If Not Directory.Exists(vPastaBoletos & "\Banco Real") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Banco Real")
                        End If
                        strPasta = vPastaBoletos & "\Banco Real\"
                    Case "399"
                        If Not Directory.Exists(vPastaBoletos & "\HSBC") Then
                            Directory.CreateDirectory(vPastaBoletos & "\HSBC")
                        End If
                        strPasta = vPastaBoletos & "\HSBC\"
                    Case "748"
                        If Not Directory.Exists(vPastaBoletos & "\Sicredi") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Sicredi")
                        End If
                        strPasta = vPastaBoletos & "\Sicredi\"
                    Case "756"
                        If Not Directory.Exists(vPastaBoletos & "\Sicoob") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Sicoob")
                        End If
                        strPasta = vPastaBoletos & "\Sicoob\"
                    Case "003"
                        If Not Directory.Exists(vPastaBoletos & "\Banco da Amazônia") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Banco da Amazônia")
                        End If
                        strPasta = vPastaBoletos & "\Banco da Amazônia\"
                    Case "097"
                        If Not Directory.Exists(vPastaBoletos & "\CrediSis") Then
                            Directory.CreateDirectory(vPastaBoletos & "\CrediSis")
                        End If
                        strPasta = vPastaBoletos & "\CrediSis\"
                    Case "021"
                        If Not Directory.Exists(vPastaBoletos & "\Banestes") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Banestes")
                        End If
                        strPasta = vPastaBoletos & "\Banestes\"
                    Case "085"
                        If Not Directory.Exists(vPastaBoletos & "\Cecred") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Cecred")
                        End If
                        strPasta = vPastaBoletos & "\Cecred\"
                    Case "136"
                        If Not Directory.Exists(vPastaBoletos & "\Unicred_Cooperativa") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Unicred_Cooperativa")
                        End If
                        strPasta = vPastaBoletos & "\Unicred_Cooperativa\"
                    Case "091"
                        If Not Directory.Exists(vPastaBoletos & "\Unicred_Central") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Unicred_Central")
                        End If
                        strPasta = vPastaBoletos & "\Unicred_Central\"
                    Case "084"
                        If Not Directory.Exists(vPastaBoletos & "\Uniprime") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Uniprime")
                        End If
                        strPasta = vPastaBoletos & "\Uniprime\"
                    Case "133"
                        If Not Directory.Exists(vPastaBoletos & "\Cresol") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Cresol")
                        End If
                        strPasta = vPastaBoletos & "\Cresol\"
                    Case "070"
                        If Not Directory.Exists(vPastaBoletos & "\BRB") Then
                            Directory.CreateDirectory(vPastaBoletos & "\BRB")
                        End If
                        strPasta = vPastaBoletos & "\BRB\"
                    Case "336"
                        If Not Directory.Exists(vPastaBoletos & "\C6Bank") Then
                            Directory.CreateDirectory(vPastaBoletos & "\C6Bank")
                        End If
                        strPasta = vPastaBoletos & "\C6Bank\"
                    Case "274"
                        If Not Directory.Exists(vPastaBoletos & "\Grafeno") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Grafeno")
                        End If
                        strPasta = vPastaBoletos & "\Grafeno\"
                    Case "077"
                        If Not Directory.Exists(vPastaBoletos & "\Inter") Then
                            Directory.CreateDirectory(vPastaBoletos & "\Inter")
                        End If
                        strPasta = vPastaBoletos & "\Inter\"
                End Select

            Catch ex As Exception
                ' Reset before rethrowing; the caller never receives this value because the
                ' exception propagates.
                strPasta = ""
                Throw ex
            End Try

            Return strPasta

        End Function


        ''' <summary>
        ''' Gerar Linha Digitavel
        ''' </summary>
        ''' <param name="strDigitavel">String Digitavel</param>
        ''' <param name="duplicata">Duplicata</param>
        Public Sub GravarLinhaDigitavel(ByVal strDigitavel As String, ByVal duplicata As String)
            'Cria arquivo solicitado
            Dim str As String
            Dim strsaidaLogArquivo As StreamWriter
            ' The startup folder result is joined straight to "Log\", so it has to end in a
            ' separator. The Log folder must already exist, because StreamWriter creates the file
            ' but not its directory.
            str = String.Format("{0}Log\Relatório de Linha Digitável.txt", IncluirDelimitadorDiretorio(Application.StartupPath))

            ' Opened in append mode, so each call adds one "linha - duplicata" line and keeps
            ' earlier entries; the file is created on first use.
            strsaidaLogArquivo = New StreamWriter(str, True)
            strsaidaLogArquivo.WriteLine(String.Format("{0} - {1}", strDigitavel, duplicata))

            'fecha e libera o arquivo
            strsaidaLogArquivo.Flush()
            ' Closing releases the file handle so the next call can open the same file for
            ' appending.
            strsaidaLogArquivo.Close()
        End Sub

        ''' <summary>
        ''' Verifica se é para gerar boleto para o grupo de movimentos atual.
        ''' </summary>
        Public Shared Function VerificaBoletoExistente(ByVal codigoEmpresa As Integer, ByVal planilha As Integer) As Boolean
            VerificaBoletoExistente = False

            'Verifica se existe pelo menos um titulo da planilha que será enviado, que possua boleto.
            Using cmdContasReceberBoleto As New SqlCommand("", strConn1)

                ' Counts the planilha's titles whose payment form is tied to a company bank
                ' through the slip bank code and is not automatic debit. BE.Empresa is converted
                ' to text to compare with CR.Empresa. The count covers every bank code.
                ' ExecuteScalar returns the count, and Convert.ToBoolean maps any non-zero value
                ' to True: 3 becomes True and 0 becomes False.
                cmdContasReceberBoleto.CommandText = "SELECT Count(1) as Boletos
                                        FROM ContasReceber        AS CR WITH (NOLOCK)
                                        INNER JOIN BancosEmpresa  AS BE WITH (NOLOCK) ON convert(varchar(max), BE.Empresa) = CR.Empresa
                                                                                     AND BE.FormaPagamento                 = CR.FormaPagamento 
                                        INNER JOIN FormasPagto   AS FP WITH (NOLOCK) ON FP.Bloqueto                        = BE.CodBanco 
                                                                                     AND FP.CodFormaPagto                  = BE.FormaPagamento 
                                        WHERE CR.Empresa = @codEmpresa
                                          AND CR.Planílha = @Planilha
                                          AND ISNULL(FP.DébitoAutomático,0)=0"

                'Passar Parâmetros
                cmdContasReceberBoleto.Parameters.AddWithValue("@codEmpresa", codigoEmpresa)
                cmdContasReceberBoleto.Parameters.AddWithValue("@Planilha", planilha)

                'Indica que há boleto
                VerificaBoletoExistente = Convert.ToBoolean(cmdContasReceberBoleto.ExecuteScalar)
            End Using

        End Function

        ''' <summary>
        ''' Public entry point that forwards everything to RetornaListaBoletos. codDuplicata and
        ''' codigoEmpresa arrive as strings and are converted implicitly to Long and Integer on that
        ''' call, so a non-numeric value throws there.
        ''' </summary>
        Public Function GeraImpressaoBoletoInside(ByVal codDuplicata As String, ByVal planilha As String, ByVal nomeCliente As String, ByVal codigoEmpresa As String, ByVal layoutBoleto As Enumeradores.TipoBoleto, ByRef listaBoletosEmitidos As List(Of Boleto), ByRef infoEnvio As Controladores.Emails.InfoEnvioEmail, ByVal agrupado As Boolean, ByVal planilhaAgrupada As String, Optional ByVal novoLocalArquivo As String = "") As List(Of String)
            Try
                Return RetornaListaBoletos(codDuplicata, planilha, nomeCliente, codigoEmpresa, layoutBoleto, listaBoletosEmitidos, infoEnvio, agrupado, planilhaAgrupada, novoLocalArquivo)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns one path per slip download attempt, in list order, with an empty string for each
        ''' failed download. listaBoletos is appended to and never cleared, so any Boleto already in
        ''' it before the call is downloaded as well.
        ''' </summary>
        Private Function RetornaListaBoletos(ByVal codDuplicata As Long, ByVal planilha As String, ByVal nomeCliente As String, ByVal codigoEmpresa As Integer, ByVal tipoBoleto As Enumeradores.TipoBoleto, ByRef listaBoletos As List(Of Boleto), ByRef infoEnvio As Controladores.Emails.InfoEnvioEmail, ByVal agrupado As Boolean, ByVal planilhaAgrupada As String, Optional ByVal novoLocalArquivo As String = "") As List(Of String)
            Dim listaArquivos As New List(Of String)

            ' If no company bank row has code 900, nothing can be downloaded, so an empty list is
            ' returned before any query and listaBoletos and infoEnvio stay untouched. The result
            ' of pesquisa is compared as text with "0".
            If pesquisa("COUNT(CodBanco)", "BancosEmpresa WITH (NOLOCK)", "CodBanco = 900") = "0" Then
                Return listaArquivos
            End If

            Using cmdBoletos As New SqlCommand("", strConn1)

                ' Uses the same filter shape as VerificaBoletoExistente, but also joins
                ' BancosEmpresa on the slip bank code. It returns only the fields needed to
                ' validate and fetch each slip.
                cmdBoletos.CommandText = "SELECT LinkBoleto,
                                           NossoNumero,
                                           ContasReceber.CodInterno,
                                           Pago,
                                           Saldo
                               FROM ContasReceber WITH (NOLOCK)
                               INNER JOIN FormasPagto WITH (NOLOCK) ON ContasReceber.FormaPagamento = FormasPagto.CodFormaPagto
                               INNER JOIN BancosEmpresa BE WITH (NOLOCK) ON BE.Empresa=ContasReceber.Empresa
                               AND BE.CodBanco=FormasPagto.Bloqueto
                               AND BE.FormaPagamento=FormasPagto.CodFormaPagto
                               WHERE ContasReceber.Empresa = @codEmpresa
                                 AND ContasReceber.Planílha = @planilha 
                                 AND  ISNULL(FormasPagto.DébitoAutomático,0) = 0"


                cmdBoletos.Parameters.Add("@codEmpresa", SqlDbType.Int).Value = codigoEmpresa
                ' For a grouped send, planilhaAgrupada is queried instead of planilha. Either
                ' string is converted to bigint by the parameter, so it must be numeric.
                cmdBoletos.Parameters.Add("@planilha", SqlDbType.BigInt).Value = If(agrupado, planilhaAgrupada, planilha)

                Using rdBoleto = cmdBoletos.ExecuteReader

                    If rdBoleto.HasRows Then
                        While rdBoleto.Read

                            ' Rows are checked in order: missing Nosso Número, already paid, then
                            ' empty or zero balance. A failing row only sets infoEnvio, and a
                            ' later failing row overwrites an earlier message. Valid rows keep
                            ' being collected either way.
                            If String.IsNullOrWhiteSpace(NZ(rdBoleto("NossoNumero"), String.Empty)) Then
                                infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
                                infoEnvio.Mensagem = "O boleto não possui 'Nosso Número'"
                            ElseIf CBool(rdBoleto("Pago")) Then
                                infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
                                infoEnvio.Mensagem = "O boleto já foi pago."
                            ElseIf String.IsNullOrWhiteSpace(NZ(rdBoleto("Saldo"), String.Empty)) OrElse Val(rdBoleto("Saldo")) = 0 Then
                                infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
                                infoEnvio.Mensagem = "O boleto não possuí saldo."
                            Else
                                ' Only the link, Nosso Número and CodInterno are kept; Pago and
                                ' Saldo serve only the checks above.
                                Dim objBoleto As New Boleto With {.LinkBoleto = NZ(rdBoleto("LinkBoleto"), String.Empty), .NossoNumero = NZ(rdBoleto("NossoNumero"), String.Empty), .CodInterno = rdBoleto("CodInterno")}

                                listaBoletos.Add(objBoleto)
                            End If

                        End While
                    End If
                    rdBoleto.Close()
                End Using


                ' Slips without a LinkBoleto are skipped and add no entry to the result.
                For Each boletoEmitido As Boleto In listaBoletos

                    If String.IsNullOrEmpty(boletoEmitido.LinkBoleto) = False Then

                        Dim parametrosUrl As String = String.Empty

                        ' Individual requests format "wl" and Carne requests "carne"; any other
                        ' layout sends no format parameter. nunca_atualizar_boleto=1 is added in
                        ' every case.
                        If tipoBoleto = Enumeradores.TipoBoleto.Individual Then
                            parametrosUrl = "&formato=wl"
                        ElseIf tipoBoleto = Enumeradores.TipoBoleto.Carne Then
                            parametrosUrl = "&formato=carne"
                        End If

                        parametrosUrl = parametrosUrl & "&nunca_atualizar_boleto=1"

                        Dim urlBoleto As String = String.Empty
                        ' A link that already holds the full API address is used as is, and any
                        ' other link is treated as a path and prefixed with the fixed host. The
                        ' parameters start with "&", so they extend a query string already present
                        ' in the link.
                        If boletoEmitido.LinkBoleto.Contains("https://api.pjbank.com.br") Then
                            urlBoleto = boletoEmitido.LinkBoleto & parametrosUrl
                        Else
                            urlBoleto = $"https://pjbank.com.br{boletoEmitido.LinkBoleto}{parametrosUrl}"
                        End If

                        ' The whole URL, path and query included, is lowercased before the
                        ' download. The same codDuplicata is used for every slip of the planilha,
                        ' so the file names differ only by Nosso Número.
                        listaArquivos.Add(BaixarBoletoInside(urlBoleto.ToLower, codDuplicata, boletoEmitido.NossoNumero, nomeCliente, codigoEmpresa, infoEnvio, novoLocalArquivo))
                    End If

                Next

            End Using

            Return listaArquivos

        End Function

        ''' <summary>
        ''' Saves one slip PDF and returns its full path, or an empty string if any step fails.
        ''' Errors are written to infoEnvio instead of being thrown.
        ''' </summary>
        Private Function BaixarBoletoInside(ByVal urlBoleto As String, ByVal codDuplicata As Long, ByVal codNossoNumero As String, ByVal nomeCliente As String, ByVal codigoEmpresa As Integer, ByRef infoEnvio As Controladores.Emails.InfoEnvioEmail, Optional ByVal novoLocalArquivo As String = "") As String
            Dim pastaDestino As String = String.Empty
            Dim nomeArquivo As String = String.Empty

            Try
                ' novoLocalArquivo is joined directly to the file name, so it must end with a path
                ' separator. The default folder is BoletoInside under vPastaBoletos.
                pastaDestino = If(Not String.IsNullOrWhiteSpace(novoLocalArquivo), novoLocalArquivo, $"{IncluirDelimitadorDiretorio(vPastaBoletos)}BoletoInside\")

                If Not Directory.Exists(pastaDestino) Then
                    Directory.CreateDirectory(pastaDestino)
                End If

                ' Example: duplicata 123, company 2 and Nosso Número " 456 " give
                ' Boleto123_<client>_E2_456.pdf, where <client> is the name after
                ' CorrigeNomeArquivo. DownloadFile overwrites any existing file with that name.
                nomeArquivo = $"Boleto{codDuplicata}_{CorrigeNomeArquivo(nomeCliente)}_E{codigoEmpresa}_{codNossoNumero.Trim}.pdf"

                Using wrRequestPDF As New WebClient

                    ConfigurarPROXY(wrRequestPDF)

                    ' These ServicePointManager settings apply to the whole process. They limit
                    ' all later connections to TLS 1.2 and remove any custom certificate
                    ' validation callback, not only for this download.
                    ServicePointManager.ServerCertificateValidationCallback = Nothing
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    wrRequestPDF.DownloadFile(urlBoleto, pastaDestino & nomeArquivo)
                End Using

            Catch ex As Exception
                pastaDestino = String.Empty
                nomeArquivo = String.Empty

                ' A WebException for HTTP 400 carries "(400)" in its message, and that case is
                ' reported as an alert instead of an error. Any other failure passes its message
                ' through as an error.
                If ex.Message?.Contains("(400)") Then
                    'Retorno virá em branco quando o boleto estiver pago mas o sistema ainda não deu baixa (retorno do banco está aguardando processamento)
                    infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Alerta
                    infoEnvio.Mensagem = $"Boleto Ref. NFSe {codDuplicata} já foi pago, porém não foi dado baixa no sistema."
                Else
                    infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
                    infoEnvio.Mensagem = ex.Message
                End If
            End Try

            ' Both parts were cleared in the catch, so a failure returns an empty string.
            Return pastaDestino & nomeArquivo
        End Function

        ''' <summary>
        ''' Returns the free message text configured for the company bank used by the planilha,
        ''' excluding bank code 900. The company comes from dadosEmpresa.CodEmpresa, not from a
        ''' parameter.
        ''' </summary>
        Public Shared Function RetornaMensagemLivre(ByVal planilha As String) As String
            RetornaMensagemLivre = String.Empty

            Using cmd As SqlCommand = New SqlCommand("SELECT MensagemLivre, MensagemLivreMemória FROM BancosEmpresa AS BE
                                        INNER JOIN ContasReceber AS CR ON CR.Empresa = BE.Empresa 
                                                                      AND CR.FormaPagamento = BE.FormaPagamento
                                        WHERE BE.Empresa = @codEmpresa
                                          AND CR.Planílha = @planilha
                                          AND BE.CodBanco <> 900", strConn1)

                cmd.Parameters.AddWithValue("@planilha", planilha)
                cmd.Parameters.AddWithValue("@codEmpresa", dadosEmpresa.CodEmpresa)

                Dim rd As SqlDataReader = Nothing
                Try

                    rd = cmd.ExecuteReader
                    If rd.HasRows Then
                        ' When several rows match, the last row read wins. When
                        ' dadosConfigurador.NaoUtilizaMensagemLivrePadrao is set, the
                        ' MensagemLivreMemória column replaces the standard text.
                        While rd.Read
                            RetornaMensagemLivre = rd("MensagemLivre").ToString

                            'Caso tenha regra para considerar outra informação config. no Sistema
                            If dadosConfigurador.NaoUtilizaMensagemLivrePadrao Then RetornaMensagemLivre = rd("MensagemLivreMemória").ToString
                        End While
                    End If
                Catch ex As Exception
                    ' Errors are shown in a message box and not rethrown, so the caller receives
                    ' whatever text was set before the failure, or an empty string.
                    MsgBox(GetExceptionInfo(ex, "Boleto.RetornaMensagemLivre()"))
                Finally
                    ' Closes the reader even after an error, so the shared connection is free to
                    ' run its next command.
                    If rd IsNot Nothing Then rd.Close()
                End Try

            End Using

        End Function

#End Region

    End Class
End Namespace
