Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Util
Partial Module Funcoes

    ' Connection 2 carries the lot transaction (vTRANSACAO); connection 1 serves every other query.
    Public strConn2 As New SqlConnection
    Public vTRANSACAO As SqlTransaction

    ' Login name of the user running the program; the start sets it.
    Public vNOMEUsuario As String = String.Empty

    ' Pointer file whose whole text is the path of Config.ini.
    Public ArquivoConfigServiceNFSe As String = IO.Path.Combine(Application.StartupPath, "ServiceNFSe.cfg")

    Public ReadOnly CultureInfoBr As New CultureInfo("pt-BR")

    ''' <summary>
    ''' Like Access's Nz: the default when the value is Nothing, DBNull or an empty text (callers
    ''' pass column.ToString, where NULL reads as ""), else the value itself.
    ''' </summary>
    Public Function NZ(valor As Object, Optional padrao As Object = "") As Object
        If valor Is Nothing OrElse IsDBNull(valor) OrElse (TypeOf valor Is String AndAlso CStr(valor) = String.Empty) Then Return padrao
        Return valor
    End Function

    ''' <summary>
    ''' First column of the first row of "SELECT campo FROM tabela [WHERE criterio]" on strConn1;
    ''' DBNull.Value when no row comes back, so ToString gives ""; a NULL column gives "", so the
    ''' callers' comparisons with a text (pesquisa(...) = "...") hold.
    ''' </summary>
    Public Function pesquisa(campo As String, tabela As String, criterio As String, Optional parametros As Dictionary(Of String, Object) = Nothing) As Object
        Dim linhas As DataRowCollection = retornarResultadoSELECT(MontarSelect(campo, tabela, criterio), parametros)
        Return If(linhas.Count = 0, DBNull.Value, If(IsDBNull(linhas(0)(0)), "", linhas(0)(0)))
    End Function

    Private Function MontarSelect(campo As String, tabela As String, criterio As String) As String
        Return $"SELECT {campo} FROM {tabela}" & If(String.IsNullOrWhiteSpace(criterio), String.Empty, $" WHERE {criterio}")
    End Function

    ''' <summary>
    ''' Runs the query on strConn1 and returns all its rows (an empty collection when none).
    ''' </summary>
    Public Function retornarResultadoSELECT(sql As String, Optional parametros As Dictionary(Of String, Object) = Nothing) As DataRowCollection
        Dim tabela As New DataTable
        Using cmd As New SqlCommand(sql, strConn1)
            If parametros IsNot Nothing Then
                For Each par In parametros
                    cmd.Parameters.AddWithValue(par.Key, If(par.Value, DBNull.Value))
                Next
            End If
            Using dr As SqlDataReader = cmd.ExecuteReader()
                tabela.Load(dr)
            End Using
        End Using
        Return tabela.Rows
    End Function

    ' Domain aggregates in the manner of Access's DCount/DMax/DMin/DSum: (expressão, domínio, critério).
    Public Function dCount(expressao As String, dominio As String, criterio As String) As Integer
        Return CInt(NZ(AgregadoDominio($"COUNT({expressao})", dominio, criterio), 0))
    End Function

    Public Function dMax(expressao As String, dominio As String, criterio As String) As Object
        Return AgregadoDominio($"MAX({expressao})", dominio, criterio)
    End Function

    Public Function dMin(expressao As String, dominio As String, criterio As String) As Object
        Return AgregadoDominio($"MIN({expressao})", dominio, criterio)
    End Function

    Public Function dSum(expressao As String, dominio As String, criterio As String) As Object
        Return AgregadoDominio($"SUM({expressao})", dominio, criterio)
    End Function

    ' Nothing when the aggregate is NULL (no row matched), so a String target stays empty.
    Private Function AgregadoDominio(agregado As String, dominio As String, criterio As String) As Object
        Dim valor As Object = pesquisa(agregado, dominio, criterio)
        Return If(IsDBNull(valor), Nothing, valor)
    End Function

    ''' <summary>
    ''' INSERT of one row; each key is "@Coluna" (or "Coluna") and its value goes as a parameter.
    ''' </summary>
    Public Function InsereValoresTabela(colunasValores As Dictionary(Of String, Object), tabela As String, conexao As SqlConnection) As Integer
        Dim colunas = colunasValores.Keys.Select(Function(k) k.TrimStart("@"c)).ToList()
        Using cmd As New SqlCommand($"INSERT INTO {tabela} ({String.Join(", ", colunas)}) VALUES ({String.Join(", ", colunas.Select(Function(c) "@" & c))})", conexao)
            For Each par In colunasValores
                cmd.Parameters.AddWithValue("@" & par.Key.TrimStart("@"c), If(par.Value, DBNull.Value))
            Next
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Commits the lot transaction of strConn2; does nothing when it is already finished.
    ''' </summary>
    Public Sub confirmarSqlTransaction()
        If vTRANSACAO IsNot Nothing AndAlso vTRANSACAO.Connection IsNot Nothing Then vTRANSACAO.Commit()
    End Sub

    ''' <summary>
    ''' Rolls back the lot transaction of strConn2 (used on failure); does nothing when it is
    ''' already committed or rolled back.
    ''' </summary>
    Public Sub finalizarSqlTransaction()
        If vTRANSACAO IsNot Nothing AndAlso vTRANSACAO.Connection IsNot Nothing Then vTRANSACAO.Rollback()
    End Sub

    ''' <summary>
    ''' Message text for an error box: where it happened, the message and the inner messages.
    ''' </summary>
    Public Function GetExceptionInfo(ex As Exception, local As String) As String
        Dim texto As New StringBuilder($"Ocorreu um erro em {local}:{vbNewLine}{ex.Message}")
        Dim interna As Exception = ex.InnerException
        While interna IsNot Nothing
            texto.Append($"{vbNewLine}{interna.Message}")
            interna = interna.InnerException
        End While
        Return texto.ToString()
    End Function

    ''' <summary>
    ''' Appends "data | usuário | método | mensagem" to Log\LogProcessos.txt under the program
    ''' folder; a failure to write is ignored so logging never stops the process.
    ''' </summary>
    Public Sub gravarLogErrosProcessos(mensagem As String, metodo As String)
        Try
            Dim pastaLog As String = If(String.IsNullOrWhiteSpace(vPastaLOG), Path.Combine(Application.StartupPath, "Log"), vPastaLOG)
            Directory.CreateDirectory(pastaLog)
            File.AppendAllText(Path.Combine(pastaLog, "LogProcessos.txt"), $"{Now:dd/MM/yyyy HH:mm:ss} | {vNOMEUsuario} | {metodo} | {mensagem}{vbNewLine}")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Value of chave in [secao] of an INI file read as code page 1252; padrao when the file,
    ''' the section or the key is missing. Section and key names ignore letter case.
    ''' </summary>
    Public Function LerINI(arquivo As String, secao As String, chave As String, padrao As String) As String
        If Not File.Exists(arquivo) Then Return padrao
        Dim secaoAtual As String = String.Empty
        For Each linha In File.ReadAllLines(arquivo, Encoding.GetEncoding(1252))
            Dim texto = linha.Trim()
            If texto.StartsWith("[") AndAlso texto.EndsWith("]") Then
                secaoAtual = texto.Substring(1, texto.Length - 2).Trim()
            ElseIf String.Equals(secaoAtual, secao, StringComparison.OrdinalIgnoreCase) AndAlso texto.Contains("=") Then
                Dim posicao = texto.IndexOf("="c)
                If String.Equals(texto.Substring(0, posicao).Trim(), chave, StringComparison.OrdinalIgnoreCase) Then Return texto.Substring(posicao + 1)
            End If
        Next
        Return padrao
    End Function

    ''' <summary>
    ''' Value read from the Config.ini named by the pointer file, or padrao.
    ''' </summary>
    Friend Function LerConfigIni(secao As String, chave As String, Optional padrao As String = "") As String
        If Not File.Exists(ArquivoConfigServiceNFSe) Then Return padrao
        Return LerINI(File.ReadAllText(ArquivoConfigServiceNFSe).Trim(), secao, chave, padrao).Trim()
    End Function

    ''' <summary>
    ''' Provider configured for the company in ParametrosNFSe.Prestadora, stored as the enum's name
    ''' (or its number); Nenhuma when the company has none.
    ''' </summary>
    Public Function RetornarPrestadora(codEmpresa As Integer) As Enumeradores.Prestadora
        Dim prestadora As String = Models.ConfiguracaoEmpresa.RetornaPrestadoraEmpresa(codEmpresa).Trim()
        If String.IsNullOrWhiteSpace(prestadora) Then Return Enumeradores.Prestadora.Nenhuma
        If IsNumeric(prestadora) Then Return CType(CInt(prestadora), Enumeradores.Prestadora)
        Return CType([Enum].Parse(GetType(Enumeradores.Prestadora), prestadora, True), Enumeradores.Prestadora)
    End Function

    ''' <summary>
    ''' Status-bar text: user, server, database and program version.
    ''' </summary>
    Public Function RetornaInformacaoBarraStatus() As String
        Return $"Usuário: {vNOMEUsuario}   |   Servidor: {strConn1.DataSource}   |   Banco: {strConn1.Database}   |   Versão: {Application.ProductVersion}"
    End Function

    ''' <summary>
    ''' Records the sent e-mail's addresses for the client in Log\EmailsEnviados.txt.
    ''' </summary>
    Public Sub AdicionarEmailEnviado(codCliente As Object, enderecosEmail As String, usuario As String, assunto As String)
        Dim pastaLog As String = If(String.IsNullOrWhiteSpace(vPastaLOG), Path.Combine(Application.StartupPath, "Log"), vPastaLOG)
        Directory.CreateDirectory(pastaLog)
        File.AppendAllText(Path.Combine(pastaLog, "EmailsEnviados.txt"), $"{Now:dd/MM/yyyy HH:mm:ss} | Cliente {codCliente} | {usuario} | {enderecosEmail} | {assunto}{vbNewLine}")
    End Sub

    ''' <summary>
    ''' Marks the RPS as e-mailed (RPS.EmailEnviado) for its company, number, series, lot and
    ''' environment.
    ''' </summary>
    Public Sub AtualizarStatusEmailEnviado(codEmpresa As Integer, numeroRps As Long, serieRps As String, numeroLote As Long, enviado As Boolean, producao As Boolean)
        Using cmd As New SqlCommand("UPDATE RPS SET EmailEnviado = @Enviado WHERE CodEmpresa = @CodEmpresa AND NumeroRPS = @NumeroRPS AND SerieRPS = @SerieRPS AND NumeroLote = @NumeroLote AND RPSProducao = @Producao", strConn1)
            cmd.Parameters.AddWithValue("@Enviado", enviado)
            cmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
            cmd.Parameters.AddWithValue("@NumeroRPS", numeroRps)
            cmd.Parameters.AddWithValue("@SerieRPS", If(serieRps, String.Empty))
            cmd.Parameters.AddWithValue("@NumeroLote", numeroLote)
            cmd.Parameters.AddWithValue("@Producao", producao)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Marks the output invoice as e-mailed (NotasFiscaisSaída.EmailEnviado).
    ''' </summary>
    Public Sub AtualizarStatusEmailEnviadoNotaFiscalSaida(codEmpresa As Integer, numeroNota As String, serie As String, enviado As Boolean)
        Using cmd As New SqlCommand("UPDATE NotasFiscaisSaída SET EmailEnviado = @Enviado WHERE Empresa = @Empresa AND NúmeroNota = @NumeroNota AND Série = @Serie", strConn1)
            cmd.Parameters.AddWithValue("@Enviado", enviado)
            cmd.Parameters.AddWithValue("@Empresa", codEmpresa)
            cmd.Parameters.AddWithValue("@NumeroNota", If(numeroNota, String.Empty))
            cmd.Parameters.AddWithValue("@Serie", If(serie, String.Empty))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Marks the receivable's slip as printed/sent and appends the note (when given) to its
    ''' Observações.
    ''' </summary>
    Public Sub AtualizarInformacoesContasReceber(codInterno As Long, informacoes As String, impresso As Boolean)
        Dim observacao As String = If(String.IsNullOrWhiteSpace(informacoes), String.Empty, ", Observações = ISNULL(CAST(Observações AS nvarchar(max)) + CHAR(13) + CHAR(10), '') + @Informacoes")
        Using cmd As New SqlCommand($"UPDATE ContasReceber SET BoletoImpresso = @Impresso{observacao} WHERE CodInterno = @CodInterno", strConn1)
            cmd.Parameters.AddWithValue("@Impresso", impresso)
            If observacao <> String.Empty Then cmd.Parameters.AddWithValue("@Informacoes", informacoes)
            cmd.Parameters.AddWithValue("@CodInterno", codInterno)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Additional services billed on the invoice sheet (NotasServiçosAdicionais), with CodServiço and
    ''' ValorServiço.
    ''' </summary>
    Public Function ObterServicosAdicionaisNota(planilha As Long) As DataRowCollection
        Return retornarResultadoSELECT("SELECT * FROM NotasServiçosAdicionais WHERE Planílha = @Planilha", New Dictionary(Of String, Object) From {{"@Planilha", planilha}})
    End Function

    ''' <summary>
    ''' The sheet's additional services for a separate-avulso invoice; the same rows as the sheet's.
    ''' </summary>
    Public Function ObterServicosAdicionaisFatAvuslo(planilha As Long) As DataRowCollection
        Return ObterServicosAdicionaisNota(planilha)
    End Function

    ''' <summary>
    ''' The sheet's additional services whose description is not one of the main services already
    ''' written in the text. descricoes is a quoted list as "a', 'b', '".
    ''' </summary>
    Public Function ObterServicosAdicionaisNotaSeparado(planilha As Long, descricoes As String) As DataRowCollection
        Dim parametros As New Dictionary(Of String, Object) From {{"@Planilha", planilha}}
        Dim lista = If(descricoes, String.Empty).Split({"', '"}, StringSplitOptions.None).Select(Function(d) d.Trim(" "c, "'"c)).Where(Function(d) d <> String.Empty).ToList()
        For indice = 0 To lista.Count - 1
            parametros.Add($"@Descricao{indice}", lista(indice))
        Next
        Dim filtro As String = If(lista.Count = 0, String.Empty, $" AND ISNULL(SA.Descrição, '') NOT IN ({String.Join(", ", parametros.Keys.Skip(1))})")
        Return retornarResultadoSELECT($"SELECT NSA.* FROM NotasServiçosAdicionais NSA LEFT JOIN ServiçosAdicionais SA ON SA.CodInterno = NSA.CodServiço WHERE NSA.Planílha = @Planilha{filtro}", parametros)
    End Function

    ''' <summary>
    ''' Sum of the sheet's additional services (0 when none).
    ''' </summary>
    Public Function CalcularValorServicosAdicionais(planilha As Long) As Decimal
        Using cmd As New SqlCommand("SELECT ISNULL(SUM(ValorServiço), 0) FROM NotasServiçosAdicionais WHERE Planílha = @Planilha", strConn1)
            cmd.Parameters.AddWithValue("@Planilha", planilha)
            Return CDec(NZ(cmd.ExecuteScalar(), 0D))
        End Using
    End Function

    ''' <summary>
    ''' Tax-transparency code for the unit: "1" (used), then the index type ("1" IBPT table when
    ''' TransparenciaDetalhada is set, "0" fixed percentage), then the percentage of entity 227; "" when
    ''' no transparency applies.
    ''' </summary>
    Public Function tansparenciaTributaria(unidade As String, valorBase As Decimal) As String
        Dim percentual As String = String.Empty
        Using cmd As New SqlCommand("SELECT TOP 1 Descreve FROM DadosEntidades WHERE CodEntidade = 227 AND (Unidade = @Unidade OR Codigo = @Empresa)", strConn1)
            cmd.Parameters.AddWithValue("@Unidade", Val(unidade))
            cmd.Parameters.AddWithValue("@Empresa", vCODEMPRESA.ToString())
            percentual = NZ(cmd.ExecuteScalar(), String.Empty).ToString.Trim()
        End Using
        If dadosConfigurador IsNot Nothing AndAlso dadosConfigurador.TransparenciaDetalhada Then Return "11" & percentual
        If String.IsNullOrWhiteSpace(percentual) OrElse Val(percentual.Replace(",", ".")) = 0 Then Return String.Empty
        Return "10" & percentual
    End Function

    ''' <summary>
    ''' Detailed approximate-tax text (federal, state and municipal shares) from the IBPT rates of the
    ''' service code; the rates used come back through the ByRef arguments.
    ''' </summary>
    Public Function CarregarIBPTdetalhado(codigoServico As String, valorServicos As Decimal, Optional ByRef aliquotaMunicipal As String = "", Optional ByRef aliquotaNacional As String = "") As String
        Dim ibpt As Models.Ibpt = Models.Ibpt.ObtemDescricao(CInt(Val(LimpaCaracteres(codigoServico))), valorServicos, aliquotaMunicipal, aliquotaNacional, True)
        Dim parte = Function(aliquota As Decimal) $"R$ {(valorServicos * aliquota / 100).ToString("#,##0.00", CultureInfoBr)} ({aliquota.ToString("0.00", CultureInfoBr)}%)"
        Return $"Valor aproximado dos tributos: Federal {parte(ibpt.AliquotaNacional)}, Estadual {parte(ibpt.AliquotaEstadual)}, Municipal {parte(ibpt.AliquotaMunicipal)} - Lei N. 12.741/2012 - Fonte IBPT"
    End Function

    ''' <summary>
    ''' True when the unit configures how the OS number is found (entity 131).
    ''' </summary>
    Public Function UtilizaBuscaNumeroOS() As Boolean
        Using cmd As New SqlCommand("SELECT COUNT(1) FROM DadosEntidades WHERE CodEntidade = 131 AND Unidade = @Unidade", strConn1)
            cmd.Parameters.AddWithValue("@Unidade", Val(dadosEmpresa?.Unidade))
            Return CInt(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' Number of the service order invoiced by the service invoice (OSs.NFServiços/SérieServiços) of
    ''' the current company; "0" when none.
    ''' </summary>
    Public Function BuscaNumeroOs(numeroNota As String, serie As String) As String
        Using cmd As New SqlCommand("SELECT TOP 1 Ordem FROM OSs WHERE NFServiços = @Numero AND SérieServiços = @Serie AND Empresa = @Empresa ORDER BY Ordem DESC", strConn1)
            cmd.Parameters.AddWithValue("@Numero", Val(numeroNota))
            cmd.Parameters.AddWithValue("@Serie", If(serie, String.Empty))
            cmd.Parameters.AddWithValue("@Empresa", vCODEMPRESA)
            Return NZ(cmd.ExecuteScalar(), "0").ToString
        End Using
    End Function

    ''' <summary>
    ''' True when the item must be left out of the note: a zero value while the company does not send
    ''' zeroed services (NaoEnviarServicosZeradosXml).
    ''' </summary>
    Public Function ValidaItem(valorTotal As Decimal) As Boolean
        Return valorTotal = 0 AndAlso dadosConfigurador IsNot Nothing AndAlso dadosConfigurador.NaoEnviarServicosZeradosXml
    End Function

End Module
End Namespace
