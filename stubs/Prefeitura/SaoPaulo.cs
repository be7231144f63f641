// STAND-IN, not the real service: São Paulo's NF-e web service (schema version 1, namespace
// http://www.prefeitura.sp.gov.br/nfe: {Op}Request with VersaoSchema and the request as text in
// MensagemXML; {Op}Response with the reply as text in RetornoXML) as far as ServiceNFSe's
// SaoPauloWs class calls it, answered from the lots and notes this stand-in keeps:
//  * EnvioLoteRPS (PedidoEnvioLoteRPS): checks the lot and its RPS and issues one NF-e per RPS
//    (with transacao true, none when any RPS is refused); the lot gets the sender's next lot
//    number (each sender's lots are numbered 1, 2, ...). RetornoEnvioLoteRPS: Cabecalho
//    (Sucesso, InformacoesLote) and one ChaveNFeRPS per note issued;
//  * ConsultaLote (PedidoConsultaLote: the sender's lot number) and ConsultaNFe (PedidoConsultaNFe:
//    one Detalhe per note asked, by ChaveRPS or ChaveNFe): RetornoConsulta with one NFe each;
//  * CancelamentoNFe (PedidoCancelamentoNFe: Detalhe/ChaveNFe): RetornoCancelamentoNFe.
// Refusals: Erro {Codigo, Descricao, ChaveRPS|ChaveNFe} and Sucesso false. Signatures
// (Assinatura, AssinaturaCancelamento) are accepted as sent.
using System.Globalization;
using System.Xml.Linq;

partial class Servicos
{
    const string SaoPauloWs = "http://www.prefeitura.sp.gov.br/nfe";

    // The reply document goes back as text in RetornoXML.
    XElement SaoPaulo(string metodo, XElement req)
    {
        XNamespace ns = SaoPauloWs;
        var erros = new List<XElement>();
        var cnpj = Digitos(V(req, "Cabecalho", "CPFCNPJRemetente"));
        XElement Erro(string codigo, string texto, XElement chave = null) => new("Erro", new XElement("Codigo", codigo), new XElement("Descricao", texto), chave);
        XElement ChaveRps(string im, string serie, string numero) => new("ChaveRPS", new XElement("InscricaoPrestador", im), new XElement("SerieRPS", serie), new XElement("NumeroRPS", numero));
        XElement ChaveNfe(Nota n) => new("ChaveNFe", new XElement("InscricaoPrestador", n.Im), new XElement("NumeroNFe", n.Numero), new XElement("CodigoVerificacao", n.Codigo));
        XElement Retorno(string nome, object informacoes, params object[] c) => new(ns + "RetornoXML", new XElement(ns + nome, new XAttribute(XNamespace.Xmlns + "p1", ns),
            new XElement("Cabecalho", new XAttribute("Versao", "1"), new XElement("Sucesso", erros.Count == 0 ? "true" : "false"), informacoes), c, erros).ToString(SaveOptions.DisableFormatting));
        // The note as the city shows it: its key, dates, status and the RPS's values as sent.
        XElement NFe(Nota n)
        {
            var rps = XElement.Parse(n.Xml);
            string R(string nome) => Filho(rps, nome);
            return new("NFe", ChaveNfe(n), new XElement("DataEmissaoNFe", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss")), new XElement("DataFatoGeradorNFe", R("DataEmissao")),
                new XElement("CPFCNPJPrestador", new XElement("CNPJ", n.Cnpj)), new XElement("StatusNFe", n.Cancelamento != null ? "C" : "N"),
                n.Cancelamento != null ? new XElement("DataCancelamento", n.Cancelamento.Value.ToString("yyyy-MM-ddTHH:mm:ss")) : null,
                new XElement("TributacaoNFe", R("TributacaoRPS")), new XElement("ValorServicos", R("ValorServicos")), new XElement("CodigoServico", R("CodigoServico")),
                new XElement("AliquotaServicos", R("AliquotaServicos")), new XElement("ValorISS", F2(n.Iss)), new XElement("ISSRetido", R("ISSRetido")),
                D(rps, "CPFCNPJTomador") is XElement t ? new XElement(t) : null, new XElement("RazaoSocialTomador", R("RazaoSocialTomador")),
                new XElement("Discriminacao", R("Discriminacao")), ChaveRps(n.Im, n.RpsSerie, n.RpsNumero), new XElement("TipoRPS", R("TipoRPS")), new XElement("DataEmissaoRPS", R("DataEmissao")));
        }
        var doSender = db.Notas.Where(n => n.Familia == "saopaulo" && n.Cnpj == cnpj).ToList();
        if (!CnpjValido(cnpj)) erros.Add(Erro("1001", $"CPF/CNPJ do remetente inválido: {cnpj}."));
        try
        {
            switch (metodo)
            {
                case "EnvioLoteRPS":
                {
                    // The Assinatura of each RPS is never read here, so any value passes; the
                    // city's service checks it against the RPS's fields and refuses an RPS whose
                    // signature doesn't match.
                    var rpsl = req.Elements().Where(x => x.Name.LocalName == "RPS").ToList();
                    var inicio = DateTime.TryParse(V(req, "Cabecalho", "dtInicio"), CultureInfo.InvariantCulture, DateTimeStyles.None, out var di) ? di : DateTime.MinValue;
                    var fim = DateTime.TryParse(V(req, "Cabecalho", "dtFim"), CultureInfo.InvariantCulture, DateTimeStyles.None, out var df) ? df : DateTime.MaxValue;
                    if (rpsl.Count == 0) erros.Add(Erro("1002", "Lote sem RPS."));
                    else if (V(req, "Cabecalho", "QtdRPS") != rpsl.Count.ToString()) erros.Add(Erro("1003", "QtdRPS difere do número de RPS do lote."));
                    if (Dec(V(req, "Cabecalho", "ValorTotalServicos")) != rpsl.Sum(r => Dec(Filho(r, "ValorServicos")))) erros.Add(Erro("1004", "ValorTotalServicos difere da soma dos RPS."));
                    var notas = new List<Nota>();
                    foreach (var r in rpsl)
                    {
                        var chave = D(r, "ChaveRPS");
                        var n = new Nota { Familia = "saopaulo", Cnpj = cnpj, Im = Filho(chave, "InscricaoPrestador"), RpsSerie = Filho(chave, "SerieRPS"), RpsNumero = Filho(chave, "NumeroRPS"),
                                           RpsTipo = Filho(r, "TipoRPS"), Valor = Dec(Filho(r, "ValorServicos")), Aliquota = Filho(r, "AliquotaServicos"), Tomador = Filho(r, "RazaoSocialTomador"),
                                           Xml = r.ToString(SaveOptions.DisableFormatting) };
                        var aliq = Dec(n.Aliquota);
                        n.Iss = Math.Round(n.Valor * (aliq > 1 ? aliq / 100 : aliq), 2);
                        var doc = Digitos(V(r, "CPFCNPJTomador"));
                        var emissao = DateTime.TryParse(Filho(r, "DataEmissao"), CultureInfo.InvariantCulture, DateTimeStyles.None, out var de) ? de : DateTime.MinValue;
                        var problema = n.Im == "" ? "Inscrição municipal do prestador não informada."
                            : n.RpsNumero == "" ? "Número do RPS não informado."
                            : notas.Any(x => x.Im == n.Im && x.RpsSerie == n.RpsSerie && x.RpsNumero == n.RpsNumero) ? "RPS repetido no lote."
                            : doSender.FirstOrDefault(x => x.Im == n.Im && x.RpsSerie == n.RpsSerie && x.RpsNumero == n.RpsNumero) is Nota ja ? $"RPS já convertido na NF-e {ja.Numero}."
                            : emissao < inicio || emissao > fim ? "Data de emissão do RPS fora do período dtInicio/dtFim do lote."
                            : n.Valor <= 0 ? "Valor dos serviços deve ser maior que zero."
                            : Filho(r, "CodigoServico").Trim('0') == "" ? "Código do serviço não informado."
                            : doc != "" && doc.Length != 11 && doc.Length != 14 ? $"CPF/CNPJ do tomador inválido: {doc}."
                            : null;
                        if (problema != null) erros.Add(Erro("1010", problema, ChaveRps(n.Im, n.RpsSerie, n.RpsNumero)));
                        else notas.Add(n);
                    }
                    if (erros.Count > 0 && (V(req, "Cabecalho", "transacao") != "false" || notas.Count == 0)) return Retorno("RetornoEnvioLoteRPS", null);
                    var l = new Lote { Familia = "saopaulo", Protocolo = NovoProtocolo(), Cnpj = cnpj, Recebimento = DateTime.Now, Situacao = 4,
                                       NumeroLote = (db.Lotes.Count(x => x.Familia == "saopaulo" && x.Cnpj == cnpj) + 1).ToString() };
                    foreach (var n in notas)
                    {
                        n.Numero = ++db.UltimaNota; n.Codigo = CodigoVerificacao()[..8]; n.Emissao = DateTime.Now; n.Protocolo = l.Protocolo;
                        db.Notas.Add(n); l.Notas.Add(n.Numero);
                    }
                    db.Lotes.Add(l);
                    // TempoProcessamento is always 0 in this stub, where the city's service
                    // reports the time it took to process the lot.
                    return Retorno("RetornoEnvioLoteRPS", new XElement("InformacoesLote", new XElement("NumeroLote", l.NumeroLote), new XElement("InscricaoPrestador", notas[0].Im),
                            new XElement("CPFCNPJRemetente", new XElement("CNPJ", cnpj)), new XElement("DataEnvioLote", l.Recebimento.ToString("yyyy-MM-ddTHH:mm:ss")),
                            new XElement("QtdNotasProcessadas", notas.Count), new XElement("TempoProcessamento", 0), new XElement("ValorTotalServicos", F2(notas.Sum(n => n.Valor)))),
                        notas.Select(n => new XElement("ChaveNFeRPS", ChaveNfe(n), ChaveRps(n.Im, n.RpsSerie, n.RpsNumero))));
                }
                case "ConsultaLote":
                {
                    var numero = V(req, "Cabecalho", "NumeroLote");
                    var l = db.Lotes.FirstOrDefault(x => x.Familia == "saopaulo" && x.Cnpj == cnpj && x.NumeroLote == numero);
                    if (l == null) erros.Add(Erro("1020", $"Lote {numero} não encontrado para o remetente."));
                    return Retorno("RetornoConsulta", null, erros.Count > 0 ? null : l.Notas.Select(x => NFe(doSender.First(n => n.Numero == x))));
                }
                case "ConsultaNFe":
                {
                    var achadas = new List<Nota>();
                    foreach (var d in req.Elements().Where(x => x.Name.LocalName == "Detalhe"))
                    {
                        var cr = D(d, "ChaveRPS");
                        var cn = D(d, "ChaveNFe");
                        var n = cr != null ? doSender.LastOrDefault(x => x.Im == Filho(cr, "InscricaoPrestador") && x.RpsSerie == Filho(cr, "SerieRPS") && x.RpsNumero == Filho(cr, "NumeroRPS"))
                            : doSender.FirstOrDefault(x => x.Im == Filho(cn, "InscricaoPrestador") && x.Numero.ToString() == Filho(cn, "NumeroNFe") && (Filho(cn, "CodigoVerificacao") is var cv && (cv == "" || cv == x.Codigo)));
                        if (n != null) achadas.Add(n);
                        else erros.Add(cr != null ? Erro("1030", $"RPS {Filho(cr, "NumeroRPS")} série {Filho(cr, "SerieRPS")} não encontrado.", new XElement(cr))
                                                  : Erro("1031", $"NF-e {Filho(cn, "NumeroNFe")} não encontrada.", cn == null ? null : new XElement(cn)));
                    }
                    return Retorno("RetornoConsulta", null, achadas.Select(NFe));
                }
                case "CancelamentoNFe":
                {
                    var alvo = new List<Nota>();
                    foreach (var cn in req.Descendants().Where(x => x.Name.LocalName == "ChaveNFe"))
                    {
                        var n = doSender.FirstOrDefault(x => x.Im == Filho(cn, "InscricaoPrestador") && x.Numero.ToString() == Filho(cn, "NumeroNFe"));
                        if (n == null) erros.Add(Erro("1040", $"NF-e {Filho(cn, "NumeroNFe")} não encontrada para o prestador.", new XElement(cn)));
                        else if (n.Cancelamento != null) erros.Add(Erro("1041", $"NF-e {n.Numero} já está cancelada.", new XElement(cn)));
                        else alvo.Add(n);
                    }
                    if (alvo.Count == 0 && erros.Count == 0) erros.Add(Erro("1042", "Nenhuma NF-e informada para cancelamento."));
                    if (erros.Count == 0) alvo.ForEach(n => n.Cancelamento = DateTime.Now);
                    return Retorno("RetornoCancelamentoNFe", null);
                }
                default:
                    throw new InvalidOperationException($"Operação {metodo} não suportada por este stand-in.");
            }
        }
        finally { Gravar(); }
    }
}
