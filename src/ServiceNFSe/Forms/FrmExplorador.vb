Imports ServiceNFSe.Models.BuscarArquivosBucket

Namespace Forms
''' <summary>
''' Lists the files of a folder or bucket prefix (pasta), as the caller gives them, with "Abrir" and
''' "Remover". The caller gives what opening and removing a file by its name do (abrir, remover);
''' a removed file leaves the list.
''' </summary>
Public Class FrmExplorador
    Inherits Form

    Private ReadOnly _abrir As Action(Of String)
    Private ReadOnly _remover As Action(Of String)
    ''' <summary>
    ''' A BindingList makes the grid drop a row as soon as its item is removed, with no rebinding.
    ''' </summary>
    Private ReadOnly _arquivos As ComponentModel.BindingList(Of Arquivos)

    Friend WithEvents lbPasta As New Label With {.Location = New Point(12, 12), .AutoSize = True}
    Friend WithEvents gridArquivos As New DataGridView With {.Location = New Point(12, 36), .Size = New Size(660, 320), .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .MultiSelect = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents btnAbrir As New Button With {.Text = "Abrir", .Location = New Point(516, 366), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents btnRemover As New Button With {.Text = "Remover", .Location = New Point(597, 366), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    Public Sub New(pasta As String, arquivos As IEnumerable(Of Arquivos), abrir As Action(Of String), remover As Action(Of String))
        _abrir = abrir
        _remover = remover
        ' ToList builds a new list from the caller's files, so removals do not change the caller's
        ' collection, and a Nothing argument gives an empty grid.
        _arquivos = New ComponentModel.BindingList(Of Arquivos)(If(arquivos, New List(Of Arquivos)).ToList())
        Text = "Explorador de arquivos"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(684, 401)
        lbPasta.Text = $"Pasta: {pasta}"
        ' btnRemover_Click calls _remover without checking it, so it relies on this button being
        ' disabled when no remover is given.
        btnRemover.Enabled = remover IsNot Nothing
        Controls.AddRange({lbPasta, gridArquivos, btnAbrir, btnRemover})
        gridArquivos.DataSource = _arquivos
    End Sub

    ''' <summary>
    ''' Shows the notice itself and returns Nothing when there is no current row, so both callers
    ''' only need to stop on Nothing.
    ''' </summary>
    Private Function ArquivoSelecionado() As Arquivos
        If gridArquivos.CurrentRow Is Nothing Then
            MsgBox("Nenhum arquivo selecionado.", MsgBoxStyle.Information, "Atenção")
            Return Nothing
        End If
        ' The bound item is the same instance held in _arquivos, which lets btnRemover_Click pass
        ' it straight to Remove.
        Return DirectCast(gridArquivos.CurrentRow.DataBoundItem, Arquivos)
    End Function

    ''' <summary>
    ''' Double-clicking a grid cell opens the current file in the same way as the button.
    ''' </summary>
    Private Sub btnAbrir_Click(sender As Object, e As EventArgs) Handles btnAbrir.Click, gridArquivos.CellDoubleClick
        Dim arquivo = ArquivoSelecionado()
        If arquivo Is Nothing OrElse _abrir Is Nothing Then Exit Sub
        ' An exception from the caller's action is shown as a message, and the window stays open.
        Try
            _abrir(arquivo.NomeArquivo)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

    Private Sub btnRemover_Click(sender As Object, e As EventArgs) Handles btnRemover.Click
        Dim arquivo = ArquivoSelecionado()
        If arquivo Is Nothing Then Exit Sub
        If MsgBox($"Confirma a remoção do arquivo '{arquivo.NomeArquivo}'?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Confirmação") = MsgBoxResult.No Then Exit Sub
        Try
            ' The row is removed only after the remover returns, so if it throws, the file stays
            ' in the list.
            _remover(arquivo.NomeArquivo)
            _arquivos.Remove(arquivo)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

End Class
End Namespace
