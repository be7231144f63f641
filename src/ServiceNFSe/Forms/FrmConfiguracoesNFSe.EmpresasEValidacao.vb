' Configuration form logic for NFSe: it finds the provider for the company's municipality by IBGE
' code, fills the company selector, and checks the form's fields before saving. LocalizaPrestadora
' rebuilds a shared static list of municipalities and empties it again on each call.
' CarregarEmpresas and CadastrarEmpresa fill the same combo box with opposite sets of companies
' and set the label and buttons for editing or for registering. Both run queries on
' Util.Funcoes.strConn1, which must be an open SqlConnection before ExecuteReader runs.
' ValidarCampos checks fields in a fixed order and stops at the first failure, putting focus on
' the control that failed.
Imports System.Data.SqlClient
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the NomePrestadora of the first matching municipality, or an empty string when none
    ''' match.
    ''' </summary>
    Public Shared Function LocalizaPrestadora(codempresa As String) As String

        ' The shared list is rebuilt here and cleared at the end, so it is empty after this
        ' returns and callers cannot read it afterwards.
        Prefeituras.CriarListaPrefeituras()
        Dim objPrefeituras As New Prefeituras
        Dim listaPref As List(Of Prefeituras) = Prefeituras.ListaPrefeituras
        ' Matching uses substring Contains on p.Ibge, so an entry matches whenever its Ibge text
        ' contains the company's IBGE code anywhere, not only on an exact match.
        Dim prefeiturasEncontradas = listaPref.FindAll(Function(p) p.Ibge.Contains(Util.Funcoes.dadosEmpresa.IBGE))
        Dim retPrestadora As String = String.Empty
        Dim contPref As Integer = prefeiturasEncontradas.Count

        If contPref.Equals(1) Then
            retPrestadora = prefeiturasEncontradas(0).NomePrestadora.ToString()
            prefeiturasEncontradas.Clear()
        ElseIf prefeiturasEncontradas.Count > 1 Then
            ' When several municipalities match, the first one still wins, and the loop below only
            ' builds the list shown to the user.
            retPrestadora = prefeiturasEncontradas(0).NomePrestadora.ToString()
            Dim manyPrest As String = string.empty
            For I = 0 To prefeiturasEncontradas.Count - 1
                'Selecionando as prestadoras que  exista mais de uma em caso de erro???  
                manyPrest &= [Enum].GetName(GetType(Enumeradores.Prestadora), CInt(prefeiturasEncontradas(I).NomePrestadora)) & vbCrLf
            Next
            ' NomePrestadora is cast with CInt and turned into an Enumeradores.Prestadora name, so
            ' it must hold the enum's numeric value. This modal message blocks until the user
            ' dismisses it.
            MsgBox("Foi selecionada a Prestadora: " & [Enum].GetName(GetType(Enumeradores.Prestadora), CInt(prefeiturasEncontradas(0).NomePrestadora)) & vbCrLf & "Foram localizadas mais de uma Prestadora para o IBGE: " & Util.Funcoes.dadosEmpresa.IBGE & vbCrLf & "Prestadoras: " & vbCrLf & manyPrest)
            prefeiturasEncontradas.Clear()
        End If
        Prefeituras.ListaPrefeituras.Clear()
        Return retPrestadora

    End Function

    ''' <summary>
    ''' Lists only companies that already have a ParametrosNFSe row, because of the inner join. A
    ''' company with several parameter rows appears once per row.
    ''' </summary>
    Private Sub CarregarEmpresas()
        Dim listEmpresas = New List(Of Models.Empresa)
        Dim objCmdSelect = New SqlCommand($"SELECT E.CodEmpresa,
                                    E.Unidade,
                                    E.CGC as CNPJ,
                                    E.RazãoSocial
                            FROM ParametrosNFSe As P
                            INNER JOIN Empresas As E On P.CodEmpresa = E.CodEmpresa
                            ORDER BY E.CodEmpresa", Util.Funcoes.strConn1)
        Dim objEmpresa As Empresa

        Using sqlDataReader = objCmdSelect.ExecuteReader()
            While sqlDataReader.Read()
                ' CodEmpresa, CNPJ and RazaoSocial are assigned with no null handling. Unidade
                ' goes through ToString, so a NULL there becomes an empty string.
                objEmpresa = New Empresa With {
                    .CodEmpresa = sqlDataReader("CodEmpresa"),
                    .Unidade = sqlDataReader("Unidade").ToString(),
                    .CNPJ = sqlDataReader("CNPJ"),
                    .RazaoSocial = sqlDataReader("RazãoSocial")
                }

                listEmpresas.Add(objEmpresa)
            End While
        End Using

        ' Clearing first keeps repeated calls from adding duplicates. The items are Empresa
        ' objects, so the combo shows whatever Empresa.ToString returns.
        cbxSelecionarEmpresa.Items.Clear()

        For Each isEmpresa In listEmpresas
            cbxSelecionarEmpresa.Items.Add(isEmpresa)
        Next

        lbEmpresa.Text = "Empresa:"
        cbxSelecionarEmpresa.Enabled = True
    End Sub

    ''' <summary>
    ''' The opposite of CarregarEmpresas: it lists companies with no ParametrosNFSe row and puts the
    ''' form in registration mode. Cancel is enabled and Register is disabled until the registration
    ''' is cancelled. A NULL CodEmpresa in ParametrosNFSe makes NOT IN return no rows, which would
    ''' leave the list empty.
    ''' </summary>
    Private Sub CadastrarEmpresa()
        Dim listEmpresas = New List(Of Models.Empresa)
        Dim cmdSelect = New SqlCommand($"SELECT
                                    CodEmpresa,
                                    Unidade,
                                    CGC as CNPJ,
                                    RazãoSocial
                                    FROM Empresas
                                    WHERE CodEmpresa not in(SELECT CodEmpresa from ParametrosNFSe)
                                    ORDER BY CodEmpresa", Util.Funcoes.strConn1)
        Dim objEmpresa As Empresa

        Using sqlDataReader = cmdSelect.ExecuteReader()
            While sqlDataReader.Read()
                objEmpresa = New Empresa With {
                    .CodEmpresa = sqlDataReader("CodEmpresa"),
                    .Unidade = sqlDataReader("Unidade").ToString(),
                    .CNPJ = sqlDataReader("CNPJ"),
                    .RazaoSocial = sqlDataReader("RazãoSocial")
                }

                listEmpresas.Add(objEmpresa)
            End While
        End Using

        cbxSelecionarEmpresa.Items.Clear()

        For Each isEmpresa In listEmpresas
            cbxSelecionarEmpresa.Items.Add(isEmpresa)
        Next

        lbEmpresa.Text = "Selecione a empresa que deseja cadastrar:"
        cbxSelecionarEmpresa.Enabled = True
        btnCancelarCadastro.Enabled = True
        btnCadastrarEmpresa.Enabled = False
    End Sub

    ''' <summary>
    ''' Any change to the text of lbOperacao calls ControlarObjetosDoFormulario, so setting that
    ''' label's text is enough to update the controls.
    ''' </summary>
    Private Sub lbOperacao_TextChanged(sender As Object, e As EventArgs) Handles lbOperacao.TextChanged
        ControlarObjetosDoFormulario()
    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only if it is attached with AddHandler or called
    ''' directly.
    ''' </summary>
    Private Sub FrmCadEmpresas_FormClosing(sender As Object, e As FormClosingEventArgs)
        LimparCampos()
    End Sub

    ''' <summary>
    ''' Each failure shows a message, focuses the control and, for combo boxes, opens the dropdown.
    ''' Disabled combos and text boxes are skipped, but cbxPrestadora and txtQuantRps are always
    ''' checked.
    ''' </summary>
    Private Function ValidarCampos() As Boolean
        If Trim(cbxPrestadora.Text).Equals("") Then
            MsgBox("Informe a Prestadora!", MsgBoxStyle.Critical, "Informação")
            cbxPrestadora.Focus()
            cbxPrestadora.DroppedDown = True
            Return False
        ElseIf Trim(cbxNaturezaOperacao.Text).Equals("") And cbxNaturezaOperacao.Enabled Then
            MsgBox("Informe " & lbNaturezaOperacao.Text & "!", MsgBoxStyle.Critical, "Informação")
            cbxNaturezaOperacao.Focus()
            cbxNaturezaOperacao.DroppedDown = True
            Return False
        ElseIf Trim(cbxRegimeTributacao.Text).Equals("") And cbxRegimeTributacao.Enabled Then
            MsgBox("Informe " & lbRegimeTributarioEspecial.Text & "!", MsgBoxStyle.Critical, "Informação")
            cbxRegimeTributacao.Focus()
            cbxRegimeTributacao.DroppedDown = True
            Return False
        ElseIf Trim(cbxTipoRPS.Text).Equals("") And cbxTipoRPS.Enabled Then
            MsgBox("Informe o Tipo RPS!", MsgBoxStyle.Critical, "Informação")
            cbxTipoRPS.Focus()
            cbxTipoRPS.DroppedDown = True
            Return False
        ElseIf Trim(cbxCodItemListaServico.Text).Equals("") And cbxCodItemListaServico.Enabled Then
            MsgBox("Informe o Código do Serviço!", MsgBoxStyle.Critical, "Informação")
            cbxCodItemListaServico.Focus()
            cbxCodItemListaServico.DroppedDown = True
            Return False
        ElseIf Funcoes.NZ(txtQuantRps.Text, 0) = 0 Then
            MsgBox("Informe a Quantidade de RPS's por Lote.", MsgBoxStyle.Critical, "Informação")
            txtQuantRps.Focus()
            txtQuantRps.SelectAll()
            Return False
        ElseIf Trim(txtUrlWebService.Text).Equals("") And txtUrlWebService.Enabled Then
            MsgBox("Informe a URL do WebService!", MsgBoxStyle.Critical, "Informação")
            txtUrlWebService.Focus()
            txtUrlWebService.SelectAll()
            Return False
        Else
            ' This reads the shared Util.Funcoes.vPrestadora, not the combo, so that value must
            ' already hold the chosen provider. ISSONLINE, SAATRI and LONDRINA always need a user
            ' and a password, while ISSWEB_WS needs them only when chkUsaCertificado is unchecked.
            If Util.Funcoes.vPrestadora = Enumeradores.Prestadora.ISSONLINE _
                Or Util.Funcoes.vPrestadora = Enumeradores.Prestadora.SAATRI _
                Or Util.Funcoes.vPrestadora = Enumeradores.Prestadora.ISSWEB_WS _
                Or Util.Funcoes.vPrestadora = Enumeradores.Prestadora.LONDRINA Then
                If Util.Funcoes.vPrestadora = Enumeradores.Prestadora.ISSWEB_WS Then
                    If Not chkUsaCertificado.Checked Then
                        If txtUsuarioCnpj.Text.Trim = String.Empty Then
                            MsgBox("Informe o Usuário!", MsgBoxStyle.Critical, "Informação")
                            txtUsuarioCnpj.Focus()
                            Return False
                        ElseIf txtSenha.Text.Trim = String.Empty Then
                            MsgBox("Informa a Senha!", MsgBoxStyle.Critical, "Informação")
                            txtSenha.Focus()
                            Return False
                        End If
                    End If
                Else
                    If txtUsuarioCnpj.Text.Trim = String.Empty Then
                        MsgBox("Informe o Usuário!", MsgBoxStyle.Critical, "Informação")
                        txtUsuarioCnpj.Focus()
                        Return False
                    ElseIf txtSenha.Text.Trim = String.Empty Then
                        MsgBox("Informa a Senha!", MsgBoxStyle.Critical, "Informação")
                        txtSenha.Focus()
                        Return False
                    End If
                End If
            End If
            ' SIAT also needs a layout version; SelectedIndex -1 means no item is chosen. This
            ' check runs only after the credential checks pass.
            If (Util.Funcoes.vPrestadora = Enumeradores.Prestadora.SIAT) AndAlso cbxVersaoLayout.SelectedIndex = -1 Then
                MsgBox("Informe a Versão do Layout.", MsgBoxStyle.Critical, "Informação")
                cbxVersaoLayout.Focus()
                Return False
            End If
            ' Reached only when every check above has passed.
            Return True
        End If
    End Function
End Class
End Namespace
