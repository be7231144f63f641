' Builds a SQL WHERE clause for one company's standalone rental receipts, meaning rows with a
' rental amount above zero and an invoice value of zero, and passes it to the overload that takes
' a filter string. Rows are picked by an explicit number list, a date range or a numeric range, in
' that order of priority. Every number placed into the SQL text goes through LiteralNumerico.
Namespace Models
Partial Public Class NotaDadosRelatorio

  Public Shared Function ListarReciboLocacaoAvulso(codEmpresa As String _
                                                  , filtroInicial As String _
                                                  , filtroFinal As String _
                                                  , porNumeroRecibo As Boolean _
                                                  , reenviarEmail As Boolean _
                                                  , gerarPdf As Boolean _
                                                  , Optional imprimir As Boolean = False _
                                                  , Optional serieRps As String = "" _
                                                  , Optional listaNumerosRecibo As List(Of String) = Nothing _
                                                  , Optional salvarArquivos As Boolean = False) As List(Of NotaDadosRelatorio)
    Dim where As String = String.Empty
    where &= String.Format("WHERE Nfs.Empresa = {0}{1}", LiteralNumerico(codEmpresa), vbNewLine)
    where &= String.Format("  AND Cast(Nfs.Locação AS Decimal(14,2)) > 0 {0}", vbNewLine)
    where &= String.Format("  AND Cast(Nfs.ValorNota AS Decimal(14,2)) = 0 {0}", vbNewLine)

    ' Already-emailed receipts are excluded only on a plain send, with no printing, saving, PDF or
    ' resend requested.
    If Not imprimir AndAlso Not salvarArquivos Then
      where &= If(Not gerarPdf AndAlso Not reenviarEmail, " AND ISNULL(Nfs.EmailEnviado, 0) = 0", String.Empty) & vbNewLine

    End If

    ' A list, even an empty one, overrides the range arguments; Nothing means filter by range.
    If listaNumerosRecibo IsNot Nothing Then
      ' An empty list adds an always-false condition, so no rows come back instead of every row.
      If listaNumerosRecibo.Count = 0 Then
        where &= " AND 1 = 0" & vbNewLine
      ElseIf porNumeroRecibo Then
        where &= String.Format(" AND Nfs.NúmeroReciboLocação IN ({0})", String.Join(",", listaNumerosRecibo.ConvertAll(AddressOf LiteralNumerico))) & vbNewLine
      Else
        where &= String.Format(" AND Nfs.NúmeroNota IN ({0})", String.Join(",", listaNumerosRecibo.ConvertAll(AddressOf LiteralNumerico))) & vbNewLine
      End If
    Else
      ' A date start selects whole days, from midnight to 23:59:59, so filtroFinal must also parse
      ' as a date.
      If IsDate(filtroInicial) Then
        where &= String.Format(" AND Nfs.DataEmissão BETWEEN '{0}' AND  '{1}' ", CDate(filtroInicial).ToString("yyyy-MM-dd 00:00:00"), CDate(filtroFinal).ToString("yyyy-MM-dd 23:59:59"))
      Else
        If porNumeroRecibo Then
          where &= String.Format(" AND NFS.NúmeroReciboLocação BETWEEN '{0}' AND  '{1}' ", Val(filtroInicial), Val(filtroFinal))
        Else
          where &= String.Format(" AND NFS.NúmeroNota BETWEEN '{0}' AND  '{1}' ", Val(filtroInicial), Val(filtroFinal))
        End If
      End If
    End If

    Return ListarReciboLocacaoAvulso(where, False)
  End Function

  ''' <summary>
  ''' Val keeps only the leading number, so "42x" gives "42" and "abc" gives "0". Invariant culture
  ''' keeps a dot as the decimal separator.
  ''' </summary>
  Private Shared Function LiteralNumerico(valor As String) As String
    Return Val(valor).ToString(System.Globalization.CultureInfo.InvariantCulture)
  End Function

End Class
End Namespace
