Imports System.Data.SqlClient
Imports System.IO
Imports ServiceNFSe.Models

Namespace Util
Partial Module Funcoes

    ' Lote em andamento: protocolo devolvido pela prefeitura, RPS inicial/final e o código do
    ' envio (EnviosLoteRPS.CodEnvioLoteRPS).
    Public vPROTOCOLO As String = String.Empty
    Public vNOTAi As String = String.Empty
    Public vNOTAf As String = String.Empty
    Public vCodEnvioLoteRPS As Integer
    Public vNFeCANCELAR As String = String.Empty
    Public vRESULTADO As Boolean

    ' Parâmetros da empresa escolhida (ParametrosNFSe).
    Public vMAXQtdRPSLote As Integer = 50
    Public vUsaCertificado As Boolean
    Public vAssinarXmlConsulta As Boolean
    Public vAssinarXmlCancelamento As Boolean
    Public vQtdeConsultas As Integer
    Public vTransparenciaDetalhada As Boolean

    ' Pastas da empresa/prestadora (terminam com "\"), preenchidas por CriaInstanciaEstruturaPastas,
    ' e o nome do schema de envio do provedor.
    Public PATH_EnviosLoteRps As String = String.Empty
    Private _PATH_Respostas As String = String.Empty
    Public ReadOnly Property PATH_Respostas As String
        Get
            Return _PATH_Respostas
        End Get
    End Property
    Public PATH_Consultas As String = String.Empty
    Public PATH_Cancelamentos As String = String.Empty
    Public PATH_Substituicao As String = String.Empty
    Public PATH_Copias As String = String.Empty
    Public PATH_Schemas As String = String.Empty
    Public PATH_LocalSistema As String = String.Empty
    Public PATHTEMP_Resposta As String = String.Empty
    Public XSD As String = String.Empty
    Public XSDCabecalho As String = String.Empty

    ''' <summary>
    ''' Monta e cria a estrutura de pastas da empresa para a prestadora:
    ''' PastaXMLs\PRESTADORA\CodEmpresa\{EnviosLoteRps,Respostas,Consultas,Cancelamentos,Substituicao,Copias}\,
    ''' e guarda o nome do schema (xsd) e do cabeçalho. Os schemas ficam em StartupPath\Schemas\PRESTADORA\
    ''' (ou em StartupPath\Schemas\ quando essa pasta não existe).
    ''' </summary>
    Public Sub CriaInstanciaEstruturaPastas(ByVal prestadora As Enumeradores.Prestadora, ByVal codEmpresa As Integer, ByVal xsdEnvio As String, ByVal xsdCabecalho As String, Optional ByVal exibirMensagem As Boolean = False)
        Dim pastaBase As String = If(String.IsNullOrWhiteSpace(vPastaXMLs), Application.StartupPath & "\", vPastaXMLs)
        If Not pastaBase.EndsWith("\") AndAlso Not pastaBase.EndsWith("/") Then pastaBase &= "\"
        Dim pastaEmpresa As String = pastaBase & prestadora.ToString & "\" & codEmpresa & "\"

        PATH_LocalSistema = pastaEmpresa
        PATH_EnviosLoteRps = pastaEmpresa & "EnviosLoteRps\"
        _PATH_Respostas = pastaEmpresa & "Respostas\"
        PATH_Consultas = pastaEmpresa & "Consultas\"
        PATH_Cancelamentos = pastaEmpresa & "Cancelamentos\"
        PATH_Substituicao = pastaEmpresa & "Substituicao\"
        PATH_Copias = pastaEmpresa & "Copias\"

        Dim pastaSchemas As String = Application.StartupPath & "\Schemas\"
        PATH_Schemas = If(Directory.Exists(pastaSchemas & prestadora.ToString), pastaSchemas & prestadora.ToString & "\", pastaSchemas)
        XSD = If(xsdEnvio, String.Empty)
        XSDCabecalho = If(xsdCabecalho, String.Empty)

        For Each pasta In {PATH_EnviosLoteRps, PATH_Respostas, PATH_Consultas, PATH_Cancelamentos, PATH_Substituicao, PATH_Copias}
            Try
                If Not Directory.Exists(pasta) Then Directory.CreateDirectory(pasta)
            Catch ex As Exception
                If exibirMensagem Then MsgBox(ex.Message & vbNewLine & "Não foi possível criar a pasta: " & pasta, MsgBoxStyle.Critical, "Informação")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Caminho do arquivo de requisição de um serviço na pasta da empresa: o envio vai para
    ''' PATH_EnviosLoteRps, a substituição para PATH_Substituicao, o cancelamento para
    ''' PATH_Cancelamentos e as consultas para PATH_Consultas. O nome leva o serviço, o lote, os
    ''' RPS (ou datas), a série e a empresa, e termina em "_H" fora de produção. A resposta do
    ''' serviço usa o mesmo nome em PATH_Respostas (caminhoResposta = True devolve esse caminho).
    ''' </summary>
    Public Function RetornaPathPorServico(ByVal servico As Enumeradores.Servicos, ByVal arquivoTexto As Boolean,
                                          ByVal numeroLote As String, ByVal notaInicial As String, ByVal notaFinal As String,
                                          ByVal serie As String, ByVal codEmpresa As String,
                                          Optional ByVal complemento As String = "",
                                          Optional ByVal caminhoResposta As Boolean = False) As String
        Dim lote As String = Val(numeroLote).ToString
        Dim empresa As String = Val(codEmpresa).ToString
        Dim sufixo As String = If(dadosConfigurador IsNot Nothing AndAlso Not dadosConfigurador.AmbienteProducao, "_H", String.Empty) &
                               If(arquivoTexto, ".txt", ".xml")
        Dim pasta As String
        Dim nome As String

        Select Case servico
            Case Enumeradores.Servicos.EnviarLoteRps, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.GerarNfse
                pasta = PATH_EnviosLoteRps
                nome = $"{servico}{lote}_Ri{Val(notaInicial).ToString.PadLeft(10, "0"c)}_Rf{Val(notaFinal).ToString.PadLeft(10, "0"c)}_{serie}_E{empresa}"
            Case Enumeradores.Servicos.SubstituirNfse
                pasta = PATH_Substituicao
                nome = $"{servico}_RPS{Val(notaInicial)}por{Val(notaFinal)}_{serie}_E{empresa}"
            Case Enumeradores.Servicos.CancelarNfse
                pasta = PATH_Cancelamentos
                nome = $"CancelarNfse_{If(String.IsNullOrWhiteSpace(complemento), "RPS" & Val(notaInicial).ToString, complemento.Trim)}_E{empresa}"
            Case Enumeradores.Servicos.ConsultarSituacao
                pasta = PATH_Consultas
                nome = $"ConsultarSituacaoLote{lote}_E{empresa}"
            Case Enumeradores.Servicos.ConsultarLoteRps
                pasta = PATH_Consultas
                nome = $"ConsultarLoteRps_L{lote}_D{Date.Now:ddMMyyyy}_E{empresa}"
            Case Enumeradores.Servicos.ConsultarNfsePorRps
                pasta = PATH_Consultas
                nome = $"ConsultarNfseRps_L{lote}_RPS_{Val(notaInicial).ToString.PadLeft(10, "0"c)}_{serie}_E{empresa}"
            Case Else
                ' Consultas por NFS-e, faixa ou período: o número (ou as datas) entra no nome.
                pasta = PATH_Consultas
                Dim chave As String = If(Not String.IsNullOrWhiteSpace(complemento), complemento.Trim, $"{notaInicial}_{notaFinal}")
                nome = $"{servico}_{chave}_E{empresa}"
        End Select

        ' Datas e textos livres não podem levar caracteres inválidos em nome de arquivo.
        For Each caractere In Path.GetInvalidFileNameChars()
            nome = nome.Replace(caractere, "-"c)
        Next
        nome = nome.Replace(" ", "_")

        If caminhoResposta Then pasta = PATH_Respostas
        If Not String.IsNullOrEmpty(pasta) AndAlso Not Directory.Exists(pasta) Then Directory.CreateDirectory(pasta)

        Return pasta & nome & sufixo
    End Function

    ''' <summary>
    ''' Caminho temporário (na pasta temporária do usuário) para o arquivo cujo destino final é
    ''' caminhoLocal: o arquivo é montado/recebido ali e depois registrado no destino
    ''' (ValidaRegistroArquivo). As respostas ficam numa subpasta própria, para não se confundirem
    ''' com a requisição de mesmo nome.
    ''' </summary>
    Public Function CriaPathTemp(ByVal caminhoLocal As String, ByVal servico As Enumeradores.Servicos, Optional ByVal resposta As Boolean = False) As String
        Dim pasta As String = Path.Combine(Path.GetTempPath(), "ServiceNFSe", servico.ToString)
        If resposta Then pasta = Path.Combine(pasta, "Respostas")
        If Not Directory.Exists(pasta) Then Directory.CreateDirectory(pasta)
        Return Path.Combine(pasta, Path.GetFileName(caminhoLocal))
    End Function

    Public Function EConsulta(ByVal servico As Enumeradores.Servicos) As Boolean
        Return servico = Enumeradores.Servicos.ConsultarSituacao OrElse
               servico = Enumeradores.Servicos.ConsultarLoteRps OrElse
               servico = Enumeradores.Servicos.ConsultarNfsePorRps OrElse
               servico = Enumeradores.Servicos.ConsultarNfse OrElse
               servico = Enumeradores.Servicos.ConsultarNfseFaixa
    End Function

    ''' <summary>
    ''' Guarda o XML gerado para um RPS (o arquivo do caminho) em RPS.XmlNfse.
    ''' </summary>
    Public Sub GravarXmlRps(ByVal caminhoArquivo As String, ByVal codEmpresa As Integer, ByVal numeroLote As String, ByVal numeroRps As String, ByVal serieRps As String)
        If Not File.Exists(caminhoArquivo) Then Exit Sub
        Using comando As New SqlCommand("UPDATE RPS SET XmlNfse = @XmlNfse WHERE NumeroLote = @NumeroLote AND CodEmpresa = @CodEmpresa AND NumeroRPS = @NumeroRPS AND SerieRPS = @SerieRPS AND RPSProducao = @Ambiente", strConn1)
            ' Os RPS do lote são gravados dentro da transação aberta do envio (vTRANSACAO), ainda
            ' não confirmada: a atualização corre na mesma transação para enxergar e não esperar
            ' essas linhas.
            If vTRANSACAO IsNot Nothing AndAlso vTRANSACAO.Connection IsNot Nothing Then
                comando.Connection = vTRANSACAO.Connection
                comando.Transaction = vTRANSACAO
            End If
            comando.Parameters.AddWithValue("@XmlNfse", File.ReadAllText(caminhoArquivo))
            comando.Parameters.AddWithValue("@NumeroLote", Val(numeroLote))
            comando.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
            comando.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
            comando.Parameters.AddWithValue("@SerieRPS", If(serieRps, String.Empty))
            comando.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
            comando.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Atualiza a situação do lote (EnviosLoteRPS) da empresa no ambiente atual. Nas consultas
    ''' (consulta = True) ou sem data, a data de recebimento e o protocolo já gravados no envio
    ''' ficam como estão.
    ''' </summary>
    Public Sub UPDATE_EnviosLoteRps(ByVal numeroLote As Object, ByVal dataRecebimento As Object, ByVal protocolo As String, ByVal status As String,
                                    Optional ByVal mensagemErro As String = "", Optional ByVal consulta As Boolean = False)
        AtualizarEnviosLoteRps("NumeroLote = @Chave AND CodEmpresa = @CodEmpresa AND LoteProducao = @Ambiente", Val(NZ(numeroLote, 0)), dataRecebimento, protocolo, status, mensagemErro, consulta)
    End Sub

    ''' <summary>
    ''' Como UPDATE_EnviosLoteRps, pelo código do envio (CodEnvioLoteRPS).
    ''' </summary>
    Public Sub UPDATE_EnviosLoteRpsPorCodigo(ByVal codEnvioLoteRps As Object, ByVal dataRecebimento As Object, ByVal protocolo As String, ByVal status As String,
                                             Optional ByVal mensagemErro As String = "", Optional ByVal consulta As Boolean = False)
        AtualizarEnviosLoteRps("CodEnvioLoteRPS = @Chave", Val(NZ(codEnvioLoteRps, 0)), dataRecebimento, protocolo, status, mensagemErro, consulta)
    End Sub

    Private Sub AtualizarEnviosLoteRps(ByVal filtro As String, ByVal chave As Double, ByVal dataRecebimento As Object, ByVal protocolo As String, ByVal status As String,
                                       ByVal mensagemErro As String, ByVal consulta As Boolean)
        Try
            Dim temData As Boolean = Not consulta AndAlso dataRecebimento IsNot Nothing AndAlso Not IsDBNull(dataRecebimento) AndAlso IsDate(dataRecebimento)
            Dim temProtocolo As Boolean = Not consulta AndAlso Not String.IsNullOrWhiteSpace(protocolo)

            Using comando As New SqlCommand(String.Empty, strConn1)
                comando.CommandText = "UPDATE EnviosLoteRPS SET Status = @Status, MensagemErro = @MensagemErro" &
                                      If(temData, ", DataRecebimento = @DataRecebimento", String.Empty) &
                                      If(temProtocolo, ", Protocolo = @Protocolo", String.Empty) &
                                      " WHERE " & filtro
                comando.Parameters.AddWithValue("@Status", If(status, String.Empty))
                comando.Parameters.AddWithValue("@MensagemErro", If(mensagemErro, String.Empty))
                If temData Then comando.Parameters.AddWithValue("@DataRecebimento", CDate(dataRecebimento))
                If temProtocolo Then comando.Parameters.AddWithValue("@Protocolo", protocolo)
                comando.Parameters.AddWithValue("@Chave", chave)
                comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                comando.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                comando.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "UPDATE_EnviosLoteRps"), vbInformation, "Atenção")
        End Try
    End Sub

    ''' <summary>
    ''' Grava as NFS-e de uma tabela de retorno (uma linha por RPS), com as colunas "Lote", "NFS-e",
    ''' "Autenticidade", "Data Emissão NFS-e", "Número RPS", "Série RPS" e "URL NFS-e" (WebGoverno) ou
    ''' "NumeroLote", "Numero", "ID Nota", "DataProcessamento", "Rps Numero" e "URL NFS-e", sem série
    ''' (ElIssOnline: vale vSERIE).
    ''' </summary>
    Public Sub UPDATE_RPS(ByVal dtRps As DataTable)
        For Each linha As DataRow In dtRps.Rows
            Dim dataEmissao As DateTime
            If Not DateTime.TryParse(CampoRetorno(linha, "Data Emissão NFS-e", "DataProcessamento"), dataEmissao) Then dataEmissao = DateTime.Now
            Dim lote As String = CampoRetorno(linha, "Lote", "NumeroLote")
            UPDATE_RPS(CampoRetorno(linha, "NFS-e", "Numero"),
                       CampoRetorno(linha, "Autenticidade", "ID Nota"),
                       CampoRetorno(linha, "URL NFS-e"),
                       dataEmissao,
                       dataEmissao.ToString("MM-yyyy"),
                       CampoRetorno(linha, "Número RPS", "Rps Numero"),
                       If(dtRps.Columns.Contains("Série RPS"), CampoRetorno(linha, "Série RPS"), vSERIE),
                       CInt(Val(If(lote = String.Empty, vNUMEROLOTE, lote))),
                       String.Empty)
        Next
    End Sub

    ' Texto da primeira das colunas que a tabela tem; "" quando não tem nenhuma ou o valor é nulo.
    Private Function CampoRetorno(ByVal linha As DataRow, ByVal ParamArray colunas() As String) As String
        Dim coluna As String = colunas.FirstOrDefault(Function(c) linha.Table.Columns.Contains(c))
        Return If(coluna Is Nothing, String.Empty, NZ(linha(coluna), "").ToString)
    End Function

    ''' <summary>
    ''' Marca como cancelado (StatusRps "C") o RPS da NFS-e, com a data e o usuário do cancelamento.
    ''' Sem número de NFS-e, o RPS é achado pelo número (e pelo lote, quando informado); com ele, o
    ''' número do RPS também confere, salvo quando o chamador repete a NFS-e no lugar do RPS (PronimWs).
    ''' </summary>
    Public Sub AtualizarRpsCancelado(ByVal dataCancelamento As DateTime, ByVal numeroRps As String, ByVal numeroNfse As String,
                                     Optional ByVal usuario As String = "", Optional ByVal numeroLote As String = "")
        Try
            Using comando As New SqlCommand(String.Empty, strConn1)
                Dim filtro As String = If(Val(numeroNfse) > 0, "NumeroNFSe = @NumeroNFSe", "NumeroRPS = @NumeroRPS")
                If Val(numeroNfse) > 0 AndAlso Val(numeroRps) > 0 AndAlso Val(numeroRps) <> Val(numeroNfse) Then filtro &= " AND NumeroRPS = @NumeroRPS"
                If Val(numeroLote) > 0 Then filtro &= " AND NumeroLote = @NumeroLote"

                comando.CommandText = "UPDATE RPS SET StatusRps = 'C', DataCancelamento = @DataCancelamento" &
                                      If(String.IsNullOrWhiteSpace(usuario), String.Empty, ", UsuarioCancelamento = @Usuario") &
                                      " WHERE CodEmpresa = @CodEmpresa AND RPSProducao = @Ambiente AND " & filtro
                comando.Parameters.AddWithValue("@DataCancelamento", dataCancelamento)
                If Not String.IsNullOrWhiteSpace(usuario) Then comando.Parameters.AddWithValue("@Usuario", usuario)
                comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                comando.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                comando.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfse))
                comando.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                comando.Parameters.AddWithValue("@NumeroLote", Val(numeroLote))
                comando.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "AtualizarRpsCancelado"), vbCritical, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' Marca o RPS substituído (StatusRps "S") da NFS-e dada.
    ''' </summary>
    Public Sub AtualizarStatusRpsSubstituido(ByVal numeroRps As String, ByVal numeroNfse As String)
        Try
            Using comando As New SqlCommand("UPDATE RPS SET StatusRps = 'S' WHERE CodEmpresa = @CodEmpresa AND RPSProducao = @Ambiente AND NumeroRPS = @NumeroRPS AND NumeroNFSe = @NumeroNFSe", strConn1)
                comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                comando.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                comando.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                comando.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfse))
                comando.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "AtualizarStatusRpsSubstituido"), vbCritical, "Erro")
        End Try
    End Sub

    Public Sub AtualizaUrlNfse(ByVal urlNfse As String, ByVal numeroNfse As String, ByVal numeroRps As String, ByVal serieRps As String)
        Try
            Using comando As New SqlCommand("UPDATE RPS SET UrlNFSe = @UrlNFSe WHERE CodEmpresa = @CodEmpresa AND RPSProducao = @Ambiente AND NumeroNFSe = @NumeroNFSe AND NumeroRPS = @NumeroRPS AND SerieRPS = @SerieRPS", strConn1)
                comando.Parameters.AddWithValue("@UrlNFSe", urlNfse)
                comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                comando.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                comando.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfse))
                comando.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                comando.Parameters.AddWithValue("@SerieRPS", If(serieRps, String.Empty))
                comando.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "AtualizaUrlNfse"), vbCritical, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' Código do envio (CodEnvioLoteRPS) do RPS mais recente com esse número e série na empresa e
    ''' ambiente; 0 quando não há.
    ''' </summary>
    Public Function ObtemCodEnvioLoteRPS(ByVal numeroRps As String, ByVal serieRps As String, ByVal codEmpresa As Integer, ByVal producao As Boolean) As Integer
        Using comando As New SqlCommand("SELECT MAX(CodEnvioLoteRPS) FROM RPS WHERE NumeroRPS = @NumeroRPS AND SerieRPS = @SerieRPS AND CodEmpresa = @CodEmpresa AND RPSProducao = @Ambiente", strConn1)
            comando.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
            comando.Parameters.AddWithValue("@SerieRPS", If(serieRps, String.Empty))
            comando.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
            comando.Parameters.AddWithValue("@Ambiente", producao)
            Return CInt(Val(NZ(comando.ExecuteScalar, 0)))
        End Using
    End Function

    ' A numeração dos lotes fica em DadosEntidades (CodEntidade 185, Codigo = último lote usado),
    ' por empresa, ou pelo CNPJ quando os lotes são conciliados entre as filiais.
    Private Function ChaveNumeracaoLote(ByVal codEmpresa As Integer) As String
        If dadosConfigurador IsNot Nothing AndAlso dadosConfigurador.ConciliaLote Then
            Using comando As New SqlCommand("SELECT CGC FROM Empresas WHERE CodEmpresa = @CodEmpresa", strConn1)
                comando.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                Return LimpaCaracteres(NZ(comando.ExecuteScalar, "").ToString)
            End Using
        End If
        Return codEmpresa.ToString
    End Function

    ''' <summary>
    ''' Próximo número de lote da empresa: o último usado mais um.
    ''' </summary>
    Public Function UltimoNumeroLoteDisponivel(ByVal codEmpresa As Integer) As Integer
        Using comando As New SqlCommand("SELECT Codigo FROM DadosEntidades WHERE CodEntidade = 185 AND Unidade = @Unidade", strConn1)
            comando.Parameters.AddWithValue("@Unidade", ChaveNumeracaoLote(codEmpresa))
            Return CInt(Val(NZ(comando.ExecuteScalar, 0))) + 1
        End Using
    End Function

    ''' <summary>
    ''' Grava o último número de lote usado pela empresa.
    ''' </summary>
    Public Sub atualizaNumeroLote(ByVal codEmpresa As Integer, ByVal numeroLote As Integer)
        Dim unidade As String = ChaveNumeracaoLote(codEmpresa)
        Using comando As New SqlCommand("UPDATE DadosEntidades SET Codigo = @Codigo WHERE CodEntidade = 185 AND Unidade = @Unidade", strConn1)
            comando.Parameters.AddWithValue("@Codigo", numeroLote.ToString)
            comando.Parameters.AddWithValue("@Unidade", unidade)
            If comando.ExecuteNonQuery() = 0 Then
                comando.CommandText = "INSERT INTO DadosEntidades (CodEntidade, Codigo, Descreve, Unidade) VALUES (185, @Codigo, 'Último Número de LoteRPS', @Unidade)"
                comando.ExecuteNonQuery()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Ordem de serviço (OSs.Ordem) faturada com a nota de serviço (RPS) e série da empresa.
    ''' </summary>
    Public Function VerificaRPSgeradaOS(ByVal numeroRps As String, ByVal serieRps As String, ByRef idOs As String) As Boolean
        Try
            Dim ordem As String = BuscaNumeroOs(numeroRps, serieRps)
            If ordem = "0" Then Return False
            idOs = ordem
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Registra nos atendimentos da ordem de serviço a emissão da NFS-e do RPS.
    ''' </summary>
    Public Sub RegistraEventoEmissaoNFSeOS(ByVal numeroNfse As String, ByVal serieRps As String, ByVal numeroRps As String, ByVal idOs As String)
        Try
            Using comando As New SqlCommand("INSERT INTO OSAtendimentos (Planílha, Data, TipoAtendimento, Observações) " &
                                            "SELECT Planílha, @Data, 'NFS-e', @Observacoes FROM OSs WHERE Ordem = @Ordem AND Empresa = @CodEmpresa", strConn1)
                comando.Parameters.AddWithValue("@Data", Date.Now)
                comando.Parameters.AddWithValue("@Observacoes", $"NFS-e {numeroNfse} emitida para o RPS {numeroRps}/{serieRps}.")
                comando.Parameters.AddWithValue("@Ordem", Val(idOs))
                comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                comando.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' A NFS-e já está gravada; a falha do registro na OS fica só no log.
            gravarLogErrosProcessos(ex.Message, "RegistraEventoEmissaoNFSeOS")
        End Try
    End Sub

    ''' <summary>
    ''' Tomador no exterior: cliente com estado "EX".
    ''' </summary>
    Public Function TomadorExterior(ByVal codCliente As Integer) As Boolean
        Using comando As New SqlCommand("SELECT Estado FROM Clientes WHERE CodCliente = @CodCliente", strConn1)
            comando.Parameters.AddWithValue("@CodCliente", codCliente)
            Return NZ(comando.ExecuteScalar, "").ToString.Trim.ToUpper = "EX"
        End Using
    End Function

    ''' <summary>
    ''' Código TOM do local da prestação: o do local informado na nota, senão o da incidência do
    ''' ISS, senão o do tomador.
    ''' </summary>
    Public Function RetornaCodTomLocalPrestacao(ByVal nota As NotaDados) As String
        If Not String.IsNullOrWhiteSpace(nota.CodTomPrestacaoServico) Then Return nota.CodTomPrestacaoServico
        If Not String.IsNullOrWhiteSpace(nota.CodTomIncidenciaIss) Then Return nota.CodTomIncidenciaIss
        Return nota.CodTomNotaFiscal
    End Function

    ''' <summary>
    ''' Endereço de autenticidade da NFS-e a partir do modelo configurado (ParametrosNFSe.URLAutenticidade),
    ''' com os campos {NFSE}, {CV}, {CV_SOMENTENUMEROS}, {chaveAcesso}, {CNPJ}, {IM}, {RPS} e {SERIE}.
    ''' Sem modelo, vazio.
    ''' </summary>
    Public Function RetornarURLAutenticidadeNFSe(ByVal codigoVerificacao As String, ByVal numeroNfse As String, ByVal numeroRps As String, ByVal serieRps As String,
                                                 Optional ByVal modeloUrl As String = "") As String
        If String.IsNullOrWhiteSpace(modeloUrl) Then modeloUrl = If(dadosConfigurador IsNot Nothing, dadosConfigurador.UrlAutenticidade, String.Empty)
        If String.IsNullOrWhiteSpace(modeloUrl) Then Return String.Empty
        codigoVerificacao = If(codigoVerificacao, String.Empty)
        Return modeloUrl.Replace("{NFSE}", If(numeroNfse, String.Empty)).
                         Replace("{CV_SOMENTENUMEROS}", New String(codigoVerificacao.Where(Function(c) Char.IsDigit(c)).ToArray())).
                         Replace("{CV}", codigoVerificacao).
                         Replace("{chaveAcesso}", codigoVerificacao).
                         Replace("{CNPJ}", If(dadosEmpresa IsNot Nothing, LimpaCaracteres(NZ(dadosEmpresa.CNPJ, "")), String.Empty)).
                         Replace("{IM}", If(dadosEmpresa IsNot Nothing, LimpaCaracteres(NZ(dadosEmpresa.IM, "")), String.Empty)).
                         Replace("{RPS}", If(numeroRps, String.Empty)).
                         Replace("{SERIE}", If(serieRps, String.Empty))
    End Function

    ''' <summary>
    ''' Endereço da NFS-e: o gravado no RPS, senão o montado pelo modelo de autenticidade.
    ''' </summary>
    Public Function RetornaUrlNfse(ByVal numeroNfse As String, ByVal codigoVerificacao As String, ByVal numeroRps As String, ByVal serieRps As String,
                                   ByVal urlNfse As String, Optional ByVal modeloUrl As String = "") As String
        If Not String.IsNullOrWhiteSpace(urlNfse) Then Return urlNfse
        If String.IsNullOrWhiteSpace(numeroNfse) Then Return String.Empty
        Return RetornarURLAutenticidadeNFSe(codigoVerificacao, numeroNfse, numeroRps, serieRps, modeloUrl)
    End Function

    ''' <summary>
    ''' Primeiro registro de AIDF (numeração da prefeitura) ainda não utilizado da empresa, lido na
    ''' transação do lote; Nothing quando acabaram.
    ''' </summary>
    Public Function RetornaAIDFGovernaNaoUtilizado(ByVal codEmpresa As Integer, ByVal conexao As SqlConnection, ByVal transacao As SqlTransaction) As AIDFGoverna
        Using comando As New SqlCommand("SELECT TOP 1 CodEmpresa, NumeroRpsPref, CodigoVerificacaoPref, NumeroSequencialPref FROM AIDFGoverna WHERE CodEmpresa = @CodEmpresa AND Utilizado = 0 ORDER BY NumeroSequencialPref, NumeroRpsPref", conexao, transacao)
            comando.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
            Using leitor As SqlDataReader = comando.ExecuteReader()
                If Not leitor.Read() Then Return Nothing
                Dim aidf As New AIDFGoverna
                aidf.CodEmpresa = leitor("CodEmpresa")
                aidf.NumeroRpsPref = leitor("NumeroRpsPref")
                aidf.CodigoVerificacaoPref = NZ(leitor("CodigoVerificacaoPref"), "")
                aidf.NumeroSequencialPref = NZ(leitor("NumeroSequencialPref"), 0)
                Return aidf
            End Using
        End Using
    End Function

    Public Sub ModificaUtilizadoAidfGoverna(ByVal numeroRpsPref As Object, ByVal utilizado As Boolean, ByVal codEmpresa As Object, ByVal conexao As SqlConnection, ByVal transacao As SqlTransaction)
        Using comando As New SqlCommand("UPDATE AIDFGoverna SET Utilizado = @Utilizado WHERE CodEmpresa = @CodEmpresa AND NumeroRpsPref = @NumeroRpsPref", conexao, transacao)
            comando.Parameters.AddWithValue("@Utilizado", utilizado)
            comando.Parameters.AddWithValue("@CodEmpresa", Val(NZ(codEmpresa, 0)))
            comando.Parameters.AddWithValue("@NumeroRpsPref", Val(NZ(numeroRpsPref, 0)))
            comando.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Leitor comum das respostas no modelo ABRASF (1.0 e 2.0x): erros (MensagemRetorno ou
    ''' Fault), recibo do lote (Protocolo), situação do lote, NFS-e geradas (CompNfse) e
    ''' cancelamento (Confirmacao/Cancelamento). Atualiza EnviosLoteRPS e RPS e devolve a tabela
    ''' para a grade. normalizarXml passa o arquivo por NormalizaXml (sem namespaces, Endereco
    ''' interno como Rua) antes da leitura; camposAdicionais (tabela, coluna) acrescenta uma coluna
    ''' lida de cada NFS-e.
    ''' </summary>
    Public Function ProcessarRespostaCompleta(ByVal servico As Enumeradores.Servicos, ByVal arquivoResposta As String,
                                              ByVal numeroRps As String, ByVal serieRps As String, ByVal numeroNfse As String,
                                              ByVal normalizarXml As Boolean, ByVal removeHifenCodigoVerificacao As Boolean,
                                              ByVal camposAdicionais As Tuple(Of String, String)) As DataTable
        Dim tabela As New DataTable
        Try
            Using ds As New DataSet
                If normalizarXml Then
                    Using leitor As New StringReader(NormalizaXml(File.ReadAllText(arquivoResposta), True, False))
                        ds.ReadXml(leitor)
                    End Using
                Else
                    ds.ReadXml(arquivoResposta)
                End If

                Dim lote As String = If(String.IsNullOrWhiteSpace(vNUMEROLOTE), "0", vNUMEROLOTE)

                If (ds.Tables.Contains("MensagemRetorno") AndAlso Not ds.Tables.Contains("CompNfse")) OrElse ds.Tables.Contains("Fault") Then
                    For Each coluna In {"NumeroLote", "Situacao", "Codigo", "Mensagem", "Correcao"}
                        tabela.Columns.Add(coluna, GetType(String))
                    Next
                    Dim mensagens As New List(Of String)
                    If ds.Tables.Contains("Fault") Then
                        Dim linha = tabela.NewRow
                        linha("NumeroLote") = lote
                        linha("Situacao") = "Processado com Erro"
                        linha("Codigo") = retornarCampoXml(ds, "Fault", 0, "faultcode", False)
                        linha("Mensagem") = retornarCampoXml(ds, "Fault", 0, "faultstring", False)
                        tabela.Rows.Add(linha)
                        mensagens.Add(linha("Mensagem").ToString)
                    Else
                        For i As Integer = 0 To ds.Tables("MensagemRetorno").Rows.Count - 1
                            Dim linha = tabela.NewRow
                            linha("NumeroLote") = lote
                            linha("Situacao") = "Processado com Erro"
                            linha("Codigo") = retornarCampoXml(ds, "MensagemRetorno", i, "Codigo", False)
                            linha("Mensagem") = retornarCampoXml(ds, "MensagemRetorno", i, "Mensagem", False)
                            linha("Correcao") = retornarCampoXml(ds, "MensagemRetorno", i, "Correcao", False)
                            tabela.Rows.Add(linha)
                            mensagens.Add($"{linha("Codigo")} - {linha("Mensagem")}")
                        Next
                    End If
                    If servico <> Enumeradores.Servicos.CancelarNfse AndAlso servico <> Enumeradores.Servicos.ConsultarNfse Then
                        UPDATE_EnviosLoteRps(lote, Date.Now, vPROTOCOLO, "Processado com Erro", String.Join(vbNewLine, mensagens), EConsulta(servico))
                    End If

                ElseIf ds.Tables.Contains("InfNfse") Then
                    For Each coluna In {"NumeroLote", "NumeroRPS", "SerieRPS", "NumeroNFSe", "CodigoVerificacao", "DataEmissaoNFSe", "Situacao", "URL NFS-e"}
                        tabela.Columns.Add(coluna, GetType(String))
                    Next
                    If camposAdicionais IsNot Nothing Then tabela.Columns.Add(camposAdicionais.Item2, GetType(String))

                    ' Uma NFS-e por InfNfse; o RPS de origem vem na IdentificacaoRps de mesma posição.
                    For i As Integer = 0 To ds.Tables("InfNfse").Rows.Count - 1
                        Dim linha = tabela.NewRow
                        Dim numero As String = retornarCampoXml(ds, "InfNfse", i, "Numero", False)
                        Dim codigo As String = retornarCampoXml(ds, "InfNfse", i, "CodigoVerificacao", False)
                        If removeHifenCodigoVerificacao Then codigo = codigo.Replace("-", String.Empty)
                        Dim dataEmissao As DateTime
                        If Not DateTime.TryParse(retornarCampoXml(ds, "InfNfse", i, "DataEmissao", False).Replace("T", " "), dataEmissao) Then dataEmissao = Date.Now
                        Dim rps As String = retornarCampoXml(ds, "IdentificacaoRps", i, "Numero", False)
                        Dim serie As String = retornarCampoXml(ds, "IdentificacaoRps", i, "Serie", False)
                        If String.IsNullOrWhiteSpace(rps) Then rps = numeroRps
                        If String.IsNullOrWhiteSpace(serie) Then serie = If(String.IsNullOrWhiteSpace(serieRps), vSERIE, serieRps)
                        Dim url As String = RetornaUrlNfse(numero, codigo, rps, serie, String.Empty)

                        linha("NumeroLote") = lote
                        linha("NumeroRPS") = rps
                        linha("SerieRPS") = serie
                        linha("NumeroNFSe") = numero
                        linha("CodigoVerificacao") = codigo
                        linha("DataEmissaoNFSe") = dataEmissao.ToString("dd/MM/yyyy HH:mm:ss")
                        linha("Situacao") = "NFS-e Gerada"
                        linha("URL NFS-e") = url
                        If camposAdicionais IsNot Nothing Then linha(camposAdicionais.Item2) = retornarCampoXml(ds, camposAdicionais.Item1, i, camposAdicionais.Item2, False)
                        tabela.Rows.Add(linha)

                        UPDATE_RPS(numero, codigo, url, dataEmissao, dataEmissao.ToString("MM-yyyy"), rps, serie, CInt(Val(lote)), String.Empty)
                    Next
                    If servico <> Enumeradores.Servicos.ConsultarNfse Then
                        UPDATE_EnviosLoteRps(lote, Date.Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, EConsulta(servico))
                    End If

                ElseIf ds.Tables.Contains("Confirmacao") OrElse ds.Tables.Contains("Cancelamento") Then
                    For Each coluna In {"NumeroNFSe", "Situacao", "DataHora"}
                        tabela.Columns.Add(coluna, GetType(String))
                    Next
                    Dim dataHora As String = retornarCampoXml(ds, "Confirmacao", 0, "DataHora", False)
                    If String.IsNullOrWhiteSpace(dataHora) Then dataHora = retornarCampoXml(ds, "Confirmacao", 0, "DataHoraCancelamento", False)
                    Dim dataCancelamento As DateTime
                    If Not DateTime.TryParse(dataHora.Replace("T", " "), dataCancelamento) Then dataCancelamento = Date.Now
                    Dim linha = tabela.NewRow
                    linha("NumeroNFSe") = numeroNfse
                    linha("Situacao") = "NFS-e Cancelada"
                    linha("DataHora") = dataCancelamento.ToString("dd/MM/yyyy HH:mm:ss")
                    tabela.Rows.Add(linha)
                    AtualizarRpsCancelado(dataCancelamento, numeroRps, numeroNfse, vNOMEUsuario, String.Empty)

                ElseIf ContemColuna(ds, "Protocolo") Then
                    For Each coluna In {"NumeroLote", "DataRecebimento", "Protocolo", "Situacao"}
                        tabela.Columns.Add(coluna, GetType(String))
                    Next
                    Dim protocolo As String = ValorDaColuna(ds, "Protocolo")
                    Dim dataRecebimento As String = ValorDaColuna(ds, "DataRecebimento").Replace("T", " ")
                    Dim situacao As String = ValorDaColuna(ds, "Situacao")
                    If Not String.IsNullOrWhiteSpace(protocolo) Then vPROTOCOLO = protocolo
                    Dim linha = tabela.NewRow
                    linha("NumeroLote") = lote
                    linha("DataRecebimento") = dataRecebimento
                    linha("Protocolo") = vPROTOCOLO
                    linha("Situacao") = If(String.IsNullOrWhiteSpace(situacao), "Enviado", SituacaoLoteAbrasf(situacao))
                    tabela.Rows.Add(linha)
                    UPDATE_EnviosLoteRps(lote, If(IsDate(dataRecebimento), CObj(dataRecebimento), CObj(Date.Now)), vPROTOCOLO, linha("Situacao").ToString, String.Empty, EConsulta(servico))

                ElseIf ContemColuna(ds, "Situacao") Then
                    For Each coluna In {"NumeroLote", "Protocolo", "Situacao"}
                        tabela.Columns.Add(coluna, GetType(String))
                    Next
                    Dim linha = tabela.NewRow
                    linha("NumeroLote") = lote
                    linha("Protocolo") = vPROTOCOLO
                    linha("Situacao") = SituacaoLoteAbrasf(ValorDaColuna(ds, "Situacao"))
                    tabela.Rows.Add(linha)
                    UPDATE_EnviosLoteRps(lote, Date.Now, vPROTOCOLO, linha("Situacao").ToString, String.Empty, True)

                Else
                    tabela.Columns.Add("NumeroLote", GetType(String))
                    tabela.Columns.Add("Situacao", GetType(String))
                    tabela.Columns.Add("Mensagem", GetType(String))
                    Dim linha = tabela.NewRow
                    linha("NumeroLote") = lote
                    linha("Situacao") = "Processado com Erro"
                    linha("Mensagem") = "Retorno inesperado!"
                    tabela.Rows.Add(linha)
                End If
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ProcessarRespostaCompleta"), MsgBoxStyle.Information, "Atenção")
        End Try
        Return tabela
    End Function

    ' Situação do lote no modelo ABRASF: 1 não recebido, 2 não processado, 3 processado com
    ' erro, 4 processado com sucesso.
    Private Function SituacaoLoteAbrasf(ByVal codigo As String) As String
        Select Case codigo.Trim
            Case "1" : Return "Não Recebido"
            Case "2" : Return "Não Processado"
            Case "3" : Return "Processado com Erro"
            Case "4" : Return "NFS-e Gerada"
            Case Else : Return codigo
        End Select
    End Function

    Private Function ContemColuna(ByVal ds As DataSet, ByVal coluna As String) As Boolean
        Return ds.Tables.Cast(Of DataTable).Any(Function(t) t.Columns.Contains(coluna))
    End Function

    Private Function ValorDaColuna(ByVal ds As DataSet, ByVal coluna As String) As String
        For Each tabelaDs As DataTable In ds.Tables
            If tabelaDs.Columns.Contains(coluna) AndAlso tabelaDs.Rows.Count > 0 AndAlso Not IsDBNull(tabelaDs.Rows(0)(coluna)) Then Return tabelaDs.Rows(0)(coluna).ToString
        Next
        Return String.Empty
    End Function

End Module
End Namespace
