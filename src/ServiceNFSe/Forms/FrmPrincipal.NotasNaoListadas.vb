' Fills a ListView with outgoing invoices (RPS) for one company and series within a date range, in
' three service modes. It first counts RPS records already stored for the same filter. If any
' exist and the confirmation message is enabled, it warns the user and narrows the main query to
' exclude them. The main query is then read row by row into list items. It returns the number of
' items added, or zero when nothing matched or an error occurred.
Imports System.Data.SqlClient
Imports System.IO.StringReader
Imports ServiceNFSe.Util
Imports System.Threading.Thread
Imports ServiceNFSe.SdtNFe
Imports ServiceNFSe.RetornoPaulistanaGerarNota
Imports System.ServiceModel
Imports System.Reflection
Imports ServiceNFSe.NFEletronica

Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Web.Services.Protocols
Imports System.Web.Services
Imports System.Data.SqlClient.SqlException
Imports ServiceNFSe.RetornoBauru
Imports System.Reflection.Emit
Imports DevExpress.XtraEditors.TextEdit.TextEditCustomDisplayTextEventArgs
Imports ServiceNFSe.RetornoCampoGrande
Imports ServiceNFSe.RetornoBelemWS
Imports DevExpress.XtraEditors.XtraMessageBox
Imports System.Web
Imports System.Diagnostics.Eventing.Reader

Namespace Forms
Partial Public Class FrmPrincipal
	Inherits System.Windows.Forms.Form

#Region "CARREGA AS CONSULTAS"
	''' <summary>
	''' For any other TipoServico the list is left untouched and zero is returned. In the handled
	''' modes both dates must be convertible by CDate; otherwise the exception is caught and zero is
	''' returned.
	''' </summary>
	Private Function CarregarConsultaNotasNaoListadas(ByVal CodEmpresa As String, ByVal Lista As ListView, ByVal TipoServico As String, Optional ByVal Serie As String = "", Optional ByVal DataInicial As String = "", Optional ByVal DataFinal As String = "", Optional ByVal exibirMensagemConferencia As Boolean = True) As Integer
		Funcoes.gravarLogErrosProcessos("", System.Reflection.MethodBase.GetCurrentMethod.Name)

		Dim StrSQL As String = String.Empty
		Dim oCmd As New SqlCommand
		Dim oDr As SqlDataReader = Nothing
		Dim Item As New ListViewItem
		Dim iTotalRegistro As Integer = 0
		Dim strStatusDescription As String = String.Empty
		' Uses ">=" when the configurator allows a zero ISS base or the unit is "359", so
		' zero-base invoices are included; otherwise only invoices with a positive base are
		' listed.
		Dim strFiltroBaseISS As String = String.Format(" (ISNULL(NFS.BaseISS,0.00){0}0.00) ", If((Funcoes.dadosConfigurador.PermiteBaseISSZerada = True OrElse Funcoes.dadosEmpresa.Unidade = "359"), ">=", ">"))
		Try
			If TipoServico = "Enviar Lote Rps" Or TipoServico = "Gerar Arquivo para Exportação" Or TipoServico = "Gerar Nota" Then
				With Lista
					.Clear()
					.GridLines = True
					.FullRowSelect = True
					.View = View.Details

					.Columns.Clear()

					.Columns.Add("Empresa", 60, HorizontalAlignment.Left)
					.Columns.Add("Cliente", 352, HorizontalAlignment.Left)
					.Columns.Add("Número Rps", 85, HorizontalAlignment.Right)
					.Columns.Add("Valor NF", 60, HorizontalAlignment.Right)
					.Columns.Add("Série", 50, HorizontalAlignment.Right)
					.Columns.Add("Dt Emissão", 80, HorizontalAlignment.Right)
					' This optional column must stay paired with the optional subitem added per
					' row below, so that values line up under their headers.
					If Funcoes.dadosConfigurador.UtilizaDataMovimentoParaEmissao Then
						.Columns.Add("Dt Movimento", 90, HorizontalAlignment.Right)
					End If

					.Refresh()
				End With

				' Both dates are cut to midnight and the query uses "< DataFinal". For example, a
				' final date of the 10th becomes "< the 10th 00:00:00", so invoices issued on the
				' 10th itself are not listed.
				DataInicial = Format(CDate(DataInicial), "yyyy/MM/dd 00:00:00")
				DataFinal = Format(CDate(DataFinal), "yyyy/MM/dd 00:00:00")

				StrSQL = "SELECT NFS.Empresa, NFS.Cliente, NFS.DataEmissão, NFS.DataMovimento, NFS.Série, CAST(NFS.NúmeroNota AS Numeric(18,0)) AS NúmeroNota, NFS.ValorNF, NFS.TotalAcrescimo, CLI.Nome AS NomeCliente, NFS.DataMovimento" &
										" FROM NotasFiscaisSaída AS NFS INNER JOIN Clientes AS CLI ON NFS.Cliente=CLI.CodCliente" &
										" WHERE NFS.DataEmissão >='" & DataInicial & "' AND NFS.DataEmissão <'" & DataFinal & "' AND " & strFiltroBaseISS & "AND NFS.Empresa=@Empresa AND NFS.Série =@Serie AND " & If(cbListarRpsCancelado.Checked, "(NFS.Status='A' Or NFS.Status='C') ", "NFS.Status='A' ") & "AND NFS.PlaSubstituída IS NULL" &
										" ORDER BY NúmeroNota"

				' Counts RPS rows for the current environment and company that join to invoices
				' matching the same date, series, status and ISS filters. If NZ yields Nothing,
				' the main query runs unchanged.
				Dim dr_countrps As DataRowCollection = Funcoes.NZ(Funcoes.retornarResultadoSELECT("SELECT COUNT(*) AS Quant FROM RPS AS RP INNER JOIN NotasFiscaisSaída AS NFS ON RP.NumeroRPS=NFS.NúmeroNota AND NFS.Série=RP.SerieRPS AND " & strFiltroBaseISS & "" &
															   "WHERE RP.RPSProducao='" & Funcoes.dadosConfigurador.AmbienteProducao.ToString & "' AND RP.CodEmpresa=" & Val(CodEmpresa) & " AND NFS.DataEmissão >='" & DataInicial & "' AND NFS.DataEmissão <'" & DataFinal & "' AND NFS.PlaSubstituída IS NULL AND NFS.Série='" & Serie.Replace("'", "''") & "' AND " & If(cbListarRpsCancelado.Checked, "(NFS.Status='A' Or NFS.Status='C') ", "NFS.Status='A' ")), Nothing)
				If Not IsNothing(dr_countrps) Then
					' The exclusion is added only when the message is shown. With
					' exibirMensagemConferencia set to False, already stored RPS remain in the
					' list.
					If exibirMensagemConferencia AndAlso dr_countrps(0)("Quant") > 0 Then
						MsgBox("Neste filtro contém RPS's já transmitidos ao WeBService!" & vbNewLine & "Serão listados somente RPS's ainda não transmitidos.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Informação")
						' Replacing the ORDER BY text appends the NOT IN subquery to the end of
						' the WHERE clause. The subquery is correlated on number and series, so an
						' invoice is dropped only if its own RPS exists.
						StrSQL = StrSQL.Replace("ORDER BY NúmeroNota", " AND NFS.NúmeroNota NOT IN (SELECT TOP 1 NUMERORPS FROM RPS WHERE NumeroRPS=NFS.NúmeroNota AND SerieRPS=NFS.Série AND " & If(cbListarRpsCancelado.Checked, "(NFS.Status='A' Or NFS.Status='C') ", "NFS.Status='A' ") & "AND RPS.CodEmpresa=" & Val(CodEmpresa) & " AND RPS.RPSProducao='" & Funcoes.dadosConfigurador.AmbienteProducao.ToString & "') ORDER BY NúmeroNota")
					End If
				End If

				With oCmd
					.Connection = Funcoes.strConn1
					.CommandText = StrSQL
					.CommandType = CommandType.Text
					.CommandTimeout = 10000
					.Parameters.AddWithValue("@Empresa", CodEmpresa)
					.Parameters.AddWithValue("@Serie", Serie)
					oDr = .ExecuteReader
				End With

				If oDr.HasRows = True Then
					While oDr.Read

						With Lista.Items.Add(Format(oDr("Empresa"), "0000"))
							.SubItems.Add(oDr("Cliente").ToString.PadLeft(7, "0"c) & " - " & oDr("NomeCliente").ToString)
							.SubItems.Add(oDr("NúmeroNota").ToString)
							' Shows TotalAcrescimo instead of ValorNF when the company adds
							' financial surcharges to the ISS base.
							.SubItems.Add(Format(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, oDr("TotalAcrescimo"), oDr("ValorNF")), "0.00"))
							.SubItems.Add(oDr("Série").ToString)
							.SubItems.Add(Format(oDr("DataEmissão"), "dd/MM/yyyy"))
							If Funcoes.dadosConfigurador.UtilizaDataMovimentoParaEmissao Then
								.SubItems.Add(Format(oDr("DataMovimento"), "dd/MM/yyyy"))
							End If
						End With

						iTotalRegistro += 1
					End While

					Funcoes.ZebrarListView(listaDados)
					Funcoes.destacarTextoListView(listaDados, False)
				Else
					' The Finally block still runs on this early return and closes the reader.
					Return (0)
				End If
			End If

		Catch ex As Exception
			MsgBox(Funcoes.GetExceptionInfo(ex, "CarregarConsultas"), MsgBoxStyle.Critical, "Erro")
			Return (0)
		Finally
			' The command is disposed only when a reader was actually opened.
			If Not oDr Is Nothing Then
				oDr.Close()
				oCmd.Dispose()
				oDr = Nothing
				oCmd = Nothing
			End If
		End Try

		Return (iTotalRegistro)
	End Function
#End Region

End Class
End Namespace
