Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports ServiceNFSe.Models

Namespace Controladores.Emails
    ''' <summary>
    ''' Builds the IntegraDocs links of the "Outros.vURL*" template variables: one HTML link per
    ''' document, made by Inside.IntegraDocs (GerarLink) from a three-letter serial of the kind of
    ''' document and the document's key in the ERP, against the external IntegraService address
    ''' (BuscaUrlExternaIntegraService). The portal finds the document by the hash of serial + key.
    ''' </summary>
    Public Class GerarLinkIntegraDocs

        ' Serials (three characters, as GerarLink demands) of each kind of document.
        Private Const SERIAL_NFSE As String = "NFS"
        Private Const SERIAL_NOTA_PRODUTO As String = "NFE"
        Private Const SERIAL_BOLETO As String = "BOL"

        Private ReadOnly _integraDocs As New Global.Inside.IntegraDocs.IntegraDocs()
        Private ReadOnly _urlIntegraService As String = Util.Funcoes.BuscaUrlExternaIntegraService()

        ''' <summary>
        ''' One link per service invoice, keyed by its sheet (NotasFiscaisSaída.Planílha).
        ''' </summary>
        Public Function GeraLinkNFSe(notasServico As List(Of NotaDadosRelatorio)) As List(Of String)
            Dim links As New List(Of String)
            For Each nota In notasServico
                links.Add(MontarLink(SERIAL_NFSE, nota.Planilha, $"NFS-e: {If(String.IsNullOrWhiteSpace(nota.NumeroNFSe), nota.NumeroRPS, nota.NumeroNFSe)}"))
            Next
            Return links.Distinct().ToList()
        End Function

        ''' <summary>
        ''' One link per product invoice (NF-e and NFC-e) grouped into the same receivable as the
        ''' service invoices, keyed by its access key. planilha is the grouped receivable's sheet;
        ''' when it is empty the groups of the service invoices are looked up.
        ''' </summary>
        Public Function GeraLinkNotaProduto(planilha As String, notasServico As List(Of NotaDadosRelatorio)) As List(Of String)
            Dim links As New List(Of String)
            If notasServico.Count = 0 Then Return links

            Dim codEmpresa As Integer = CInt(Val(notasServico(0).EmpresaCodigo))
            Dim planilhasNotasServico As List(Of String) = notasServico.Select(Function(x) x.Planilha).Distinct().ToList()
            Dim planilhasAgrupadas As List(Of Integer) = If(IsNumeric(planilha), New List(Of Integer) From {CInt(planilha)}, ObterPlanilhasAgrupadas(codEmpresa, planilhasNotasServico))

            For Each planilhaAgrupada In planilhasAgrupadas
                Dim notasProduto = NotaProduto.ObtemNotasProduto(codEmpresa, planilhaAgrupada, planilhasNotasServico, False)
                notasProduto.AddRange(NotaProduto.ObtemNotasProduto(codEmpresa, planilhaAgrupada, planilhasNotasServico, True))
                For Each notaProduto In notasProduto
                    ' The access key is in the authorized XML (Id="NFe..." or chNFe); number and
                    ' series stand in for it when the XML has none.
                    Dim chave As Match = Regex.Match(notaProduto.Xml, "(?:Id=""NFe|<chNFe>)(\d{44})")
                    links.Add(MontarLink(SERIAL_NOTA_PRODUTO, If(chave.Success, chave.Groups(1).Value, $"{notaProduto.Numero}{notaProduto.Serie}"), $"NF-e: {notaProduto.Numero}"))
                Next
            Next
            Return links.Distinct().ToList()
        End Function

        ''' <summary>
        ''' One link per receivable with a slip (the same condition as Boleto.VerificaBoletoExistente)
        ''' of the invoices, keyed by ContasReceber.CodInterno. Grouped documents take the grouped
        ''' receivable. No links when the slips are not processed.
        ''' </summary>
        Public Function GeraLinkBoleto(notasServico As List(Of NotaDadosRelatorio), processo As Enumeradores.ProcessoEmailWhatsapp, tipoLayoutBoleto As Enumeradores.TipoBoleto) As List(Of String)
            Dim links As New List(Of String)
            If tipoLayoutBoleto = Enumeradores.TipoBoleto.NaoProcessar Then Return links

            For Each nota In notasServico
                Dim filtroPlanilha As String = If(processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados,
                    "CR.Planílha IN (SELECT CRA.DuplAgrupada FROM ContasReceberAgrupadas AS CRA LEFT JOIN OSs AS OSS ON OSS.Planílha = CRA.Planílha WHERE CRA.Empresa = @Empresa AND (CRA.Planílha = @Planilha OR OSS.PlaService = @Planilha))",
                    "CR.Planílha = @Planilha")
                Using cmd As New SqlCommand($"SELECT DISTINCT CR.CodInterno, CR.Número, CR.Letra
                                                FROM ContasReceber AS CR WITH (NOLOCK)
                                                INNER JOIN BancosEmpresa AS BE WITH (NOLOCK) ON convert(varchar(max), BE.Empresa) = CR.Empresa AND BE.FormaPagamento = CR.FormaPagamento
                                                INNER JOIN FormasPagto AS FP WITH (NOLOCK) ON FP.Bloqueto = BE.CodBanco AND FP.CodFormaPagto = BE.FormaPagamento
                                               WHERE CR.Empresa = @Empresa AND ISNULL(FP.DébitoAutomático,0)=0 AND {filtroPlanilha}
                                               ORDER BY CR.CodInterno", Util.Funcoes.strConn1)
                    cmd.Parameters.AddWithValue("@Empresa", nota.EmpresaCodigo)
                    cmd.Parameters.AddWithValue("@Planilha", nota.Planilha)
                    Dim duplicatas As New List(Of String())
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            duplicatas.Add({reader("CodInterno").ToString(), $"{reader("Número")} {reader("Letra")}".Trim()})
                        End While
                    End Using
                    For Each duplicata In duplicatas
                        links.Add(MontarLink(SERIAL_BOLETO, duplicata(0), $"Boleto: {duplicata(1)}"))
                    Next
                End Using
            Next
            Return links.Distinct().ToList()
        End Function

        ''' <summary>
        ''' Grouped receivables' sheets (ContasReceberAgrupadas.DuplAgrupada) of the service
        ''' invoices' sheets, directly or through their service orders.
        ''' </summary>
        Private Function ObterPlanilhasAgrupadas(codEmpresa As Integer, planilhasNotasServico As List(Of String)) As List(Of Integer)
            Dim planilhas As New List(Of Integer)
            For Each planilhaNota In planilhasNotasServico
                Using cmd As New SqlCommand("SELECT DISTINCT CRA.DuplAgrupada FROM ContasReceberAgrupadas AS CRA LEFT JOIN OSs AS OSS ON OSS.Planílha = CRA.Planílha
                                              WHERE CRA.Empresa = @Empresa AND (CRA.Planílha = @Planilha OR OSS.PlaService = @Planilha)", Util.Funcoes.strConn1)
                    cmd.Parameters.AddWithValue("@Empresa", codEmpresa)
                    cmd.Parameters.AddWithValue("@Planilha", planilhaNota)
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            If Not planilhas.Contains(CInt(reader("DuplAgrupada"))) Then planilhas.Add(CInt(reader("DuplAgrupada")))
                        End While
                    End Using
                End Using
            Next
            Return planilhas
        End Function

        ' <a href="short link">text</a>: the form of the other links of the message, which the
        ' WhatsApp sender turns into the address and the text.
        Private Function MontarLink(serial As String, identificador As String, texto As String) As String
            Return $"<a href=""{_integraDocs.GerarLink(serial, identificador, _urlIntegraService)}"">{texto}</a>"
        End Function

    End Class
End Namespace
