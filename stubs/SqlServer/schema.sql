-- ERP tables the NFS-e service reads but does not create (the host ERP owns them). Plain working form for the
-- SQL Server stand-in: only the columns the program uses, types from how it reads them. Run on every new database file.

CREATE TABLE [Empresas] (
    [CodEmpresa] int,
    [Unidade] int,
    [ExibirMensagemQuitação] bit,
    [LucroRealCumulativo] bit,
    [Simples] bit,
    [SimplesFederal] bit,
    [Bairro] nvarchar(255),
    [CEP] nvarchar(255),
    [CGC] nvarchar(255),
    [CNAE] nvarchar(255),
    [CNAEServiços] nvarchar(255),
    [ContadorCPF] nvarchar(255),
    [CSTPis] nvarchar(255),
    [Email] nvarchar(255),
    [Endereço] nvarchar(255),
    [Fantasia] nvarchar(255),
    [InscriçãoEstadual] nvarchar(255),
    [InscriçãoMunicipal] nvarchar(255),
    [LocaçãoSérie] nvarchar(255),
    [LocaçãoSérieEspecial] nvarchar(255),
    [LocaçãoTexto] nvarchar(255),
    [Município] nvarchar(255),
    [RazãoSocial] nvarchar(255),
    [Telefone] nvarchar(255),
    [TipoISS] nvarchar(255),
    [TipoLucro] nvarchar(255),
    [TokenOlhoImposto] nvarchar(255),
    [Uf] nvarchar(255)
);
CREATE TABLE [SenhasUnidades] (
    [Unidade] int,
    [Usuário] nvarchar(255)
);
CREATE TABLE [EmpresasRestritas] (
    [Empresa] int,
    [Usuário] nvarchar(255)
);
CREATE TABLE [Senhas] (
    [Empresa] int,
    [IDUsuário] int,
    [NívelLiberação] int,
    [PortaEmail] int,
    [DataDesativação] datetime,
    [ConfirmaEmail] bit,
    [CopiaEmail] bit,
    [EmailAutenticado] bit,
    [EmailDireto] bit,
    [GeraEmailToken] bit,
    [Smtp] bit,
    [SSL] int,
    [UsuárioInativo] bit,
    [Email] nvarchar(255),
    [EmailCadastro] nvarchar(255),
    [EmailCópias] nvarchar(255),
    [EmailNomeExibição] nvarchar(255),
    [EmailSenha] nvarchar(255),
    [EmailSmtp] nvarchar(255),
    [EmailUsuário] nvarchar(255),
    [SenhaSis] nvarchar(255),
    [Usuário] nvarchar(255),
    [AssinaturaEmail] nvarchar(max)
);
CREATE TABLE [SenhasEmailOAuth] (
    [AccesTokenUser] nvarchar(max),
    [RefreshTokenUser] nvarchar(max),
    [Usuario] nvarchar(255)
);
CREATE TABLE [Entidades] (
    [CodEntidade] int,
    [Descreve] nvarchar(255)
);
CREATE TABLE [DadosEntidades] (
    [CodInterno] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CodEntidade] int,
    [Empresa] int,
    [Unidade] int,
    [Codigo] nvarchar(255),
    [Descreve] nvarchar(255)
);
CREATE TABLE [Liberações] (
    [Nível] int,
    [Unidade] int,
    [Data] datetime,
    [Ok] bit,
    [LiberadoPor] nvarchar(255),
    [Usuário] nvarchar(255),
    [Mensagem] nvarchar(max)
);
CREATE TABLE [NotasFiscaisSaída] (
    [CodPosto] int,
    [BINSS] decimal(18,2),
    [ValorDesconto] decimal(18,2),
    [Cliente] int,
    [CodInterno] int,
    [Empresa] int,
    [FormaPgto] int,
    [NúmeroReciboLocação] int,
    [Planílha] int,
    [PlaRPSVinculada] int,
    [PlaSubstituta] int,
    [PlaSubstituída] int,
    [NúmeroNota] nvarchar(20),
    [Série] nvarchar(20),
    [BaseCálculo] decimal(18,2),
    [BaseISS] decimal(18,2),
    [BaseOutros] decimal(18,2),
    [BCOFINS] decimal(18,2),
    [BCSLL] decimal(18,2),
    [BIRPF] decimal(18,2),
    [BOUTROS] decimal(18,2),
    [BPIS] decimal(18,2),
    [COFINS] decimal(18,2),
    [CSLL] decimal(18,2),
    [INSS] decimal(18,2),
    [IRPF] decimal(18,2),
    [ISS] decimal(18,2),
    [Locação] decimal(18,2),
    [OUTROS] decimal(18,2),
    [PIS] decimal(18,2),
    [TotalAcrescimo] decimal(18,2),
    [ValorNF] decimal(18,2),
    [ValorNota] decimal(18,2),
    [VCOFINS] decimal(18,2),
    [VCSLL] decimal(18,2),
    [VINSS] decimal(18,2),
    [VIRPF] decimal(18,2),
    [VISS] decimal(18,2),
    [VOUTROS] decimal(18,2),
    [VPIS] decimal(18,2),
    [CancelamentoData] datetime,
    [DataEmissão] datetime,
    [DataMovimento] datetime,
    [VencimentoNota] datetime,
    [DISS] bit,
    [DPIS] bit,
    [DCOFINS] bit,
    [DCSLL] bit,
    [DINSS] bit,
    [DIRPF] bit,
    [Denegada] bit,
    [EmailEnviado] bit,
    [Status] char(1),
    [Bairro] nvarchar(255),
    [CEP] nvarchar(255),
    [CFOP] nvarchar(255),
    [CGCCPF] nvarchar(255),
    [Cidade] nvarchar(255),
    [CodigoCEI] nvarchar(255),
    [CodTipoServiço] nvarchar(255),
    [Endereço] nvarchar(255),
    [Estado] nvarchar(255),
    [EstadoIncidênciaISS] nvarchar(255),
    [EstadoPrestação] nvarchar(255),
    [Fax] nvarchar(255),
    [Fone] nvarchar(255),
    [Inscrição] nvarchar(255),
    [MotivoCancelamento] nvarchar(255),
    [MunicípioIncidênciaISS] nvarchar(255),
    [MunicípioPrestação] nvarchar(255),
    [NomeCliente] nvarchar(255),
    [Número] nvarchar(255),
    [Operação] nvarchar(255),
    [TipoISS] nvarchar(255),
    [URLNFCe] nvarchar(255),
    [Observ1] nvarchar(max),
    [Observ2] nvarchar(max),
    [Observ3] nvarchar(max),
    [Observ4] nvarchar(max),
    [Observ5] nvarchar(max),
    [ProcNFE] nvarchar(max),
    [TextoNF1] nvarchar(max),
    [TextoNF2] nvarchar(max),
    [TextoNF3] nvarchar(max),
    [TextoNF4] nvarchar(max),
    [TextoNF5] nvarchar(max),
    [TextoNF6] nvarchar(max),
    [TextoNF7] nvarchar(max),
    [TextoNF8] nvarchar(max),
    [TextoNF9] nvarchar(max),
    [TextoNF10] nvarchar(max),
    [TextoReciboLocação] nvarchar(max)
);
CREATE TABLE [Clientes] (
    [CodCliente] int,
    [EnvioBoleto] int,
    [GeraCréditoICMS] bit,
    [NotaPersonalizada] bit,
    [SemDescontoBoleto] bit,
    [SubstitutoTributário] bit,
    [TaxaBoletos] bit,
    [Bairro] nvarchar(255),
    [BairroCobrança] nvarchar(255),
    [BairroNF] nvarchar(255),
    [Celular] nvarchar(255),
    [CelularCobrança] nvarchar(255),
    [CEP] nvarchar(255),
    [CEPCobrança] nvarchar(255),
    [CEPNF] nvarchar(255),
    [CGCCPF] nvarchar(255),
    [Cidade] nvarchar(255),
    [CidadeNF] nvarchar(255),
    [CodObra] nvarchar(255),
    [CodOcupação] nvarchar(255),
    [CodTipoServiço] nvarchar(255),
    [ComplementoEndCobrança] nvarchar(255),
    [ComplementoNF] nvarchar(255),
    [ComplEndereço] nvarchar(255),
    [ContatoJurídica1] nvarchar(255),
    [ContatoJurídica2] nvarchar(255),
    [Email] nvarchar(255),
    [EmailCobrança] nvarchar(255),
    [EmailNotaDigital] nvarchar(255),
    [Endereço] nvarchar(255),
    [EndereçoCobrança] nvarchar(255),
    [EndereçoNF] nvarchar(255),
    [Estado] nvarchar(255),
    [EstadoCobrança] nvarchar(255),
    [EstadoISS] nvarchar(255),
    [EstadoNF] nvarchar(255),
    [EstadoPrestação] nvarchar(255),
    [Fantasia] nvarchar(255),
    [Fone1] nvarchar(255),
    [Fone2] nvarchar(255),
    [InscriçãoEstadual] nvarchar(255),
    [InscriçãoMunicipal] nvarchar(255),
    [Modalidade] nvarchar(255),
    [MunicípioISS] nvarchar(255),
    [MunicípioPrestação] nvarchar(255),
    [Nome] nvarchar(255),
    [NumART] nvarchar(255),
    [NumCasa] nvarchar(255),
    [NumCasaCobrança] nvarchar(255),
    [NumCasaNF] nvarchar(255),
    [Praça] nvarchar(255),
    [Representante] nvarchar(255),
    [TpISS] nvarchar(255),
    [ListaChaves] nvarchar(max),
    [Observações] nvarchar(max),
    [ObsNotaFaturamento1] nvarchar(max),
    [ObsNotaFaturamento2] nvarchar(max),
    [textoNF1] nvarchar(max),
    [textoNF2] nvarchar(max),
    [textoNF3] nvarchar(max),
    [textoNF4] nvarchar(max),
    [textoNF5] nvarchar(max),
    [textoNF6] nvarchar(max),
    [textoNF7] nvarchar(max),
    [textoNF8] nvarchar(max),
    [textoNF9] nvarchar(max),
    [textoNF10] nvarchar(max),
    [TextoNFLocação] nvarchar(max)
);
CREATE TABLE [ClientesPostos] (
    [CodCliente] int,
    [CodInterno] int,
    [Empresa] int,
    [Bairro] nvarchar(255),
    [BairroNF] nvarchar(255),
    [CEP] nvarchar(255),
    [CEPNF] nvarchar(255),
    [Cidade] nvarchar(255),
    [CidadeNF] nvarchar(255),
    [ComplementoNF] nvarchar(255),
    [ComplEndereço] nvarchar(255),
    [Email] nvarchar(255),
    [EmailNotaDigital] nvarchar(255),
    [Endereço] nvarchar(255),
    [EndereçoNF] nvarchar(255),
    [Estado] nvarchar(255),
    [EstadoISS] nvarchar(255),
    [EstadoNF] nvarchar(255),
    [EstadoPrestação] nvarchar(255),
    [Fone1] nvarchar(255),
    [Fone2] nvarchar(255),
    [MunicípioISS] nvarchar(255),
    [MunicípioPrestação] nvarchar(255),
    [NumCasa] nvarchar(255),
    [NumCasaNF] nvarchar(255)
);
CREATE TABLE [ClientesEndereços] (
    [CodInterno] int,
    [Bairro] nvarchar(255),
    [Cidade] nvarchar(255),
    [Endereço] nvarchar(255),
    [Estado] nvarchar(255),
    [NumCasa] nvarchar(255)
);
CREATE TABLE [ClientesServiçosAdicionais] (
    [CodCliente] int,
    [CodServiço] int,
    [Quantidade] decimal(18,2),
    [ValorServiço] decimal(18,2),
    [DescontoTotal] decimal(18,2)
);
CREATE TABLE [ClientesBonificações] (
    [PlanílhaNota] int,
    [ValorDespesa] decimal(18,2)
);
CREATE TABLE [ContasReceber] (
    [Cliente] int,
    [CodInterno] int,
    [FormaPagamento] int,
    [NotaFiscal] int,
    [Empresa] int,
    [Número] int,
    [Planílha] bigint,
    [JurosBoleto] decimal(18,2),
    [Saldo] decimal(18,2),
    [ValorDuplicata] decimal(18,2),
    [DataEmissão] datetime,
    [Vencimento] datetime,
    [VencimentoOriginal] datetime,
    [EntradaConfirmada] datetime,
    [Pago] bit,
    [BoletoImpresso] bit,
    [BoletoCodigoBarras] nvarchar(255),
    [BoletoLinhaDigitavel] nvarchar(255),
    [Letra] nvarchar(255),
    [LinkBoleto] nvarchar(255),
    [NossoNumero] nvarchar(255),
    [PixTxId] nvarchar(255),
    [PixUrl] nvarchar(255),
    [Série] nvarchar(20),
    [PixEmv] nvarchar(max),
    [Observações] ntext
);
CREATE TABLE [ContasReceberAgrupadas] (
    [Cliente] int,
    [DuplAgrupada] int,
    [Empresa] int,
    [NotaFiscal] int,
    [Número] int,
    [Planílha] int,
    [DataEmissão] datetime,
    [Vencimento] datetime,
    [EntradaConfirmada] datetime,
    [Série] nvarchar(20)
);
CREATE TABLE [BancosEmpresa] (
    [DiasDesconto] int,
    [Empresa] int,
    [FormaPagamento] int,
    [TipoConvênio] int,
    [CodBanco] int,
    [Mora] decimal(18,2),
    [Multa] decimal(18,2),
    [Tarifa] decimal(18,2),
    [ValorMoraDia] decimal(18,2),
    [PercentualDesconto] decimal(18,4),
    [CorrespondenteSicoob] bit,
    [CrediCacoal] bit,
    [IgnoraTarifa] bit,
    [NãoAtualizaPortal] bit,
    [Aceite] nvarchar(255),
    [Agência] nvarchar(255),
    [AgênciaCobradora] nvarchar(255),
    [CedenteCred] nvarchar(255),
    [Cobradora] nvarchar(255),
    [Conta] nvarchar(255),
    [ConvênioDébito] nvarchar(255),
    [CódigoEmpresa] nvarchar(255),
    [Digito] nvarchar(255),
    [DígitoAgência] nvarchar(255),
    [DígitoConta] nvarchar(255),
    [DígitoGeral] nvarchar(255),
    [Espécie] nvarchar(255),
    [MensagemLivre] nvarchar(255),
    [MensagemProtesto] nvarchar(255),
    [Modalidade] nvarchar(255),
    [Pagavel] nvarchar(255),
    [TipoBoleto] nvarchar(255),
    [TipoCobrança] nvarchar(255),
    [MensagemLivreMemória] nvarchar(max)
);
CREATE TABLE [Bancos] (
    [CodBanco] int,
    [Banco] nvarchar(255)
);
CREATE TABLE [FormasPagto] (
    [CodFormaPagto] int,
    [DébitoAutomático] bit,
    [FormaPagto] nvarchar(255),
    [Bloqueto] nvarchar(3)
);
CREATE TABLE [OSs] (
    [Cliente] int,
    [CodCausa] int,
    [CodEndereço] int,
    [CodInterno] int,
    [CodSolução] int,
    [CodVeículo] int,
    [Empresa] int,
    [Getec] int,
    [NFComodato] int,
    [NFProdutos] int,
    [NFServiços] int,
    [Ordem] int,
    [Planílha] int,
    [PlaService] int,
    [Técnico] int,
    [Vendedor] int,
    [Desconto] decimal(18,2),
    [DescontoServiços] decimal(18,2),
    [PDesconto] decimal(18,2),
    [PDescontoServiços] decimal(18,2),
    [TotalProdutos] decimal(18,2),
    [TotalServiços] decimal(18,2),
    [ValorCREA] decimal(18,2),
    [DataAbertura] datetime,
    [DataAgenda] datetime,
    [DataCancelamento] datetime,
    [DataComodato] datetime,
    [DataEntrega] datetime,
    [DataFaturamento] datetime,
    [DataFechamento] datetime,
    [HoraAgenda] datetime,
    [HoraFechamento] datetime,
    [Agendada] bit,
    [Garantia] bit,
    [Status] char(1),
    [Tipo] char(1),
    [ART] nvarchar(255),
    [CodigoObra] nvarchar(255),
    [Responsável] nvarchar(255),
    [Solicitante] nvarchar(255),
    [SérieComodato] nvarchar(255),
    [SérieProdutos] nvarchar(255),
    [SérieServiços] nvarchar(255),
    [Usuário] nvarchar(255),
    [UsuárioFechamento] nvarchar(255),
    [CentralSIGMA] nvarchar(255),
    [DefeitoSigma] nvarchar(max),
    [Observações] nvarchar(max),
    [ObservaçõesFechamento] nvarchar(max)
);
CREATE TABLE [OSServiços] (
    [CodServiço] int,
    [Planílha] int,
    [Bruto] decimal(18,2),
    [Quantidade] decimal(18,2),
    [Total] decimal(18,2),
    [TotalBruto] decimal(18,2),
    [Unitário] decimal(18,2),
    [CobraCliente] bit,
    [Descrição] nvarchar(255)
);
CREATE TABLE [OSProdutos] (
    [CodProduto] int,
    [Planílha] int,
    [Liquido] decimal(18,2),
    [Quantidade] decimal(18,2),
    [Total] decimal(18,2),
    [Unitário] decimal(18,2),
    [CobraCliente] bit,
    [Entregue] bit,
    [Descrição] nvarchar(255),
    [Motivo] nvarchar(255)
);
CREATE TABLE [OSProdutosRetirar] (
    [CodProduto] int,
    [Planílha] int,
    [Quantidade] decimal(18,2),
    [Total] decimal(18,2),
    [Unitário] decimal(18,2),
    [Entregue] bit,
    [Descrição] nvarchar(255),
    [Motivo] nvarchar(255)
);
CREATE TABLE [OSAtendimentos] (
    [Planílha] int,
    [Técnico] int,
    [Data] datetime,
    [HoraInicial] datetime,
    [HoraFinal] datetime,
    [MobileResponsável] nvarchar(255),
    [TipoAtendimento] nvarchar(255),
    [Observações] nvarchar(max)
);
CREATE TABLE [OSProblemas] (
    [PlanílhaOS] int,
    [Problema] int,
    [DataInicial] datetime,
    [DataFinal] datetime,
    [Pendência] bit,
    [Origem] char(1)
);
CREATE TABLE [OSEntregas] (
    [CodProduto] int,
    [PlanílhaEntrega] int,
    [PlanílhaOS] int,
    [Entregando] decimal(18,2),
    [DataEntrega] datetime,
    [DescreveProduto] nvarchar(255),
    [Tipo] nvarchar(255),
    [Usuário] nvarchar(255)
);
CREATE TABLE [OSDeduções] (
    [PlanílhaNota] int,
    [PlanílhaOS] int,
    [ValorDedução] decimal(18,2)
);
CREATE TABLE [OSImportação] (
    [PlanílhaOS] int,
    [PlanílhaOrçamento] int
);
CREATE TABLE [Orçamentos] (
    [Planílha] int,
    [Modalidade] nvarchar(255),
    [NumOrçamento] nvarchar(255)
);
CREATE TABLE [OrçamentosProdutos] (
    [CodProduto] int,
    [Planílha] int,
    [Líquido] decimal(18,2),
    [Quantidade] decimal(18,2),
    [CobraLocado] bit
);
CREATE TABLE [Produtos] (
    [CodProduto] int,
    [Descriçao] nvarchar(255)
);
CREATE TABLE [EstoqueMovimento] (
    [CodProduto] int,
    [Planílha] int,
    [TipoEstoque] int
);
CREATE TABLE [TiposEstoque] (
    [CodEstoque] int,
    [TipoEstoque] nvarchar(255)
);
CREATE TABLE [NotasFiscaisEntrada] (
    [CodFornecedor] int,
    [NotaFiscal] int,
    [Planilha] int,
    [ValorNota] decimal(18,2)
);
CREATE TABLE [Serviços] (
    [CodServiço] int,
    [CodTipoServiço] nvarchar(255)
);
CREATE TABLE [TipoServiços] (
    [Código] nvarchar(255),
    [Descrição] nvarchar(255)
);
CREATE TABLE [ServiçosAdicionais] (
    [CodInterno] int,
    [CodServiço] int,
    [CNAE] nvarchar(255),
    [Descrição] nvarchar(255)
);
CREATE TABLE [ServiçosTextos] (
    [CodServiço] int,
    [Empresa] int,
    [Texto] nvarchar(max)
);
CREATE TABLE [NotasServiçosAdicionais] (
    [CodServiço] int,
    [Planílha] int,
    [ValorServiço] decimal(18,2)
);
CREATE TABLE [TabelaAcspServiços] (
    [CodServiço] nvarchar(255),
    [aliqNac] decimal(18,4),
    [alicMunicipal] decimal(18,4),
    [alicEstadual] decimal(18,4),
    [alicImp] decimal(18,4)
);
CREATE TABLE [MunicípiosIBGE] (
    [Uf] nvarchar(255),
    [Munic] nvarchar(255),
    [NomeMunic] nvarchar(255),
    [CodigoTOM] nvarchar(255),
    [CodigoSIAFI] nvarchar(255),
    [CodigoGOIANIA] nvarchar(255),
    [CodigoMODERNA] nvarchar(255)
);
CREATE TABLE [Unidades] (
    [CodUnidade] int,
    [NaoAnexarNota] bit,
    [NaoAnexarBoleto] bit
);
CREATE TABLE [GRVeículos] (
    [Cliente] int,
    [CodInterno] int,
    [SistemaRastreamento] int,
    [Inclusão] datetime,
    [Exclusão] datetime,
    [Ativo] bit,
    [Chassis] nvarchar(255),
    [Placa] nvarchar(255),
    [Observações] nvarchar(max)
);
CREATE TABLE [GRVeículosServiçosAdicionais] (
    [CodServiço] int,
    [CodVeículo] int,
    [ValorServiço] decimal(18,2)
);
CREATE TABLE [GRFaturamento] (
    [Cliente] int,
    [Planílha] int,
    [Mês] datetime
);
CREATE TABLE [GRFaturamentoParticulares] (
    [CodVeículo] int,
    [Planílha] int,
    [DiasFaturados] decimal(18,2),
    [ValorFaturado] decimal(18,2),
    [ValorVeículo] decimal(18,2)
);
CREATE TABLE [SMSControle] (
    [CodInterno] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CodCliente] int,
    [CodDuplicata] int,
    [Empresa] int,
    [PrioridadeEnvio] int,
    [DataGeração] datetime,
    [Whats] bit,
    [Celular] nvarchar(255),
    [Status] char(1),
    [Mensagem] nvarchar(max)
);
