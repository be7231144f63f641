' Re-sorts the shared email list when a column header is clicked in either of the two grids, then
' rebinds and marks the grid on the active tab. The tab index decides which grid is read and
' refreshed, so the clicked column must belong to the grid on the selected tab. The fields holding
' the last sorted column name and its direction are shared by both grids. Each sort replaces the
' list with a new ordered copy, so both grids see the new order the next time they bind.
Imports BrasilNFSe
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports ServiceNFSe.Classes
Imports ServiceNFSe.Classes.Relatorios
Imports ServiceNFSe.Controladores.Emails

Namespace Forms
Partial Public Class FrmEnvioMensagens
    Inherits System.Windows.Forms.Form

#Region "Grid"

    Private Sub DgvDados_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles _
        DgvDados.ColumnHeaderMouseClick, DgvDadosWhats.ColumnHeaderMouseClick

        Dim nomeColuna As String
        ' Tab 0 is DgvDados and any other tab is DgvDadosWhats, and e.ColumnIndex is read from
        ' that grid.
        nomeColuna = If(TabControl.SelectedIndex.Equals(0), DgvDados.Columns(e.ColumnIndex).Name,
                        DgvDadosWhats.Columns(e.ColumnIndex).Name)
        ' Clicking the same column again flips the direction, and a different column always starts
        ' descending. For example, clicking the client code once sorts descending, a second click
        ' sorts ascending and a third sorts descending again.
        If (nomeColuna.Equals(_nomeUltimaColuna)) Then
            _sentidoCrescente = Not _sentidoCrescente
        Else
            _sentidoCrescente = False
        End If

        ' This is stored before the Select, so a click on a column that cannot be sorted still
        ' resets the toggle for the next column clicked.
        _nomeUltimaColuna = nomeColuna

        Select Case nomeColuna

            Case TxtCodigoCliente.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.CodigoCliente).ToList(),
                       _listaEmails.OrderBy(Function(x) x.CodigoCliente).ToList())

            Case TxtNomeCliente.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.RazaoSocial).ToList(),
                       _listaEmails.OrderBy(Function(x) x.RazaoSocial).ToList())

            Case TxtPara.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.EnderecosEmail).ToList(),
                       _listaEmails.OrderBy(Function(x) x.EnderecosEmail).ToList())

            Case TxtCC.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.EnderecosCC).ToList(),
                       _listaEmails.OrderBy(Function(x) x.EnderecosCC).ToList())

            Case TxtCCO.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.EnderecosCCO).ToList(),
                       _listaEmails.OrderBy(Function(x) x.EnderecosCCO).ToList())

            ' Padding to nine zeros makes numeric strings sort by value as text, so "42" becomes
            ' "000000042" and comes before "000000100". Values longer than nine characters are not
            ' padded and compare as plain text.
            Case TxtNumeroLote.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.NumeroLote.PadLeft(9, "0"c)).ToList(),
                       _listaEmails.OrderBy(Function(x) x.NumeroLote.PadLeft(9, "0"c)).ToList())

            Case TxtNumeroRPS.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.NumeroRPS.PadLeft(9, "0"c)).ToList(),
                       _listaEmails.OrderBy(Function(x) x.NumeroRPS.PadLeft(9, "0"c)).ToList())

            Case TxtNumeroNFSe.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.NumeroNFSe.PadLeft(9, "0"c)).ToList(),
                       _listaEmails.OrderBy(Function(x) x.NumeroNFSe.PadLeft(9, "0"c)).ToList())

            Case TxtNumeroReciboLocacao.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.NumeroReciboLocacao.PadLeft(9, "0"c)).ToList(),
                       _listaEmails.OrderBy(Function(x) x.NumeroReciboLocacao.PadLeft(9, "0"c)).ToList())

            ' This date is ordered by its own type's comparison, with no padding.
            Case txtDataEmissaoDuplicata.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.DataEmissaoDuplicata).ToList(),
                       _listaEmails.OrderBy(Function(x) x.DataEmissaoDuplicata).ToList())

            Case txtChaveSigma.Name
                _listaEmails =
                    If(Not _sentidoCrescente,
                       _listaEmails.OrderByDescending(Function(x) x.ChaveSigma.PadLeft(9, "0"c)).ToList(),
                       _listaEmails.OrderBy(Function(x) x.ChaveSigma.PadLeft(9, "0"c)).ToList())

            ' For any other column the list and the grid stay as they were, and no glyph is set.
            Case Else
                Exit Sub

        End Select

        If TabControl.SelectedIndex.Equals(0) Then

            ' The binding is cleared first so the grid drops its current rows before it binds the
            ' re-sorted list.
            DgvDados.DataSource = Nothing

            DgvDados.DataSource = _listaEmails

            ' The glyph follows the direction of the sort just applied. Glyphs on other columns
            ' are not cleared.
            DgvDados.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection =
                    If(_sentidoCrescente, SortOrder.Ascending, SortOrder.Descending)
        Else

            DgvDadosWhats.DataSource = Nothing

            DgvDadosWhats.DataSource = _listaEmails

            ' The WhatsApp grid gets the same glyph rule as the email grid.
            DgvDadosWhats.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection =
                    If(_sentidoCrescente, SortOrder.Ascending, SortOrder.Descending)
        End If

        ' The form is repainted so the new order and glyph show at once.
        Refresh()
    End Sub

#End Region

End Class
End Namespace
