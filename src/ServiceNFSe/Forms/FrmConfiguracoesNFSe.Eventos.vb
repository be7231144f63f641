Imports System.Data.SqlClient
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

#Region "Cadastro da empresa"
    Private Sub btnCadastrarEmpresa_Click(sender As Object, e As EventArgs) Handles btnCadastrarEmpresa.Click
        ' Lista as empresas que ainda não possuem configuração; escolher uma delas leva ao
        ' "Deseja cadastrar ?" de SelecionarEmpresa.
        LimparCampos()
        CadastrarEmpresa()
    End Sub

    Private Sub btnCancelarCadastro_Click(sender As Object, e As EventArgs) Handles btnCancelarCadastro.Click
        ' Volta à lista das empresas já configuradas.
        LimparCampos()
        CarregarEmpresas()
        ControlarObjetosDoFormulario()
        btnCancelarCadastro.Enabled = False
    End Sub

    Private Sub btnLocalizaPrestadora_Click(sender As Object, e As EventArgs) Handles btnLocalizaPrestadora.Click
        ' A prestadora vem do IBGE da empresa, pela lista de prefeituras.
        Dim prestadoraEmpresa As String = LocalizaPrestadora(CStr(Funcoes.vCODEMPRESA).PadLeft(4, "0"c))
        If String.IsNullOrEmpty(prestadoraEmpresa) Then
            MsgBox($"O município de {dadosEmpresa.Cidade}-{dadosEmpresa.Estado}, IBGE:{dadosEmpresa.IBGE}, não possui integração disponível!", MsgBoxStyle.Information, "Informação")
        Else
            cbxPrestadora.SelectedItem = System.Enum.Parse(GetType(Enumeradores.Prestadora), prestadoraEmpresa)
        End If
    End Sub
#End Region

#Region "Botões de ação"
    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles BtnCancelar.Click
        ' Descarta a edição: nada é gravado e a tela volta à escolha da empresa.
        LimparCampos()
        ControlarObjetosDoFormulario()
        CarregarEmpresas()
    End Sub

    Private Sub BtnEliminar_Click(sender As Object, e As EventArgs) Handles BtnEliminar.Click
        Dim codEmpresa As Integer = Funcoes.vCODEMPRESA
        If MsgBox($"Deseja eliminar as configurações de NFS-e da empresa {CStr(codEmpresa).PadLeft(4, "0"c)}?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Confirmação") <> MsgBoxResult.Yes Then Exit Sub
        Try
            CodigosTributacaoNFSe.DeletarCodigosTributacao(codEmpresa)
            Using comando As New SqlCommand("DELETE FROM ParametrosNFSe WHERE CodEmpresa = @CodEmpresa", Funcoes.strConn1)
                comando.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                comando.ExecuteNonQuery()
            End Using
            LimparCampos()
            ControlarObjetosDoFormulario()
            CarregarEmpresas()
            MsgBox("Cadastro eliminado com Sucesso!", MsgBoxStyle.Information, "Informação")
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "BtnEliminar_Click"), MsgBoxStyle.Critical, "Erro")
        End Try
    End Sub
#End Region

#Region "Foco dos campos"
    ''' <summary>
    ''' O campo que recebe o foco fica destacado (objFocado guarda qual é); o anterior volta à cor
    ''' padrão ao sair ou quando outro campo destacado recebe o foco.
    ''' </summary>
    Private Sub CamposDestacados_Enter(sender As Object, e As EventArgs) Handles cbxCodItemListaServico.Enter, cbxNaturezaOperacao.Enter,
            cbxRegimeTributacao.Enter, cbxTipoRPS.Enter, chkIncentivoCultural.Enter, chkProducao.Enter, txtChave.Enter, txtNumeroLote.Enter,
            txtQuantRps.Enter, txtSerieRPS.Enter, txtUrlWebService.Enter
        If objFocado IsNot Nothing Then objFocado.BackColor = Color.Empty
        objFocado = sender
        objFocado.BackColor = Color.LightYellow
    End Sub

    Private Sub CamposDestacados_Leave(sender As Object, e As EventArgs) Handles cbxCodItemListaServico.Leave, cbxNaturezaOperacao.Leave,
            cbxRegimeTributacao.Leave, cbxTipoRPS.Leave, txtChave.Leave, txtSerieRPS.Leave, txtUrlWebService.Leave
        sender.BackColor = Color.Empty
        objFocado = Nothing
    End Sub
#End Region

    Private Sub ChkExibirNfseComDuplicataLiquidada_CheckedChanged(sender As Object, e As EventArgs) Handles ChkExibirNfseComDuplicataLiquidada.CheckedChanged
        ' As operações só filtram quando a opção está marcada.
        ChkListOperacoes.Enabled = ChkExibirNfseComDuplicataLiquidada.Checked
    End Sub

#Region "Aba E-mail"
    Private Async Sub btnTestarEnvioEmail_Click(sender As Object, e As EventArgs) Handles btnTestarEnvioEmail.Click
        ' O e-mail de teste vai para o próprio endereço do usuário (tabela Senhas).
        btnTestarEnvioEmail.Enabled = False
        Try
            If Await Funcoes.TestarEnvioEmail(chkUsaServidorEmail.Checked, chkUtilizarRotinaEmailService.Checked) Then
                MsgBox("E-mail de teste enviado com sucesso!", MsgBoxStyle.Information, "Informação")
            Else
                MsgBox("Não foi possível enviar o e-mail de teste.", MsgBoxStyle.Information, "Atenção")
            End If
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "TestarEnvioEmail"), MsgBoxStyle.Information, "Atenção")
        Finally
            btnTestarEnvioEmail.Enabled = Not chkUsaServidorEmail.Checked
        End Try
    End Sub

    Private Sub BtnFiltrosEmail_Click(sender As Object, e As EventArgs) Handles BtnFiltrosEmail.Click
        EditarFiltrosPadroes(False)
    End Sub

    Private Sub BtnFiltrosWhats_Click(sender As Object, e As EventArgs) Handles BtnFiltrosWhats.Click
        EditarFiltrosPadroes(True)
    End Sub
#End Region

    Private Sub btnVerificaLayout_Click(sender As Object, e As EventArgs) Handles btnVerificaLayout.Click
        ' O layout online é a NFS-e exibida pela própria prefeitura, pela URL de autenticidade do
        ' ambiente escolhido; sem ela, o espelho fica com o layout DevExpress.
        Dim url As String = If(String.IsNullOrWhiteSpace(txtUrlAutenticidade.Text),
                               Prefeituras.RetonaItemPrefeitura(If(chkProducao.Checked, Enumeradores.ItemPrefeitura.UrlAutenticidadeProducao, Enumeradores.ItemPrefeitura.UrlAutenticidadeHomologacao)),
                               txtUrlAutenticidade.Text)
        If String.IsNullOrWhiteSpace(url) Then
            MsgBox($"A prestadora {cbxPrestadora.Text} não disponibiliza layout online da NFS-e.{vbNewLine}Utilize o layout DevExpress.", MsgBoxStyle.Information, "Informação")
        Else
            MsgBox($"Layout online disponível para a prestadora {cbxPrestadora.Text}:{vbNewLine}{url}", MsgBoxStyle.Information, "Informação")
        End If
    End Sub

End Class
End Namespace
