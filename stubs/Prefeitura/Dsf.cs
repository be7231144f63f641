// STAND-IN, not the real service: DSF's LoteRpsService (SOAP operations of
// http://proces.wsnfe2.dsfnet.com.br with the request as text in mensagemXml) as far as ServiceNFSe
// calls it. enviar/enviarSincrono take a ReqEnvioLoteRPS and issue its RPS at once
// (RetornoEnvioLoteRPS with the lot's number and ChavesNFSeRPS); consultarLote answers
// ReqConsultaLote (the lot by its number) with ListaNFSe/ConsultaNFSe; consultarNFSeRps answers
// ReqConsultaNFSeRPS (each RPSConsulta/RPS by IM, NumeroRPS and SeriePrestacao) with ChavesNFSeRPS;
// consultarNota answers ReqConsultaNotas (the provider's notes of the period from NotaInicial on)
// with Notas/Nota (the note's number, lot and code, then the RPS as sent); cancelar takes
// ReqCancelamentoNFSe's Lote/Nota and answers NotasCanceladas/Nota; consultarSequencialRps answers
// ReqConsultaSequencialRps with the last RPS number received from that sender for the SeriePrestacao
// asked (0 when none). Errors: Erros/Erro {Codigo, Descricao}, Sucesso false (with transacao, a
// cancellation cancels nothing when one of its notes is refused).
using System.Xml.Linq;

partial class Servicos
{
    const string DsfWs = "http://proces.wsnfe2.dsfnet.com.br";

    // The reply document goes back as text in {operação}Return: Cabecalho (Sucesso, CodCidade,
    // CPFCNPJRemetente and cab), then Erros, then corpo.
    XElement Dsf(string metodo, XElement req)
    {
        XNamespace ns = "http://localhost:8080/WsNFe2/lote";
        var erros = new List<(string, string)>();
        var cnpj = Digitos(V(req, "Cabecalho", "CPFCNPJRemetente"));
        XElement Retorno(string nome, object cab = null, params object[] corpo) => new(metodo + "Return", new XElement(ns + nome, new XAttribute(XNamespace.Xmlns + "ns1", ns),
            new XElement("Cabecalho", new XElement("Sucesso", erros.Count == 0 ? "true" : "false"), new XElement("CodCidade", V(req, "Cabecalho", "CodCidade")),
                new XElement("CPFCNPJRemetente", cnpj), erros.Count == 0 ? cab : null),
            new XElement("Erros", erros.Select(e => new XElement("Erro", new XElement("Codigo", e.Item1), new XElement("Descricao", e.Item2)))),
            erros.Count == 0 ? corpo : null).ToString(SaveOptions.DisableFormatting));
        IEnumerable<Nota> DoRemetente() => db.Notas.Where(n => n.Familia == "dsf" && n.Cnpj == cnpj);
        static string Serie(Nota n) => V(XElement.Parse(n.Xml), "SeriePrestacao");
        static XElement ChaveNFSeRPS(Nota n) => new("ChaveNFSeRPS",
            new XElement("ChaveNFe", new XElement("InscricaoPrestador", n.Im), new XElement("NumeroNFe", n.Numero), new XElement("CodigoVerificacao", n.Codigo),
                new XElement("DataEmissaoNFe", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss"))),
            new XElement("ChaveRPS", new XElement("InscricaoPrestador", n.Im), new XElement("SerieRPS", n.RpsSerie), new XElement("NumeroRPS", n.RpsNumero)));
        static decimal Valor(XElement rps) => rps.Descendants().Where(x => x.Name.LocalName == "Item").Sum(i => Dec(Filho(i, "ValorTotal")));
        if (!CnpjValido(cnpj)) erros.Add(("D01", $"CPF/CNPJ do remetente inválido: {cnpj}."));
        try
        {
            switch (metodo)
            {
                // In this stub enviar does exactly what enviarSincrono does and issues the lot
                // before answering, while in the real service enviar is asynchronous and its lot
                // is processed later, to be read with consultarLote.
                case "enviar":
                case "enviarSincrono":
                {
                    var rpsl = req.Descendants().Where(x => x.Name.LocalName == "RPS").ToList();
                    if (rpsl.Count == 0) erros.Add(("D02", "Lote sem RPS."));
                    else if (V(req, "Cabecalho", "QtdRPS") != rpsl.Count.ToString()) erros.Add(("D03", "QtdRPS difere do número de RPS do lote."));
                    if (Dec(V(req, "Cabecalho", "ValorTotalServicos")) <= 0) erros.Add(("D04", "ValorTotalServicos deve ser maior que zero."));
                    var notas = rpsl.Select(r => new Nota { Familia = "dsf", Cnpj = cnpj, Im = Filho(r, "InscricaoMunicipalPrestador"), RpsNumero = Filho(r, "NumeroRPS"),
                                                            RpsSerie = Filho(r, "SerieRPS"), Tomador = Filho(r, "RazaoSocialTomador"), Valor = Valor(r),
                                                            Xml = SemAssinatura(r).ToString(SaveOptions.DisableFormatting) }).ToList();
                    foreach (var n in notas)
                    {
                        if (n.RpsNumero == "") erros.Add(("D10", "NumeroRPS não informado."));
                        else if (notas.Count(x => x.RpsNumero == n.RpsNumero && x.RpsSerie == n.RpsSerie) > 1 ||
                                 db.Notas.Any(x => x.Familia == "dsf" && x.Cnpj == cnpj && x.RpsNumero == n.RpsNumero && x.RpsSerie == n.RpsSerie))
                            erros.Add(("D11", $"RPS {n.RpsNumero} série {n.RpsSerie} já informado."));
                    }
                    if (erros.Count > 0) return Retorno("RetornoEnvioLoteRPS");
                    var l = new Lote { Familia = "dsf", Protocolo = NovoProtocolo(), Cnpj = cnpj, Recebimento = DateTime.Now, Situacao = 4 };
                    l.NumeroLote = l.Protocolo;
                    foreach (var n in notas)
                    {
                        n.Numero = ++db.UltimaNota; n.Codigo = CodigoVerificacao(); n.Emissao = DateTime.Now; n.Protocolo = l.Protocolo;
                        db.Notas.Add(n); l.Notas.Add(n.Numero);
                    }
                    db.Lotes.Add(l);
                    return Retorno("RetornoEnvioLoteRPS", new XElement("NumeroLote", l.NumeroLote), new XElement("ChavesNFSeRPS", notas.Select(ChaveNFSeRPS)));
                }
                case "consultarLote":
                {
                    var numero = V(req, "Cabecalho", "NumeroLote");
                    var l = db.Lotes.FirstOrDefault(x => x.Familia == "dsf" && x.Cnpj == cnpj && x.NumeroLote == numero);
                    if (l == null) erros.Add(("D20", numero == "" ? "NumeroLote não informado." : $"Lote {numero} não encontrado para o remetente {cnpj}."));
                    if (erros.Count > 0) return Retorno("RetornoConsultaLote");
                    var notas = l.Notas.Select(num => db.Notas.First(n => n.Familia == "dsf" && n.Numero == num)).ToList();
                    return Retorno("RetornoConsultaLote",
                        new object[] { new XElement("NumeroLote", l.NumeroLote), new XElement("DataEnvioLote", l.Recebimento.ToString("yyyy-MM-ddTHH:mm:ss")),
                                       new XElement("QtdNotasProcessadas", notas.Count), new XElement("ValorTotalServicos", F2(notas.Sum(n => n.Valor))) },
                        new XElement("ListaNFSe", notas.Select(n =>
                        {
                            var rps = XElement.Parse(n.Xml);
                            return new XElement("ConsultaNFSe", new XElement("InscricaoPrestador", n.Im), new XElement("NumeroNFe", n.Numero),
                                new XElement("CodigoVerificacao", n.Codigo), new XElement("SerieRPS", n.RpsSerie), new XElement("NumeroRPS", n.RpsNumero),
                                new XElement("DataEmissaoRPS", Filho(rps, "DataEmissaoRPS")), new XElement("RazaoSocialPrestador", Filho(rps, "RazaoSocialPrestador")),
                                new XElement("TipoRecolhimento", Filho(rps, "TipoRecolhimento")), new XElement("ValorTotal", F2(n.Valor)),
                                new XElement("Aliquota", Filho(rps, "AliquotaAtividade")));
                        })));
                }
                case "consultarNFSeRps":
                {
                    var achadas = new List<Nota>();
                    foreach (var r in req.Descendants().Where(x => x.Name.LocalName == "RPS"))
                    {
                        var n = DoRemetente().LastOrDefault(x => x.Im == Filho(r, "InscricaoMunicipalPrestador") && x.RpsNumero == Filho(r, "NumeroRPS") && Serie(x) == Filho(r, "SeriePrestacao"));
                        if (n == null) erros.Add(("D21", $"RPS {Filho(r, "NumeroRPS")} série de prestação {Filho(r, "SeriePrestacao")} não encontrado."));
                        else achadas.Add(n);
                    }
                    if (achadas.Count == 0 && erros.Count == 0) erros.Add(("D02", "Nenhum RPS informado."));
                    return Retorno("RetornoConsultaNFSeRPS", null, new XElement("ChavesNFSeRPS", achadas.Select(ChaveNFSeRPS)));
                }
                case "consultarNota":
                {
                    var im = V(req, "Cabecalho", "InscricaoMunicipalPrestador");
                    DateTime.TryParse(V(req, "Cabecalho", "dtInicio"), Inv, out var inicio);
                    var fim = DateTime.TryParse(V(req, "Cabecalho", "dtFim"), Inv, out var f) ? f : DateTime.MaxValue.Date;
                    long.TryParse(V(req, "Cabecalho", "NotaInicial"), out var inicial);
                    var notas = DoRemetente().Where(n => n.Im == im && n.Emissao.Date >= inicio && n.Emissao.Date <= fim && n.Numero >= inicial).ToList();
                    if (notas.Count == 0) erros.Add(("D22", $"Nenhuma nota do prestador {im} no período a partir da nota {inicial}."));
                    return Retorno("RetornoConsultaNotas",
                        new object[] { new XElement("InscricaoMunicipalPrestador", im), new XElement("dtInicio", V(req, "Cabecalho", "dtInicio")), new XElement("dtFim", V(req, "Cabecalho", "dtFim")) },
                        new XElement("Notas", notas.Select(n =>
                        {
                            var rps = XElement.Parse(n.Xml);
                            rps.Elements().Where(x => x.Name.LocalName is "Assinatura" or "SituacaoRPS" or "MotCancelamento").Remove();
                            return new XElement("Nota", new XElement("NumeroNota", n.Numero), new XElement("DataProcessamento", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss")),
                                new XElement("NumeroLote", n.Protocolo), new XElement("CodigoVerificacao", n.Codigo), rps.Elements(),
                                new XElement("SituacaoRPS", n.Cancelamento == null ? "N" : "C"), n.Cancelamento == null ? null : new XElement("MotCancelamento", n.CodigoCancelamento));
                        })));
                }
                case "cancelar":
                {
                    var pedidos = req.Descendants().Where(x => x.Name.LocalName == "Nota").ToList();
                    var canceladas = new List<Nota>();
                    if (pedidos.Count == 0) erros.Add(("D30", "Nenhuma nota informada."));
                    foreach (var p in pedidos)
                    {
                        long.TryParse(Filho(p, "NumeroNota"), out var numero);
                        var n = DoRemetente().FirstOrDefault(x => x.Numero == numero && x.Im == Filho(p, "InscricaoMunicipalPrestador"));
                        if (n == null) erros.Add(("D31", $"Nota {Filho(p, "NumeroNota")} não encontrada para o prestador {Filho(p, "InscricaoMunicipalPrestador")}."));
                        else if (n.Cancelamento != null) erros.Add(("D32", $"Nota {n.Numero} já está cancelada."));
                        else if (Filho(p, "MotivoCancelamento") == "") erros.Add(("D33", $"Motivo do cancelamento da nota {n.Numero} não informado."));
                        else canceladas.Add(n);
                    }
                    if (erros.Count > 0) return Retorno("RetornoCancelamentoNFSe");
                    foreach (var n in canceladas)
                    {
                        n.Cancelamento = DateTime.Now;
                        n.CodigoCancelamento = Filho(pedidos.First(p => Filho(p, "NumeroNota") == n.Numero.ToString()), "MotivoCancelamento");
                    }
                    return Retorno("RetornoCancelamentoNFSe", null, new XElement("NotasCanceladas", canceladas.Select(n => new XElement("Nota",
                        new XElement("InscricaoMunicipalPrestador", n.Im), new XElement("NumeroNota", n.Numero), new XElement("CodigoVerificacao", n.Codigo)))));
                }
                case "consultarSequencialRps":
                {
                    var serie = V(req, "Cabecalho", "SeriePrestacao");
                    var im = V(req, "Cabecalho", "InscricaoMunicipalPrestador");
                    var ultima = DoRemetente().LastOrDefault(n => (im == "" || n.Im == im) && Serie(n) == serie);
                    return Retorno("RetornoConsultaSequencialRps", new object[] { new XElement("InscricaoMunicipalPrestador", im), new XElement("SeriePrestacao", serie),
                        new XElement("NroUltimoRps", ultima?.RpsNumero ?? "0") });
                }
                default:
                    throw new InvalidOperationException($"Operação {metodo} não suportada por este stand-in.");
            }
        }
        finally { Gravar(); }
    }
}
