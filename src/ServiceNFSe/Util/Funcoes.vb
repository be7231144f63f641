Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports System.DirectoryServices.AccountManagement

Imports System.Net.Http
Imports ServiceNFSe.Classes
Imports ServiceNFSe.Models
Imports System.Reflection

Namespace Util
Partial Module Funcoes

    ''' <summary>
    ''' Shared helpers for the NFS-e service, kept in module-level state that other code reads after
    ''' setup. VerificaPaths runs first for a company: it resolves the XML root folder from the
    ''' database, checks that the working folders are writable, and builds the folder layout and
    ''' schema choice for the provider in vPrestadora. carregarEmpresas fills a combo box with the
    ''' companies a user may see, using the shared strConn1 connection. The remaining routines
    ''' colour ListView rows by status and shift password characters back and forth by a fixed
    ''' offset.
    ''' </summary>
    Public vPrestadora As Enumeradores.Prestadora
    Public vCODEMPRESA As Integer
    Public vPastaXMLs As String
    Public vPastaLOG As String
    ''' <summary>
    ''' The VerificaPaths parameter has the same name and shadows this field, so that function never
    ''' reads or writes it.
    ''' </summary>
    Public dadosEmpresa As Empresa

    ''' <summary>
    ''' Declared without a type, so all three are Object; only the ELOTECH branch of VerificaPaths
    ''' assigns them, and they stay Nothing for every other provider.
    ''' </summary>
    Public ELOTECH_pathEmpresa, ELOTECH_pathEnviado, ELOTECH_pathLogs

    ''' <summary>
    ''' Shared connection used by carregarEmpresas; nothing in this module opens it, so it must
    ''' already be open before any command runs on it.
    ''' </summary>
    Public strConn1 As New SqlConnection

    Function VerificaPaths(dadosEmpresa As Empresa) As Boolean

        ' All three fixed folders sit under the executable's folder; for company code 5 the report
        ' folder is "...\Reports\Empresa5", with no zero padding.
        Dim pasta_Schemas = Application.StartupPath & "\Schemas"
        Dim pasta_Log = Application.StartupPath & "\Log"
        Dim pastaRelatorios = Application.StartupPath & "\Reports\Empresa" & dadosEmpresa.CodEmpresa

        ' Reads PastaXMLs from ParametrosNFSe for this company and falls back to the startup
        ' folder when NZ gets no value. The result is assigned before the write test, so the
        ' global changes even if the function then returns False.
        vPastaXMLs = IncluirDelimitadorDiretorio(NZ(pesquisa("PastaXMLs", "ParametrosNFSe", $"CodEmpresa={dadosEmpresa.CodEmpresa}"), Application.StartupPath))

        ' The schema, log, report and XML folders must all be writable before any provider folders
        ' are built.
        Dim paths = {pasta_Schemas, pasta_Log, pastaRelatorios, vPastaXMLs}

        For Each path In paths
            ' Stops at the first folder that fails, before vPastaLOG is set and before any
            ' provider folders are created.
            If Not TesteEscritaDiretorio(path) Then
                Return False
            End If
        Next

        vPastaLOG = pasta_Log

        ' Branches on the module-level vPrestadora, not on anything in dadosEmpresa, so the
        ' provider must be set before this call. Each case passes a schema file name and a header
        ' file name, either of which may be empty, to CriaInstanciaEstruturaPastas.
        Select Case vPrestadora

            Case Enumeradores.Prestadora.QUATRO_R
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfsev20.xsd", "", False)

            Case Enumeradores.Prestadora.ALEGRETE
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.ABACO
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2010.xsd", "Cabecalho.xml", False)

            Case Enumeradores.Prestadora.AGILI
                ' The schema depends on a layout flag: XSDAriquemes.xsd when UtilizaLayoutV100 is
                ' true, otherwise nfsev100.xsd.
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, If(Integracoes.Agili.UtilizaLayoutV100(), "XSDAriquemes.xsd", "nfsev100.xsd"), "cabecalho.xml", False)

            Case Enumeradores.Prestadora.ACTCON
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.EQUIPLANO
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "esRecepcionarLoteRpsEnvio_v01.xsd", "", False)

            Case Enumeradores.Prestadora.BHISSDIGITAL
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.BH_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.BETHA
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "", "", False)

            Case Enumeradores.Prestadora.CAMPOS_DO_JORDAO
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.COPLAN
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, If(Integracoes.CoplanV202.UtilizaLayoutV202(), "nfse_v202.xsd", "nfse_v201.xsd"), "", False)

            Case Enumeradores.Prestadora.DB_SELLER
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.DIGITAL_ISS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "govdigital.xsd", "", False)

            Case Enumeradores.Prestadora.ELOTECH

                ' ELOTECH also gets its own folder tree under vPastaXMLs\ELOTECH\<code>, built
                ' next to the structure created by the shared call.
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "", "", False)

                ' Directory.CreateDirectory also creates missing parent folders, so this first
                ' call already creates ELOTECH and the company folder, and the later check on the
                ' company folder then finds it present.
                If Not Directory.Exists(vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\Enviado") Then
                    Directory.CreateDirectory(vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\Enviado")
                End If

                If Not Directory.Exists(vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\Logs") Then
                    Directory.CreateDirectory(vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\Logs")
                End If

                If Not Directory.Exists(vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\Cert") Then
                    Directory.CreateDirectory(vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\Cert")
                End If

                If Not Directory.Exists(vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\") Then
                    Directory.CreateDirectory(vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\")
                End If

                ' These globals are stored with a trailing backslash so callers can append a file
                ' name directly.
                ELOTECH_pathEnviado = vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\Enviado\"
                ELOTECH_pathLogs = vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\Logs\"
                ELOTECH_pathEmpresa = vPastaXMLs & "\ELOTECH\" & dadosEmpresa.CodEmpresa & "\"

            Case Enumeradores.Prestadora.ELOTECH_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, If(Integracoes.ElotechWs.UtilizaLayout203(), "nfse_v2_03.xsd", "elotech1_2.xsd"), "", False)

            Case Enumeradores.Prestadora.EL_ISSONLINE
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "el-nfse.xsd", "", False)

            Case Enumeradores.Prestadora.ERECHIM
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2_01.xsd", "", False)

            Case Enumeradores.Prestadora.FISSLEX
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.GNOTA
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, String.Empty, "cabecalho.xml", False)

            Case Enumeradores.Prestadora.GOV_DIGITAL
                ' The city is compared with an exact, case-sensitive match, so only the value
                ' "DIVINOPOLIS" selects the v2.01 schema.
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, If(dadosEmpresa.Cidade.Equals("DIVINOPOLIS"), "nfse_v2_01.xsd", "nfse.xsd"), "", False)

            Case Enumeradores.Prestadora.GINFES
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "servico_enviar_lote_rps_envio_v03.xsd", "cabecalho_v03.xsd", False)

            Case Enumeradores.Prestadora.SEPRORGS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.EL
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2-04.xsd", "", False)

            ' The XML variant of these providers shares the same schema as the web-service
            ' variant; the same pairing appears for ISSINTEL, PUBLICA, SEMUT and TINUS.
            Case Enumeradores.Prestadora.INFISC, Enumeradores.Prestadora.INFISC_XML
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "SchemaCaxias-NFSe.xsd", "", False)

            Case Enumeradores.Prestadora.ISS_ELETRONICO
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "XSDNFEletronicaArquivo.xsd", "", False)

            Case Enumeradores.Prestadora.CURITIBA
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfseCURITIBA.xsd", "", False)

            Case Enumeradores.Prestadora.D2TI
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "RecepcaoNFSe_v1.00.xsd", "", False)

            Case Enumeradores.Prestadora.ISSNET
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "servico_enviar_lote_rps_envioISSNET.xsd", "", False)

            Case Enumeradores.Prestadora.ISSINTEL, Enumeradores.Prestadora.ISSINTEL_XML
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.ISSWEB_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfsev201.xsd", "", False)

            Case Enumeradores.Prestadora.JOAO_PESSOA
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse v2 02.xsd", "", False)

            Case Enumeradores.Prestadora.LEXSOM
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.METROPOLIS_WEB
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.NEA
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.NFSD
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2-03.xsd", "", False)

            Case Enumeradores.Prestadora.PORTO_ALEGRE
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.GOIANIA
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfseGOIANIAv02.xsd", "", False)

            Case Enumeradores.Prestadora.LONDRINA
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "schema.xsd", "", False)

            Case Enumeradores.Prestadora.MEMORY
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "rps.xsd", "", False)

            Case Enumeradores.Prestadora.PRONIM
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.PRONIM_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, If(Integracoes.PronimWs.UtilizaLayoutV2Superior(), "nfse_v201.xsd", "servico_enviar_lote_rps_envio.xsd"), "Cabecalho.xml", False)

            Case Enumeradores.Prestadora.PUBLICA, Enumeradores.Prestadora.PUBLICA_XML
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "schema_nfse_v03.xsd", "", False)

            Case Enumeradores.Prestadora.RESENDE
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "Tipos_NFSe_v01.xsd", "", False)

            Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "tipos_nfse_v01.xsd", "", False)

            Case Enumeradores.Prestadora.SALVADOR
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.SEMFAZ_ONLINE
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2.0.xsd", "", False)

            Case Enumeradores.Prestadora.SEMUT, Enumeradores.Prestadora.SEMUT_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.SIAPSISTEMAS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2-03.xsd", "", False)

            Case Enumeradores.Prestadora.SIGEP
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfsev20.xsd", "", False)

            Case Enumeradores.Prestadora.SUPERNOVA
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.SPEEDGOV
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "enviar_lote_rps_envio_v1.xsd", "", False)

            Case Enumeradores.Prestadora.TINUS, Enumeradores.Prestadora.TINUS_XML
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.TIPLAN
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_municipal_v01.xsd", "", False)

            Case Enumeradores.Prestadora.VILAVELHA_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2-03.xsd", "", False)

            Case Enumeradores.Prestadora.VITORIA_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2_01.xsd", "", False)

            Case Enumeradores.Prestadora.WEB_GOVERNO
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.WEBISS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "cabecalho.xml", False)

            Case Enumeradores.Prestadora.WEBISS_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, If(Integracoes.WebIssWs.UtilizaLayoutV202(), "nfse v2 02.xsd", "servico_enviar_lote_rps_envio.xsd"), "Cabecalho.xml", False)

            Case Enumeradores.Prestadora.RECIFE
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.SMARAPD
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2-04.xsd", "", False)

            Case Enumeradores.Prestadora.RLZ_INFORMATICA
                ' This branch passes the module-level vCODEMPRESA instead of the parameter's code,
                ' so that field must already hold the current company.
                CriaInstanciaEstruturaPastas(vPrestadora, vCODEMPRESA, "nfse_v2-03.xsd", "", False)

            Case Enumeradores.Prestadora.VVISS_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.SIAPNET_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse v2 02.xsd", "", False)

            Case Enumeradores.Prestadora.IIBRASIL
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.SIGCORP_ABRASF
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2-03.xsd", "", False)

            Case Enumeradores.Prestadora.ETHERIUMTECH
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2-03.xsd", "", False)

            Case Enumeradores.Prestadora.ISSINTEL_WS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse.xsd", "", False)

            Case Enumeradores.Prestadora.SIMPLISS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "nfse_v2-03.xsd", "", False)

            Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "servico_enviar_lote_rps_envio_v03.xsd", "", False)

            Case Enumeradores.Prestadora.GISSONLINE
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "enviar-lote-rps-envio-v2_04.xsd", "cabecalho-v2_04.xsd", False)

            ' Providers not listed still get their folder structure, with no schema and no header
            ' file.
            Case Else
                CriaInstanciaEstruturaPastas(vPrestadora, dadosEmpresa.CodEmpresa, "", "", False)

        End Select

        ' Reached only after every folder passed the write test; the creation calls above have no
        ' result that is checked here.
        Return True

    End Function

    ''' <summary>
    ''' Appends, without clearing, one entry per visible company to the combo box, so the caller
    ''' must clear it first if a reload should not duplicate items.
    ''' </summary>
    Sub carregarEmpresas(ByVal comboBox As ComboBox, ByVal usuarioLogado As String)

        Try

            ' Apostrophes are doubled because the user name is placed inside quoted literals in
            ' the two lookup queries below; the main query instead uses a parameter with the
            ' original name.
            Dim usuarioSql As String = Replace(usuarioLogado, "'", "''")

            ' Each lookup returns the rows linking this user to units or to restricted companies.
            Dim uniSen As DataRowCollection = NZ(retornarResultadoSELECT($"SELECT Unidade FROM SenhasUnidades WHERE Usuário='{usuarioSql}'"), Nothing)
            Dim empRes As DataRowCollection = NZ(retornarResultadoSELECT($"SELECT Empresa FROM EmpresasRestritas WHERE Usuário='{usuarioSql}'"), Nothing)

            ' Any row in either table switches to the filtered query; with no rows at all, the
            ' user sees every company that has NFS-e parameters.
            If uniSen.Count <> 0 OrElse empRes.Count <> 0 Then

                ' The unit filter is added only when the user has unit rows, while the exclusion
                ' of restricted companies is always part of this branch. In both branches only
                ' companies with a ParametrosNFSe row are listed, ordered by code.
                Dim sqlCmd = "SELECT CodEmpresa, RazãoSocial, CGC, InscriçãoEstadual, InscriçãoMunicipal, Unidade FROM Empresas WHERE " & If(uniSen.Count <> 0, "Unidade IN (SELECT Unidade FROM SenhasUnidades WHERE Usuário=@usuario) AND ", "") & "CodEmpresa NOT IN (SELECT Empresa FROM EmpresasRestritas WHERE Usuário=@usuario) AND CodEmpresa IN (SELECT CodEmpresa FROM ParametrosNFSe) ORDER BY CodEmpresa;"

                Using cmd As New SqlCommand
                    cmd.CommandText = sqlCmd
                    ' A Nothing user name is sent as an empty string, because the parameter value
                    ' cannot be Nothing.
                    cmd.Parameters.AddWithValue("@usuario", If(usuarioLogado, ""))
                    cmd.Connection = strConn1
                    Using dr As SqlDataReader = cmd.ExecuteReader
                        While dr.Read
                            ' Each item is "code | unit | CGC | name", with the code padded to
                            ' four digits (7 becomes "0007"), so callers can split on " | ".
                            comboBox.Items.Add($"{Format(dr("CodEmpresa"), "0000")} | {dr("Unidade")} | {dr("CGC")} | {dr("RazãoSocial")}")
                        End While
                    End Using
                End Using

            Else

                Using cmd As New SqlCommand

                    cmd.CommandText = $"SELECT CodEmpresa, Unidade, RazãoSocial, CGC, InscriçãoEstadual, InscriçãoMunicipal FROM Empresas WHERE CodEmpresa IN (SELECT CodEmpresa FROM ParametrosNFSe) ORDER BY CodEmpresa"

                    cmd.Connection = strConn1

                    Using dr As SqlDataReader = cmd.ExecuteReader()

                        While dr.Read

                            comboBox.Items.Add($"{Format(dr("CodEmpresa"), "0000")} | {dr("Unidade")} | {dr("CGC")} | {dr("RazãoSocial")}")

                        End While

                    End Using

                End Using

            End If

        Catch ex As Exception

            ' On any failure the error is shown in a dialog, and the combo box keeps whatever
            ' items were added before the failure.
            MsgBox(Funcoes.GetExceptionInfo(ex, "carregarEmpresas"), MsgBoxStyle.Critical, "Erro")

        End Try

    End Sub

    ''' <summary>
    ''' Shades the second, fourth, sixth and later rows by starting at index 1 and stepping by 2;
    ''' the first row keeps its default colours.
    ''' </summary>
    Sub ZebrarListView(Lista As ListView)
        For nCont As Integer = 1 To Lista.Items.Count Step 2
            If nCont >= Lista.Items.Count Then Exit For
            ' Without this, sub-items would keep their own styles and only the first column would
            ' show the shading.
            Lista.Items(nCont).UseItemStyleForSubItems = True
            Lista.Items.Item(nCont).BackColor = Color.WhiteSmoke
            Lista.Items.Item(nCont).ForeColor = Color.Black
        Next
    End Sub

    ''' <summary>
    ''' Colours rows by status text. When consulta is True it reads sub-item 2; otherwise it reads
    ''' sub-item 5. Each row must have at least that many sub-items.
    ''' </summary>
    Sub destacarTextoListView(lista As ListView, consulta As Boolean)

        For Each lvi As ListViewItem In lista.Items

            If consulta Then

                ' Each test takes exactly as many leading characters as the phrase has, so the
                ' phrase must start the text. For example, "NFS-e gerada com sucesso" becomes
                ' "NFS-E GERADA" after Mid and ToUpper, so the row turns blue.
                If Mid(lvi.SubItems(2).Text, 1, 12).ToUpper.Contains("NFS-E GERADA") Then

                    lvi.ForeColor = Color.Blue

                ElseIf Mid(lvi.SubItems(2).Text, 1, 16).ToUpper.Contains("EM PROCESSAMENTO") OrElse Mid(lvi.SubItems(2).Text, 1, 24).ToUpper.Contains("AGUARDANDO PROCESSAMENTO") OrElse Mid(lvi.SubItems(2).Text, 1, 14).ToUpper.Contains("NÃO PROCESSADO") Then

                    ' Statuses still waiting or being processed are shown in purple to set them
                    ' apart from errors.
                    lvi.ForeColor = Color.DarkOrchid

                Else

                    ' Any other status text, including an empty one, is treated as a failure and
                    ' turns red.
                    lvi.ForeColor = Color.Red

                End If

            Else

                ' Outside a status query, only rows whose sub-item 5 starts with "C" change
                ' colour; all other rows keep their current colour.
                If Mid(lvi.SubItems(5).Text, 1, 1) = "C" Then lvi.ForeColor = Color.Red

            End If

        Next

    End Sub

    ''' <summary>
    ''' Adds 23 to the character code of each character in turn; for example, "A" (65) becomes "X"
    ''' (88). DescriptografaSenha undoes this by subtracting the same offset.
    ''' </summary>
    Function CriptografaSenha(ByVal Texto As String) As String

        Dim strCriptografado As String = ""

        Try

            Dim intN As Integer = 0

            Dim varsom As Decimal = 0

            ' Mid is 1-based, so the counter is incremented before each read and the loop ends
            ' when it equals the length; an empty input returns an empty string.
            While intN <> Len(Texto)

                intN = intN + 1

                varsom = Asc(Mid(Texto, intN, 1)) + 23

                strCriptografado = strCriptografado & Chr(varsom)

            End While

        Catch ex As Exception

            ' If Asc or Chr rejects a shifted value, this message is shown and the characters
            ' converted before the failure are still returned.
            MsgBox("O Número Para Criptografar a Senha Excedeu o Tamanho Permitido. Verifique!      ", MsgBoxStyle.Critical, "Erro")

        End Try

        Return strCriptografado

    End Function

    ''' <summary>
    ''' Exact inverse of CriptografaSenha: subtracting 23 turns "X" (88) back into "A" (65), so the
    ''' two must always use the same offset.
    ''' </summary>
    Function DescriptografaSenha(ByVal Texto As String) As String

        Dim strDescriptografada As String = ""

        Try

            Dim intn As Integer = 0

            Dim varsom As Decimal = 0

            While intn <> Len(Texto)

                intn = intn + 1

                varsom = Asc(Mid(Texto, intn, 1)) - 23

                strDescriptografada = strDescriptografada & Chr(varsom)

            End While

        Catch ex As Exception

            ' As with encryption, a failing character stops the loop and the partial result is
            ' still returned.
            MsgBox("O número para descriptografar a senha excedeu o tamanho permitido. Verifique!      ", MsgBoxStyle.Critical, "Erro")

        End Try

        Return strDescriptografada

    End Function

End Module
End Namespace
