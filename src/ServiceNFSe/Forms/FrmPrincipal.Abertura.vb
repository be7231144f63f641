' Prepares the main form when it loads. It fills the company combo for the current user, starts an
' empty data list, hides the certificate and authenticity labels, disables the by-NFSe option and
' sets a default date range. The last exported XML directory is kept in a property whose setter
' also enables the open-directory button. The form also turns Enter into Tab, and a helper updates
' the status message.
Imports Newtonsoft.Json
Imports System.Data.OleDb
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

    Private Sub FrmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TsLblInformacoes.Text = Funcoes.RetornaInformacaoBarraStatus()
        StsBarraStatus.Refresh()
        ' This stays disabled until DiretorioEnvioXML receives a non-blank path.
        BtnAbrirDiretorioXML.Enabled = False
        Try
            carregarEmpresas(Me.cbxEmpresas, vNOMEUsuario)
            CarregarListaEmBranco(Me.listaDados)

            Me.lbVerAutenticidadeNFSe.Visible = False

            Me.LblCertificadoValido.Visible = False
            Me.LblCertificadoVencido.Visible = False
            Me.LblCertificadoProximoVencimento.Visible = False
            Me.LblDataVencimento.Visible = False

            Me.rdbPorNFSE.Enabled = False
            Me.rdbPorNFSE.Checked = False
            Me.rdbPorNFSE.Visible = False


            '--- Carregar as datas com um intervalo de dias, configurado, anterior da data final
            Me.DataInicialDateTimePicker.Value = Now.AddDays(-If(Funcoes.dadosConfigurador?.IntervaloDataInicialFinal, 0)).Date
            Me.DataFinalDateTimePicker.Value = Now.Date

            If vNOMEUsuario = "ADMIN" Then
                btnSQL.Visible = True
            End If


        Catch ex As Exception
            ' Any setup error is shown to the user and the form still opens.
            MsgBox(GetExceptionInfo(ex, "FrmPrincipal_Load"), MsgBoxStyle.Critical, "Erro")
        End Try

    End Sub

    '-- Propriedade para salvar o diretório do ultimo XML exportado
    Private Property DiretorioEnvioXML As String

        Set(value As String)

            ' A Nothing, empty or whitespace path disables the button again.
            Me.BtnAbrirDiretorioXML.Enabled = (Not String.IsNullOrWhiteSpace(value))

            _DiretorioEnvioXML = value

        End Set
        Get
            Return _DiretorioEnvioXML
        End Get

    End Property

    Private Sub FrmPrincipal_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        If e.KeyChar = Convert.ToChar(Keys.Return) Then

            SendKeys.Send("{TAB}")
            ' Marking the key handled keeps Enter from reaching the control after it is turned
            ' into Tab.
            e.Handled = True

        End If

    End Sub

#Region "..:: MÉTODOS ::.."
    '--- Método para notificar nas mensagens da tela principal a ação sendo executada
    Private Sub AtualizaTextoMensagem(mensagem As String, corTexto As System.Drawing.Color)

        Me.lbMensagem.Text = mensagem

        Me.lbMensagem.ForeColor = corTexto

        ' Repainting now lets the message show before a long synchronous step begins.
        Me.Refresh()

    End Sub

#End Region


End Class
End Namespace
