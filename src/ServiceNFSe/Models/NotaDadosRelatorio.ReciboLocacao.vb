Imports System.Data.SqlClient

Namespace Models
    Partial Public Class NotaDadosRelatorio

        ''' <summary>
        ''' Lists rental receipts for the report: it runs one SELECT that joins notes to their
        ''' company, client and payment form, adds the caller's filter, and turns each row into a
        ''' NotaDadosRelatorio. The filter-building overload in the other partial assembles the
        ''' WHERE clause and calls this with plaRPSVinculada False. Per row it picks fallbacks for
        ''' address, service item, place and tax data, then derives deduction totals, net values and
        ''' their written-out forms. Global settings come from Util.Funcoes: connection, provider,
        ''' configurator and company data. After the reader is closed, a second lookup sets one
        ''' shared receipt title on every item.
        ''' </summary>
        Public Shared Function ListarReciboLocacaoAvulso(ByVal filtroSQL As String, Optional plaRPSVinculada As Boolean = False) _
            As List(Of NotaDadosRelatorio)
            ' The method returns this list. If no row matches it stays empty and is returned as an
            ' empty list, not Nothing.
            Dim oListaDadosRelatorio As New List(Of NotaDadosRelatorio)
            Dim sSQL As String

            ' filtroSQL goes verbatim between the joins and ORDER BY, so it must be a whole clause
            ' starting with WHERE, or empty to list every joined note. The INNER JOINs drop notes
            ' whose company or client row is missing. The LEFT JOIN keeps notes with no payment
            ' form and leaves FormaPagto null. VencimentoNota falls back to the earliest
            ' ContasReceber due date of the same Planílha. EmailEnviado and EnvioBoleto are
            ' wrapped in ISNULL so the loop can read them directly. Rows come ordered by receipt
            ' number, then emission date.
            sSQL = String.Format("SELECT Emp.RazãoSocial,                                   Emp.Fantasia,                             Emp.CodEmpresa,                              
                                   Emp.CGC,                                           Emp.Endereço           AS EnderecoEmp,    Emp.Uf                      AS EstadoEmp,    
                                   Emp.Município         AS CidadeEmp,                Emp.CEP                AS CEPEmp,         Emp.Bairro                  AS BairroEmp,    
                                   Emp.Telefone          AS FoneEmp,                  Emp.Unidade            AS unidade,        Emp.InscriçãoMunicipal      AS IM,           
                                   Emp.InscriçãoEstadual AS EmpInscriçãoEstadual,     Emp.Email              AS EmailEmp,                                                    
                                   /*Clientes*/                                                                                                                              
                                   Cli.EmailNotaDigital,                              Cli.Email,                                Cli.EmailCobrança,                           
                                   Cli.CodCliente,                                    Cli.Nome               AS RazaoSocialCli, Cli.Fantasia                AS NomeFantasiaCli,                                                         
                                   Cli.Endereço          AS EnderecoCli,              Cli.Cidade             AS CidadeCli,      Cli.Estado                  AS EstadoCli,    
                                   Cli.Bairro            AS BairroCli,                Cli.Cep                AS CepCli,         Cli.NumCasa                 AS NumCasaCli,
								   Cli.ComplEndereço     AS ComplementoCli,           Cli.InscriçãoMunicipal,
                                   Cli.EndereçoNF        AS EnderecoCliNf,            Cli.CidadeNF           AS CidadeCliNf,    Cli.EstadoNF                AS EstadoCliNf,  
                                   Cli.BairroNF          AS BairroCliNf,              Cli.CEPNF              AS CepCliNf,       Cli.NumCasaNF               AS NumCasaCliNf, 
                                   Cli.ComplementoNF     AS ComplementoCliNf,         Cli.NotaPersonalizada,                    Cli.textoNF1                AS PTXT1,        
                                   Cli.textoNF2          AS PTXT2,                    Cli.textoNF3           AS PTXT3,          Cli.textoNF4                AS PTXT4,        
                                   Cli.textoNF5          AS PTXT5,                    Cli.textoNF6           AS PTXT6,          Cli.textoNF7                AS PTXT7,        
                                   Cli.textoNF8          AS PTXT8,                    Cli.textoNF9           AS PTXT9,          Cli.textoNF10               AS PTXT10,       
                                   Cli.TpISS,                                         Cli.MunicípioISS,                         Cli.EstadoISS,                               
                                   Cli.MunicípioPrestação As MunicipioPrestacaoCli,   Cli.EstadoPrestação As EstadoPrestacaoCli,
                                   Cli.InscriçãoEstadual  AS InscricaoEstadualCliente, ISNULL(EnvioBoleto, 0) AS CliEnviaBoleto,
                                   Cli.CodTipoServiço     AS CodTipoServiçoCliente,   Cli.TextoNFLocação,                       Cli.GeraCréditoICMS,     
                                   /*Notas Fiscais de Saída*/                                                                                                                
                                   Nfs.Operação,                                      Nfs.CodTipoServiço,                       Nfs.NúmeroNota,                              
                                   Nfs.Série,                                         Nfs.DataEmissão,                          Nfs.NomeCliente,                             
                                   Nfs.CGCCPF,                                        Nfs.Inscrição,                            Nfs.Endereço,                                
                                   Nfs.Estado,                                        Nfs.Bairro,                               Nfs.Cidade,                                  
                                   Nfs.CEP,                                           Nfs.Número,                               Nfs.Fone,                                    
                                   Nfs.BaseISS,                                       Nfs.Locação,                              Nfs.TextoReciboLocação,                      
                                   Nfs.NúmeroReciboLocação,                           Nfs.ISS,                                  Nfs.VISS,                                    
                                   Nfs.DISS,                                          Nfs.PIS,                                  Nfs.VPIS,                                    
                                   Nfs.DPIS,                                          Nfs.COFINS,                               Nfs.VCOFINS,                                 
                                   Nfs.DCOFINS,                                       Nfs.CSLL,                                 Nfs.VCSLL,                                   
                                   Nfs.DCSLL,                                         Nfs.INSS,                                 Nfs.VINSS,                                   
                                   Nfs.DINSS,                                         Nfs.IRPF,                                 Nfs.VIRPF,                                   
                                   Nfs.DIRPF,                                         Nfs.ValorNF            AS TotalNota,      Nfs.ValorNota               AS TotalLiquido, 
                                   Nfs.TotalAcrescimo,                                Nfs.Planílha,                             Nfs.MunicípioIncidênciaISS,                  
                                   Nfs.EstadoIncidênciaISS,                           Nfs.TipoISS,                              Nfs.CodInterno,                              
                                   Nfs.Observ1,                                       Nfs.Observ2,                              Nfs.Observ3,                                 
                                   Nfs.Observ4,                                       Nfs.Observ5,                              Nfs.TextoNF1,                                
                                   Nfs.TextoNF2,                                      Nfs.TextoNF3,                             Nfs.TextoNF4,                                
                                   Nfs.TextoNF5,                                      Nfs.TextoNF6,                             Nfs.TextoNF7,                                
                                   Nfs.TextoNF8,                                      Nfs.TextoNF9,                             Nfs.TextoNF10,                               
                                   Nfs.BOUTROS,                                       Nfs.VOUTROS,                              Nfs.OUTROS,                                  
                                   Nfs.MunicípioPrestação,                            Nfs.EstadoPrestação,                      Nfs.FormaPgto,
                                   FP.FormaPagto,                                     Nfs.DataMovimento,                        Nfs.CodigoCEI,
                                   ISNULL(Nfs.EmailEnviado, 0) AS EmailEnviado,       
                                   ISNULL(Nfs.VencimentoNota, (SELECT TOP 1 CR.Vencimento                                                                                    
                                                               FROM ContasReceber CR                                                                                         
                                                               WHERE CR.Planílha = Nfs.Planílha                                                                              
                                                               ORDER BY CR.Vencimento)) AS VencimentoNota
                            FROM NotasFiscaisSaída   AS Nfs WITH (NOLOCK)                                                                                                    
                            INNER JOIN Empresas      AS Emp WITH (NOLOCK) ON Emp.CodEmpresa                      = Nfs.Empresa                                                                    
                            INNER JOIN Clientes      AS Cli WITH (NOLOCK) ON Cli.CodCliente                      = Nfs.Cliente   
                            LEFT JOIN FormasPagto      AS FP WITH (NOLOCK) ON FP.CodFormaPagto                  = NFS.FormaPgto   
                            {0}                                                                                           
                            ORDER BY NúmeroReciboLocação, DataEmissão", filtroSQL)

            ' The Using block disposes the command. The reader is closed separately, both after
            ' the loop and again in the Finally block.
            Using oCmd = New SqlCommand(sSQL, Util.Funcoes.strConn1)
                ' CommandTimeout is in seconds, so the query may run up to two minutes before the
                ' reader call throws.
                oCmd.CommandTimeout = 120
                Dim oDR As SqlDataReader = oCmd.ExecuteReader
                Try
                    ' sequencia is incremented before it is assigned, so the first row gets
                    ' Sequencia 1, the second 2, and so on, in ORDER BY order.
                    Dim sequencia As Integer = 0
                    ' With no rows the loop is skipped and the list stays empty. The title step
                    ' below then does nothing.
                    If oDR.HasRows Then
                        While oDR.Read()
                            Dim oDadosRelatorio = New NotaDadosRelatorio()
                            sequencia = sequencia + 1
                            oDadosRelatorio.Sequencia = sequencia
                            ' Company fields are read by the aliases given in the SELECT
                            ' (EnderecoEmp, EstadoEmp, FoneEmp, IM and the rest). Renaming an
                            ' alias there means renaming it here too, or the indexer throws at run
                            ' time.
                            oDadosRelatorio.EmpresaRazaoSocial = Util.Funcoes.NZ(oDR("RazãoSocial"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaFantasia = Util.Funcoes.NZ(oDR("Fantasia"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaCodigo = Util.Funcoes.NZ(oDR("CodEmpresa"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaCNPJ = Util.Funcoes.NZ(oDR("CGC"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaEndereco = Util.Funcoes.NZ(oDR("EnderecoEmp"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaEstado = Util.Funcoes.NZ(oDR("EstadoEmp"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaCidade = Util.Funcoes.NZ(oDR("CidadeEmp"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaCEP = Util.Funcoes.NZ(oDR("CEPEmp"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaBairro = Util.Funcoes.NZ(oDR("BairroEmp"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaTelefone = Util.Funcoes.NZ(oDR("FoneEmp"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaUnidade = Util.Funcoes.NZ(oDR("unidade"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaInscricaoMunicipal = Util.Funcoes.NZ(oDR("IM"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaInscricaoEstadual = Util.Funcoes.NZ(oDR("EmpInscriçãoEstadual"), String.Empty).ToString()
                            oDadosRelatorio.EmpresaEmail = Util.Funcoes.NZ(oDR("EmailEmp"), String.Empty).ToString()

                            ' The three client e-mail columns are kept apart: the digital-note
                            ' address, the general one and the billing one.
                            oDadosRelatorio.ClienteEmailNotaDigital = Util.Funcoes.NZ(oDR("EmailNotaDigital"), String.Empty).ToString()
                            oDadosRelatorio.ClienteEmailDadosGerais = Util.Funcoes.NZ(oDR("Email"), String.Empty).ToString()
                            oDadosRelatorio.ClienteEmailCobranca = Util.Funcoes.NZ(oDR("EmailCobrança"), String.Empty).ToString()

                            ' Client master data comes from the Clientes columns under their
                            ' aliases. The note's own snapshot of name and address is read further
                            ' down into the Nota fields.
                            oDadosRelatorio.ClienteCodigo = Util.Funcoes.NZ(oDR("CodCliente"), String.Empty).ToString()
                            oDadosRelatorio.ClienteNomeFantasia = Util.Funcoes.NZ(oDR("NomeFantasiaCli"), String.Empty).ToString()
                            oDadosRelatorio.ClienteRazaoSocial = Util.Funcoes.NZ(oDR("RazaoSocialCli"), String.Empty).ToString()
                            oDadosRelatorio.ClienteInscricaoMunicipal = Util.Funcoes.NZ(oDR("InscriçãoMunicipal"), String.Empty).ToString()
                            oDadosRelatorio.ClienteEndereco = Util.Funcoes.NZ(oDR("EnderecoCli"), String.Empty).ToString()
                            ' NumCasaCli is read twice, here and into ClienteEnderecoNumero below,
                            ' so both properties always hold the same value. BairroCli works the
                            ' same way.
                            oDadosRelatorio.ClienteEnderecoNumeroDadosGerais = Util.Funcoes.NZ(oDR("NumCasaCli"), String.Empty).ToString()
                            oDadosRelatorio.ClienteBairroDadosGerais = Util.Funcoes.NZ(oDR("BairroCli"), String.Empty).ToString()
                            ' The SELECT alias is CepCli. SqlDataReader falls back to a
                            ' case-insensitive name match, so "CEPCli" still finds that column.
                            oDadosRelatorio.ClienteCEPDadosGerais = Util.Funcoes.NZ(oDR("CEPCli"), String.Empty).ToString()
                            oDadosRelatorio.ClienteCidade = Util.Funcoes.NZ(oDR("CidadeCli"), String.Empty).ToString()
                            oDadosRelatorio.ClienteEstado = Util.Funcoes.NZ(oDR("EstadoCli"), String.Empty).ToString()
                            oDadosRelatorio.ClienteBairro = Util.Funcoes.NZ(oDR("BairroCli"), String.Empty).ToString()
                            oDadosRelatorio.ClienteCep = Util.Funcoes.NZ(oDR("CepCli"), String.Empty).ToString()
                            oDadosRelatorio.ClienteEnderecoNumero = Util.Funcoes.NZ(oDR("NumCasaCli"), String.Empty).ToString()
                            oDadosRelatorio.ClienteComplemento = Util.Funcoes.NZ(oDR("ComplementoCli"), String.Empty).ToString()

                            ' The EnderecoCliNf test decides the source for all seven NotaFiscal
                            ' address fields as one block. If that street is blank or whitespace,
                            ' each field copies the general address read above. Otherwise each
                            ' field takes its NF column, even when, for example, CidadeCliNf alone
                            ' is empty. The general fields must be assigned first, or the
                            ' fallbacks would copy unset values.
                            oDadosRelatorio.ClienteEnderecoNotaFiscal =
                                If(String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("EnderecoCliNf"), String.Empty)), oDadosRelatorio.ClienteEndereco, Util.Funcoes.NZ(oDR("EnderecoCliNf"), String.Empty).ToString())
                            oDadosRelatorio.ClienteCidadeNotaFiscal =
                                If(String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("EnderecoCliNf"), String.Empty)), oDadosRelatorio.ClienteCidade, Util.Funcoes.NZ(oDR("CidadeCliNf"), String.Empty).ToString())
                            oDadosRelatorio.ClienteEstadoNotaFiscal =
                                If(String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("EnderecoCliNf"), String.Empty)), oDadosRelatorio.ClienteEstado, Util.Funcoes.NZ(oDR("EstadoCliNf"), String.Empty).ToString())
                            oDadosRelatorio.ClienteBairroNotaFiscal =
                                If(String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("EnderecoCliNf"), String.Empty)), oDadosRelatorio.ClienteBairro, Util.Funcoes.NZ(oDR("BairroCliNf"), String.Empty).ToString())
                            oDadosRelatorio.ClienteCepNotaFiscal =
                                If(String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("EnderecoCliNf"), String.Empty)), oDadosRelatorio.ClienteCep, Util.Funcoes.NZ(oDR("CepCliNf"), String.Empty).ToString())
                            oDadosRelatorio.ClienteEnderecoNumeroNotaFiscal =
                                If(String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("EnderecoCliNf"), String.Empty)), oDadosRelatorio.ClienteEnderecoNumero, Util.Funcoes.NZ(oDR("NumCasaCliNf"), String.Empty).ToString())
                            oDadosRelatorio.ClienteComplementoNotaFiscal =
                                If(String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("EnderecoCliNf"), String.Empty)), oDadosRelatorio.ClienteComplemento, Util.Funcoes.NZ(oDR("ComplementoCliNf"), String.Empty).ToString())

                            ' NotaPersonalizada and the ten client texts aliased PTXT1 to PTXT10
                            ' are copied as text. Nothing here combines them.
                            oDadosRelatorio.NotaPersonalizada = Util.Funcoes.NZ(oDR("NotaPersonalizada"), String.Empty).ToString()
                            oDadosRelatorio.PTXT1 = Util.Funcoes.NZ(oDR("PTXT1"), String.Empty).ToString()
                            oDadosRelatorio.PTXT2 = Util.Funcoes.NZ(oDR("PTXT2"), String.Empty).ToString()
                            oDadosRelatorio.PTXT3 = Util.Funcoes.NZ(oDR("PTXT3"), String.Empty).ToString()
                            oDadosRelatorio.PTXT4 = Util.Funcoes.NZ(oDR("PTXT4"), String.Empty).ToString()
                            oDadosRelatorio.PTXT5 = Util.Funcoes.NZ(oDR("PTXT5"), String.Empty).ToString()
                            oDadosRelatorio.PTXT6 = Util.Funcoes.NZ(oDR("PTXT6"), String.Empty).ToString()
                            oDadosRelatorio.PTXT7 = Util.Funcoes.NZ(oDR("PTXT7"), String.Empty).ToString()
                            oDadosRelatorio.PTXT8 = Util.Funcoes.NZ(oDR("PTXT8"), String.Empty).ToString()
                            oDadosRelatorio.PTXT9 = Util.Funcoes.NZ(oDR("PTXT9"), String.Empty).ToString()
                            oDadosRelatorio.PTXT10 = Util.Funcoes.NZ(oDR("PTXT10"), String.Empty).ToString()
                            oDadosRelatorio.ClienteTipoISS = Util.Funcoes.NZ(oDR("TpISS"), String.Empty).ToString()
                            ' Unlike the other text fields, this one gets a row of asterisks
                            ' instead of String.Empty as the second argument to NZ.
                            oDadosRelatorio.ClienteInscricaoEstadual = Util.Funcoes.NZ(oDR("InscricaoEstadualCliente"), "**********").ToString()
                            ' ClienteEnviaBoleto is True for every delivery value except
                            ' TipoEnvioBoleto.Correio. The SELECT replaces null with 0, but a
                            ' non-numeric value would make Convert.ToInt32 throw.
                            oDadosRelatorio.ClienteEnviaBoleto = Not (Convert.ToInt32(oDR("CliEnviaBoleto").ToString()) = Enumeradores.TipoEnvioBoleto.Correio)

                            oDadosRelatorio.Operacao = Util.Funcoes.NZ(oDR("Operação"), String.Empty).ToString()
                            ' The service item goes through a fallback chain. First the note's
                            ' CodTipoServiço; for one provider value only, the client's
                            ' CodTipoServiço if the note's is blank; last, the configurator
                            ' default below. For example, a blank note code with client code
                            ' "7.02" gives "7.02" for that provider and the configurator value for
                            ' any other.
                            oDadosRelatorio.ItemListaServico = Util.Funcoes.NZ(oDR("CodTipoServiço"), String.Empty).ToString()
                            If (Util.Funcoes.vPrestadora = Enumeradores.Prestadora.SOFTPLAN) Then
                                oDadosRelatorio.ItemListaServico = If(String.IsNullOrWhiteSpace(oDadosRelatorio.ItemListaServico),
                                    Util.Funcoes.NZ(oDR("CodTipoServiçoCliente"), String.Empty).ToString(), oDadosRelatorio.ItemListaServico)
                            End If
                            ' This last fallback runs for every provider, so ItemListaServico ends
                            ' blank only if the configurator value is blank too.
                            oDadosRelatorio.ItemListaServico = If(String.IsNullOrWhiteSpace(oDadosRelatorio.ItemListaServico), Util.Funcoes.dadosConfigurador.ItemListaServico, oDadosRelatorio.ItemListaServico)

                            oDadosRelatorio.NumeroNota = Util.Funcoes.NZ(oDR("NúmeroNota"), String.Empty).ToString()
                            oDadosRelatorio.Serie = Util.Funcoes.NZ(oDR("Série"), String.Empty).ToString()
                            ' DataEmissao gets Date.MinValue as the second argument. Consumers can
                            ' test for that value instead of Nothing.
                            oDadosRelatorio.DataEmissao = Util.Funcoes.NZ(oDR("DataEmissão"), Date.MinValue)
                            oDadosRelatorio.ClienteRazao = Util.Funcoes.NZ(oDR("NomeCliente"), String.Empty).ToString()

                            ' ClienteOptanteSimples is taken from the client's GeraCréditoICMS
                            ' column with 0 as the second argument. No other column feeds it.
                            oDadosRelatorio.ClienteOptanteSimples = Util.Funcoes.NZ(oDR("GeraCréditoICMS"), 0)
                            oDadosRelatorio.NotaCGCCPF = Util.Funcoes.NZ(oDR("CGCCPF"), String.Empty).ToString()
                            oDadosRelatorio.NotaInscricaoMunicipal = Util.Funcoes.NZ(oDR("Inscrição"), String.Empty).ToString()
                            oDadosRelatorio.NotaEndereco = Util.Funcoes.NZ(oDR("Endereço"), String.Empty).ToString()
                            oDadosRelatorio.NotaEstado = Util.Funcoes.NZ(oDR("Estado"), String.Empty).ToString()
                            oDadosRelatorio.NotaBairro = Util.Funcoes.NZ(oDR("Bairro"), String.Empty).ToString()
                            oDadosRelatorio.NotaCidade = Util.Funcoes.NZ(oDR("Cidade"), String.Empty).ToString()
                            oDadosRelatorio.NotaCEP = Util.Funcoes.NZ(oDR("CEP"), String.Empty).ToString()
                            oDadosRelatorio.NotaEnderecoNumero = Util.Funcoes.NZ(oDR("Número"), String.Empty).ToString()
                            ' Street and number are joined with ", " even when the number is
                            ' empty. So "Rua A" with no number gives "Rua A, " with the trailing
                            ' separator.
                            oDadosRelatorio.NotaEnderecoLogradouroNumero = oDadosRelatorio.NotaEndereco + ", " + oDadosRelatorio.NotaEnderecoNumero
                            oDadosRelatorio.NotaTelefone = Util.Funcoes.NZ(oDR("Fone"), String.Empty).ToString()
                            ' ValorBaseISS is the base used for ValorLiquido below. ValorTotalNota
                            ' may also take this column, depending on a company flag.
                            oDadosRelatorio.ValorBaseISS = CDbl(Util.Funcoes.NZ(oDR("BaseISS"), 0))
                            oDadosRelatorio.FormaPagamento = Util.Funcoes.NZ(oDR("FormaPgto"), String.Empty).ToString()
                            oDadosRelatorio.FormaPagamentoDescricao = Util.Funcoes.NZ(oDR("FormaPagto"), String.Empty).ToString()
                            oDadosRelatorio.Locacao = Util.Funcoes.NZ(oDR("Locação"), 0)

                            ' Two receipt texts are kept: the note's own TextoReciboLocação and
                            ' the client's TextoNFLocação. The client text is read with ToString
                            ' alone, and DBNull.ToString returns an empty string.
                            oDadosRelatorio.TextoReciboLocacaoNota = Util.Funcoes.NZ(oDR("TextoReciboLocação"), String.Empty).ToString()
                            oDadosRelatorio.TextoReciboLocacaoCliente = oDR("TextoNFLocação").ToString()

                            ' A stored receipt number is always used as is. Without one, and only
                            ' when plaRPSVinculada is True, the number becomes the current
                            ' four-digit year plus NumeroNota padded to eight digits, so note
                            ' "123" gives year & "00000123". PadLeft never truncates, so longer
                            ' note numbers keep all their digits. When the flag is False, as in
                            ' the filter overload, the property is left unassigned.
                            If Not String.IsNullOrEmpty(Util.Funcoes.NZ(oDR("NúmeroReciboLocação"), String.Empty)) Then
                                oDadosRelatorio.NumeroReciboLocacao = Util.Funcoes.NZ(oDR("NúmeroReciboLocação"), String.Empty).ToString()
                            ElseIf (plaRPSVinculada) Then
                                oDadosRelatorio.NumeroReciboLocacao = If(Not String.IsNullOrEmpty(oDadosRelatorio.NumeroNota), (Now.ToString("yyyy") & oDadosRelatorio.NumeroNota.PadLeft(8, "0"c)), String.Empty)
                            End If

                            ' The ISS percentage is stored as a fraction: a column value of 5
                            ' becomes 0.05. ValorISSRetido equals ValorISS only when DeduzISS is
                            ' set, and is 0 otherwise.
                            oDadosRelatorio.DeduzISS = Util.Funcoes.NZ(oDR("DISS"), 0)
                            oDadosRelatorio.PercentualISS = (CDbl(Util.Funcoes.NZ(oDR("ISS"), 0)) / 100)
                            oDadosRelatorio.ValorISS = CDbl(Util.Funcoes.NZ(oDR("VISS"), 0))
                            oDadosRelatorio.ValorISSRetido = If(oDadosRelatorio.DeduzISS, oDadosRelatorio.ValorISS, 0)

                            ' PIS, COFINS, CSLL, INSS and IRPF all use the same pattern. The
                            ' deduct flag and the raw column go to ValidaPercentual and
                            ' ValidaValor. Unlike ISS, the percentage is not divided by 100 here,
                            ' so any scaling is left to ValidaPercentual.
                            oDadosRelatorio.DeduzPIS = Util.Funcoes.NZ(oDR("DPIS"), 0)
                            oDadosRelatorio.PercentualPIS = ValidaPercentual(oDadosRelatorio.DeduzPIS, Util.Funcoes.NZ(oDR("PIS"), 0))
                            oDadosRelatorio.ValorPIS = ValidaValor(oDadosRelatorio.DeduzPIS, Util.Funcoes.NZ(oDR("VPIS"), 0))

                            oDadosRelatorio.DeduzCOFINS = Util.Funcoes.NZ(oDR("DCOFINS"), 0)
                            oDadosRelatorio.PercentualCOFINS = ValidaPercentual(oDadosRelatorio.DeduzCOFINS, Util.Funcoes.NZ(oDR("COFINS"), 0))
                            oDadosRelatorio.ValorCOFINS = ValidaValor(oDadosRelatorio.DeduzCOFINS, Util.Funcoes.NZ(oDR("VCOFINS"), 0))

                            oDadosRelatorio.DeduzCSLL = Util.Funcoes.NZ(oDR("DCSLL"), 0)
                            oDadosRelatorio.PercentualCSLL = ValidaPercentual(oDadosRelatorio.DeduzCSLL, Util.Funcoes.NZ(oDR("CSLL"), 0))
                            oDadosRelatorio.ValorCSLL = ValidaValor(oDadosRelatorio.DeduzCSLL, Util.Funcoes.NZ(oDR("VCSLL"), 0))

                            oDadosRelatorio.DeduzINSS = Util.Funcoes.NZ(oDR("DINSS"), 0)
                            oDadosRelatorio.PercentualINSS = ValidaPercentual(oDadosRelatorio.DeduzINSS, Util.Funcoes.NZ(oDR("INSS"), 0))
                            oDadosRelatorio.ValorINSS = ValidaValor(oDadosRelatorio.DeduzINSS, Util.Funcoes.NZ(oDR("VINSS"), 0))

                            oDadosRelatorio.DeduzIRPF = Util.Funcoes.NZ(oDR("DIRPF"), 0)
                            oDadosRelatorio.PercentualIRPF = ValidaPercentual(oDadosRelatorio.DeduzIRPF, Util.Funcoes.NZ(oDR("IRPF"), 0))
                            oDadosRelatorio.ValorIRPF = ValidaValor(oDadosRelatorio.DeduzIRPF, Util.Funcoes.NZ(oDR("VIRPF"), 0))

                            ' Planilha links the note to its ContasReceber rows, the same key the
                            ' SELECT uses for the VencimentoNota fallback.
                            oDadosRelatorio.Planilha = Util.Funcoes.NZ(oDR("Planílha"), String.Empty).ToString()
                            oDadosRelatorio.NotaTipoISS = Util.Funcoes.NZ(oDR("TipoISS"), String.Empty).ToString()
                            oDadosRelatorio.CodInterno = Util.Funcoes.NZ(oDR("CodInterno"), String.Empty).ToString()

                            ' The five observation columns are copied one for one.
                            oDadosRelatorio.Observ1 = Util.Funcoes.NZ(oDR("Observ1"), String.Empty).ToString()
                            oDadosRelatorio.Observ2 = Util.Funcoes.NZ(oDR("Observ2"), String.Empty).ToString()
                            oDadosRelatorio.Observ3 = Util.Funcoes.NZ(oDR("Observ3"), String.Empty).ToString()
                            oDadosRelatorio.Observ4 = Util.Funcoes.NZ(oDR("Observ4"), String.Empty).ToString()
                            oDadosRelatorio.Observ5 = Util.Funcoes.NZ(oDR("Observ5"), String.Empty).ToString()

                            ' TextoNF1 to TextoNF10 must be assigned before DiscriminacaoServicos,
                            ' which is built from them further down.
                            oDadosRelatorio.TextoNF1 = Util.Funcoes.NZ(oDR("TextoNF1"), String.Empty).ToString()
                            oDadosRelatorio.TextoNF2 = Util.Funcoes.NZ(oDR("TextoNF2"), String.Empty).ToString()
                            oDadosRelatorio.TextoNF3 = Util.Funcoes.NZ(oDR("TextoNF3"), String.Empty).ToString()
                            oDadosRelatorio.TextoNF4 = Util.Funcoes.NZ(oDR("TextoNF4"), String.Empty).ToString()
                            oDadosRelatorio.TextoNF5 = Util.Funcoes.NZ(oDR("TextoNF5"), String.Empty).ToString()
                            oDadosRelatorio.TextoNF6 = Util.Funcoes.NZ(oDR("TextoNF6"), String.Empty).ToString()
                            oDadosRelatorio.TextoNF7 = Util.Funcoes.NZ(oDR("TextoNF7"), String.Empty).ToString()
                            oDadosRelatorio.TextoNF8 = Util.Funcoes.NZ(oDR("TextoNF8"), String.Empty).ToString()
                            oDadosRelatorio.TextoNF9 = Util.Funcoes.NZ(oDR("TextoNF9"), String.Empty).ToString()
                            oDadosRelatorio.TextoNF10 = Util.Funcoes.NZ(oDR("TextoNF10"), String.Empty).ToString()

                            oDadosRelatorio.CodigoCEI = Util.Funcoes.NZ(oDR("CodigoCEI"), String.Empty).ToString()

                            ' A company-level flag decides the note total for every row. When it
                            ' is set, ValorTotalNota is BaseISS; otherwise it is ValorNF, aliased
                            ' TotalNota. For example, BaseISS 1050 and ValorNF 1000 give 1050 with
                            ' the flag and 1000 without. ValorTotalLiquido and both written-out
                            ' values follow this choice.
                            If Util.Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS Then
                                oDadosRelatorio.ValorTotalNota = CDbl(Util.Funcoes.NZ(oDR("BaseISS"), 0))
                            Else
                                oDadosRelatorio.ValorTotalNota = CDbl(Util.Funcoes.NZ(oDR("TotalNota"), 0))
                            End If

                            ' The note's TipoISS is read with the configurator's NaturezaOperacao
                            ' as the second argument. The three derived natureza fields are set
                            ' only when the result is not blank; otherwise they keep their
                            ' defaults.
                            oDadosRelatorio.NaturezaOperacao = Util.Funcoes.NZ(oDR("TipoISS"), Util.Funcoes.dadosConfigurador.NaturezaOperacao).ToString()
                            If (Not String.IsNullOrWhiteSpace(oDadosRelatorio.NaturezaOperacao)) Then
                                oDadosRelatorio.NaturezaOperacaoTributacao = RetornaNaturezaTributacao(oDadosRelatorio.NaturezaOperacao)
                                oDadosRelatorio.NaturezaOperacaoExigibilidade = RetornaNaturezaExigibilidade(oDadosRelatorio.NaturezaOperacao)
                                oDadosRelatorio.NaturezaOperacaoDescricao = RetornaNaturezaDescricao(oDadosRelatorio.NaturezaOperacao, Util.Funcoes.vPrestadora, Util.Funcoes.dadosEmpresa.IBGE)
                            End If

                            ' The place where ISS applies comes from the first non-blank source:
                            ' the note's column, then the client's MunicípioISS, then the note's
                            ' own city. For example, a blank note column and blank client ISS city
                            ' give NotaCidade. The state follows the same chain with the state
                            ' columns.
                            oDadosRelatorio.MunicipioIncidencia = If(Not String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("MunicípioIncidênciaISS"), String.Empty)), oDR("MunicípioIncidênciaISS").ToString(), oDR("MunicípioISS").ToString())
                            oDadosRelatorio.MunicipioIncidencia = If(String.IsNullOrWhiteSpace(oDadosRelatorio.MunicipioIncidencia), oDadosRelatorio.NotaCidade, oDadosRelatorio.MunicipioIncidencia)
                            oDadosRelatorio.EstadoIncidencia = If(Not String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("EstadoIncidênciaISS"), String.Empty)), oDR("EstadoIncidênciaISS").ToString(), oDR("EstadoISS").ToString())
                            oDadosRelatorio.EstadoIncidencia = If(String.IsNullOrWhiteSpace(oDadosRelatorio.EstadoIncidencia), oDadosRelatorio.NotaEstado, oDadosRelatorio.EstadoIncidencia)

                            ' The service city is taken from the note if not blank, else from the
                            ' client. It is then stripped of special characters and accents and
                            ' upper-cased. The state's source is chosen by testing the note's city
                            ' column, not its state column. The state is copied without that
                            ' cleanup.
                            oDadosRelatorio.MunicipioPrestacao = Util.Funcoes.RemoveAcentos(Util.Funcoes.removerCaracteresEspeciais(If(Not String.IsNullOrWhiteSpace(Util.Funcoes.NZ(oDR("MunicípioPrestação"), String.Empty)), oDR("MunicípioPrestação").ToString(), oDR("MunicipioPrestacaoCli").ToString()))).ToUpper()
                            oDadosRelatorio.EstadoPrestacao = If(Not String.IsNullOrEmpty(Util.Funcoes.NZ(oDR("MunicípioPrestação"), String.Empty)), oDR("EstadoPrestação").ToString(), oDR("EstadoPrestacaoCli").ToString())
                            ' The ten texts are trimmed and joined with single spaces, then the
                            ' whole string is trimmed and upper-cased. Blank middle texts leave
                            ' runs of spaces: "a", "", "b" and seven blanks become "A  B".
                            oDadosRelatorio.DiscriminacaoServicos = $"{oDadosRelatorio.TextoNF1.Trim()} {oDadosRelatorio.TextoNF2.Trim()} {oDadosRelatorio.TextoNF3.Trim()} {oDadosRelatorio.TextoNF4.Trim()} {oDadosRelatorio.TextoNF5.Trim()} {oDadosRelatorio.TextoNF6.Trim()} {oDadosRelatorio.TextoNF7.Trim()} {oDadosRelatorio.TextoNF8.Trim()} {oDadosRelatorio.TextoNF9.Trim()} {oDadosRelatorio.TextoNF10.Trim()}".Trim().ToUpper
                            oDadosRelatorio.DeduzIssEscrito = If(oDadosRelatorio.DeduzISS, "Sim", "Não")
                            ' DiscriminacaoServicosSemTributacao starts as an exact copy of
                            ' DiscriminacaoServicos. Nothing in this method changes either one
                            ' afterwards.
                            oDadosRelatorio.DiscriminacaoServicosSemTributacao = oDadosRelatorio.DiscriminacaoServicos

                            ' The other-retentions values are converted with the invariant
                            ' culture, and the rate is divided by 100 like ISS, so 1.5 becomes
                            ' 0.015.
                            oDadosRelatorio.BaseOutrasRetencoes = Convert.ToDouble(
                            Util.Funcoes.NZ(oDR("BOUTROS"), 0),
                            Globalization.CultureInfo.InvariantCulture)
                            oDadosRelatorio.ValorOutrasRetencoes = Convert.ToDouble(
                            Util.Funcoes.NZ(oDR("VOUTROS"), 0),
                            Globalization.CultureInfo.InvariantCulture)
                            oDadosRelatorio.AliquotaOutrasRetencoes = Convert.ToDouble(
                                Util.Funcoes.NZ(oDR("OUTROS"), 0) / 100,
                                Globalization.CultureInfo.InvariantCulture)
                            ' A note without DataMovimento gets Date.Now as the second argument,
                            ' so the value can differ between runs. VencimentoNota is kept as
                            ' text, already defaulted by the ISNULL subquery in the SELECT.
                            oDadosRelatorio.DataMovimento = Util.Funcoes.NZ(oDR("DataMovimento"), Date.Now)
                            oDadosRelatorio.VencimentoNota = Util.Funcoes.NZ(oDR("VencimentoNota"), String.Empty).ToString()

                            ' Only taxes with their deduct flag set are summed, but
                            ' ValorOutrasRetencoes is always added. For example, PIS 6.50
                            ' deducted, ISS 10.00 not deducted and other retentions 2.00 give
                            ' 8.50.
                            oDadosRelatorio.ValorDeducaoTotal =
                                (If(oDadosRelatorio.DeduzCOFINS, oDadosRelatorio.ValorCOFINS, 0) +
                                 If(oDadosRelatorio.DeduzCSLL, oDadosRelatorio.ValorCSLL, 0) +
                                 If(oDadosRelatorio.DeduzINSS, oDadosRelatorio.ValorINSS, 0) +
                                 If(oDadosRelatorio.DeduzIRPF, oDadosRelatorio.ValorIRPF, 0) +
                                 If(oDadosRelatorio.DeduzISS, oDadosRelatorio.ValorISS, 0) +
                                 If(oDadosRelatorio.DeduzPIS, oDadosRelatorio.ValorPIS, 0)) + oDadosRelatorio.ValorOutrasRetencoes

                            ' Same deductions as ValorDeducaoTotal, but subtracted from
                            ' ValorBaseISS rather than ValorTotalNota. Format "0.00" rounds to two
                            ' decimals in the current culture. The text passes through
                            ' TrocaVirgula, then is parsed with the invariant culture, which reads
                            ' only "." as the decimal separator. For example, base 1000 with 8.50
                            ' deducted gives 991.50.
                            oDadosRelatorio.ValorLiquido =
                                Convert.ToDouble(Util.Funcoes.TrocaVirgula(Strings.Format((oDadosRelatorio.ValorBaseISS - (Val(If(oDadosRelatorio.DeduzPIS, oDadosRelatorio.ValorPIS, 0)) +
                                                                     Val(If(oDadosRelatorio.DeduzCOFINS, oDadosRelatorio.ValorCOFINS, 0)) +
                                                                     Val(If(oDadosRelatorio.DeduzINSS, oDadosRelatorio.ValorINSS, 0)) +
                                                                     Val(If(oDadosRelatorio.DeduzIRPF, oDadosRelatorio.ValorIRPF, 0)) +
                                                                     Val(If(oDadosRelatorio.DeduzCSLL, oDadosRelatorio.ValorCSLL, 0)) +
                                                                     Val(If(oDadosRelatorio.DeduzISS, oDadosRelatorio.ValorISS, 0)) +
                                                                     oDadosRelatorio.ValorOutrasRetencoes)), "0.00")),
                                                                     Globalization.CultureInfo.InvariantCulture)
                            ' The net total is not rounded here. Using the example above,
                            ' ValorTotalNota 1000 minus 8.50 gives 991.5, based on the total
                            ' chosen by the company flag.
                            oDadosRelatorio.ValorTotalLiquido = oDadosRelatorio.ValorTotalNota - oDadosRelatorio.ValorDeducaoTotal
                            ' Both written-out values must be computed after ValorTotalNota and
                            ' ValorTotalLiquido are final, since they read those properties.
                            oDadosRelatorio.ValorNotaExtenso = Util.Funcoes.NZ(Util.Funcoes.ValorPorExtenso(oDadosRelatorio.ValorTotalNota), String.Empty).ToString()
                            oDadosRelatorio.ValorLiquidoExtenso = Util.Funcoes.NZ(Util.Funcoes.ValorPorExtenso(oDadosRelatorio.ValorTotalLiquido), String.Empty).ToString()
                            oDadosRelatorio.TotalAcrescimo = Util.Funcoes.NZ(oDR("TotalAcrescimo"), 0)

                            ' EmailEnviado is read without a fallback because the SELECT already
                            ' applies ISNULL to 0.
                            oDadosRelatorio.EmailEnviado = oDR("EmailEnviado")

                            oListaDadosRelatorio.Add(oDadosRelatorio)

                        End While
                    End If
                    ' The reader is closed here on the normal path, before the title lookup runs a
                    ' second query.
                    oDR.Close()
                Catch ex As Exception
                    Throw ex
                Finally
                    ' If oDR is Nothing, oDR?.IsClosed is Nothing, and comparing that to False
                    ' yields Nothing, which If treats as False. So Close is called only on a
                    ' reader that exists and is still open.
                    If oDR?.IsClosed = False Then
                        oDR.Close()
                    End If
                End Try
            End Using

            ' This step runs after the reader is closed, so the lookup below does not overlap the
            ' open reader on the command.
            If oListaDadosRelatorio.Count > 0 Then
                Dim descricaoTitulo As String = String.Empty
                ' The title is looked up only if at least one item has a receipt number; otherwise
                ' every item gets "". The query uses the company's Unidade from
                ' Util.Funcoes.dadosEmpresa, not each row's EmpresaUnidade, together with the
                ' entity code fixed in the condition.
                If (oListaDadosRelatorio.Any(Function(x) Not String.IsNullOrWhiteSpace(x.NumeroReciboLocacao))) Then
                    descricaoTitulo = Util.Funcoes.NZ(Util.Funcoes.pesquisa("Descreve",
                                "DadosEntidades WITH (NOLOCK)", "CodEntidade = 181 AND Unidade=" & Util.Funcoes.dadosEmpresa.Unidade), "")
                End If

                ' Every item receives the same title, including items whose own receipt number is
                ' empty.
                oListaDadosRelatorio.ForEach(Sub(x) x.DescricaoTituloReciboLocacaoAvulso = descricaoTitulo)
            End If

            ' Items come back in query order, numbered from 1 by Sequencia, and may be an empty
            ' list.
            Return oListaDadosRelatorio
        End Function

    End Class

End Namespace
