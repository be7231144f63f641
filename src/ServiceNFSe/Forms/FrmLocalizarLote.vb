Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Finds the lots of the chosen company (vCODEMPRESA) by lot number, RPS number or NFS-e number,
''' and lists the lots found with their RPSs (EnviosLoteRPS with RPS).
''' </summary>
Public Class FrmLocalizarLote
    Inherits Form

    ''' <summary>
    ''' The three radio buttons share the form as their container, so exactly one is checked, and
    ''' the lot number is the default.
    ''' </summary>
    Friend WithEvents rdbPorLote As New RadioButton With {.Text = "Nº do Lote", .Location = New Point(12, 12), .AutoSize = True, .Checked = True}
    Friend WithEvents rdbPorRPS As New RadioButton With {.Text = "Nº do RPS", .Location = New Point(110, 12), .AutoSize = True}
    Friend WithEvents rdbPorNFSe As New RadioButton With {.Text = "Nº da NFS-e", .Location = New Point(208, 12), .AutoSize = True}
    Friend WithEvents txtNumero As New TextBox With {.Location = New Point(320, 10), .Width = 150}
    Friend WithEvents btnLocalizar As New Button With {.Text = "Localizar", .Location = New Point(480, 8), .Width = 90}
    Friend WithEvents gridLotes As New DataGridView With {.Location = New Point(12, 40), .Size = New Size(760, 310), .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
        .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents lbRegistros As New Label With {.Location = New Point(12, 358), .AutoSize = True, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}

    Public Sub New()
        Text = "Localizar Lote"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(784, 380)
        Controls.AddRange({rdbPorLote, rdbPorRPS, rdbPorNFSe, txtNumero, btnLocalizar, gridLotes, lbRegistros})
        ' Pressing Enter in the number box runs the search.
        AcceptButton = btnLocalizar
    End Sub

    Private Sub btnLocalizar_Click(sender As Object, e As EventArgs) Handles btnLocalizar.Click
        ' A company code of 0 means that no company has been chosen.
        If Funcoes.vCODEMPRESA = 0 Then
            MsgBox("Selecione a empresa!", vbInformation, "Informação")
            Exit Sub
        End If
        ' Val reads only the leading number, so "12abc" searches 12, while "abc" and "0" both give
        ' 0 and are rejected here.
        If Val(txtNumero.Text) = 0 Then
            MsgBox("Informe o número a localizar!", vbInformation, "Informação")
            txtNumero.Focus()
            Exit Sub
        End If

        ' The filter is always one of three fixed column names and never user text, so the
        ' concatenation only chooses the column, and the typed number goes through @Numero.
        Dim filtro As String = If(rdbPorLote.Checked, "E.NumeroLote", If(rdbPorRPS.Checked, "R.NumeroRPS", "R.NumeroNFSe"))
        Dim tabela As New DataTable
        ' With the LEFT JOIN, a lot with no RPS still gives one row with null RPS columns, and a
        ' lot with several RPSs gives one row per RPS. When filtering by RPS or NFS-e, the WHERE
        ' on R keeps only the matching RPS rows of each lot. The newest envio comes first.
        Using cmd As New SqlCommand("SELECT E.NumeroLote AS [Lote], E.CodEnvioLoteRPS AS [Cód. Envio], E.DataRecebimento AS [Data], E.Protocolo, E.Status,
                                            E.LoteProducao AS [Produção], R.NumeroRPS AS [RPS], R.SerieRPS AS [Série], R.NumeroNFSe AS [NFS-e], R.StatusRps AS [Status RPS]
                                       FROM EnviosLoteRPS E LEFT JOIN RPS R ON R.CodEnvioLoteRPS = E.CodEnvioLoteRPS AND R.CodEmpresa = E.CodEmpresa
                                      WHERE E.CodEmpresa = @CodEmpresa AND " & filtro & " = @Numero
                                      ORDER BY E.CodEnvioLoteRPS DESC, R.NumeroRPS", Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@CodEmpresa", Funcoes.vCODEMPRESA)
            ' Val returns a Double, so "42" is sent as 42.0 and AddWithValue infers the parameter
            ' type from that Double.
            cmd.Parameters.AddWithValue("@Numero", Val(txtNumero.Text))
            Using da As New SqlDataAdapter(cmd)
                da.Fill(tabela)
            End Using
        End Using

        gridLotes.DataSource = tabela
        ' The count is of result rows, one per RPS, not of distinct lots.
        lbRegistros.Text = $"{tabela.Rows.Count} registro(s) encontrado(s)."
        If tabela.Rows.Count = 0 Then MsgBox("Nenhum lote encontrado!", vbInformation, "Informação")
    End Sub

End Class
End Namespace
