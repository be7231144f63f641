' Prepares the SQL Server side of the NFS-e service. It resolves connection values either from an
' ini file, whose path is kept in a separate small file, or from My.Settings, and turns any value
' marked with a $# prefix back into plain text before opening one of two shared connections,
' strConn1 or strConn2, under a progress form. Once strConn1 is open, CriarTabelasParaNFSe,
' CriarColunasDB and DeletarColunasParametrosNfse bring the schema up to date, each step checking
' the catalog first so that a rerun skips work already done. CriarTabelasParaNFSe must run before
' CriarColunasDB on a fresh database, because the latter alters tables the former creates. Most
' public methods catch exceptions and show them in a message box instead of rethrowing.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Imports Inside.Core.Formularios.Forms
Imports ServiceNFSe.Models

Namespace Util
''' <summary>
''' Static helpers with no state of their own. Every method here acts on the shared connections
''' strConn1 and strConn2 and on the path ArquivoConfigServiceNFSe. Callers gather credentials
''' through DadosConfigIni, open a connection with NovaConexao, and then change the schema with the
''' Criar and Deletar methods, all of which go through strConn1.
''' </summary>
Public Class BancoDeDados

    ''' <summary>
    ''' Carries the four values needed to build a SQL Server connection string. It also hosts the
    ''' static routines that read those values from an ini file or from My.Settings, and the routine
    ''' that records which ini file the service should use.
    ''' </summary>
    Public Class DadosConfigIni
        ''' <summary>
        ''' Each property starts as an empty string rather than Nothing, so the StartsWith checks
        ''' here and in NovaConexao can run on a fresh instance; a caller that assigns Nothing to
        ''' any of them would make those checks throw.
        ''' </summary>
        Public Property Servidor As String = ""
        Public Property Banco As String = ""
        Public Property Usuario As String = ""
        Public Property Senha As String = ""

        ''' <summary>
        ''' Reads server, database, user and password from the [Banco de Dados] section of an ini
        ''' file and decrypts any field stored with the $# marker. With no argument, the ini path is
        ''' the entire text of the file ArquivoConfigServiceNFSe, as written by
        ''' GravaCaminhoConfigIniService, so that file must hold only the path. On any error,
        ''' callers get an instance with all four values empty, the same result as an unconfigured
        ''' service.
        ''' </summary>
        Public Shared Function ObtemDadosConfigIni(Optional pathConfigIniService As String = "") As DadosConfigIni
            Try
                If String.IsNullOrWhiteSpace(pathConfigIniService) Then
                    ' File.ReadAllText throws when the path file does not exist; the Catch below
                    ' then shows the error and returns empty values instead of propagating it.
                    pathConfigIniService = File.ReadAllText(ArquivoConfigServiceNFSe)
                End If
                Dim novoObjeto As New DadosConfigIni()
                ' Checked again after the read, because the path file can exist and still be
                ' empty; in that case no ini lookup is attempted and the four values stay empty.
                If Not String.IsNullOrWhiteSpace(pathConfigIniService) Then
                    ' Trim runs before the $# test below, since StartsWith looks at the very first
                    ' character and a value such as ' $#abc' would otherwise be taken as plain
                    ' text.
                    novoObjeto.Servidor = LerINI(pathConfigIniService, "Banco de Dados", "Servidor", "").Trim()
                    ' Drops the instance name only when a port follows it. For example
                    ' 'host\SQLEXPRESS,1450' becomes 'host,1450', while 'host\SQLEXPRESS' with no
                    ' comma is kept unchanged. Replace removes every occurrence of the text, not
                    ' just the first.
                    If novoObjeto.Servidor.Contains("\SQLEXPRESS,") Then
                        novoObjeto.Servidor = novoObjeto.Servidor.Replace("\SQLEXPRESS", "")
                    End If
                    novoObjeto.Banco = LerINI(pathConfigIniService, "Banco de Dados", "Banco", "").Trim()
                    ' The key name contains an accented character and is passed exactly as
                    ' written, so the ini file must spell the key the same way.
                    novoObjeto.Usuario = LerINI(pathConfigIniService, "Banco de Dados", "Usuário", "").Trim()
                    novoObjeto.Senha = LerINI(pathConfigIniService, "Banco de Dados", "Senha", "").Trim()
                    'descriptografando
                    If novoObjeto.Servidor.StartsWith("$#") Then
                        ' The SQLEXPRESS check above ran on the still-encrypted text, so a server
                        ' value stored with $# keeps any instance name it contains after
                        ' decryption.
                        novoObjeto.Servidor = DescriptografaSenha(novoObjeto.Servidor.Replace("$#", ""))
                    End If
                    If novoObjeto.Banco.StartsWith("$#") Then
                        novoObjeto.Banco = DescriptografaSenha(novoObjeto.Banco.Replace("$#", ""))
                    End If
                    If novoObjeto.Usuario.StartsWith("$#") Then
                        novoObjeto.Usuario = DescriptografaSenha(novoObjeto.Usuario.Replace("$#", ""))
                    End If
                    If novoObjeto.Senha.StartsWith("$#") Then
                        novoObjeto.Senha = DescriptografaSenha(novoObjeto.Senha.Replace("$#", ""))
                    End If
                End If
                Return novoObjeto
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "DadosConfigIni.LerArquivoConfigService()"), MsgBoxStyle.Information, "Atenção")
                ' Returning a fresh instance rather than Nothing lets callers read the properties
                ' without a null check; an empty Servidor is the only sign that something went
                ' wrong.
                Return New DadosConfigIni()
            End Try
        End Function

        ''' <summary>
        ''' Records localConfigIni as the ini path that a later parameterless ObtemDadosConfigIni
        ''' call will read. The progress form is built with a title, a one-of-one count and a
        ''' marquee bar, and is disposed by Using after the write. A failure to write is shown in a
        ''' message box and is not rethrown.
        ''' </summary>
        Public Shared Sub MudarDadosConfigIni(novosDados As DadosConfigIni, localConfigIni As String)
            Using form As New FrmProgresso("Alterando dados do Config.ini", 1, 1, ProgressBarStyle.Marquee)
                Try
                    GravaCaminhoConfigIniService(localConfigIni)
                Catch ex As Exception
                    MsgBox(GetExceptionInfo(ex, "DadosConfigIni.MudarDadosConfigIni()"), MsgBoxStyle.Information, "Atenção")
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' Builds connection values from My.Settings instead of the ini file. Only the password is
        ''' tested for the $# marker, which matches AtualizarMySettings, the method that encrypts
        ''' only Senha. The decrypted password is written back into My.Settings.Senha, so later
        ''' calls find no marker and do not decrypt a second time. There is no exception handling
        ''' here: a failure in DescriptografaSenha reaches the caller.
        ''' </summary>
        Public Shared Function ObtemConexaoBancoMySettings() As DadosConfigIni
            If My.Settings.Senha.StartsWith("$#") Then
                My.Settings.Senha = DescriptografaSenha(My.Settings.Senha.Replace("$#", ""))
            End If
            Return New DadosConfigIni() With {
                .Servidor = My.Settings.Servidor,
                .Banco = My.Settings.Banco,
                .Usuario = My.Settings.Usuario,
                .Senha = My.Settings.Senha
            }
        End Function

        Private Shared Function ObtemTextoConfigIni(localConfigIni As String) As String()
            Try
                If File.Exists(localConfigIni) Then
                    Dim marcador As String = "[Banco de Dados]"
                    Dim dadosConfig As String = File.ReadAllText(localConfigIni, System.Text.Encoding.GetEncoding(1252))
                    Return dadosConfig.Substring(dadosConfig.IndexOf(marcador)) _
                            .Replace(marcador, "").Trim(" "c, ControlChars.Cr, ControlChars.Lf) _
                            .Replace(ControlChars.Lf, "").Replace("Servidor=", "").Replace("Banco=", "") _
                            .Replace("Usuário=", "").Replace("Senha=", "").Split(ControlChars.Cr)
                End If
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "DadosConfigIni.ObtemTextoConfigIni()"), MsgBoxStyle.Information, "Atenção")
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Overwrites the file at ArquivoConfigServiceNFSe with just the given path and no trailing
        ''' newline, so ObtemDadosConfigIni can read the whole file back as a path. Exceptions are
        ''' not caught here and reach the handler in MudarDadosConfigIni.
        ''' </summary>
        Private Shared Sub GravaCaminhoConfigIniService(localConfigIni As String)
            Dim strwrite As New StreamWriter(ArquivoConfigServiceNFSe)
            strwrite.Write(localConfigIni)
            strwrite.Flush()
            strwrite.Close()
        End Sub
    End Class

    ''' <summary>
    ''' Opens the shared connection strConn1 when numeroConexao is 1, or strConn2 when it is 2, and
    ''' returns whether that connection ended up open; any other number returns False and touches
    ''' neither connection. The config object is changed in place, because encrypted fields are
    ''' replaced by their plain text, so a second call with the same object skips decryption. Errors
    ''' are shown together with the server and database names and yield False.
    ''' </summary>
    Public Shared Function NovaConexao(config As DadosConfigIni, numeroConexao As Integer) As Boolean
        Try
            ' descriptografando
            If config.Servidor.StartsWith("$#") Then
                config.Servidor = DescriptografaSenha(config.Servidor.Replace("$#", ""))
            End If
            If config.Banco.StartsWith("$#") Then
                config.Banco = DescriptografaSenha(config.Banco.Replace("$#", ""))
            End If
            If config.Usuario.StartsWith("$#") Then
                config.Usuario = DescriptografaSenha(config.Usuario.Replace("$#", ""))
            End If
            If config.Senha.StartsWith("$#") Then
                config.Senha = DescriptografaSenha(config.Senha.Replace("$#", ""))
            End If
            'montando conexão com banco de dados
            Using form As New FrmProgresso
                ' Builds the connection string through SqlConnectionStringBuilder rather than by
                ' joining text, so a value containing ';' or quotes is escaped correctly instead
                ' of breaking the string.
                Dim objCnxStr As New SqlConnectionStringBuilder()
                ' ConnectTimeout is in seconds: Open waits up to 70 s for the server before
                ' failing, well above SqlClient's 15 s default.
                objCnxStr.ConnectTimeout = 70
                objCnxStr.DataSource = Trim(config.Servidor)
                ' Lets SqlClient make up to 2 attempts to re-establish the connection when it
                ' breaks.
                objCnxStr.ConnectRetryCount = 2
                objCnxStr.InitialCatalog = Trim(config.Banco)
                ' With PersistSecurityInfo set to True, the password stays in ConnectionString
                ' after the connection opens, so code that later reads strConn1.ConnectionString
                ' still sees the credentials.
                objCnxStr.PersistSecurityInfo = True
                objCnxStr.UserID = Trim(config.Usuario)
                objCnxStr.Password = Trim(config.Senha)

                ' Each branch closes the chosen connection first, because SqlConnection refuses a
                ' new ConnectionString while it is open; it then assigns the new string and opens.
                ' The Task is created unstarted and handed to form.ExecutarTarefa. The state check
                ' that follows relies on that call having run the task before it returns.
                If numeroConexao = 1 Then
                    Dim tarefa As New Task(
                        Sub()
                            ' fechando conexão
                            If strConn1.State = ConnectionState.Open Then strConn1.Close()
                            'instanciando
                            strConn1.ConnectionString = objCnxStr.ToString()
                            'verificando a abertura de conexão
                            strConn1.Open()
                        End Sub
                    )
                    ' The progress message shows the database name after any decryption above.
                    form.ExecutarTarefa(tarefa, $"Conectando na base {config.Banco} ")

                    ' Returns the actual connection state rather than assuming success. If the
                    ' open failed inside the task and the error stayed there, this yields False.
                    ' If the error came back out of ExecutarTarefa, the Catch below handles it.
                    Return (strConn1.State = ConnectionState.Open)

                ElseIf numeroConexao = 2 Then
                    ' Mirrors the strConn1 branch but touches only strConn2, so the two
                    ' connections can point at different servers or databases at the same time.
                    Dim tarefa As New Task(
                        Sub()
                            ' fechando conexão
                            If strConn2.State = ConnectionState.Open Then strConn2.Close()
                            'instanciando
                            strConn2.ConnectionString = objCnxStr.ToString()
                            'verificando a abertura de conexão
                            strConn2.Open()
                        End Sub
                    )
                    form.ExecutarTarefa(tarefa, $"Conectando na base {config.Banco} ")
                    Return (strConn2.State = ConnectionState.Open)
                End If
            End Using
        Catch ex As Exception
            ' The message adds the server and database but not the user or password, so
            ' credentials do not appear in the dialog.
            Dim strDados As String = $"Servidor: {config.Servidor}{vbCrLf}Banco: {config.Banco}"
            MsgBox(GetExceptionInfo(ex, "NovaConexao") & vbCrLf & strDados, MsgBoxStyle.Information, "Atenção")
            Return False
        End Try
        ' Reached only when numeroConexao is neither 1 nor 2, since neither branch runs.
        Return False
    End Function

    ''' <summary>
    ''' Stores the given values in My.Settings inside a Task run by the progress form. Only the
    ''' password is encrypted; it is saved as '$#' followed by the output of CriptografaSenha, which
    ''' ObtemConexaoBancoMySettings recognises and reverses. Pass the plain password: a value that
    ''' already starts with $# would be encrypted again and would come back still carrying the
    ''' marker.
    ''' </summary>
    Public Shared Sub AtualizarMySettings(novosDados As DadosConfigIni)
        Using form As New FrmProgresso
            Dim tarefa As New Task(
                Sub()
                    ' These assignments change My.Settings in memory; they reach disk only when
                    ' My.Settings.Save runs or the application saves its settings on exit.
                    With My.Settings
                        .Servidor = novosDados.Servidor
                        .Banco = novosDados.Banco
                        .Usuario = novosDados.Usuario
                        ' Server, database and user are stored as given, which is why
                        ' ObtemConexaoBancoMySettings decrypts only the password.
                        .Senha = $"$#{CriptografaSenha(novosDados.Senha)}"
                    End With
                End Sub
            )
            form.ExecutarTarefa(tarefa, "Atualizando MySettings")
        End Using
    End Sub

    ''' <summary>
    ''' Creates the service's tables, seed rows, columns and one index when they are missing, all
    ''' through strConn1 inside one Task run by the progress form. Each step queries
    ''' INFORMATION_SCHEMA or the sys catalog views first, so running it on an up-to-date database
    ''' changes nothing. banco must name the database that strConn1 points at, because the table
    ''' checks filter TABLE_CATALOG by it; any other name makes every table look absent, and the
    ''' CREATE statements then fail on tables that already exist.
    ''' </summary>
    Public Shared Sub CriarTabelasParaNFSe(banco As String)
        Try

            ' Everything below runs as a single Task. An exception in any step skips all the steps
            ' after it, except inside the key migration, where each statement catches its own
            ' error.
            Using form As New FrmProgresso
                Dim tarefa As New Task(
                    Sub()
                        Dim strSql As String = String.Empty
                        '================================================================================================================
                        strSql = "SELECT Count(*) AS QtdReg " &
                                 "FROM INFORMATION_SCHEMA.TABLES " &
                                 "WHERE TABLE_NAME = 'EnviosLoteRPS' AND TABLE_CATALOG = @banco"

                        ' The existence checks get a 5000-second CommandTimeout. Each CREATE is
                        ' built as a new SqlCommand with no timeout set, so it runs with the
                        ' default of 30 seconds.
                        Dim cmd As New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        ' The database name goes in as a parameter rather than as text, so quotes
                        ' in it cannot alter the query.
                        cmd.Parameters.AddWithValue("@banco", banco)
                        ' ExecuteScalar returns the single COUNT value, and CInt makes it a
                        ' number; 0 means no table of that name exists in catalog banco.
                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe
                            ' EnviosLoteRPS is created first because the RPS table created next
                            ' declares a foreign key to its NumeroLote primary key. Reversing the
                            ' order would make the RPS CREATE fail on a fresh database.
                            strSql = "CREATE TABLE EnviosLoteRPS " &
                                     "(NumeroLote numeric(18, 0) NOT NULL, " &
                                     "DataRecebimento datetime NULL, " &
                                     "Protocolo nvarchar(100) NULL, " &
                                     "CodEmpresa numeric(18, 0) NULL, " &
                                     "Status nvarchar(50) NULL, " &
                                     "MensagemErro nText, " &
                                     "LoteProducao bit NOT NULL, " &
                                     "NomeUsuario nvarchar(255), " &
                                     "CONSTRAINT PK_EnviosLoteRPS PRIMARY KEY (NumeroLote)) "

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        strSql = "SELECT Count(*) AS QtdReg " &
                                 "FROM INFORMATION_SCHEMA.TABLES " &
                                 "WHERE TABLE_NAME = 'RPS' AND TABLE_CATALOG = @banco"

                        ' Every check builds a new SqlCommand, so the @banco parameter from the
                        ' previous query does not carry over and has to be added again each time.
                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        cmd.Parameters.AddWithValue("@banco", banco)
                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe
                            ' The CREATE and the ALTER that adds the foreign key form one batch,
                            ' separated by ';', and both run in a single ExecuteNonQuery. A fresh
                            ' RPS table already has UrlNFSe, EmailEnviado, IssRetido and ValorIss,
                            ' so the column checks further down add them only to older RPS tables.
                            strSql = "CREATE TABLE RPS " &
                                     "(CodInterno numeric(18, 0) IDENTITY(1,1) NOT NULL, " &
                                     "NumeroRPS numeric(18, 0) NULL, " &
                                     "SerieRPS nvarchar(20), " &
                                     "NumeroLote numeric(18, 0) NULL, " &
                                     "NumeroNFSe numeric(18, 0) NULL, " &
                                     "CodigoVerificacao nvarchar(255) NULL, " &
                                     "DataEmissaoNFSe datetime NULL, " &
                                     "DataCompetencia nvarchar(10), " &
                                     "StatusRps varchar(1), " &
                                     "DataCancelamento datetime, " &
                                     "RPSProducao bit NOT NULL, " &
                                     "CodEmpresa numeric(18,0) NOT NULL, " &
                                     "UrlNFSe nvarchar(255) NULL, " &
                                     "EmailEnviado bit NULL, " &
                                     "IssRetido bit, " &
                                     "ValorIss money, " &
                                     "CONSTRAINT PK_RPS PRIMARY KEY (CodInterno)); " &
                                     "ALTER TABLE RPS WITH CHECK ADD CONSTRAINT Ref_NumeroLote_RPS FOREIGN KEY(NumeroLote) REFERENCES EnviosLoteRPS (NumeroLote); "

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        strSql = "SELECT Count(*) AS QtdReg " &
                                 "FROM INFORMATION_SCHEMA.TABLES " &
                                 "WHERE TABLE_NAME = 'ParametrosNFSe' AND TABLE_CATALOG = @banco"

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        cmd.Parameters.AddWithValue("@banco", banco)
                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe
                            ' ParametrosNFSe holds one row per company, keyed on CodEmpresa. It
                            ' must exist before CodigosTributacaoNFSe, whose CodEmpresa references
                            ' it, and before the seed query below that joins to it.
                            strSql = "CREATE TABLE ParametrosNFSe(CodEmpresa numeric(18, 0) NOT NULL, Prestadora nvarchar(100) NOT NULL, URLWebService nvarchar(255) NOT NULL, Producao bit NOT NULL, " &
                                     "ArquivoCertificado nvarchar(255) NULL, SenhaCertificado nvarchar(255) NULL, Proxy nvarchar(255) NULL, UsuarioProxy nvarchar(255) NULL, Dominio nvarchar(100) NULL, " &
                                     "SenhaProxy nvarchar(255) NULL, Porta nvarchar(20) NULL, NaturezaOperacao nvarchar(20) NULL, RegimeTributacao nvarchar(20) NULL, IncentivoCultural bit NULL, TipoRPS nvarchar(20) NULL, " &
                                     "CodItemListaServico nvarchar(5) NULL, CodTribMunicipio nvarchar(15) NULL, SerieRPS nvarchar(10), MaxQtdRPSLote numeric(18,0) NOT NULL," &
                                     " CONSTRAINT PK_ParametrosNFSe PRIMARY KEY (CodEmpresa)) "

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se Log do Processo de Numeração do RPS existe
                        strSql = "SELECT Count(*) AS QtdReg " &
                                 "FROM INFORMATION_SCHEMA.TABLES " &
                                 "WHERE TABLE_NAME = 'LogRPS' AND TABLE_CATALOG = @banco"

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        cmd.Parameters.AddWithValue("@banco", banco)
                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe
                            ' LogRPS has every column NOT NULL and no foreign keys, so its rows
                            ' are not tied to matching rows in RPS or EnviosLoteRPS.
                            strSql = "CREATE TABLE LogRPS" &
                                     "(CodInterno numeric(18, 0) IDENTITY(1,1) NOT NULL, " &
                                     "CodEmpresa numeric(18,0) NOT NULL, " &
                                     "NumeroRPSInicial numeric(18, 0) NOT NULL, " &
                                     "NumeroRPSFinal numeric(18, 0) NOT NULL, " &
                                     "NumeroLote numeric(18, 0) NOT NULL, " &
                                     "CodEnvioLoteRPS numeric(18,0) NOT NULL, " &
                                     "Evento VARCHAR(20) NOT NULL, " &
                                     "Usuario VARCHAR(100) NOT NULL, " &
                                     "DataHora DATETIME NOT NULL, " &
                                     "CONSTRAINT PK_LogRPS PRIMARY KEY(CodInterno));"

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se tabela de Registros do SIAPPA existe
                        strSql = "SELECT Count(*) AS QtdReg " &
                                 "FROM INFORMATION_SCHEMA.TABLES " &
                                 "WHERE TABLE_NAME = 'RegistrosBlocoSIAPPA' AND TABLE_CATALOG = @banco"

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        cmd.Parameters.AddWithValue("@banco", banco)
                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe
                            ' Unlike the other tables, RegistrosBlocoSIAPPA gets no primary key,
                            ' and every column except CodEmpresa accepts NULL.
                            strSql = "CREATE TABLE RegistrosBlocoSIAPPA" &
                                     "(CodEmpresa numeric(18, 0) NOT NULL, " &
                                     "Bloco nvarchar(255), " &
                                     "SequenciaRegistro nvarchar(255), " &
                                     "CodigoValidacao nvarchar(255), " &
                                     "NumeroNfse nvarchar(255), " &
                                     "CodigoEspecie nvarchar(255), " &
                                     "AtividadeNfse nvarchar(255), " &
                                     "MesApuracao nvarchar(10), " &
                                     "AnoApuracao nvarchar(10), " &
                                     "StatusSeq bit)"

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        strSql = " SELECT Count(*) FROM DadosEntidades WHERE CodEntidade = 185 "
                        ' Seeds entity 185 with a DadosEntidades row whose Codigo starts at '0'.
                        ' The check looks only at DadosEntidades, so both inserts run whenever
                        ' that table has no row for 185, whatever Entidades holds. Neither table
                        ' is created by this method, so both must already exist, or the Task stops
                        ' here.
                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        If CInt(cmd.ExecuteScalar) = 0 Then
                            strSql = "INSERT INTO Entidades(CodEntidade,Descreve) VALUES (185,'Número do LoteRPS'); " &
                                     "INSERT INTO DadosEntidades(CodEntidade,Codigo, Descreve) VALUES (185,'0','Último Número de LoteRPS'); "

                            ' Both INSERTs form one batch and run in order, the Entidades row
                            ' first and then its DadosEntidades row.
                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se campo UrlNFSe existe na tabela RPS
                        strSql = " SELECT COUNT(*) AS QtdReg FROM " &
                                 "SYS.Columns AS C INNER JOIN SYS.Tables AS T ON C.Object_id = T.Object_id WHERE C.Name='UrlNFSe' AND T.Name='RPS' "

                        ' From here on, column checks join sys.columns to sys.tables by name with
                        ' no schema filter, so a table named RPS in any schema of the current
                        ' database counts. On an older RPS table this adds UrlNFSe as
                        ' VARCHAR(255), while a fresh table created above has it as nvarchar(255).
                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        If CInt(cmd.ExecuteScalar) = 0 Then
                            strSql = " ALTER TABLE RPS ADD UrlNFSe VARCHAR(255) "

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se campo EmailEnviado existe na tabela RPS
                        strSql = " SELECT COUNT(*) AS QtdReg FROM " &
                                 "SYS.Columns AS C INNER JOIN SYS.Tables AS T ON C.Object_id = T.Object_id WHERE C.Name='EmailEnviado' AND T.Name='RPS' "

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        If CInt(cmd.ExecuteScalar) = 0 Then
                            strSql = " ALTER TABLE RPS ADD EmailEnviado bit "

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se campo IssRetido existe na tabela RPS
                        strSql = " SELECT COUNT(*) AS QtdReg FROM " &
                                 "SYS.Columns AS C INNER JOIN SYS.Tables AS T ON C.Object_id = T.Object_id WHERE C.Name='IssRetido' AND T.Name='RPS' "

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        If CInt(cmd.ExecuteScalar) = 0 Then
                            strSql = " ALTER TABLE RPS ADD IssRetido bit "

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se campo ValorIss existe na tabela RPS
                        strSql = " SELECT COUNT(*) AS QtdReg FROM " &
                                 "SYS.Columns AS C INNER JOIN SYS.Tables AS T ON C.Object_id = T.Object_id WHERE C.Name='ValorIss' AND T.Name='RPS' "

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        If CInt(cmd.ExecuteScalar) = 0 Then
                            ' money matches the type that the RPS CREATE TABLE above gives this
                            ' column.
                            strSql = " ALTER TABLE RPS ADD ValorIss money "

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se campo CodEnvioLoteRPS Existe na tabela EnviosLoteRPS
                        strSql = " SELECT COUNT(*) AS QtdReg FROM " &
                                 "SYS.Columns AS C INNER JOIN SYS.Tables AS T ON C.Object_id = T.Object_id WHERE C.Name='CodEnvioLoteRPS' AND T.Name='EnviosLoteRPS' "

                        ' This one column check guards the whole key migration below. Once
                        ' EnviosLoteRPS has CodEnvioLoteRPS, none of the steps run again,
                        ' including any that failed in an earlier run.
                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        If CInt(cmd.ExecuteScalar) = 0 Then
                            ' Each step has its own Try whose Catch shows the error, so a failing
                            ' step is reported and the next one still runs. The steps must keep
                            ' this order because each relies on the ones before it.
                            Try
                                ' Adding the column and filling it are separate commands because
                                ' SQL Server compiles a whole batch before running it, and an
                                ' UPDATE naming a column added in the same batch would not
                                ' compile. Copying NumeroLote keeps every existing lot under the
                                ' same number in the new key.
                                cmd = New SqlCommand("ALTER TABLE EnviosLoteRPS ADD CodEnvioLoteRPS NUMERIC(18,0)", strConn1)
                                cmd.ExecuteNonQuery()
                                cmd = New SqlCommand("UPDATE EnviosLoteRPS SET CodEnvioLoteRPS = NumeroLote", strConn1)
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(GetExceptionInfo(ex, "CriarTabelasParaNFSe"), MsgBoxStyle.Critical, "Erro")
                            End Try

                            Try
                                ' RPS gets the same column, filled from its own NumeroLote, so
                                ' each RPS row still points at its lot once the new foreign key
                                ' replaces the old one.
                                cmd = New SqlCommand("ALTER TABLE RPS ADD CodEnvioLoteRPS NUMERIC(18,0)", strConn1)
                                cmd.ExecuteNonQuery()
                                cmd = New SqlCommand("UPDATE RPS SET CodEnvioLoteRPS = NumeroLote", strConn1)
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(GetExceptionInfo(ex, "CriarTabelasParaNFSe"), MsgBoxStyle.Critical, "Erro")
                            End Try

                            Try
                                ' Makes the RPS column mandatory. This works only when the copy
                                ' left no NULLs. RPS.NumeroLote accepts NULL, so an RPS row
                                ' without a lot keeps a NULL here; this step then shows its error
                                ' while the later steps still run.
                                cmd = New SqlCommand("ALTER TABLE RPS ALTER COLUMN CodEnvioLoteRPS NUMERIC(18,0) NOT NULL", strConn1)
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(GetExceptionInfo(ex, "CriarTabelasParaNFSe"), MsgBoxStyle.Critical, "Erro")
                            End Try

                            Try
                                ' The column must be NOT NULL before it can become the primary
                                ' key. Its source, NumeroLote, was the primary key and therefore
                                ' never NULL, so existing lot rows meet this requirement.
                                cmd = New SqlCommand("ALTER TABLE EnviosLoteRPS ALTER COLUMN CodEnvioLoteRPS NUMERIC(18,0) NOT NULL", strConn1)
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(GetExceptionInfo(ex, "CriarTabelasParaNFSe"), MsgBoxStyle.Critical, "Erro")
                            End Try

                            Try
                                ' The old foreign key from RPS must go before the primary key it
                                ' references, because SQL Server will not drop a key that a
                                ' foreign key still depends on.
                                cmd = New SqlCommand("ALTER TABLE RPS DROP CONSTRAINT Ref_NumeroLote_RPS", strConn1)
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(GetExceptionInfo(ex, "CriarTabelasParaNFSe"), MsgBoxStyle.Critical, "Erro")
                            End Try

                            Try
                                ' Dropping the key and adding it back under the same name,
                                ' PK_EnviosLoteRPS, moves the primary key from NumeroLote to
                                ' CodEnvioLoteRPS. After the copy both columns hold the same
                                ' values, so the existing rows are already unique under the new
                                ' key.
                                cmd = New SqlCommand("ALTER TABLE EnviosLoteRPS DROP CONSTRAINT PK_EnviosLoteRPS", strConn1)
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(GetExceptionInfo(ex, "CriarTabelasParaNFSe"), MsgBoxStyle.Critical, "Erro")
                            End Try

                            Try
                                cmd = New SqlCommand("ALTER TABLE EnviosLoteRPS ADD CONSTRAINT PK_EnviosLoteRPS PRIMARY KEY (CodEnvioLoteRPS)", strConn1)
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(GetExceptionInfo(ex, "CriarTabelasParaNFSe"), MsgBoxStyle.Critical, "Erro")
                            End Try

                            Try
                                ' WITH CHECK validates existing RPS rows against the new key, so
                                ' every non-NULL RPS.CodEnvioLoteRPS must match a lot in
                                ' EnviosLoteRPS for this final step to succeed.
                                cmd = New SqlCommand("ALTER TABLE RPS WITH CHECK ADD CONSTRAINT Ref_CodEnvioLoteRPS_RPS FOREIGN KEY(CodEnvioLoteRPS) REFERENCES EnviosLoteRPS (CodEnvioLoteRPS)", strConn1)
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(GetExceptionInfo(ex, "CriarTabelasParaNFSe"), MsgBoxStyle.Critical, "Erro")
                            End Try

                        End If
                        '================================================================================================================

                        ' verificando a existência de campos em tabelas por versões das prefeituras
                        '================================================================================================================
                        ' verificar se a tabela de Códigos de Tributação da NFSe existe
                        strSql = "SELECT Count(*) AS QtdReg 
                      FROM INFORMATION_SCHEMA.TABLES
                      WHERE TABLE_NAME = 'CodigosTributacaoNFSe'
                      AND TABLE_CATALOG = @banco"

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        cmd.Parameters.AddWithValue("@banco", banco)

                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe a tabela
                            ' Creates the table with its foreign key from CodEmpresa to
                            ' ParametrosNFSe. Right after creation it is filled from older data
                            ' kept in DadosEntidades under entity 192, so that copy happens only
                            ' in the run that creates the table.
                            strSql = "CREATE TABLE CodigosTributacaoNFSe
		                    (
			                 CodInterno numeric(18, 0) Identity(1,1) NOT NULL Primary Key,
			                 ItemListaServico nvarchar(10) Null,
			                 Cnae nvarchar(20) Null,
			                 CodigoTributacaoMunicipio nvarchar(30) Null,
                             Nbs nvarchar(20) Null,
			                 CodEmpresa numeric(18, 0) NOT NULL FOREIGN KEY REFERENCES ParametrosNFSe(CodEmpresa)
		                    )"

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()

                            Dim listaTributacao = New List(Of CodigosTributacaoNFSe)
                            ' Reads the older entries in CodInterno order. The inner join keeps
                            ' only rows whose Unidade matches a company in ParametrosNFSe, which
                            ' the new table's foreign key requires.
                            cmd = New SqlCommand("SELECT D.Codigo, D.Descreve, D.Unidade FROM DadosEntidades as D
                                            INNER JOIN ParametrosNFSe AS P ON D.Unidade = P.CodEmpresa
                                          WHERE D.CodEntidade=192 order BY D.CodInterno ASC", strConn1)

                            cmd.ExecuteNonQuery()

                            Dim reader As SqlDataReader
                            reader = cmd.ExecuteReader()
                            If reader.HasRows Then
                                While reader.Read
                                    Dim codigoTributacaoNFSe As New CodigosTributacaoNFSe()
                                    codigoTributacaoNFSe.ItemListaServico = reader("Codigo").ToString.Trim
                                    Dim codigoTributacao As String = reader("Descreve").ToString.Trim
                                    ' Descreve is split on '-' into a municipal tax code and an
                                    ' NBS code. With two parts, ' 0101 - 123 ' gives code '0101'
                                    ' and NBS '123'. With three parts, 'A-B-C' gives code 'A-B'
                                    ' and NBS 'C', so the first hyphen stays inside the code. Any
                                    ' other count, including text with no hyphen, keeps the whole
                                    ' trimmed Descreve as the code and leaves NBS empty. Cnae is
                                    ' always left empty here.
                                    Dim listaDescreve As String() = codigoTributacao.Split("-"c)
                                    Dim strCTM = String.Empty
                                    Dim strNBS = String.Empty
                                    Dim strCnae As String = String.Empty
                                    If listaDescreve.Length = 2 Then
                                        strCTM = listaDescreve(0).ToString.Trim
                                        strNBS = listaDescreve(1).ToString.Trim
                                        strCnae = String.Empty
                                    ElseIf listaDescreve.Length = 3 Then
                                        strCTM = listaDescreve(0).ToString.Trim & "-" & listaDescreve(1).ToString.Trim
                                        strNBS = listaDescreve(2).ToString.Trim
                                        strCnae = String.Empty
                                    Else
                                        strCTM = reader("Descreve").ToString.Trim
                                        strCnae = String.Empty
                                        strNBS = String.Empty
                                    End If
                                    codigoTributacaoNFSe.CodigoTributacaoMunicipio = strCTM
                                    codigoTributacaoNFSe.Cnae = strCnae
                                    codigoTributacaoNFSe.Nbs = strNBS
                                    ' Unidade becomes the company code; NZ gives 0 when it is
                                    ' NULL.
                                    codigoTributacaoNFSe.CodEmpresa = NZ(reader("Unidade"), 0)
                                    listaTributacao.Add(codigoTributacaoNFSe)
                                End While
                            End If
                            ' The reader is closed before anything else runs on strConn1, because
                            ' a SqlConnection without MARS allows only one open reader, and the
                            ' checks that follow use the same connection.
                            reader.Close()
                            ' The collected rows are handed over in one list, which is empty when
                            ' entity 192 had no matching entries.
                            CodigosTributacaoNFSe.GravarCodigosTributacao(listaTributacao)
                        End If

                        ' verificar se tabela ModeloEmailNFSe existe
                        strSql = "SELECT Count(*) AS QtdReg 
                                FROM INFORMATION_SCHEMA.TABLES
                                WHERE TABLE_NAME = 'ModeloEmailNFSe'
                                  AND TABLE_CATALOG = @banco"

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        cmd.Parameters.AddWithValue("@banco", banco)
                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe
                            ' ModeloEmailNFSe and HistoricoEmailNFSe key their rows on an identity
                            ' column and store CodEmpresa as int, not numeric as the earlier
                            ' tables do, with no foreign key to ParametrosNFSe.
                            strSql = "CREATE TABLE ModeloEmailNFSe(
                                      CodInterno numeric(18, 0) Identity(1,1) NOT NULL Primary Key,
                                      CodEmpresa int not null, 
                                      CodModelo int not null, 
                                      Nome nvarchar(65),
                                      Processo int, 
                                      Padrao bit, 
                                      Assunto nvarchar(125),
                                      MensagemEmail nvarchar(max),
                                      IncluirAssinatura bit,
                                      Ativo bit,
                                      UsuarioCriacao nvarchar(65),
                                      UsuarioAlteracao nvarchar(65),
                                      DataHoraCriacao DateTime,
                                      DataHoraAlteracao DateTime);"

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se index NFSRps existe na tabela NotasFiscaisSaída
                        strSql = "SELECT COUNT(*) AS QtdReg 
                        FROM SYS.INDEXES
                        WHERE NAME = 'NFSRps'
                          AND OBJECT_ID = OBJECT_ID('NotasFiscaisSaída')"

                        ' OBJECT_ID resolves 'NotasFiscaisSaída' in the default schema. That table
                        ' is not created here; if it is absent, the lookup gives NULL, the count
                        ' is 0, and the CREATE INDEX below fails.
                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        If cmd.ExecuteScalar = 0 Then
                            ' A nonclustered index on company, note number and series. The WITH
                            ' options spell out SQL Server's defaults, and ON [PRIMARY] places the
                            ' index in the primary filegroup.
                            strSql = "CREATE NONCLUSTERED INDEX NFSRps ON NotasFiscaisSaída (Empresa ASC,
	                                                                              NúmeroNota ASC,
	                                                                              Série ASC) 
                           WITH (PAD_INDEX = OFF, 
                                 STATISTICS_NORECOMPUTE = OFF, 
                                 SORT_IN_TEMPDB = OFF, 
                                 DROP_EXISTING = OFF, 
                                 ONLINE = OFF, 
                                 ALLOW_ROW_LOCKS = ON, 
                                 ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]"

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        ' verificar se tabela HistoricoEmailNFSe existe
                        strSql = "SELECT Count(*) AS QtdReg  
                                FROM INFORMATION_SCHEMA.TABLES 
                                WHERE TABLE_NAME = 'HistoricoEmailNFSe' 
                                  AND TABLE_CATALOG = @banco"

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        cmd.Parameters.AddWithValue("@banco", banco)
                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe
                            ' The table starts with its base columns only. CriarColunasDB later
                            ' adds the WhatsApp and grouped-number columns and converts SerieRPS
                            ' if its type differs, so any change here should be checked against
                            ' those steps.
                            strSql = "CREATE TABLE HistoricoEmailNFSe(CodInterno numeric(18, 0) Identity(1,1) NOT NULL Primary Key,  
                                CodEmpresa int not null, 
                                CodCliente int, 
                                CodInternoModelo int, 
                                Processo int,      
                                Acao int,      
                                TipoMensagem int, 
                                DataHoraProcesso DateTime,  
                                AssuntoEmail nvarchar(500),
                                Email nvarchar(500), 
                                CC nvarchar(500), 
                                CCO nvarchar(500), 
                                NumeroLote numeric(18, 0), 
                                NumeroRPS numeric(18, 0), 
                                SerieRPS nvarchar(40),
                                NumeroNFSe numeric(18, 0), 
                                NumeroReciboLocacao numeric(18, 0), 
                                XMLEnviado bit, 
                                NFSeEnviada bit, 
                                BoletoEnviado bit, 
                                ReciboLocacaoEnviado bit, 
                                ProcessoFinalizado bit,   
                                UsuarioProcesso nvarchar(255),
                                Mensagem nvarchar(max),
                                NumeroDuplicata numeric(18, 0));"

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se AIDFGoverna existe
                        strSql = "SELECT Count(1) AS QtdReg  
                                FROM INFORMATION_SCHEMA.TABLES 
                                WHERE TABLE_NAME = 'AIDFGoverna' 
                                  AND TABLE_CATALOG = @banco"

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        cmd.Parameters.AddWithValue("@banco", banco)
                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe
                            ' Utilizado is the only NOT NULL column besides the identity key, so
                            ' every insert must supply it.
                            strSql = "CREATE TABLE AIDFGoverna(
                           CodAIDFGoverna numeric(18, 0) Identity(1,1) NOT NULL Primary Key,
                           CodEmpresa int,
                           NumeroRpsPref numeric(18, 0),
                           CodigoVerificacaoPref nvarchar(20),
                           NumeroSequencialPref int,
                           Utilizado bit NOT NULL
                           );"

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        '================================================================================================================
                        ' verificar se ParametrosGeraisNfse existe
                        strSql = "SELECT Count(1) AS QtdReg  
                                FROM INFORMATION_SCHEMA.TABLES 
                                WHERE TABLE_NAME = 'ParametrosGeraisNfse' 
                                  AND TABLE_CATALOG = @banco"

                        cmd = New SqlCommand(strSql, strConn1)
                        cmd.CommandTimeout = 5000
                        cmd.Parameters.AddWithValue("@banco", banco)
                        If CInt(cmd.ExecuteScalar) = 0 Then  ' não existe
                            ' A single-column table with no key; nothing limits it to one row.
                            strSql = "CREATE TABLE ParametrosGeraisNfse (
                                VersaoMinimaSistema INT
                           );"

                            cmd = New SqlCommand(strSql, strConn1)
                            cmd.ExecuteNonQuery()
                        End If

                        cmd.Dispose()
                    End Sub
                )

                ' The outer Catch shows any exception that comes out of ExecutarTarefa or out of
                ' building the form; nothing is rethrown to the caller.
                form.ExecutarTarefa(tarefa, "Criando tabelas do Service NFS-e")
            End Using

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "CriarTabelasParaNFSe"), MsgBoxStyle.Critical, "Erro")
        End Try

    End Sub

    ''' <summary>
    ''' Lista de Strings de comandoSql
    ''' </summary>
    ''' <remarks>todas as colunas novas devem ser criadas aqui.</remarks>
    Public Shared Sub CriarColunasDB()
        ' Builds the full list of statements first and then runs them in list order on strConn1.
        ' Some entries are literal SQL carrying their own IF guard, so they can run on every call.
        ' Others are queued only after a query from this code finds a column missing. Every such
        ' query runs while the list is being built, before any statement executes, so each one
        ' sees the schema as it was when the method started.
        Try
            Using form As New FrmProgresso
                Dim tarefa As New Task(Sub()
                                           ' The syscolumns guards find the table through
                                           ' object_id, so 'ParametrosNfse' and 'ParametrosNFSe'
                                           ' name the same table under a case-insensitive
                                           ' collation, and an entry listed twice just finds its
                                           ' column present the second time. The length-based
                                           ' entries widen a column only while it still has the
                                           ' old length; once widened, the IF is false and nothing
                                           ' runs.
                                           Dim listaColunasNovas As New List(Of String) From {
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFse') and name = 'Chave') BEGIN ALTER TABLE ParametrosNFSe add Chave nvarchar(20) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'MensagemAutenticidade') BEGIN ALTER TABLE ParametrosNFSe add MensagemAutenticidade nvarchar(255) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'ExibeVencimentoNota') BEGIN ALTER TABLE ParametrosNFSe add ExibeVencimentoNota bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'SeparaServicosRps') BEGIN ALTER TABLE ParametrosNFSe add SeparaServicosRps bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'AliquotaISSZerada') BEGIN ALTER TABLE ParametrosNFSe add AliquotaISSZerada bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'DadosGeraisTomador') BEGIN ALTER TABLE ParametrosNFSe add DadosGeraisTomador bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'DadosGeraisLocalPrestacao') BEGIN ALTER TABLE ParametrosNFSe add DadosGeraisLocalPrestacao bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'ArquivoRetorno') BEGIN ALTER TABLE RPS add ArquivoRetorno nvarchar(255) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'URLAutenticidade') BEGIN ALTER TABLE ParametrosNFSe add URLAutenticidade nvarchar(255) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'Usuario') BEGIN ALTER TABLE ParametrosNFSe add Usuario nvarchar(255) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'Senha') BEGIN ALTER TABLE ParametrosNFSe add Senha nvarchar(255) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'ConciliaLote') BEGIN ALTER TABLE ParametrosNFSe add ConciliaLote bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'UsaCertificado') BEGIN ALTER TABLE ParametrosNFSe add UsaCertificado bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'XmlNfse') BEGIN ALTER TABLE RPS Add XmlNfse Text NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'XmlNfsePref') BEGIN ALTER TABLE RPS Add XmlNfsePref Text NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'XmlNfsePrefZip') BEGIN ALTER TABLE RPS Add XmlNfsePrefZip VARBINARY(MAX) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'DiscriminacaoXml') BEGIN ALTER TABLE RPS Add DiscriminacaoXml Text NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'EmailRps') BEGIN ALTER TABLE ParametrosNFSe add EmailRps bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') AND name = 'NfseSubstituta') BEGIN ALTER TABLE RPS add NFSeSubstituta numeric(18, 0) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') AND name = 'NfseSubstituida') BEGIN ALTER TABLE RPS add NFSeSubstituida numeric(18, 0) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'PastaXMLs') BEGIN ALTER TABLE ParametrosNFSe add PastaXMLs nvarchar(255) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'UsaServidorEmail') BEGIN ALTER TABLE ParametrosNFSe add UsaServidorEmail bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'AssinarXmlConsulta') BEGIN ALTER TABLE ParametrosNFSe add AssinarXmlConsulta bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'AssinarXmlCancelamento') BEGIN ALTER TABLE ParametrosNFSe add AssinarXmlCancelamento bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'QtdeConsultas') BEGIN ALTER TABLE ParametrosNFSe add QtdeConsultas numeric(18,0) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'TransparenciaDetalhada') BEGIN ALTER TABLE ParametrosNFSe add TransparenciaDetalhada bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'UsaCodCompletoLc116') BEGIN ALTER TABLE ParametrosNFSe add UsaCodCompletoLc116 bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'ExportaServicoPrestadoIssNet') BEGIN ALTER TABLE ParametrosNFSe add ExportaServicoPrestadoIssNet bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'VersaoLayout') BEGIN ALTER TABLE ParametrosNFSe add VersaoLayout nvarchar(10) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'LayoutReciboLocacao') BEGIN ALTER TABLE ParametrosNFSe add LayoutReciboLocacao int NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'CodigoTributacaoMunicipio') BEGIN ALTER TABLE RPS add CodigoTributacaoMunicipio nvarchar(20) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'ImagemPublicidadeBoleto') BEGIN ALTER TABLE ParametrosNFSe add ImagemPublicidadeBoleto VARBINARY(max) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'CodigoTributacaoMunicipio') BEGIN ALTER TABLE RPS add CodigoTributacaoMunicipio nvarchar(20) NULL END;",
                                               "IF (SELECT character_maximum_length FROM information_schema.columns WHERE column_name='Senha' AND table_name = 'ParametrosNfse') = 40 BEGIN ALTER TABLE ParametrosNFSe ALTER COLUMN Senha nvarchar(255) NULL END;",
                                               "IF (SELECT character_maximum_length FROM information_schema.columns WHERE column_name='CodItemListaServico' AND table_name = 'ParametrosNfse') = 4 BEGIN ALTER TABLE ParametrosNFSe ALTER COLUMN CodItemListaServico nvarchar(5) NULL END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'LogoEmpresa') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD LogoEmpresa varbinary(max) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'LogoPrefeitura') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD LogoPrefeitura varbinary(max) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'RelatorioDevExpressArray') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD RelatorioDevExpressArray varbinary(max) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'ExibirValoresDiscriminacaoServicos') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD ExibirValoresDiscriminacaoServicos bit END;",
                                               "IF (SELECT COUNT(CodEmpresa) FROM ParametrosNFSe WHERE Prestadora LIKE 'ATENDE.NET') > 0 BEGIN UPDATE ParametrosNFSe SET Prestadora = 'ATENDE NET' WHERE Prestadora LIKE 'ATENDE.NET' END;",
                                               "IF (SELECT CHARACTER_MAXIMUM_LENGTH FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'URLAutenticidade') = 255 BEGIN ALTER TABLE ParametrosNFSe ALTER COLUMN URLAutenticidade VARCHAR (500) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'SomenteEnviarEmailComBoleto') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD SomenteEnviarEmailComBoleto bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'EnviarSomenteLinkNfse') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD EnviarSomenteLinkNfse bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'PermiteBaseIssZerada') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD PermiteBaseIssZerada bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'CertificadoBase64') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD CertificadoBase64 nvarchar(max) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'SenhaCertificado') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD SenhaCertificado nvarchar(255) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'DiretorioNotasPdf') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD DiretorioNotasPdf nvarchar(500) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'MensagemEmail') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD MensagemEmail nvarchar(4000) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'AssuntoEmail') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD AssuntoEmail nvarchar(255) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'DescricaoCertificadoSalvador') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD DescricaoCertificadoSalvador nvarchar(500) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'ExibirNfseNavegador') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD ExibirNfseNavegador bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'RelatorioDevExpress') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD RelatorioDevExpress nvarchar(255) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'NaoEnviarServicosZeradosXml') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD NaoEnviarServicosZeradosXml bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'NaoExibirMensagemEspelhoNfse') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD NaoExibirMensagemEspelhoNfse bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UtilizaRegimePadraoAtendenet') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD UtilizaRegimePadraoAtendenet bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UtilizarDevExpress') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD UtilizarDevExpress bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'NaoEnviarCopiaEmail') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD NaoEnviarCopiaEmail bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'NaoEnviarEmailEmissaoNota') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD NaoEnviarEmailEmissaoNota bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'QuebrarLinhasDiscriminacaoServicos') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD QuebrarLinhasDiscriminacaoServicos bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'FiltrarPorRpsEmail') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD FiltrarPorRpsEmail bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'ZerarBaseIss') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD ZerarBaseIss bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'ReceitaBrutaPrefeitura') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD ReceitaBrutaPrefeitura decimal END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'AnexoPrefeitura') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD AnexoPrefeitura nvarchar(100) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'DataInicioAtividadesPrefeitura') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD DataInicioAtividadesPrefeitura datetime END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UtilizaCertificadoDataValidade') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD UtilizaCertificadoDataValidade bit END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'MensagemEmailRecibo') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD MensagemEmailRecibo nvarchar(4000) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'AssuntoEmailRecibo') = 0 BEGIN ALTER TABLE ParametrosNFSe ADD AssuntoEmailRecibo nvarchar(255) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='RPS' AND COLUMN_NAME LIKE 'BlocoSIAPPA') = 0 BEGIN ALTER TABLE RPS ADD BlocoSIAPPA nvarchar(255) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='RPS' AND COLUMN_NAME LIKE 'SequenciaRegistroSIAPPA') = 0 BEGIN ALTER TABLE RPS ADD SequenciaRegistroSIAPPA nvarchar(255) END;",
                                               "IF (SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='RPS' AND COLUMN_NAME LIKE 'CodigoValidacaoSIAPPA') = 0 BEGIN ALTER TABLE RPS ADD CodigoValidacaoSIAPPA nvarchar(255) END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'TipoIssNFSe') BEGIN ALTER TABLE RPS Add TipoIssNFSe nvarchar(20) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'RegimeEspecial') BEGIN ALTER TABLE RPS Add RegimeEspecial nvarchar(20) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'OptanteSimples') BEGIN ALTER TABLE RPS add OptanteSimples bit NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'ItemListaServico') BEGIN ALTER TABLE RPS Add ItemListaServico nvarchar(10) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'CnaeServico') BEGIN ALTER TABLE RPS Add CnaeServico nvarchar(20) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'IbgeLocalPrestacao') BEGIN ALTER TABLE RPS Add IbgeLocalPrestacao nvarchar(7) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'EIssNfeChaveAutenticacao') BEGIN ALTER TABLE ParametrosNFSe Add EIssNfeChaveAutenticacao nvarchar(120) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'DescricaoReciboLocacao') BEGIN ALTER TABLE ParametrosNFSe Add DescricaoReciboLocacao nvarchar(120) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'ModeloDocumentoExportaIssNet') BEGIN ALTER TABLE ParametrosNFSe Add ModeloDocumentoExportaIssNet nvarchar(5) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = 'D2tiTokenEmissaoNFSe') BEGIN ALTER TABLE ParametrosNFSe Add D2tiTokenEmissaoNFSe nvarchar(120) NULL END;",
                                               "IF NOT EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('RPS') and name = 'NumeroRpsPref') BEGIN ALTER TABLE RPS Add NumeroRpsPref numeric(18, 0) END;"
                                           }

                                           ' Each block like this one asks INFORMATION_SCHEMA
                                           ' through retornarResultadoSELECT and compares the
                                           ' coluna count in the first row with "0"; only then are
                                           ' the ALTER and its follow-up UPDATEs queued. The
                                           ' UPDATE is a separate entry run after the ALTER,
                                           ' because a batch cannot reference a column that it
                                           ' adds. Because the pair is queued only in the run that
                                           ' adds the column, defaults are set once and later
                                           ' changes to the value are not overwritten.
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UtilizarRotinaEmailService'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD UtilizarRotinaEmailService bit;")
                                               ' Sets the flag to 1 for companies whose Unidade is
                                               ' in the listed set; this block queues no default,
                                               ' so every other company keeps NULL.
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET UtilizarRotinaEmailService = 1 WHERE CodEmpresa IN (SELECT CodEmpresa FROM Empresas WHERE Unidade IN (849, 892, 894, 822, 671, 8, 926, 638));")
                                           End If

                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UtilizaQuantidadeServicosAdicionaisCliente'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD UtilizaQuantidadeServicosAdicionaisCliente bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET UtilizaQuantidadeServicosAdicionaisCliente = 1 WHERE CodEmpresa IN (SELECT CodEmpresa FROM Empresas WHERE Unidade IN (369, 830, 826));")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'ConsideraEnvioBoletoCadClientes'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD ConsideraEnvioBoletoCadClientes bit;")
                                               ' The WHERE filter touches only NULL values, which
                                               ' right after the ALTER means every row, so all
                                               ' existing companies start at 0.
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET ConsideraEnvioBoletoCadClientes = 0 WHERE ConsideraEnvioBoletoCadClientes is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UsaNumeroReciboService'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD UsaNumeroReciboService bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET UsaNumeroReciboService = 0 WHERE UsaNumeroReciboService is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'ImprimirNumeroRpsRecibo'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD ImprimirNumeroRpsRecibo bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET ImprimirNumeroRpsRecibo = 0 WHERE ImprimirNumeroRpsRecibo is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'AcaoEnvioEmailEnderecoInvalido'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD AcaoEnvioEmailEnderecoInvalido Int;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET AcaoEnvioEmailEnderecoInvalido = 2 WHERE AcaoEnvioEmailEnderecoInvalido is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'SomenteEnviarLoteQuandoNaoHouverPendencias'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD SomenteEnviarLoteQuandoNaoHouverPendencias Int;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET SomenteEnviarLoteQuandoNaoHouverPendencias = 0 WHERE SomenteEnviarLoteQuandoNaoHouverPendencias is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'VoltarNumeracaoLoteNaExclusao'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD VoltarNumeracaoLoteNaExclusao Int;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET VoltarNumeracaoLoteNaExclusao = 0 WHERE VoltarNumeracaoLoteNaExclusao is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'InformaAliquotaISSEmValorPercentual'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD InformaAliquotaISSEmValorPercentual bit;")
                                               ' The first UPDATE has no NULL filter and the second
                                               ' touches only NULLs, so listed companies end at 1
                                               ' and all others at 0, whichever of the two runs
                                               ' first.
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET InformaAliquotaISSEmValorPercentual = 1 WHERE CodEmpresa IN (SELECT CodEmpresa FROM Empresas WHERE Unidade IN (845));")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET InformaAliquotaISSEmValorPercentual = 0 WHERE InformaAliquotaISSEmValorPercentual is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'NaoEnviarBoletoQuandoAgrupamentoFaturas'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD NaoEnviarBoletoQuandoAgrupamentoFaturas bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET NaoEnviarBoletoQuandoAgrupamentoFaturas = 0 WHERE NaoEnviarBoletoQuandoAgrupamentoFaturas is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'DetalhaServicosAdicionais'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD DetalhaServicosAdicionais BIT;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET DetalhaServicosAdicionais = 0 WHERE DetalhaServicosAdicionais is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UtilizaCampoTextoNotaFiscalServicosAdicionais'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD UtilizaCampoTextoNotaFiscalServicosAdicionais BIT;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET UtilizaCampoTextoNotaFiscalServicosAdicionais = 0 WHERE UtilizaCampoTextoNotaFiscalServicosAdicionais IS NULL")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'PrefeituraAcataEnderecoXml'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD PrefeituraAcataEnderecoXml bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET PrefeituraAcataEnderecoXml = 1 WHERE CodEmpresa IN (SELECT CodEmpresa FROM Empresas WHERE Unidade IN (474, 568));")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET PrefeituraAcataEnderecoXml = 0 WHERE PrefeituraAcataEnderecoXml is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'IssWebWsUtilizaAliquotaQuatroCasas'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD IssWebWsUtilizaAliquotaQuatroCasas bit;")
                                               ' The value depends on the company's city. Every
                                               ' company is read, Município is upper-cased (NZ
                                               ' turns NULL into an empty string, which falls to
                                               ' Case Else), and one UPDATE is queued per company.
                                               ' A company in 'Ibitinga' becomes 'IBITINGA',
                                               ' matches the first Case and gets 1; a company in
                                               ' any unlisted city gets 0. Names are compared
                                               ' exactly after ToUpper, so a spelling with accents
                                               ' falls to Case Else.
                                               For Each row As DataRow In retornarResultadoSELECT("SELECT CodEmpresa, Município As Cidade FROM Empresas")
                                                   Select Case NZ(row("Cidade"), "").ToString().ToUpper()
                                                       Case "MIRASSOL D'OESTE", "XINGUARA", "JACUTINGA", "IBITINGA"
                                                           listaColunasNovas.Add($"UPDATE ParametrosNFSe SET IssWebWsUtilizaAliquotaQuatroCasas = 1 WHERE CodEmpresa = {NZ(row("CodEmpresa"), 0)} AND IssWebWsUtilizaAliquotaQuatroCasas is null;")
                                                       Case Else
                                                           listaColunasNovas.Add($"UPDATE ParametrosNFSe SET IssWebWsUtilizaAliquotaQuatroCasas = 0 WHERE CodEmpresa = {NZ(row("CodEmpresa"), 0)}  AND IssWebWsUtilizaAliquotaQuatroCasas is null;")
                                                   End Select
                                               Next
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UtilizaDataMovimentoParaEmissao'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD UtilizaDataMovimentoParaEmissao bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET UtilizaDataMovimentoParaEmissao = 0 WHERE UtilizaDataMovimentoParaEmissao is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'EnviarIdentificacaoRPSnoXML'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD EnviarIdentificacaoRPSnoXML bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET EnviarIdentificacaoRPSnoXML = 0 WHERE EnviarIdentificacaoRPSnoXML is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UtilizaCodigoUnidadeServicoPreCadastrada'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD UtilizaCodigoUnidadeServicoPreCadastrada bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET UtilizaCodigoUnidadeServicoPreCadastrada = 0 WHERE UtilizaCodigoUnidadeServicoPreCadastrada IS NULL;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'InfiscEnviaTagCobranca'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD InfiscEnviaTagCobranca bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET InfiscEnviaTagCobranca = 0 WHERE InfiscEnviaTagCobranca is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'EnviaInscricaoEstadual'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD EnviaInscricaoEstadual bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET EnviaInscricaoEstadual = 0 WHERE EnviaInscricaoEstadual is null;")
                                               ' Runs after the default of 0, so companies in the
                                               ' named city end at 1 and all others at 0.
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET EnviaInscricaoEstadual = 1 WHERE CodEmpresa IN(SELECT CodEmpresa FROM Empresas WHERE Município='AGUA BOA');")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'AcaoEnvioEmailBoletoNaoGerado'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD AcaoEnvioEmailBoletoNaoGerado Int;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET AcaoEnvioEmailBoletoNaoGerado = 2 WHERE AcaoEnvioEmailBoletoNaoGerado is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'EnviarTagFatura'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD EnviarTagFatura bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET EnviarTagFatura = 1 WHERE EnviarTagFatura is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'CampoIdentificadorSimplesNacional'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD CampoIdentificadorSimplesNacional Int;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET CampoIdentificadorSimplesNacional = 1 WHERE CampoIdentificadorSimplesNacional is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'RegApTribSN'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD RegApTribSN Int;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET RegApTribSN = 2 WHERE RegApTribSN is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'EnviaCSTConfigurada'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD EnviaCSTConfigurada bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET EnviaCSTConfigurada = 0 WHERE EnviaCSTConfigurada is null;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET EnviaCSTConfigurada = 1 WHERE CodEmpresa IN (SELECT CodEmpresa FROM Empresas WHERE Unidade IN (618));")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'TributarNotaLocacaoMunicipioPrestador'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD TributarNotaLocacaoMunicipioPrestador bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET TributarNotaLocacaoMunicipioPrestador = 0 WHERE TributarNotaLocacaoMunicipioPrestador is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'DetalharRetencaoISSTextoNota'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD DetalharRetencaoISSTextoNota bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET DetalharRetencaoISSTextoNota = 0 WHERE DetalharRetencaoISSTextoNota is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'EnviarAliquotaISSGeracaoLote'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD EnviarAliquotaISSGeracaoLote bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET EnviarAliquotaISSGeracaoLote = 0 WHERE EnviarAliquotaISSGeracaoLote is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'DataAdesaoSimplesNacional'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD DataAdesaoSimplesNacional DateTime;")
                                               ' This UPDATE has no WHERE clause and fills every
                                               ' ParametrosNFSe row from a correlated CASE over the
                                               ' matching Empresas row. Only the listed Unidade and
                                               ' CodEmpresa combinations get a value; every other
                                               ' company, and any row with no Empresas match, gets
                                               ' NULL. The same applies to the aliquot in the next
                                               ' block.
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET DataAdesaoSimplesNacional = (select case Unidade when  521 then case CodEmpresa  when 1 then '2011-11-04' when 2 then '2007-07-01' when 3 then '2016-03-22' end  when  739 then '2007-07-01' end from Empresas Where Empresas.CodEmpresa = ParametrosNFSe.CodEmpresa);")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'AliquotaSimplesNacional'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD AliquotaSimplesNacional real;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET AliquotaSimplesNacional = (select case Unidade when  521 then case CodEmpresa  when 1 then 3.84 when 2 then 2 when 3 then 2 end when  739 then 0 end from Empresas Where Empresas.CodEmpresa = ParametrosNFSe.CodEmpresa);")
                                           End If
                                           ' Independent of the block before it; it reads the
                                           ' first column by position because its COUNT has no
                                           ' alias. When the column does not exist yet, the count
                                           ' is 0 and an ALTER COLUMN to real is queued as well;
                                           ' it runs after the queued ADD, so it succeeds and
                                           ' changes nothing. When the column exists with another
                                           ' type, such as decimal, it is converted to real.
                                           If retornarResultadoSELECT("SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME ='ParametrosNFSe' AND COLUMN_NAME ='AliquotaSimplesNacional' AND DATA_TYPE = 'real'")(0)(0) = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ALTER COLUMN AliquotaSimplesNacional real")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'EnviarValorLiquidoObservacaoNota'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD EnviarValorLiquidoObservacaoNota bit;")
                                               listaColunasNovas.Add("UPDATE ParametrosNFSe SET EnviarValorLiquidoObservacaoNota = 0 WHERE EnviarValorLiquidoObservacaoNota is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='CodigosTributacaoNFSe' AND COLUMN_NAME LIKE 'LocalTributacaoServico'")(0)("coluna") = "0" Then
                                               ' The target is CodigosTributacaoNFSe, which
                                               ' CriarTabelasParaNFSe creates. If that table is
                                               ' absent, the count is 0, the queued ALTER fails,
                                               ' and the statements after it are not run.
                                               listaColunasNovas.Add("ALTER TABLE CodigosTributacaoNFSe ADD LocalTributacaoServico Int;")
                                               listaColunasNovas.Add("UPDATE CodigosTributacaoNFSe SET LocalTributacaoServico = 0 WHERE LocalTributacaoServico is null;")
                                           End If
                                           If retornarResultadoSELECT("SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='ParametrosNFSe' AND COLUMN_NAME LIKE 'UtilizaLayoutBetha202'")(0)("coluna") = "0" Then
                                               listaColunasNovas.Add("ALTER TABLE ParametrosNFSe ADD UtilizaLayoutBetha202 bit;")
                                               ' Follows the same city-based pattern as the
                                               ' four-decimal ISS flag: companies in the listed
                                               ' cities get 1 and all others 0, through one UPDATE
                                               ' per company.
                                               For Each row As DataRow In retornarResultadoSELECT("SELECT CodEmpresa, Município As Cidade FROM Empresas")
                                                   Select Case NZ(row("Cidade"), "").ToString().ToUpper()
                                                       Case "MANGUEIRINHA", "LUCAS DO RIO VERDE", "SAO MIGUEL DO OESTE", "CORNELIO PROCOPIO", "BRASILEIA", "DIVINOPOLIS", "DOURADOS"
                                                           listaColunasNovas.Add($"UPDATE ParametrosNFSe SET UtilizaLayoutBetha202 = 1 WHERE CodEmpresa = {NZ(row("CodEmpresa"), 0)} AND UtilizaLayoutBetha202 is null;")
                                                       Case Else
                                                           listaColunasNovas.Add($"UPDATE ParametrosNFSe SET UtilizaLayoutBetha202 = 0 WHERE CodEmpresa = {NZ(row("CodEmpresa"), 0)}  AND UtilizaLayoutBetha202 is null;")
                                                   End Select
                                               Next
                                           End If

                                           ' From here on, ObterScriptCriacaoColunaBanco produces
                                           ' the ALTER and the optional default UPDATE for each
                                           ' column, with the same add-once behaviour as the
                                           ' blocks above. It returns an empty list when the
                                           ' column already exists, so AddRange then adds nothing.
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "MonitoramentoPrestadoNoEnderecoPrestador", "bit", "0", "MonitoramentoPrestadoNoEnderecoPrestador is null"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("CodigosTributacaoNFSe", "LocalPrestacaoServico", "INT", "0", "LocalPrestacaoServico IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "ExibirDuplicatasDiscriminacaoServicos", "BIT", "0", "ExibirDuplicatasDiscriminacaoServicos IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarFormaPagamento", "bit", "0", "EnviarFormaPagamento IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "ApiDeOlhoNoImposto", "bit", "0", "ApiDeOlhoNoImposto IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "PrestadoraEnviaLoteContinuamente", "bit", "0", "PrestadoraEnviaLoteContinuamente IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "SolicitarLiberacaoExclusaoLoteNaoProcessado", "bit", "0", "SolicitarLiberacaoExclusaoLoteNaoProcessado IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarApenasServicosAdicionais", "BIT", "0", "EnviarApenasServicosAdicionais IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "AlterarNomenclaturaParaNotaCobranca", "BIT", "0", "AlterarNomenclaturaParaNotaCobranca IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "UtilizarDataEmissaoRpsAtual", "BIT", "0", "UtilizarDataEmissaoRpsAtual IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "ValidaCertificadoVencido", "BIT", "0", "ValidaCertificadoVencido IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "RegimeISSHomologado", "BIT", "0", "RegimeISSHomologado IS NULL"))
                                           ' A call with three arguments adds the column without
                                           ' any UPDATE, so existing rows keep NULL.
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "ListaOperacoes", "NVARCHAR(355)"))
                                           ' The empty default skips the UPDATE even though a
                                           ' condition is given, because only the default value
                                           ' decides whether an UPDATE is written.
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("RPS", "CodTomLocalPrestacao", "NVARCHAR(20)", String.Empty, "CodTomLocalPrestacao IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "RelatorioGestaoRisco", "VARBINARY(MAX)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "SempreEnviarMensagemRetencaoISS", "BIT", "0", "SempreEnviarMensagemRetencaoISS IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("CodigosTributacaoNFSe", "ItemListaServicoPersonalizado", "NVARCHAR(20)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("CodigosTributacaoNFSe", "CodigoTributacaoMunicipioPadraoNacional", "NVARCHAR(20)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("CodigosTributacaoNFSe", "EnviaCodigoObra", "BIT", "0", "EnviaCodigoObra IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarServicoDescricaoItemNota", "BIT", "0", "EnviarServicoDescricaoItemNota IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "SeparaServicosAgrupados", "BIT", "0", "SeparaServicosAgrupados IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("RPS", "UsuarioCancelamento", "NVARCHAR(50)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("RPS", "CodigoIdentificacao", "NVARCHAR(255)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarValorNotaTagFatura", "BIT", "0", "EnviarValorNotaTagFatura IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "ExibirNfseComDuplicataLiquidada", "BIT", "0", "ExibirNfseComDuplicataLiquidada IS NULL"))
                                           ' Defaults are pasted into the SQL as written, so text
                                           ' defaults carry their own quotes: "''" stores an empty
                                           ' string and "'N'" stores N, while unquoted values such
                                           ' as 0 or 1 are numbers.
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "SerieAutorizada", "NVARCHAR(5)", "''", "SerieAutorizada IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "FormaEnvioTagEmail", "INT", "1", "FormaEnvioTagEmail IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "RelatorioCriticaOS", "VARBINARY(MAX)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "ExibeInstrucaoNormativaRFBInss", "BIT", "0", "ExibeInstrucaoNormativaRFBInss IS NULL"))
                                           ' Here the condition is a list of Prestadora values
                                           ' rather than an IS NULL test. Only companies using one
                                           ' of those providers get 1, and all others keep NULL.
                                           ' Like any default it runs only when the column is
                                           ' added, so extending the list affects only databases
                                           ' that do not have the column yet.
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "ValidarArquivoXmlAntesTransmissao", "BIT", "1", "Prestadora IN ('ABACO', 'BH_WS', 'COPLAN', 'DB_SELLER', 'EL', 'FISSLEX', 'GINFES', 'ISSNET', 'LEXSOM', 'NEA', 'NFSD', 'PORTO_ALEGRE', 'RESENDE', 'RIO_DE_JANEIRO', 'RLZ_INFORMATICA', 'SALVADOR', 'SIAPNET_WS', 'SMARAPD', 'SPEEDGOV', 'SUPERNOVA', 'VILAVELHA_WS', 'VITORIA_WS', 'WEBISS_WS', 'SAO_JOSE_DOS_PINHAIS', 'EQUIPLANO', 'GOV_DIGITAL', 'BETHA', 'GOIANIA', 'ISSWEB_WS', 'ISSE', 'JOAO_PESSOA', 'PUBLICA', 'QUATRO_R', 'SEMFAZ_ONLINE', 'EL_ISSONLINE', 'ISS_ELETRONICO')"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "RealizaDownloadNFSeUrlAutenticidade", "BIT", "1", "Prestadora IN ('THEMA', 'ISSWEB_WS', 'VITORIA_WS', 'SIAPPA', 'ELOTECH', 'ELOTECH_WS', 'EQUIPLANO', 'SIGCORP', 'IIBRASIL', 'GOVERNA', 'OBARATEC', 'ERECEITA', 'SMARAPD', 'SIGEP', 'INFOGOV', 'MGA', 'SIGCORP_ABRASF', 'ETHERIUMTECH', 'PORTAL_FACIL', 'DSF_ABRASF')"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviaValorAliquotaISSConformeTelaPrincipal", "BIT", "0", "EnviaValorAliquotaISSConformeTelaPrincipal IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "UtilizaRpsPrefeituraParaCancelamento", "BIT", "0", "UtilizaRpsPrefeituraParaCancelamento IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "MarcarImpressoEmailsEnviados", "BIT", "0", "MarcarImpressoEmailsEnviados IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarDocumentoFormatoDigital", "BIT", "0", "EnviarDocumentoFormatoDigital IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "CnpjRemetenteDsf", "NVARCHAR(20)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "IntervaloDataInicialFinal", "INT"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "ListaRpsGeradosMaisDeXDias", "INT"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "VisualizarNfseUrlAutenticidade", "BIT", "1", "VisualizarNfseUrlAutenticidade IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "TipoEnquadramento", "NVARCHAR(20)", "'N'", "TipoEnquadramento IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "TipoRecolhimentoISS", "NVARCHAR(20)", "'F'", "TipoRecolhimentoISS IS NULL"))

                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "LogoDanfe", "VARBINARY(MAX)"))

                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarTextoDadosRPS", "BIT", "1", "EnviarTextoDadosRPS IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "IdEntidade", "NVARCHAR(10)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarAliquotaIssComoPadrao", "bit", "0", "EnviarAliquotaIssComoPadrao is null"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarIE", "bit", "0", "EnviarIE is null"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarAliquotaIssNoXml", "bit", "0", "EnviarAliquotaIssNoXml is null"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "UtilizaLayoutEspelhoPadraoDevExpress", "bit", "0", "UtilizaLayoutEspelhoPadraoDevExpress is null"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EnviarInscricaoMunicipal", "bit", "0", "EnviarInscricaoMunicipal is null"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "SempreEnviarValorIss", "BIT", "0", "SempreEnviarValorIss IS NULL"))
                                           ' ObterScriptAtualizaValorColunaBanco performs no
                                           ' existence check, so this UPDATE runs on every call
                                           ' and sets the flag back to 1 for companies in the
                                           ' listed city even if it was changed in between.
                                           listaColunasNovas.Add(ObterScriptAtualizaValorColunaBanco("ParametrosNFSe", "SempreEnviarValorIss", "1", $"CodEmpresa IN (SELECT CodEmpresa FROM Empresas WHERE Município IN ('MARICA'))"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "NaoUtilizaMensagemLivrePadrao", "BIT", "0", "NaoUtilizaMensagemLivrePadrao IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "FormaEnvioNumeroEndereco", "INT", "0", "FormaEnvioNumeroEndereco IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "FormaEnvioRelatorioGR", "INT", "0", "FormaEnvioRelatorioGR IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "NomenclaturaDosArquivos", "INT", "0", "NomenclaturaDosArquivos IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "AcaoEnvioEmailPdfNfseNaoGerado", "INT", "1", "AcaoEnvioEmailPdfNfseNaoGerado IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailProcesso", "INT", "1", "EmailProcesso IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailAcao", "INT", "1", "EmailAcao IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailLayoutBoleto", "INT", "1", "EmailLayoutBoleto IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailListarEnviados", "BIT", "0", "EmailListarEnviados IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailListarCanceladas", "BIT", "0", "EmailListarCanceladas IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailListarSomenteEntradaConfirmada", "BIT", "0", "EmailListarSomenteEntradaConfirmada IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailPostoDadosGerais", "BIT", "1", "EmailPostoDadosGerais IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailEnderecoNota", "BIT", "0", "EmailEnderecoNota IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailCobrancaCliente", "BIT", "0", "EmailCobrancaCliente IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailEnviarXml", "BIT", "0", "EmailEnviarXml IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailEnviarReciboLocacao", "BIT", "0", "EmailEnviarReciboLocacao IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "EmailManterPdf", "BIT", "0", "EmailManterPdf IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppProcesso", "INT", "1", "WhatsAppProcesso IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppLayoutBoleto", "INT", "1", "WhatsAppLayoutBoleto IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppListarEnviados", "BIT", "0", "WhatsAppListarEnviados IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppListarCanceladas", "BIT", "0", "WhatsAppListarCanceladas IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppListarSomenteEntradaConfirmada", "BIT", "0", "WhatsAppListarSomenteEntradaConfirmada IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppPostoDadosGerais", "BIT", "1", "WhatsAppPostoDadosGerais IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppEnderecoNota", "BIT", "0", "WhatsAppEnderecoNota IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppCobrancaCliente", "BIT", "0", "WhatsAppCobrancaCliente IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppEnviarXml", "BIT", "0", "WhatsAppEnviarXml IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppEnviarReciboLocacao", "BIT", "0", "WhatsAppEnviarReciboLocacao IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "WhatsAppManterPdf", "BIT", "0", "WhatsAppManterPdf IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "AliquotaEtheriumtech", "INT", "4", "AliquotaEtheriumtech IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ParametrosNFSe", "NaoInformarIMNoCancelamento", "bit", "0", "NaoInformarIMNoCancelamento is null"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("HistoricoEmailNFSe", "DanfeEnviada", "BIT", "0", "DanfeEnviada IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("HistoricoEmailNFSe", "NumeroRPSAgrupado", "NVARCHAR(512)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("HistoricoEmailNFSe", "NumeroLoteAgrupado", "NVARCHAR(512)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("HistoricoEmailNFSe", "NumeroNFSeAgrupado", "NVARCHAR(512)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("HistoricoEmailNFSe", "NumeroReciboLocacaoAgrupado", "NVARCHAR(512)"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("HistoricoEmailNFSe", "NumeroDuplicataAgrupada", "numeric(18,0)"))

                                           ' The column is queued before the UPDATEs that read and
                                           ' write it, so on a database without it the ADD has run
                                           ' by the time they execute.
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("HistoricoEmailNFSe", "EnviaWhatsapp", "BIT", "0", "EnviaWhatsapp IS NULL"))
                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("HistoricoEmailNFSe", "Contatos", "NVARCHAR(50)"))
                                           ' These five UPDATEs run on every call and in this
                                           ' order. Rows with Processo 4 are first flagged with
                                           ' EnviaWhatsapp. Processo is then set from Acao (4 to
                                           ' 1, 5 to 2, 6 to 3). Finally, flagged rows get Acao 0.
                                           ' Running the Acao reset earlier would clear the values
                                           ' the Processo mapping reads. The quoted '1' is
                                           ' converted implicitly to the column's bit or numeric
                                           ' type.
                                           listaColunasNovas.Add(ObterScriptAtualizaValorColunaBanco("HistoricoEmailNFSe", "EnviaWhatsapp", "1", "Processo = 4"))
                                           listaColunasNovas.Add(ObterScriptAtualizaValorColunaBanco("HistoricoEmailNFSe", "Processo", "1", "Acao = 4"))
                                           listaColunasNovas.Add(ObterScriptAtualizaValorColunaBanco("HistoricoEmailNFSe", "Processo", "2", "Acao = 5"))
                                           listaColunasNovas.Add(ObterScriptAtualizaValorColunaBanco("HistoricoEmailNFSe", "Processo", "3", "Acao = 6"))
                                           listaColunasNovas.Add(ObterScriptAtualizaValorColunaBanco("HistoricoEmailNFSe", "Acao", "0", "EnviaWhatsapp = 1"))

                                           listaColunasNovas.AddRange(ObterScriptCriacaoColunaBanco("ModeloEmailNFSe", "EnviaWhatsapp", "BIT", "0", "EnviaWhatsapp IS NULL"))
                                           ' Order matters here: rows with Processo 4 are first
                                           ' marked with EnviaWhatsapp = 1 and only then moved to
                                           ' Processo 0. Swapping the two statements would leave
                                           ' no Processo 4 rows to mark.
                                           listaColunasNovas.Add(ObterScriptAtualizaValorColunaBanco("ModeloEmailNFSe", "EnviaWhatsapp", "1", "Processo = 4"))
                                           listaColunasNovas.Add(ObterScriptAtualizaValorColunaBanco("ModeloEmailNFSe", "Processo", "0", "Processo = 4"))

                                           ' Each type check reads the current column type
                                           ' immediately, while the list is being built. It yields
                                           ' an empty string when the type already matches or the
                                           ' column is not found, and the loop below skips such
                                           ' entries.
                                           listaColunasNovas.Add(ObterScriptAtualizaTipoDadoColunaBanco("ParametrosNFSe", "Usuario", "NVARCHAR(255)"))
                                           listaColunasNovas.Add(ObterScriptAtualizaTipoDadoColunaBanco("ParametrosNFSe", "EIssNfeChaveAutenticacao", "NVARCHAR(200)"))
                                           listaColunasNovas.Add(ObterScriptAtualizaTipoDadoColunaBanco("HistoricoEmailNFSe", "SerieRPS", "NVARCHAR(40)"))

                                           ' Runs the statements strictly in list order, each in
                                           ' its own command with a 5000-second timeout and no
                                           ' transaction. The first failing statement throws out
                                           ' of the loop, so the entries after it do not run,
                                           ' while those already executed stay applied. On the
                                           ' next call, guarded and add-once entries skip the work
                                           ' that was already done.
                                           For index = 0 To listaColunasNovas.Count - 1
                                               If Not String.IsNullOrWhiteSpace(listaColunasNovas(index)) Then
                                                   Using command As New SqlCommand
                                                       command.CommandText = listaColunasNovas(index).ToString
                                                       command.Connection = strConn1
                                                       command.CommandTimeout = 5000
                                                       command.ExecuteNonQuery()
                                                   End Using
                                               End If
                                           Next
                                       End Sub
                )

                ' Any exception that comes out of ExecutarTarefa is shown by the Catch below and
                ' is not rethrown.
                form.ExecutarTarefa(tarefa, "Criando colunas nas tabelas do Service NFS-e")
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "criarColunasDB"), MsgBoxStyle.Critical, "Informação")
        End Try

    End Sub
    ''' <summary>
    ''' Removes obsolete columns from ParametrosNFSe through strConn1; the array lists the names to
    ''' drop, currently one. Each DROP is guarded by IF EXISTS on syscolumns, so a second call, or a
    ''' database that never had the column, runs without error. Names are pasted into the SQL text,
    ''' so entries must be plain column names.
    ''' </summary>
    Public Shared Sub DeletarColunasParametrosNfse()
        Try
            Using form As New FrmProgresso
                Dim tarefa As New Task(Sub()
                                           Dim listaColunasManipuladorDeLote = {"TimeOutConsultaLote"}
                                           For Each coluna In listaColunasManipuladorDeLote
                                               Using comando As New SqlCommand($"IF EXISTS (SELECT 1 FROM syscolumns WHERE id = object_id('ParametrosNFSe') and name = '{coluna}') 
                                                 BEGIN 
                                                 	ALTER TABLE ParametrosNfse DROP COLUMN {coluna}
                                                 END;", strConn1)
                                                   comando.ExecuteNonQuery()
                                               End Using
                                           Next
                                       End Sub
                )

                form.ExecutarTarefa(tarefa, "Deletando colunas não utilizadas da tabela ParametrosNFSe")
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "DeletarColunasParametrosNfse"), MsgBoxStyle.Information, "Atenção")
        End Try

    End Sub

    ''' <summary>
    ''' Shorthand for adding a column without a default: passing empty strings makes the
    ''' five-argument overload skip the UPDATE.
    ''' </summary>
    Private Shared Function ObterScriptCriacaoColunaBanco(tabela As String, coluna As String, tipo As String) As List(Of String)
        Return ObterScriptCriacaoColunaBanco(tabela, coluna, tipo, String.Empty, String.Empty)
    End Function

    ''' <summary>
    ''' Returns the statements needed to add one column, or an empty list when INFORMATION_SCHEMA
    ''' already lists a column of that name on the table; the name is matched with LIKE, where '_'
    ''' matches any single character. The check runs at once through retornarResultadoSELECT. For
    ''' example, ("ParametrosNFSe", "EnviarIE", "bit", "0", "EnviarIE is null") on a database
    ''' without that column yields "ALTER TABLE ParametrosNFSe ADD EnviarIE bit;" and then "UPDATE
    ''' ParametrosNFSe SET EnviarIE = 0 WHERE EnviarIE is null;".
    ''' </summary>
    Private Shared Function ObterScriptCriacaoColunaBanco(tabela As String, coluna As String, tipo As String, valorPadrao As String, condicaoValorPadrao As String) As List(Of String)
        Dim listaScript As New List(Of String)
        Dim novaColuna As String = $"SELECT COUNT(COLUMN_NAME) AS coluna FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='{tabela}' AND COLUMN_NAME LIKE '{coluna}'"
        If retornarResultadoSELECT(novaColuna)(0)("coluna") = "0" Then
            listaScript.Add($"ALTER TABLE {tabela} ADD {coluna} {tipo};")
            ' An UPDATE is queued only for a non-blank default. A blank condition drops the WHERE
            ' clause, so every row gets the default.
            If Not String.IsNullOrWhiteSpace(valorPadrao) Then
                listaScript.Add($"UPDATE {tabela} SET {coluna} = {valorPadrao} {If(Not String.IsNullOrWhiteSpace(condicaoValorPadrao), "WHERE " & condicaoValorPadrao, String.Empty)};")
            End If
        End If
        Return listaScript
    End Function

    ''' <summary>
    ''' Always returns an UPDATE, so the caller gets a statement that runs on every call. The new
    ''' value is wrapped in single quotes and converted by SQL Server to the column's type. Table,
    ''' column and condition are pasted in as given, so the condition must be valid SQL on its own.
    ''' </summary>
    Private Shared Function ObterScriptAtualizaValorColunaBanco(tabela As String, coluna As String, novoValor As String, condicao As String) As String
        Return $"UPDATE {tabela} SET {coluna} = '{novoValor}' WHERE {condicao};"
    End Function

    ''' <summary>
    ''' Compares the column's current type with tipoDado and returns an ALTER COLUMN when they
    ''' differ, or an empty string when they match or the column is not found. For example, a column
    ''' of type nvarchar(100) checked against "NVARCHAR(255)" gives "NVARCHAR(100)" versus
    ''' "NVARCHAR(255)" after ToUpper, so an ALTER is returned; a column that is already
    ''' nvarchar(255) gets an empty string.
    ''' </summary>
    Private Shared Function ObterScriptAtualizaTipoDadoColunaBanco(tabela As String, coluna As String, tipoDado As String) As String
        Dim tipoDadoAtual As String = String.Empty
        Using resultado As New SqlCommand
            resultado.CommandText = $"SELECT data_type,character_maximum_length FROM information_schema.columns WHERE table_name = '{tabela}' AND column_name = '{coluna}';"
            resultado.Connection = strConn1
            Using reader As SqlDataReader = resultado.ExecuteReader
                ' Read moves to the first row if there is one, and HasRows then tells whether the
                ' column was found at all; only that first row is used.
                reader.Read()
                If reader.HasRows Then
                    ' Types without a length, such as int or bit, report a NULL length and are
                    ' compared by name alone. An nvarchar(max) column reports -1, so it reads as
                    ' 'nvarchar(-1)', which does not equal 'NVARCHAR(MAX)'.
                    If IsDBNull(reader("character_maximum_length")) Then
                        tipoDadoAtual = reader("data_type").ToString
                    Else
                        tipoDadoAtual = reader("data_type").ToString & "(" & reader("character_maximum_length") & ")"
                    End If
                End If
            End Using
        End Using
        ' The comparison ignores case, but the text must otherwise match the form type(length)
        ' exactly, so 'NVARCHAR (255)' with a space would count as a different type.
        If Not String.IsNullOrWhiteSpace(tipoDadoAtual) AndAlso tipoDadoAtual.ToUpper <> tipoDado.ToUpper Then
            Return $"ALTER TABLE {tabela} ALTER COLUMN {coluna} {tipoDado};"
        Else
            Return String.Empty
        End If
    End Function

End Class
End Namespace
