Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Look-up window. Pesquisar runs the search and returns the window with QuantidadeRegistros rows;
''' the caller shows it when there is any. The user picks a row and Retorno gets its code; with no
''' row found or no choice Retorno stays -1.
''' </summary>
Public Class FrmBusca
    Inherits Form

    Public Property QuantidadeRegistros As Integer
    Public Property Retorno As Object = -1

    Friend WithEvents gridResultado As New DataGridView With {.Location = New Point(12, 12), .Size = New Size(660, 300), .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .MultiSelect = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Friend WithEvents btnSelecionar As New Button With {.Text = "Selecionar", .Location = New Point(516, 322)}
    Friend WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(597, 322), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Pesquisa"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(684, 357)
        Controls.AddRange({gridResultado, btnSelecionar, btnCancelar})
        AcceptButton = btnSelecionar
        CancelButton = btnCancelar
    End Sub

    ''' <summary>
    ''' Clientes: parametros(0) is a client code (or the "code | name" text the caller shows) or a
    ''' part of the name, trade name or CPF/CNPJ.
    ''' </summary>
    Public Shared Function Pesquisar(tipo As TipoBusca, parametros As String()) As FrmBusca
        Dim frm As New FrmBusca
        Dim texto As String = If(parametros IsNot Nothing AndAlso parametros.Length > 0, parametros(0), String.Empty).Split("|"c)(0).Trim()
        Dim tabela As New DataTable

        Select Case tipo
            Case TipoBusca.Clientes
                frm.Text = "Pesquisa de Clientes"
                Using cmd As New SqlCommand(String.Empty, Funcoes.strConn1)
                    If IsNumeric(texto) Then
                        cmd.CommandText = "SELECT CodCliente AS Código, Nome, Fantasia, CGCCPF AS [CPF/CNPJ], Cidade FROM Clientes WHERE CodCliente = @Codigo ORDER BY Nome"
                        cmd.Parameters.AddWithValue("@Codigo", CInt(Val(texto)))
                    Else
                        cmd.CommandText = "SELECT CodCliente AS Código, Nome, Fantasia, CGCCPF AS [CPF/CNPJ], Cidade FROM Clientes WHERE Nome LIKE @Texto OR Fantasia LIKE @Texto OR CGCCPF LIKE @Texto ORDER BY Nome"
                        cmd.Parameters.AddWithValue("@Texto", $"%{texto}%")
                    End If
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(tabela)
                    End Using
                End Using
        End Select

        frm.gridResultado.DataSource = tabela
        frm.QuantidadeRegistros = tabela.Rows.Count
        Return frm
    End Function

    Private Sub btnSelecionar_Click(sender As Object, e As EventArgs) Handles btnSelecionar.Click, gridResultado.CellDoubleClick
        If gridResultado.CurrentRow Is Nothing Then Exit Sub
        Retorno = gridResultado.CurrentRow.Cells(0).Value
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
