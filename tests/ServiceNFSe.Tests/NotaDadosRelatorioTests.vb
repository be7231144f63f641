Imports System.Globalization
Imports System.Threading
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

''' <summary>
''' The documents the e-mail, WhatsApp and report jobs send (NotaDadosRelatorio), built from the
''' invoice rows by ListarNotaDadosRelatorio / ListarReciboLocacaoAvulso as those jobs call them, on a
''' Brazilian workstation.
''' </summary>
Public Class NotaDadosRelatorioTests

    ''' <summary>
    ''' Builds one invoice at company 341 for client 5001, with its sheet number also used as
    ''' CodInterno. The ISS is 5% of a base of 1000, which gives 50. ValorNota is 950 for services
    ''' and 0 when a rental value is given. The invoice gets two receivable installments of 500, and
    ''' the numero argument must be numeric because CInt turns it into NotaFiscal.
    ''' </summary>
    Private Shared Sub NovaNota(planilha As Integer, numero As String, operacao As String, observacao As String, locacao As Decimal, recibo As Object)
        BancoTeste.Preparar()
        ' The count check lets several invoices in one test share the company and client rows
        ' without inserting them twice.
        If CInt(BancoTeste.Executar("SELECT COUNT(*) FROM Empresas WHERE CodEmpresa = 341")) = 0 Then
            BancoTeste.Executar("INSERT INTO Empresas (CodEmpresa, Unidade, CGC, RazãoSocial) VALUES (341, 41, '12.345.678/0001-90', 'Vigilância Ltda')")
            BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Nome, Endereço, Cidade, Estado) VALUES (5001, 'Cliente Um', 'Rua B', 'Campinas', 'SP')")
        End If
        ' TextoNF2 carries surrounding spaces, yet the expected texts read "Monitoramento
        ' eletrônico mensal" with single spaces, so the listing trims or joins the two text
        ' fields.
        BancoTeste.Executar("INSERT INTO NotasFiscaisSaída (Empresa, Cliente, CodInterno, Planílha, NúmeroNota, Série, Operação, TextoNF1, TextoNF2, Observ1, " &
                            "DISS, ISS, VISS, BaseISS, ValorNF, ValorNota, Locação, NúmeroReciboLocação) " &
                            "VALUES (341, 5001, @p0, @p0, @p1, 'A', @p2, 'Monitoramento eletrônico', ' mensal ', @p3, 1, 5, 50, 1000, 1000, @p4, @p5, @p6)",
                            planilha, numero, operacao, observacao, If(locacao > 0, 0D, 950D), locacao, recibo)
        ' The due month is 3 minus the installment, so installment 1 falls on 10/02/2027 and
        ' installment 2 on 10/01/2027. The later installment therefore holds the earliest date,
        ' and that date is the one the assertions expect as "Vencimento".
        For parcela = 1 To 2
            BancoTeste.Executar("INSERT INTO ContasReceber (Empresa, Planílha, NotaFiscal, Série, Número, Letra, Vencimento, ValorDuplicata) VALUES (341, @p0, @p1, 'A', @p2, 'A', @p3, 500)",
                                planilha, CInt(numero), parcela, New Date(2027, 3 - parcela, 10))
        Next
    End Sub

    ''' <summary>
    ''' Sets the globals the listing reads (vCODEMPRESA, dadosEmpresa, dadosConfigurador) and clears
    ''' NaturezaOperacao. It then runs the listing through Janelas, so that any message box is
    ''' answered and captured instead of blocking the test.
    ''' </summary>
    Private Shared Function Listar(configuracao As ConfiguracaoEmpresa, listagem As Func(Of List(Of NotaDadosRelatorio))) As List(Of NotaDadosRelatorio)
        vCODEMPRESA = 341
        dadosEmpresa = New Empresa With {.CodEmpresa = 341, .Unidade = "41"}
        configuracao.NaturezaOperacao = ""
        dadosConfigurador = configuracao
        Dim notas As List(Of NotaDadosRelatorio) = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                ' Culture is per thread, so it is set inside the STA thread. This makes dates
                ' format as 10/01/2027 and money as 50,00.
                Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
                notas = listagem()
            End Sub)
        ' An empty list means the listing raised no message box, which would otherwise carry an
        ' error it reported to the user.
        Assert.Empty(mensagens)
        Return notas
    End Function

    <Fact>
    Public Sub TextoDaNotaTemServicosVencimentoRetencaoEObservacoesNessaOrdem()
        NovaNota(9001, "501", "Serviço", "Contrato 12", 0, Nothing)

        Dim notas = Listar(New ConfiguracaoEmpresa With {.ExibeVencimentoNota = True, .DetalharRetencaoISSTextoNota = True},
                           Function() NotaDadosRelatorio.ListarNotaDadosRelatorio(341, "WHERE Nfs.Planílha = 9001"))

        Dim nota = Assert.Single(notas)  ' one invoice, however many installments it has
        Assert.Equal("Monitoramento eletrônico mensal" & vbCrLf &
                     "Vencimento: 10/01/2027" & vbCrLf &
                     "Retenção de ISS: R$ 50,00 (5,0000%) - Valor líquido da NF: R$ 950,00" & vbCrLf &
                     " - Valor do Imposto (ISSQN) foi retido pelo tomador." & vbCrLf &
                     "Contrato 12", nota.DiscriminacaoServicos)
        ' Each fatura number is the installment number, a slash and the letter. The numbers are
        ' sorted because the query's row order is not asserted.
        Assert.Equal({"1/A", "2/A"}, nota.ListaFaturas.Select(Function(f) f.Numero).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub ServicosSeparadosListamOsItensCobradosDaOS()
        NovaNota(9002, "502", "OS", Nothing, 0, Nothing)
        BancoTeste.Executar("INSERT INTO OSs (Planílha, PlaService) VALUES (7002, 9002)")
        BancoTeste.Executar("INSERT INTO OSServiços (Planílha, Descrição, Quantidade, Unitário, Total, CobraCliente) VALUES (7002, 'Instalação', 1, 600, 600, 1)")
        BancoTeste.Executar("INSERT INTO OSServiços (Planílha, Descrição, Quantidade, Unitário, Total, CobraCliente) VALUES (7002, 'Visita em garantia', 1, 0, 0, 0)")

        Dim notas = Listar(New ConfiguracaoEmpresa With {.SeparaServicos = True, .ExibeVencimentoNota = True},
                           Function() NotaDadosRelatorio.ListarNotaDadosRelatorio(341, "WHERE Nfs.Planílha = 9002"))

        ' Only the OS service with CobraCliente = 1 appears, in upper case with its total. The
        ' zero-value warranty visit is left out.
        Assert.Equal("INSTALAÇÃO - R$ 600,00" & vbCrLf & "Vencimento: 10/01/2027", Assert.Single(notas).DiscriminacaoServicos)
    End Sub

    <Fact>
    Public Sub ServicosSeparadosDeOutraOperacaoPoemOVencimentoNaLinhaSeguinte()
        NovaNota(9004, "504", "Serviço", Nothing, 0, Nothing)

        Dim notas = Listar(New ConfiguracaoEmpresa With {.SeparaServicos = True, .ExibeVencimentoNota = True},
                           Function() NotaDadosRelatorio.ListarNotaDadosRelatorio(341, "WHERE Nfs.Planílha = 9004"))

        ' The operation here is not "OS", so there are no OS items to list. The invoice text is
        ' used instead, with the due date on its own line.
        Assert.Equal("Monitoramento eletrônico mensal" & vbCrLf & "Vencimento: 10/01/2027", Assert.Single(notas).DiscriminacaoServicos)
    End Sub

    <Fact>
    Public Sub FaturamentoSeparadoListaORestanteDaNotaEOsServicosAdicionais()
        NovaNota(9003, "503", "FatLote", Nothing, 0, Nothing)
        BancoTeste.Executar("INSERT INTO ServiçosAdicionais (CodInterno, Descrição) VALUES (61, 'Rastreamento')")
        BancoTeste.Executar("INSERT INTO NotasServiçosAdicionais (CodServiço, Planílha, ValorServiço) VALUES (61, 9003, 250)")

        Dim notas = Listar(New ConfiguracaoEmpresa With {.SeparaServicos = True},
                           Function() NotaDadosRelatorio.ListarNotaDadosRelatorio(341, "WHERE Nfs.Planílha = 9003"))

        ' 750 is the invoice value of 1000 less the 250 additional service. The additional service
        ' follows on the next line under its own description.
        Assert.Equal("MONITORAMENTO ELETRÔNICO MENSAL - R$: 750,00" & vbCrLf & "RASTREAMENTO - R$: 250,00", Assert.Single(notas).DiscriminacaoServicos)
    End Sub

    <Fact>
    Public Sub ReciboDeLocacaoTemNumeroTituloETextoEmMaiusculas()
        NovaNota(9101, "601", "Locação", Nothing, 300, 7001)
        NovaNota(9102, "602", "Locação", Nothing, 300, Nothing)
        ' This entity row for unit 41 supplies the title that every receipt is expected to carry.
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Unidade, Descreve) VALUES (181, 41, 'RECIBO DE LOCAÇÃO')")

        ' As ContasReceberAgrupadas lists them, with the linked-sheet numbering.
        Dim recibos = Listar(New ConfiguracaoEmpresa, Function() NotaDadosRelatorio.ListarReciboLocacaoAvulso("WHERE NFS.Planílha IN (9101, 9102)", True))

        ' An invoice with no receipt number is given the current year followed by its invoice
        ' number padded to eight digits, so 602 becomes year & "00000602".
        Assert.Equal({Date.Now.Year & "00000602", "7001"}, recibos.Select(Function(r) r.NumeroReciboLocacao))  ' NULL numbers sort first
        Assert.All(recibos, Sub(r) Assert.Equal("RECIBO DE LOCAÇÃO", r.DescricaoTituloReciboLocacaoAvulso))
        ' recibos(0) is the invoice without a stored number, and its text comes out in upper case.
        Assert.Equal("MONITORAMENTO ELETRÔNICO MENSAL", recibos(0).DiscriminacaoServicos)
        Assert.StartsWith("10/01/2027", recibos(0).VencimentoNota)  ' the earliest installment
    End Sub

End Class
