' Builds the list of receivable instalments for an issued invoice. It joins ContasReceber with
' NotasFiscaisSaída on number, series and company, using the company held in the shared
' dadosEmpresa.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Imports System.Globalization

Namespace Models
    Public Class FaturasNota
        Public Property Numero As String
        Public Property Vencimento As Date
        Public Property Valor As Double

        ''' <summary>
        ''' Returns an empty list when nothing matches. The NOLOCK hints read without waiting on
        ''' locks, so uncommitted rows may appear.
        ''' </summary>
        Public Shared Function ListaFaturas(ByVal numeroRps As String, ByVal serie As String) As List(Of FaturasNota)
            Dim listaFaturasNota As New List(Of FaturasNota)
            Using cmd As New SqlCommand
                cmd.CommandText = "SELECT C.Número, C.Letra, C.Vencimento, C.ValorDuplicata FROM ContasReceber C WITH (NOLOCK), NotasFiscaisSaída N WITH (NOLOCK)
                                   WHERE C.NotaFiscal=@NotaFiscal AND C.Empresa=@Empresa AND C.Série=@Serie AND N.NúmeroNota=C.NotaFiscal AND N.Série=C.Série AND N.Empresa=C.Empresa;"
                cmd.Connection = strConn1
                cmd.Parameters.AddWithValue("@NotaFiscal", numeroRps)
                ' Val turns the string code into a number, for example "12" into 12.
                cmd.Parameters.AddWithValue("@Empresa", Val(dadosEmpresa.CodEmpresa))
                cmd.Parameters.AddWithValue("@Serie", serie)
                Using dt As New DataTable
                    dt.Load(cmd.ExecuteReader)
                    If dt.Rows.Count > 0 Then
                        For Each linha In dt.Rows
                            Dim FaturaNota As New FaturasNota
                            ' Number and letter are joined with a slash, for example "1520/A".
                            FaturaNota.Numero = linha("Número").ToString & "/" & linha("Letra").ToString
                            FaturaNota.Vencimento = NZ(linha("Vencimento").ToString, Date.MinValue.ToString)
                            FaturaNota.Valor = Convert.ToDouble(NZ(linha("ValorDuplicata"), 0), CultureInfo.InvariantCulture)
                            listaFaturasNota.Add(FaturaNota)
                        Next
                    End If
                End Using
            End Using
            Return listaFaturasNota
        End Function

    End Class
End Namespace
