Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Picks the NFS-e that substitutes the one being cancelled (its number is in LBNCancelada): the
''' company's active NFS-e of the current environment. "Substituir" returns the chosen number in
''' retornaNumeroNfse with ValidaServico SubstituirNfse; "Somente cancelar" returns ValidaServico
''' CancelarNfse and no number. Closing otherwise leaves ValidaSair True.
''' </summary>
Public Class FrmSelecionaNotasParaSubstituir
    Inherits Form

    ''' <summary>
    ''' Stays True unless Substituir or Somente cancelar is clicked, so the caller can tell a real
    ''' choice from closing with Sair, Esc or the window's close box.
    ''' </summary>
    Public ValidaSair As Boolean = True
    ''' <summary>
    ''' Defaults to CancelarNfse; only the Substituir path sets SubstituirNfse.
    ''' </summary>
    Public ValidaServico As Enumeradores.Servicos = Enumeradores.Servicos.CancelarNfse
    Public retornaNumeroNfse As String = String.Empty

    ''' <summary>
    ''' The caller must set this label's Text to the number of the NFS-e being cancelled before the
    ''' form loads, because Load reads it to leave that note out of the list.
    ''' </summary>
    Friend WithEvents LBNCancelada As New Label With {.Location = New Point(150, 12), .AutoSize = True, .Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold)}
    ''' <summary>
    ''' Read-only, single-selection, full-row grid, so CurrentRow is the one note the user picked.
    ''' </summary>
    Friend WithEvents gridNotas As New DataGridView With {.Location = New Point(12, 36), .Size = New Size(560, 250), .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .MultiSelect = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Friend WithEvents btnSubstituir As New Button With {.Text = "Substituir", .Location = New Point(254, 296), .Width = 100}
    Friend WithEvents btnSomenteCancelar As New Button With {.Text = "Somente cancelar", .Location = New Point(363, 296), .Width = 100}
    Friend WithEvents btnSair As New Button With {.Text = "Sair", .Location = New Point(472, 296), .Width = 100, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Selecione a NFS-e substituta"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(584, 331)
        Controls.AddRange({New Label With {.Text = "NFS-e a ser cancelada:", .Location = New Point(12, 12), .AutoSize = True},
                           LBNCancelada, gridNotas, btnSubstituir, btnSomenteCancelar, btnSair})
        ' Esc triggers Sair, whose DialogResult Cancel closes the dialog without touching the
        ' public fields.
        CancelButton = btnSair
    End Sub

    Private Sub FrmSelecionaNotasParaSubstituir_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim tabela As New DataTable
        ' The column aliases become the grid's column names, so "NFS-e" must stay in step with the
        ' name that btnSubstituir_Click reads.
        Using cmd As New SqlCommand("SELECT NumeroNFSe AS [NFS-e], NumeroRPS AS [RPS], SerieRPS AS [Série], DataEmissaoNFSe AS [Emissão]
                                       FROM RPS
                                      WHERE CodEmpresa = @CodEmpresa AND RPSProducao = @RPSProducao AND StatusRps = 'A'
                                        AND NumeroNFSe > 0 AND NumeroNFSe <> @NumeroNFSe
                                      ORDER BY NumeroNFSe DESC", Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@CodEmpresa", Funcoes.vCODEMPRESA)
            cmd.Parameters.AddWithValue("@RPSProducao", Funcoes.dadosConfigurador.AmbienteProducao)
            ' Val reads leading digits and gives 0 for empty or non-numeric text; since the query
            ' already needs NumeroNFSe > 0, a 0 here excludes nothing.
            cmd.Parameters.AddWithValue("@NumeroNFSe", Val(LBNCancelada.Text))
            Using da As New SqlDataAdapter(cmd)
                ' Fill opens a closed connection for the read and closes it again afterwards.
                da.Fill(tabela)
            End Using
        End Using
        gridNotas.DataSource = tabela
    End Sub

    ''' <summary>
    ''' Also handles CellDoubleClick, so double-clicking a row does the same as the button.
    ''' </summary>
    Private Sub btnSubstituir_Click(sender As Object, e As EventArgs) Handles btnSubstituir.Click, gridNotas.CellDoubleClick
        ' CurrentRow is Nothing when the query returned no rows.
        If gridNotas.CurrentRow Is Nothing Then
            MsgBox("Selecione a NFS-e substituta!", vbInformation, "Informação")
            Exit Sub
        End If
        retornaNumeroNfse = gridNotas.CurrentRow.Cells("NFS-e").Value.ToString()
        ValidaServico = Enumeradores.Servicos.SubstituirNfse
        ValidaSair = False
        ' Setting DialogResult on a modal form closes it, and ShowDialog returns OK.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub btnSomenteCancelar_Click(sender As Object, e As EventArgs) Handles btnSomenteCancelar.Click
        ' Cleared so the caller never gets a number picked earlier.
        retornaNumeroNfse = String.Empty
        ValidaServico = Enumeradores.Servicos.CancelarNfse
        ValidaSair = False
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
