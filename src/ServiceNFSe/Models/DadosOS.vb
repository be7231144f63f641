Namespace Models
    ''' <summary>
    ''' Flat holder for one service order as read for display and printing. Dates, codes and invoice
    ''' numbers are kept as text, and money values as Decimal.
    ''' </summary>
    Public Class DadosOS

        ''' <summary>
        ''' Company code read from OS.Empresa and kept as text, like every other code in this class.
        ''' </summary>
        Public Property CodEmpresa As String
        ''' <summary>
        ''' The query turns the stored letter into a word: A gives Aberta, C gives Cancelada, B
        ''' gives Fechada and F gives Faturada. Any other letter gives NULL, which ToString on
        ''' DBNull reads as an empty string.
        ''' </summary>
        Public Property [Status] As String
        ''' <summary>
        ''' Taken from OS.Ordem. This is not the sheet number (OS.Planílha) that RetornaDadosOS uses
        ''' to find the row.
        ''' </summary>
        Public Property NumeroOS As String
        Public Property CodCliente As String
        Public Property NomeCliente As String
        Public Property FantasiaCliente As String
        ''' <summary>
        ''' A NULL client modality is treated as 'V', so it reads Venda. Every other stored value
        ''' reads Locação.
        ''' </summary>
        Public Property Modalidade As String
        ''' <summary>
        ''' OS.CentralSIGMA is used when it is set and non-zero. Otherwise the client's ListaChaves
        ''' is used.
        ''' </summary>
        Public Property Chaves As String
        ''' <summary>
        ''' Filled from Clientes.CGCCPF through the alias Cnpj_Cpf. The text is kept as stored, with
        ''' no formatting.
        ''' </summary>
        Public Property DocumentoCliente As String
        Public Property InscricaoEstadual As String
        ''' <summary>
        ''' This is the street, a comma and space, then the house number. When OS.CodEndereço is
        ''' NULL or 0 they come from the client record. Otherwise they come from the
        ''' ClientesEndereços row chosen by the order.
        ''' </summary>
        Public Property Endereco As String
        ''' <summary>
        ''' Bairro follows the same CodEndereço rule as Endereco, so address, district and city
        ''' always come from the same source.
        ''' </summary>
        Public Property Bairro As String
        ''' <summary>
        ''' This is city and state joined by a slash, so city X in state Y reads "X/Y". The source
        ''' is chosen by the same CodEndereço rule as Endereco.
        ''' </summary>
        Public Property Cidade As String
        Public Property Telefone As String
        ''' <summary>
        ''' Dates are read as text through ToString, so their format follows the culture of the
        ''' running process. They are not normalised here.
        ''' </summary>
        Public Property DataAbertura As String
        ''' <summary>
        ''' The query adds the closing date, cast to DateTime, to the closing hour, cast to Time and
        ''' then to DateTime. The hour lands on the base day, so the sum is the closing date with
        ''' that time of day.
        ''' </summary>
        Public Property DataFechamento As String
        Public Property DataFaturamento As String
        Public Property DataCancelamento As String
        ''' <summary>
        ''' When OS.Agendada is 1 this is the scheduled date (DataAgenda). Otherwise it is the
        ''' stored delivery date.
        ''' </summary>
        Public Property DataEntrega As String
        ''' <summary>
        ''' This is always OS.HoraAgenda, whether or not the order is scheduled.
        ''' </summary>
        Public Property HoraEntrega As String
        Public Property Operacao As String
        Public Property Solicitante As String
        ''' <summary>
        ''' The vehicle comes through a left join on OS.CodVeículo, so an order with no vehicle gets
        ''' an empty plate.
        ''' </summary>
        Public Property PlacaVeiculo As String
        Public Property UsuarioAbertura As String
        Public Property UsuarioFechamento As String
        ''' <summary>
        ''' Seller, technician and manager are all rows of Clientes, joined by left join on
        ''' OS.Vendedor, OS.Técnico and OS.Getec. A missing person leaves both code and name empty.
        ''' </summary>
        Public Property CodVendedor As String
        Public Property NomeVendedor As String
        Public Property CodTecnico As String
        Public Property NomeTecnico As String
        Public Property Responsavel As String
        Public Property CodGerente As String
        Public Property NomeGerente As String
        Public Property ObservacoesAbertura As String
        ''' <summary>
        ''' Read from OS.DefeitoSigma.
        ''' </summary>
        Public Property Defeito As String
        Public Property ObservacoesFechamento As String
        ''' <summary>
        ''' This is SEM INFORMAÇÃO when the order has no cause code (NULL or 0). It is OUTROS when a
        ''' code is set but no DadosEntidades row matches or that row's description is NULL.
        ''' </summary>
        Public Property CausaOS As String
        ''' <summary>
        ''' Solution text follows the same three-way rule as CausaOS, using OS.CodSolução.
        ''' </summary>
        Public Property SolucaoOS As String
        ''' <summary>
        ''' Invoice numbers and series are kept as text, exactly as stored in the order, for
        ''' products, services and comodato.
        ''' </summary>
        Public Property NotaFiscalProduto As String
        Public Property SerieProduto As String
        Public Property NotaFiscalServico As String
        Public Property SerieServico As String
        Public Property NotaFiscalComodato As String
        Public Property SerieComodato As String
        ''' <summary>
        ''' Read from OS.DataComodato and kept as text like the other dates.
        ''' </summary>
        Public Property DataEmissaoComodato As String
        ''' <summary>
        ''' Filled from OS.Garantia.
        ''' </summary>
        Public Property GarantiaOS As Boolean
        ''' <summary>
        ''' This comes from the budget linked through OSImportação. It stays empty when the order
        ''' has no imported budget.
        ''' </summary>
        Public Property NumeroOrcamento As String
        ''' <summary>
        ''' This is the sum of OSProdutos.Total over lines of this sheet marked CobraCliente = 1.
        ''' IsNull in the query turns "no such lines" into 0.
        ''' </summary>
        Public Property ValorBrutoProdutos As Decimal
        ''' <summary>
        ''' This holds a fraction, not a percent. The reader divides the stored value by 100.
        ''' </summary>
        Public Property PercentualDescontoProdutos As Decimal
        ''' <summary>
        ''' This is the stored discount amount. It is not recomputed from the percentage, so the two
        ''' may differ.
        ''' </summary>
        Public Property ValorDescontoProdutos As Decimal
        ''' <summary>
        ''' This is the sum of OSServiços.TotalBruto over lines with CobraCliente = 1, or 0 when
        ''' there are none.
        ''' </summary>
        Public Property ValorBrutoServicos As Decimal
        Public Property PercentualDescontoServicos As Decimal
        Public Property ValorDescontoServicos As Decimal
        Public Property ValorCREA As Decimal
        ''' <summary>
        ''' The query sums TotalServiços, TotalProdutos and ValorCREA, so stored totals of 100, 50
        ''' and 10 give 160. If any of the three is NULL the SQL sum is NULL.
        ''' </summary>
        Public Property TotalOS As Decimal
        ''' <summary>
        ''' Both signature paths default to "" so callers get an empty string, not Nothing, when
        ''' signatures are not shown.
        ''' </summary>
        Public Property ArquivoAssinaturaCliente As String = ""
        ''' <summary>
        ''' When ExibeAssinaturaOS is on, this becomes the signatures folder plus "OS" + ten-digit
        ''' sheet + "-AssinaturaTecnico.bmp". Whether that file exists is not checked.
        ''' </summary>
        Public Property ArquivoAssinaturaTecnico As String = ""
        ''' <summary>
        ''' Sheet number of the linked budget (Orçamentos.Planílha). It is 0 when the order has no
        ''' imported budget.
        ''' </summary>
        Public Property PlanilhaOrcamento As Integer
        ''' <summary>
        ''' Read from OS.Agendada. The query uses the same flag to choose which date goes into
        ''' DataEntrega.
        ''' </summary>
        Public Property DataAgendada As Boolean

        ''' <summary>
        ''' Returns a new DadosOS for the given sheet number, never Nothing. When no row matches, or
        ''' an error occurs, the returned object keeps its default values or is only partly filled.
        ''' Callers can tell by an empty NumeroOS.
        ''' </summary>
        Public Shared Function RetornaDadosOS(ByVal planilhaOS As Integer, configuracoes As ConfiguracoesOS) As DadosOS

            ' Created before the Try so the Return always has an object, even when the connection
            ' or query fails.
            Dim dadosOS As New DadosOS

            ' This outer handler catches failures from opening the reader, from the query, and
            ' from any field read rethrown by the inner handler.
            Try
                ' Using disposes only the command. The connection passed in from
                ' Util.Funcoes.strConn1 is not disposed by this block.
                Using cmd As New SqlClient.SqlCommand("", Util.Funcoes.strConn1)

                    ' The joins to OSImportação and Orçamentos can give more than one row when one
                    ' order is linked to several budgets. The loop below overwrites the same
                    ' object on each row, so the last row read wins.
                    cmd.CommandText = "SELECT OS.Empresa,
                                   	          Case OS.Status When 'A' Then 'Aberta' When 'C' Then 'Cancelada' When 'B' Then 'Fechada' When 'F' Then 'Faturada' End As Status,
                                   	          OS.Ordem As NumeroOS,
                                   	          C.CodCliente,
                                   	          C.Nome As NomeCliente,
                                   	          C.Fantasia As FantasiaCliente,
                                   	          Case When IsNull(C.Modalidade,'V') = 'V' Then 'Venda' Else 'Locação' End As Modalidade,
                                   	          C.ListaChaves,
                                   	          Case When IsNull(OS.CentralSIGMA,0) = 0 Then C.ListaChaves Else OS.CentralSIGMA End As Chaves,
                                   	          C.CGCCPF As Cnpj_Cpf,
                                   	          C.InscriçãoEstadual,
                                   	          Case When IsNull(OS.CodEndereço,0) = 0 Then C.Endereço + ', ' + C.NumCasa Else CE.Endereço + ', ' + CE.NumCasa End As Endereço,
                                   	          Case When IsNull(OS.CodEndereço,0) = 0 Then C.Bairro Else CE.Bairro End As Bairro,
                                   	          Case When IsNull(OS.CodEndereço,0) = 0 Then C.Cidade + '/' + C.Estado Else CE.Cidade + '/' + CE.Estado End As Cidade,
                                   	          C.Fone1 As Telefone,
                                   	          OS.DataAbertura,
                                   	          Cast(OS.DataFechamento As DateTime) + Cast(Cast(OS.HoraFechamento As Time) As DateTime) As DataFechamento,
                                   	          OS.DataFaturamento,
                                   	          OS.DataCancelamento,
                                   	          OS.Agendada,
                                   	          Case When OS.Agendada = 1 Then OS.DataAgenda Else OS.DataEntrega End As DataEntrega,
                                   	          OS.HoraAgenda As HoraEntrega,
                                   	          Case OS.Tipo
                                   	          	When 'A' Then 'OS Ampliação'
                                   	          	When 'V' Then 'OS Vendas (Instalação)'
                                   	          	When 'M' Then 'OS Manutenção Corretiva'
                                   	          	When 'P' Then 'OS Manutenção Preventiva'
                                   	          	When 'S' Then 'OS Simples Conexão'
                                   	          	When 'R' Then 'OS Retirada Equipamento'
                                   	          	When 'I' Then 'OS Interna'
                                   	          End As Operação,
                                   	          OS.Solicitante,
                                   	          Vei.Placa As Veículo,
                                   	          OS.Usuário As UsuárioAbertura,
                                   	          OS.UsuárioFechamento As UsuárioFechamento,
                                   	          V.CodCliente As CodVendedor,
                                   	          V.Nome As NomeVendedor,
                                   	          T.CodCliente As CodTécnico,
                                   	          T.Nome As NomeTécnico,
                                   	          OS.Responsável,
                                   	          G.CodCliente As CodGerente,
                                   	          G.Nome As NomeGerente,
                                   	          OS.Observações As ObservaçõesAbertura,
                                   	          OS.DefeitoSigma As Defeito,
                                   	          OS.ObservaçõesFechamento,
                                   	          Case When IsNull(OS.CodCausa,0) = 0 Then 'SEM INFORMAÇÃO' Else IsNull(Cau.Descreve,'OUTROS') End As CausaOS,
                                   	          Case When IsNull(OS.CodSolução,0) = 0 Then 'SEM INFORMAÇÃO' Else IsNull(Sol.Descreve,'OUTROS') End As SoluçãoOS,
                                   	          OS.NFProdutos,
                                   	          OS.SérieProdutos,
                                   	          OS.NFServiços,
                                   	          OS.SérieServiços,
                                   	          OS.NFComodato,
                                   	          OS.SérieComodato,
                                   	          OS.DataComodato As DataEmissãoComodato,
                                   	          OS.Garantia As OSGarantia,
                                   	          O.NumOrçamento,
                                   	          IsNull((Select Sum(Total) From OSProdutos Where Planílha = OS.Planílha And CobraCliente = 1),0) As ValorBrutoProdutos,
                                   	          OS.PDesconto As PercentualDescontoProdutos,
                                   	          OS.Desconto As ValorDescontoProdutos,
                                   	          IsNull((Select Sum(TotalBruto) From OSServiços Where Planílha = OS.Planílha And CobraCliente = 1),0) As ValorBrutoServiços,
                                   	          OS.PDescontoServiços As PercentualDescontoServiços,
                                   	          OS.DescontoServiços As ValorDescontoServiços,
                                   	          OS.ValorCREA,
                                   	          OS.TotalServiços+OS.TotalProdutos+OS.ValorCREA As TotalOS,
                                   	          'OS'+Replace(STR(OS.Planílha, 10), SPACE(1), '0')+'-Assinatura.bmp' As ArquivoAssinaturaCliente,
                                   	          'OS'+Replace(STR(OS.Planílha, 10), SPACE(1), '0')+'-AssinaturaTecnico.bmp' As ArquivoAssinaturaTécnico,
                                              o.Planílha AS PlanilhaOrcamento
                                       FROM
                                       	      OSs As OS
                                       	      Inner Join Clientes As C On (OS.Cliente = C.CodCliente)
                                       	      Left Join ClientesEndereços As CE On (CE.CodInterno = OS.CodEndereço)
                                       	      Left Join GRVeículos As Vei On (OS.CodVeículo = Vei.CodInterno)
                                       	      Left Join Clientes As V On (V.CodCliente = OS.Vendedor)
                                       	      Left Join Clientes As T On (T.CodCliente = OS.Técnico)
                                       	      Left Join Clientes As G On (G.CodCliente = OS.Getec)
                                       	      Left Join DadosEntidades As Cau On (Cau.CodInterno = OS.CodCausa)
                                       	      Left Join DadosEntidades As Sol On (Sol.CodInterno = OS.CodSolução)
                                       	      Left Join (Select PlanílhaOS, PlanílhaOrçamento From OSImportação Group by PlanílhaOS, PlanílhaOrçamento) As Imp On (Imp.PlanílhaOS = OS.Planílha)
                                       	      Left Join Orçamentos As O On (O.Planílha = Imp.PlanílhaOrçamento)
                                       WHERE
                                       	      OS.Planílha = @PlanilhaOS"

                    ' The sheet number is the only parameter of the query and is passed as an
                    ' integer.
                    cmd.Parameters.AddWithValue("@PlanilhaOS", planilhaOS)

                    ' ExecuteReader is called with the default behaviour, so closing the reader in
                    ' the Finally does not close the connection.
                    Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    ' This inner Try exists so the Finally can close the reader whether the loop
                    ' ends normally or a field read throws.
                    Try
                        ' With no rows the loop is skipped and the empty object is returned.
                        If dr.HasRows Then
                            ' Each Read overwrites every field of the same object. Fields guarded
                            ' by configuration may keep values from an earlier row only if the
                            ' configuration changed, which cannot happen inside one call.
                            While dr.Read

                                With dadosOS

                                    ' ToString on a DBNull value returns an empty string. So once
                                    ' a row is read, none of these text properties is left as
                                    ' Nothing.
                                    .CodEmpresa = dr.Item("Empresa").ToString()
                                    .Status = dr.Item("Status").ToString()
                                    .NumeroOS = dr.Item("NumeroOS").ToString()
                                    .CodCliente = dr.Item("CodCliente").ToString()
                                    .NomeCliente = dr.Item("NomeCliente").ToString()
                                    .FantasiaCliente = dr.Item("FantasiaCliente").ToString()
                                    .Modalidade = dr.Item("Modalidade").ToString()
                                    .Chaves = dr.Item("Chaves").ToString()
                                    .DocumentoCliente = dr.Item("Cnpj_Cpf").ToString()
                                    ' Columns are looked up by name, including accented aliases
                                    ' such as InscriçãoEstadual. A name that no longer matches an
                                    ' alias in the query throws IndexOutOfRangeException, which
                                    ' ends up in the message box.
                                    .InscricaoEstadual = dr.Item("InscriçãoEstadual").ToString()
                                    .Endereco = dr.Item("Endereço").ToString()
                                    .Bairro = dr.Item("Bairro").ToString()
                                    .Cidade = dr.Item("Cidade").ToString()
                                    .Telefone = dr.Item("Telefone").ToString()
                                    .DataAbertura = dr.Item("DataAbertura").ToString()
                                    .DataFechamento = dr.Item("DataFechamento").ToString()
                                    .DataFaturamento = dr.Item("DataFaturamento").ToString()
                                    .DataCancelamento = dr.Item("DataCancelamento").ToString()
                                    .DataEntrega = dr.Item("DataEntrega").ToString()
                                    .HoraEntrega = dr.Item("HoraEntrega").ToString()
                                    .Operacao = dr.Item("Operação").ToString()
                                    .Solicitante = dr.Item("Solicitante").ToString()
                                    .PlacaVeiculo = dr.Item("Veículo").ToString()
                                    .UsuarioAbertura = dr.Item("UsuárioAbertura").ToString()
                                    .UsuarioFechamento = dr.Item("UsuárioFechamento").ToString()
                                    .CodVendedor = dr.Item("CodVendedor").ToString()
                                    .NomeVendedor = dr.Item("NomeVendedor").ToString()
                                    .CodTecnico = dr.Item("CodTécnico").ToString()
                                    .NomeTecnico = dr.Item("NomeTécnico").ToString()
                                    .Responsavel = dr.Item("Responsável").ToString()
                                    .CodGerente = dr.Item("CodGerente").ToString()
                                    .NomeGerente = dr.Item("NomeGerente").ToString()
                                    .ObservacoesAbertura = dr.Item("ObservaçõesAbertura").ToString()
                                    ' Opening notes come from OS.Observações and are always
                                    ' filled, unlike the closing notes below.
                                    .Defeito = dr.Item("Defeito").ToString()
                                    ' Closing notes are blanked unless the configuration allows
                                    ' them to be shown.
                                    .ObservacoesFechamento = If(configuracoes.ExibeObservacoesFechamento, dr.Item("ObservaçõesFechamento").ToString(), String.Empty)
                                    ' Cause and solution already arrive as final text from the
                                    ' query's CASE expressions, so no lookup happens here.
                                    .CausaOS = dr.Item("CausaOS").ToString()
                                    .SolucaoOS = dr.Item("SoluçãoOS").ToString()
                                    .NotaFiscalProduto = dr.Item("NFProdutos").ToString()
                                    .SerieProduto = dr.Item("SérieProdutos").ToString()
                                    .NotaFiscalServico = dr.Item("NFServiços").ToString()
                                    .SerieServico = dr.Item("SérieServiços").ToString()
                                    .NotaFiscalComodato = dr.Item("NFComodato").ToString()
                                    .SerieComodato = dr.Item("SérieComodato").ToString()
                                    .DataEmissaoComodato = dr.Item("DataEmissãoComodato").ToString()
                                    ' The stored guarantee flag is converted to the Boolean
                                    ' property. A NULL value is passed with a default of 0.
                                    .GarantiaOS = Util.Funcoes.NZ(dr.Item("OSGarantia"), 0)
                                    .NumeroOrcamento = dr.Item("NumOrçamento").ToString()
                                    ' This gross sum only covers lines charged to the client, so
                                    ' it can be lower than the sum of all product lines.
                                    .ValorBrutoProdutos = Util.Funcoes.NZ(dr.Item("ValorBrutoProdutos"), 0)
                                    ' The stored percentage is divided by 100, so a stored 15
                                    ' becomes 0.15.
                                    .PercentualDescontoProdutos = CDec(Util.Funcoes.NZ(dr.Item("PercentualDescontoProdutos"), 0)) / 100
                                    ' Discount amounts are read as stored and do not depend on the
                                    ' percentage properties above.
                                    .ValorDescontoProdutos = Util.Funcoes.NZ(dr.Item("ValorDescontoProdutos"), 0)
                                    .ValorBrutoServicos = Util.Funcoes.NZ(dr.Item("ValorBrutoServiços"), 0)
                                    ' Same scaling as the product discount: a stored 10 becomes
                                    ' 0.10.
                                    .PercentualDescontoServicos = CDec(Util.Funcoes.NZ(dr.Item("PercentualDescontoServiços"), 0)) / 100
                                    .ValorDescontoServicos = Util.Funcoes.NZ(dr.Item("ValorDescontoServiços"), 0)
                                    .ValorCREA = Util.Funcoes.NZ(dr.Item("ValorCREA"), 0)
                                    ' Taken as stored in the order, so it may differ from gross
                                    ' minus discounts plus CREA if the stored totals were not
                                    ' updated.
                                    .TotalOS = Util.Funcoes.NZ(dr.Item("TotalOS"), 0)
                                    ' The default passed here is False rather than 0, matching the
                                    ' Boolean property.
                                    .DataAgendada = Util.Funcoes.NZ(dr.Item("Agendada"), False)

                                    ' When signatures are not shown, both paths stay at their ""
                                    ' defaults.
                                    If configuracoes.ExibeAssinaturaOS Then

                                        ' The file names are built in SQL. STR(Planílha, 10)
                                        ' right-aligns the number in ten characters and the spaces
                                        ' become zeros, so sheet 1234 gives
                                        ' "OS0000001234-Assinatura.bmp".
                                        Dim arquivoAssinaturaCliente As String = dr.Item("ArquivoAssinaturaCliente").ToString()
                                        ' The technician file uses the same zero-padded sheet
                                        ' number, with the suffix "-AssinaturaTecnico.bmp".
                                        Dim arquivoAssinaturaTecnico As String = dr.Item("ArquivoAssinaturaTécnico").ToString()

                                        ' The file name is appended directly to this value, so
                                        ' whatever separator it returns is the only one between
                                        ' folder and file.
                                        Dim pathArquivosAssinatura As String = Util.Funcoes.IncluirDelimitadorDiretorio(configuracoes.PastaAssinaturas)

                                        ' The row was found by Planílha, so the SQL concatenation
                                        ' normally gives a name. This check leaves the "" default
                                        ' in place if it does not.
                                        If Not String.IsNullOrWhiteSpace(arquivoAssinaturaCliente) Then

                                            ' The folder text is joined to the file name with no
                                            ' further checks. Callers must handle a missing or
                                            ' unreadable file themselves.
                                            .ArquivoAssinaturaCliente = $"{pathArquivosAssinatura}{arquivoAssinaturaCliente}"

                                        End If

                                        ' Checked on its own, so the technician path can be set
                                        ' even when the client name is blank, and the other way
                                        ' round.
                                        If Not String.IsNullOrWhiteSpace(arquivoAssinaturaTecnico) Then

                                            ' This is built the same way as the client path, with
                                            ' the same folder prefix.
                                            .ArquivoAssinaturaTecnico = $"{pathArquivosAssinatura}{arquivoAssinaturaTecnico}"

                                        End If

                                    End If
                                    ' This comes from the linked budget, so an order with no
                                    ' imported budget passes NULL to NZ with a default of 0.
                                    .PlanilhaOrcamento = Util.Funcoes.NZ(dr.Item("PlanilhaOrcamento"), 0)
                                End With

                            End While
                        End If
                    Catch ex As Exception
                        ' The rethrown exception reaches the outer handler, which reports it in
                        ' the message box.
                        Throw ex
                    Finally
                        ' Runs on success and on error, so the reader is closed before the command
                        ' and connection scope ends.
                        If Not dr.IsClosed Then dr.Close()
                    End Try

                End Using
            Catch ex As Exception
                ' The error is shown to the user and not passed on. Execution continues to the
                ' return with whatever was filled so far.
                MsgBox(Util.Funcoes.GetExceptionInfo(ex, "RetornaDadosOS"), vbInformation + vbOKOnly, "Atenção")
            End Try

            ' This returns the filled object on success. It returns the default or partly filled
            ' object when there was no row or the error was reported in the message box.
            Return dadosOS

        End Function

    End Class
End Namespace
