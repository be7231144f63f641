' Links an already issued NFSe to an RPS number from this form, and holds helpers that read NFSe
' data from XML. The link button takes the first grid row and the next lot number. It builds the
' next send code from the EnviosLoteRPS maximum and calls VincularNFSEComRPS. On success it saves
' the lot number. In every case it then resets the form through the cancel button. The helpers
' pick ABRASF-style fields from a DataSet loaded from the XML, build a per-provider authenticity
' URL, write a normalized copy of the XML and test whether the current provider is enabled.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Xml
Imports ServiceNFSe.Util.Funcoes

Partial Public Class FrmVincularNFSeRPS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only row 0 of the grid is linked. Any further rows are ignored.
    ''' </summary>
    Private Sub btnVincularNotaFiscal_Click(sender As Object, e As EventArgs) Handles btnVincularNotaFiscal.Click
        If Me.gridVinculaRPS.Rows.Count > 0 Then
            ' The lot number is stored through atualizaNumeroLote only after a successful link, so
            ' a failed link leaves the stored lot untouched.
            Dim numeroLote As Integer = UltimoNumeroLoteDisponivel(vCODEMPRESA)
            ' The send code is MAX(CodEnvioLoteRPS) + 1, with 0 passed to NZ as the fallback. For
            ' example, a maximum of 41 gives 42.
            Dim codigoEnvioLoteRps = CInt(ServiceNFSe.Util.Funcoes.NZ(pesquisa("MAX(CodEnvioLoteRPS)", "EnviosLoteRPS", ""), 0)) + 1
            Dim linhaGrid As DataGridViewRow = gridVinculaRPS.Rows(0)
            ' Each of these grid cells must hold a value. Calling ToString on an empty cell
            ' (Nothing) throws.
            Dim numeroNfse = linhaGrid.Cells("NumeroNFSe").Value.ToString()
            Dim serieNota = txtSerieNotaFiscal.Text.Trim()
            Dim codigoVerificacao = linhaGrid.Cells("CodigoVerificacao").Value.ToString()
            ' CDate parses using the current culture's date rules.
            Dim dataEmissao = CDate(linhaGrid.Cells("DataEmissaoNFSe").Value)
            Dim dataCompetencia = linhaGrid.Cells("DataCompetencia").Value.ToString()
            ' The result is True only when the cell reads "SIM" in any letter case. Any other text
            ' gives False.
            Dim issRetido = If(linhaGrid.Cells("ISSRetido").Value.ToString().ToUpper() = "SIM", True, False)
            Dim valorISS = linhaGrid.Cells("ValorISS").Value.ToString()
            Dim urlNfse = linhaGrid.Cells("UrlNFSe").Value.ToString()

            ' Val reads the RPS text up to its first non-numeric character, so "12abc" becomes 12
            ' and non-numeric text becomes 0. CInt then converts that value to an Integer.
            Dim vinculo = VincularNFSEComRPS(codigoEnvioLoteRps, CInt(Val(txtNumeroNotaFiscal.Text)), numeroLote, serieNota,
                                         numeroNfse, codigoVerificacao, dataEmissao, dataCompetencia, issRetido,
                                         valorISS, urlNfse, txtPathXML.Text)
            If vinculo = True Then
                Dim msg = $"NFSe: {numeroNfse} | RPS: {Val(txtNumeroNotaFiscal.Text)}{vbCrLf}Vinculados com sucesso!"
                MsgBox(msg, MsgBoxStyle.Information, "Atenção")
                HabilitarCampos(False)
                atualizaNumeroLote(vCODEMPRESA, CStr(numeroLote))
            Else
                Dim msg = $"Não foi possível realizar o vinculo da NFSE: {numeroNfse} com o RPS: {Val(txtNumeroNotaFiscal.Text)}"
                MsgBox(msg, MsgBoxStyle.Information, "Atenção")
            End If
            ' Runs after both success and failure, so the form is always re-initialized and its
            ' fields disabled.
            BtnCancelar.PerformClick()
        Else
            MsgBox("Não existe NFSe para ser vinculada!", MsgBoxStyle.Information, "Atenção")
        End If
    End Sub

    ''' <summary>
    ''' Tests vPrestadora against a fixed list of providers. Any provider not listed returns False.
    ''' </summary>
    Private Function PrestadoraHabilitada() As Boolean
        Return {Enumeradores.Prestadora.DB_SELLER, Enumeradores.Prestadora.THEMA, Enumeradores.Prestadora.GINFES,
                Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS, Enumeradores.Prestadora.SUPERNOVA, Enumeradores.Prestadora.ISS_ELETRONICO,
                Enumeradores.Prestadora.VILAVELHA_WS, Enumeradores.Prestadora.SIL_TECNOLOGIA, Enumeradores.Prestadora.SIL_TECNOLOGIA_V204,
                Enumeradores.Prestadora.GOIANIA, Enumeradores.Prestadora.WEBISS_WS, Enumeradores.Prestadora.SIAPNET_WS, Enumeradores.Prestadora.ISSNET,
                Enumeradores.Prestadora.CONAM_WS, Enumeradores.Prestadora.LEXSOM, Enumeradores.Prestadora.ISSWEB_WS,
                Enumeradores.Prestadora.ELOTECH_WS, Enumeradores.Prestadora.EISSNFE, Enumeradores.Prestadora.ISSINTEL_WS,
                Enumeradores.Prestadora.SIGCORP, Enumeradores.Prestadora.SIMPLISS, Enumeradores.Prestadora.IPM,
                Enumeradores.Prestadora.IPM_SISTEMAS, Enumeradores.Prestadora.ATENDE_NET, Enumeradores.Prestadora.RLZ_INFORMATICA,
                Enumeradores.Prestadora.OBARATEC, Enumeradores.Prestadora.EL_ISSONLINE, Enumeradores.Prestadora.PORTAL_FACIL, Enumeradores.Prestadora.PORTO_ALEGRE,
                Enumeradores.Prestadora.SIGCORP_ABRASF, Enumeradores.Prestadora.ETHERIUMTECH, Enumeradores.Prestadora.ABACO,
                Enumeradores.Prestadora.TINUS, Enumeradores.Prestadora.FINTEL, Enumeradores.Prestadora.SEMUT_WS, Enumeradores.Prestadora.DSF_NEW,
                Enumeradores.Prestadora.BH_WS, Enumeradores.Prestadora.CURITIBA, Enumeradores.Prestadora.MEMORY, Enumeradores.Prestadora.PRONIM_WS,
                Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.ISANETO, Enumeradores.Prestadora.EL, Enumeradores.Prestadora.TECNOS,
                Enumeradores.Prestadora.RIO_DE_JANEIRO, Enumeradores.Prestadora.GIAP, Enumeradores.Prestadora.BAUHAUS, Enumeradores.Prestadora.IIBRASIL,
                Enumeradores.Prestadora.COPLAN, Enumeradores.Prestadora.COPLAN_V203, Enumeradores.Prestadora.ASPEC, Enumeradores.Prestadora.LIBRE,
                Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF, Enumeradores.Prestadora.CENTI, Enumeradores.Prestadora.E_NOTAFISCAL_WS,
                Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL, Enumeradores.Prestadora.SIG_ISS_WEB_WS, Enumeradores.Prestadora.BETHA,
                Enumeradores.Prestadora.INFISC, Enumeradores.Prestadora.SPEEDGOV, Enumeradores.Prestadora.LONDRINA, Enumeradores.Prestadora.UDIGITAL,
                Enumeradores.Prestadora.TIPLAN, Enumeradores.Prestadora.ERECEITA, Enumeradores.Prestadora.LENCOIS_PAULISTA,
                Enumeradores.Prestadora.BELSAVIK_INFORMATICA, Enumeradores.Prestadora.DIGIFRED, Enumeradores.Prestadora.TCHE_INFORMATICA,
                Enumeradores.Prestadora.PUBLICA, Enumeradores.Prestadora.VITORIA_WS,
                Enumeradores.Prestadora.EQUIPLANO, Enumeradores.Prestadora.GISSONLINE}.Contains(vPrestadora)
    End Function

    ''' <summary>
    ''' Loads the file, passes its InnerXml through NormalizaXml, reloads the result and saves it.
    ''' The returned path is the new file, not the original.
    ''' </summary>
    Private Function RetornaPathXmlNormalizado(pathArquivoXML As String, Optional ajustaElementoEndereco As Boolean = True) As String
        Dim xml As New XmlDocument
        xml.Load(pathArquivoXML)
        Dim xmlNormalizado = NormalizaXml(xml.InnerXml, True, True)
        xml.LoadXml(xmlNormalizado)
        ' The fixed name in the startup folder means each call overwrites the previous temporary
        ' file.
        pathArquivoXML = Application.StartupPath & "\TempVinculaNFSe.xml"
        xml.Save(pathArquivoXML)
        Return pathArquivoXML
    End Function


    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles BtnCancelar.Click
        InicializarForm()
        HabilitarCampos(False)
    End Sub

    ''' <summary>
    ''' Builds the authenticity URL from the row's NFSe number and verification code. Each provider
    ''' uses its own builder, and providers without a case get an empty string.
    ''' </summary>
    Private Function RetornaUrlNfse(linha As DataRow, provedor As Enumeradores.Prestadora) As String
        Dim urlNfse As String
        Select Case provedor
            Case Enumeradores.Prestadora.TINUS
                ' CStr throws if the column holds DBNull, so the row must carry both fields.
                urlNfse = Integracoes.Tinus.RetornaUrlAutenticidade(CStr(linha("NumeroNFSe")), CStr(linha("CodigoVerificacao")))
                Exit Select
            Case Enumeradores.Prestadora.SEMUT_WS
                urlNfse = ServiceNFSe.Util.Funcoes.RetornaUrlNfse(CStr(linha("NumeroNFSe")), CStr(linha("CodigoVerificacao")), "", "", "", "")
                Exit Select
            Case Enumeradores.Prestadora.CURITIBA
                ' Fills the configured template. For example, "…n={NFSE}&c={CV}" with number 123
                ' and code AB1 becomes "…n=123&c=AB1".
                urlNfse = dadosConfigurador.UrlAutenticidade.Replace("{NFSE}", CStr(linha("NumeroNFSe"))).Replace("{CV}", CStr(linha("CodigoVerificacao")))
                Exit Select
            Case Enumeradores.Prestadora.MEMORY
                urlNfse = Integracoes.Memory.RetornaUrlNfse(CStr(linha("NumeroNFSe")))
                Exit Select
            Case Enumeradores.Prestadora.ISANETO
                urlNfse = Integracoes.Isaneto.RetornaUrlNfse(CStr(linha("NumeroNFSe")), CStr(linha("CodigoVerificacao")))
                Exit Select
            Case Enumeradores.Prestadora.GINFES
                urlNfse = Integracoes.Ginfes.ObtemUrlNfse(CStr(linha("NumeroNFSe")), CStr(linha("CodigoVerificacao")))
                Exit Select
            Case Enumeradores.Prestadora.DB_SELLER
                urlNfse = Integracoes.DbSeller.RetornaUrlAutenticidade(dadosConfigurador.UrlAutenticidade, dadosEmpresa.CNPJ, CStr(linha("NumeroNFSe")), CStr(linha("CodigoVerificacao")))
                Exit Select
            Case Else
                urlNfse = String.Empty
                Exit Select
        End Select

        Return urlNfse
    End Function

    Private Function ObtemCpfCnpjTomadorPrestadorPadraoAbrasf(ds As DataSet, tomador As Boolean, Optional removeMascara As Boolean = True) As Object
        ' Uses IdentificacaoPrestador when present, otherwise falls back to a table named
        ' Prestador.
        Dim Identificacao = If(Not ds.Tables.Contains("IdentificacaoPrestador"), "Prestador", "IdentificacaoPrestador")
        ' CpfCnpj rows follow the order of the identification tables. If the provider table comes
        ' first, the provider is row 0 and the taker is row 1. If IdentificacaoTomador is missing,
        ' the provider is row 0.
        Dim indicePrestador = If(ds.Tables.IndexOf("IdentificacaoTomador") < 0 OrElse ds.Tables.IndexOf(Identificacao) < ds.Tables.IndexOf("IdentificacaoTomador"), 0, 1)
        ' Example: if the provider table is at index 3 and IdentificacaoTomador is at index 5, the
        ' provider is row 0 and the taker row 1. With the order reversed, the two swap.
        Dim indiceTomador = If(indicePrestador = 1, 0, 1)

        Dim cpfCnpj As String = String.Empty

        If tomador Then
            ' For the taker, Cpf is tried first and Cnpj only if Cpf is blank. The provider is
            ' read only as Cnpj.
            cpfCnpj = retornarCampoXml(ds, "CpfCnpj", indiceTomador, "Cpf", False)
            If String.IsNullOrWhiteSpace(cpfCnpj) Then
                cpfCnpj = retornarCampoXml(ds, "CpfCnpj", indiceTomador, "Cnpj", False)
            End If
        Else
            cpfCnpj = retornarCampoXml(ds, "CpfCnpj", indicePrestador, "Cnpj", False)
        End If

        If removeMascara Then
            ' Strips the mask characters, so "12.345.678/0001-90" becomes "12345678000190".
            cpfCnpj = cpfCnpj.Replace(".", String.Empty).Replace(".", String.Empty).Replace("/", String.Empty).Replace("-", String.Empty)
        End If

        Return cpfCnpj
    End Function

    Private Function ObtemIMPrestadorPadraoAbrasf(ds As DataSet, tomador As Boolean) As Object
        Dim Identificacao = If(Not ds.Tables.Contains("IdentificacaoPrestador"), "Prestador", "IdentificacaoPrestador")
        ' Always reads InscricaoMunicipal from row 0 of the provider identification table.
        Return retornarCampoXml(ds, Identificacao, 0, "InscricaoMunicipal", False)
    End Function

    Private Function ObtemNumeroNfsePadraoAbrasf(ds As DataSet) As Object
        ' Falls back to InfNfse when the XML has no IdentificacaoNfse element.
        Dim Identificacao = If(Not ds.Tables.Contains("IdentificacaoNfse"), "InfNfse", "IdentificacaoNfse")
        Return retornarCampoXml(ds, Identificacao, 0, "Numero", False)
    End Function

    Private Function ObtemCodigoVerificacaoPadraoAbrasf(ds As DataSet) As Object
        ' Uses the same table choice as the NFSe number lookup, reading CodigoVerificacao from row
        ' 0.
        Dim Identificacao = If(Not ds.Tables.Contains("IdentificacaoNfse"), "InfNfse", "IdentificacaoNfse")
        Return retornarCampoXml(ds, Identificacao, 0, "CodigoVerificacao", False)
    End Function

    Private Function ObtemDataEmissaoPadraoAbrasf(ds As DataSet) As Object
        ' Uses InfNfse when present, otherwise the Nfse table.
        Dim Identificacao = If(Not ds.Tables.Contains("InfNfse"), "Nfse", "InfNfse")
        ' A missing or blank DataEmissao returns an empty string instead of failing in CDate.
        If String.IsNullOrWhiteSpace(retornarCampoXml(ds, Identificacao, 0, "DataEmissao", False)) Then
            Return String.Empty
        End If
        ' Replacing "T" turns an ISO "yyyy-MM-ddTHH:mm:ss" value into a form CDate can parse. The
        ' date is returned as text in dd/MM/yyyy HH:mm:ss.
        Return CDate(retornarCampoXml(ds, Identificacao, 0, "DataEmissao", False).Replace("T", " ")).ToString("dd/MM/yyyy HH:mm:ss")
    End Function

End Class
