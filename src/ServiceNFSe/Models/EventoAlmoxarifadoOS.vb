' Loads the stock-room events recorded for one service order. A single parameterized query over
' OSEntregas turns each delivery row's type code into a description and resolves its stock label
' and linked invoice text. Each row is then mapped onto the flat properties below. Errors are
' shown in a dialog instead of being thrown, so callers always get a list back, possibly empty or
' partial.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Models
Public Class EventoAlmoxarifadoOS

    Public Property DataEntrega As Date
    Public Property Ocorrencia As String
    Public Property Estoque As String
    Public Property Nota As String
    Public Property CodProduto As String
    Public Property NomeProduto As String
    Public Property Quantidade As Integer
    Public Property Usuario As String

    ''' <summary>
    ''' Only OSEntregas rows whose Entregando is above zero are returned; rows with null or zero
    ''' quantity never appear. If reading fails midway, the events already added stay in the
    ''' returned list.
    ''' </summary>
    Public Shared Function ObtemEventosAlmoxarifado(planilhaOS As Integer) As List(Of EventoAlmoxarifadoOS)
        Dim lista = New List(Of EventoAlmoxarifadoOS)
        Try
            Using comm As SqlCommand = New SqlCommand("", strConn1)
                ' A Tipo outside the six listed codes yields a NULL Ocorrência, which reaches the
                ' object as an empty string. Estoque is '1-GERAL' when no movement for the
                ' delivery sheet and product has a stock type other than 1; otherwise it is the
                ' type code, a dash and its TiposEstoque name, e.g. code 3 gives "3-" plus that
                ' name. Nota is number-series, with -CANCELADA for status C or -DENEGADA when
                ' Denegada is non-zero, and 'Sem NF' when the delivery has no invoice.
                comm.CommandText = $"SELECT DataEntrega AS Data,
                                   	          Case Tipo
                                   	          	When 'E' Then 'Entrega de Peças para Instalação'
                                   	          	When 'D' Then 'Devolução de Peças Não Instaladas'
                                   	          	When 'C' Then 'Cancelamento de Peças da OS'
                                   	          	When 'R' Then 'Retirada de Equipamento do Cliente'
                                   	          	When 'M' Then 'Cancelamento de Retirada de Equipamento'
                                   	          	When 'T' Then 'Eliminação de Equipamentos a Retirar'
                                   	          End As Ocorrência,
                                   	          Case Isnull((Select Top 1 TipoEstoque From EstoqueMovimento Where TipoEstoque<>1 And Planílha=OSEntregas.PlanílhaEntrega And CodProduto=OSEntregas.CodProduto),0)
                                   	          	When 0 Then '1-GERAL'
                                   	          	Else Cast((Select Top 1 TipoEstoque From EstoqueMovimento Where TipoEstoque<>1 And Planílha=OSEntregas.PlanílhaEntrega And CodProduto=OSEntregas.CodProduto) As nvarchar)
                                   	          		+ '-' + (Select TipoEstoque From TiposEstoque Where CodEstoque=(Select Top 1 TipoEstoque From EstoqueMovimento
                                   	          		Where TipoEstoque<>1 And Planílha=OSEntregas.PlanílhaEntrega And CodProduto=OSEntregas.CodProduto)) End As Estoque,
                                   	          ISNULL((Select Top 1 NúmeroNota+'-'+Série + (Case Status When 'C' Then'-CANCELADA' Else Case Isnull(Denegada,0) When 0 Then '' Else '-DENEGADA' End End)
                                   	          	From NotasFiscaisSaída Where Planílha=OSEntregas.PlanílhaEntrega), 'Sem NF') As Nota,
                                   	          CodProduto,
                                   	          DescreveProduto AS NomeProduto,
                                   	          Entregando AS Quantidade,
                                   	          Usuário	
                                       FROM
                                       	      OSEntregas
                                       WHERE
                                       	      ISNULL(Entregando, 0) > 0
                                       	      AND PlanílhaOS = @PlanilhaOS"

                comm.Parameters.AddWithValue("@PlanilhaOS", planilhaOS)

                Dim oDR = comm.ExecuteReader
                Try
                    With oDR
                        If .HasRows Then
                            Do While oDR.Read
                                Dim eventoAlmox = New EventoAlmoxarifadoOS
                                ' A missing delivery date becomes Date.MinValue rather than
                                ' failing the conversion.
                                eventoAlmox.DataEntrega = CDate(NZ(oDR("Data"), Date.MinValue))
                                eventoAlmox.Ocorrencia = oDR("Ocorrência").ToString()
                                eventoAlmox.Estoque = oDR("Estoque").ToString()
                                eventoAlmox.Nota = oDR("Nota").ToString()
                                eventoAlmox.CodProduto = oDR("CodProduto").ToString()
                                eventoAlmox.NomeProduto = oDR("NomeProduto").ToString()
                                eventoAlmox.Quantidade = CInt(NZ(oDR("Quantidade"), 0))
                                eventoAlmox.Usuario = oDR("Usuário").ToString()
                                lista.Add(eventoAlmox)
                            Loop
                        End If
                    End With
                Catch ex As Exception
                    Throw ex
                Finally
                    ' The reader is closed here even after an error, because strConn1 is also used
                    ' by other commands, and a SqlConnection can't run another command while a
                    ' reader is still open on it.
                    If oDR.IsClosed = False Then oDR.Close()
                End Try
            End Using
        Catch ex As Exception
            ' The inner handler only rethrows, so every failure ends here as an information
            ' dialog.
            MsgBox(GetExceptionInfo(ex, NameOf(ObtemEventosAlmoxarifado)), MsgBoxStyle.Information, "Atenção")
        End Try
        Return lista
    End Function

End Class
End Namespace
