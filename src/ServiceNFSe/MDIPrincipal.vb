''' <summary>
''' The main window: an MDI container whose menus open the program's windows as its children.
''' </summary>
Public Class MDIPrincipal
    Inherits Form

    ''' <summary>
    ''' Set before a window ends the program on purpose (e.g. a refused release key), so closing
    ''' does not ask for confirmation.
    ''' </summary>
    Public Shared Property FinalizarSistema As Boolean

    Friend WithEvents MenuPrincipal As New MenuStrip()

    Public Sub New()
        Text = "Service NFS-e"
        IsMdiContainer = True
        Size = New Size(1024, 700)
        WindowState = FormWindowState.Maximized
        MainMenuStrip = MenuPrincipal
        Controls.Add(MenuPrincipal)
        AdicionarMenu(Of Forms.FrmPrincipal)("Transações")
        AdicionarMenu(Of Forms.FrmConfiguracoesNFSe)("Editar Dados da Prestadora")
        AdicionarMenu(Of FrmVincularNFSeRPS)("Vincular NFS-e ao RPS")
        AdicionarMenu(Of Forms.FrmEnvioMensagens)("Envio de Mensagens")
    End Sub

    ''' <summary>
    ''' Adds a top-level menu item that opens a new window of type T as a child of this one.
    ''' </summary>
    Private Sub AdicionarMenu(Of T As {Form, New})(texto As String)
        MenuPrincipal.Items.Add(New ToolStripMenuItem(texto, Nothing, Sub() Util.novoForm(New T(), Me)))
    End Sub

    Private Sub MDIPrincipal_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not FinalizarSistema AndAlso e.CloseReason = CloseReason.UserClosing AndAlso
           MsgBox("Deseja sair do sistema?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Service NFS-e") = MsgBoxResult.No Then
            e.Cancel = True
        End If
    End Sub

End Class
