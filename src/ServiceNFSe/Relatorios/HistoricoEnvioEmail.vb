' Writes a PDF history of sent messages, with one block per record. MontarRelatorioEnvioEmail owns
' the file, document and writer. It opens the document, hands it to
' GerarLayoutRelatorioEnvioEmailPadrao, then closes it. The layout adds a title table, then one
' four-column table per HistoricoEnvioEmail holding one text cell. EnviaWhatsapp is passed down
' unchanged and picks the title, the recipient field, and whether CC, CCO, subject and action
' appear.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports ServiceNFSe.Util

Namespace Relatorios
Public Class HistoricoEnvioEmail
	
	''' <summary>
	''' Every property starts as String.Empty, so unset fields print blank and the later Replace
	''' call does not meet Nothing for them.
	''' </summary>
	Public Property ProcessoFinalizado As String = String.Empty
	Public Property TipoMensagem As String = String.Empty
	Public Property Processo As String = String.Empty
	Public Property Acao As String = String.Empty
	Public Property DataHoraProcesso As String = String.Empty
	Public Property AssuntoEmail As String = String.Empty
	Public Property Email As String = String.Empty
	Public Property CC As String = String.Empty
	Public Property CCO As String = String.Empty
	Public Property NumeroLote As String = String.Empty
	Public Property NumeroRPS As String = String.Empty
	Public Property NumeroNFSe As String = String.Empty
	Public Property NumeroReciboLocacao As String = String.Empty
	Public Property DescreveArquivosEnviados As String = String.Empty
	Public Property MensagemEmail As String = String.Empty
	Public Property Contatos As String = String.Empty

	Public Shared Sub MontarRelatorioEnvioEmail(listaEnvioEmail As List(Of HistoricoEnvioEmail), localGravacao As String, EnviaWhatsapp As Boolean)
		Using doc As New Document(PageSize.A4, 10, 10, 10, 10)
			' FileMode.Create overwrites any existing file at localGravacao.
			Using fs As New IO.FileStream(localGravacao, IO.FileMode.Create)
				' The writer must be bound to the document before Open so that later content
				' reaches fs; Close finishes the PDF while fs is still open.
				Using writer As PdfWriter = PdfWriter.GetInstance(doc, fs)
					doc.Open()
					GerarLayoutRelatorioEnvioEmailPadrao(doc, listaEnvioEmail, EnviaWhatsapp)
					doc.Close()
				End Using
			End Using
		End Using
	End Sub

	Private Shared Sub GerarLayoutRelatorioEnvioEmailPadrao(ByRef doc As Document, listaEnvioEmail As List(Of HistoricoEnvioEmail), EnviaWhatsapp As Boolean)

		Dim TamanhoFonteGeral As Integer = 15

		Dim cTable = New PdfPTable(1)
		With cTable
			.WidthPercentage = 100
			.SpacingAfter = 0
			.SpacingBefore = 0
		End With
		cTable.AddCell(ITextSharpHelper.GerarCelulaPdfFrase(If(EnviaWhatsapp, "Histórico do Envio de E-Mail", "Histórico do Envio de Mensagens"), 1, 1, 10, 10, 0, ITextSharpHelper.FonteCabecalho, 0, 0))
		doc.Add(cTable)

		' An empty list yields a PDF holding only the title.
		For Each historico In listaEnvioEmail


			Dim tabelaHistorico = New PdfPTable(4)
			Dim campos = String.Empty
			With tabelaHistorico
				.SetWidths(New Single() {12, 28, 30, 30})
				.WidthPercentage = 100
				.SpacingAfter = 1
				.SpacingBefore = 1
				' Builds three lines joined by vbNewLine: recipients, then document numbers and
				' process, then status.
				campos = String.Format("Data: {0} || Para: {1}", historico.DataHoraProcesso, If(EnviaWhatsapp, historico.Email, historico.Contatos))
				If Not EnviaWhatsapp Then
					' Extra fields are appended only when not blank; e.g. blank CC and CCO with
					' subject "X" gives "Data: d || Para: c|| Assunto: X".
					If Not String.IsNullOrWhiteSpace(historico.CC) Then campos += String.Format("|| CC: {0}", historico.CC)
					If Not String.IsNullOrWhiteSpace(historico.CCO) Then campos += String.Format("|| CCO:{0}", historico.CCO)
					If Not String.IsNullOrWhiteSpace(historico.AssuntoEmail) Then campos += String.Format("|| Assunto: {0}", historico.AssuntoEmail)
				End If
				campos += String.Format("{0}RPS: {1} || NFS-e: {2} || Lote: {3} || Recibo: {4}", vbNewLine, historico.NumeroRPS, historico.NumeroNFSe, historico.NumeroLote, historico.NumeroReciboLocacao)
				campos += String.Format(" || Processo: {0} {1}", historico.Processo, If(Not EnviaWhatsapp, String.Format("|| Ação: {0}", historico.Acao), String.Empty))

				' Line breaks in DescreveArquivosEnviados become ", " so the file list stays on
				' the status line.
				campos += String.Format("{0}Status: {1} - {2}", vbNewLine, historico.TipoMensagem, historico.DescreveArquivosEnviados.Replace(vbNewLine, ", "))
				campos += String.Format(" || {0} - {1}", historico.ProcessoFinalizado, historico.MensagemEmail)

				.AddCell(ITextSharpHelper.GerarCelulaPdfFrase(campos, 0, 1, 4, 4, TamanhoFonteGeral, ITextSharpHelper.FontePequenaNegrito, 4, 0))
			End With

			doc.Add(tabelaHistorico)

		Next

	End Sub

End Class
End Namespace
