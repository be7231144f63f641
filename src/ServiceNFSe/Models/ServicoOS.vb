' Represents one service line of a work-order sheet and loads those lines from the OSServiços
' table. The shared ObtemServicosOS queries the rows for one sheet number, copies each row into a
' new ServicoOS through its property setters, and returns them as a list. Numeric columns pass
' through Funcoes.NZ with 0 before conversion, and the charge flag arrives from SQL already as
' text. Errors end in a message box rather than an exception, so callers receive a list even when
' the query fails.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Models
Public Class ServicoOS

    Private _CodServico As Integer
    Public Property CodServico() As Integer
        Get
            Return Me._CodServico
        End Get
        Set(ByVal value As Integer)
            Me._CodServico = value
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao() As String
        Get
            Return Me._Descricao
        End Get
        Set(ByVal value As String)
            Me._Descricao = value
        End Set
    End Property

    Private _Quantidade As Integer
    Public Property Quantidade() As Integer
        Get
            Return Me._Quantidade
        End Get
        Set(ByVal value As Integer)
            Me._Quantidade = value
        End Set
    End Property

    Private _Bruto As Decimal
    Public Property Bruto() As Decimal
        Get
            Return Me._Bruto
        End Get
        Set(ByVal value As Decimal)
            Me._Bruto = value
        End Set
    End Property

    ''' <summary>
    ''' Filled straight from the TotalBruto column; this class never computes it from Quantidade and
    ''' Bruto, so the two can disagree if the stored data does.
    ''' </summary>
    Private _TotalBruto As Decimal
    Public Property TotalBruto() As Decimal
        Get
            Return Me._TotalBruto
        End Get
        Set(ByVal value As Decimal)
            Me._TotalBruto = value
        End Set
    End Property

    ''' <summary>
    ''' When filled by ObtemServicosOS this holds the text "Sim" or "Não", not the raw database
    ''' value.
    ''' </summary>
    Private _CobraCliente As String
    Public Property CobraCliente() As String
        Get
            Return Me._CobraCliente
        End Get
        Set(ByVal value As String)
            Me._CobraCliente = value
        End Set
    End Property

    ''' <summary>
    ''' planilhaOS is matched against the Planílha column.
    ''' </summary>
    Public Shared Function ObtemServicosOS(ByVal planilhaOS As Integer) As List(Of ServicoOS)
        Dim listSOS As New List(Of ServicoOS)()

        Try
            Using cmdOS As New SqlCommand("", Funcoes.strConn1)
                ' The CASE turns a NULL or 0 CobraCliente into 'Não' and any other value into
                ' 'Sim'; for example 1 gives 'Sim'.
                cmdOS.CommandText = "SELECT CodServiço,
                                              Descrição,
                                              Quantidade,
                                              Bruto,
                                              TotalBruto,
                                              Case Isnull(CobraCliente,0) When 0 Then 'Não' Else 'Sim' End As CobraCliente
                                       FROM
                                       	      OSServiços
                                       WHERE
                                       	      Planílha = @PlanilhaOS"
                cmdOS.Parameters.AddWithValue("@PlanilhaOS", planilhaOS)

                Dim drOS As SqlDataReader = cmdOS.ExecuteReader()

                Try

                    ' With no matching rows the loop is skipped and the empty list is returned.
                    If drOS.HasRows Then
                        While drOS.Read
                            Dim sOS As New ServicoOS
                            sOS.CodServico = CInt(ServiceNFSe.Util.Funcoes.NZ(drOS("CodServiço"), 0))
                            sOS.Descricao = drOS("Descrição").ToString
                            sOS.Quantidade = CInt(ServiceNFSe.Util.Funcoes.NZ(drOS("Quantidade"), 0))
                            sOS.Bruto = CDec(ServiceNFSe.Util.Funcoes.NZ(drOS("Bruto"), 0))
                            sOS.TotalBruto = CDec(ServiceNFSe.Util.Funcoes.NZ(drOS("TotalBruto"), 0))
                            sOS.CobraCliente = drOS("CobraCliente").ToString

                            listSOS.Add(sOS)
                        End While
                    End If

                Catch ex As Exception

                    Throw ex

                Finally

                    ' Runs whether the loop finishes or throws, so the reader is closed before the
                    ' outer handler shows its message.
                    If Not drOS.IsClosed Then
                        drOS.Close()
                    End If

                End Try
            End Using
        Catch ex As Exception
            ' The exception stops here: rows already added stay in the list, so the caller may get
            ' a partial or empty result with no error signal.
            MsgBox(Funcoes.GetExceptionInfo(ex, "ObtemServicosOS"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return listSOS
    End Function

End Class
End Namespace
