// STAND-IN, not the real service: DSF's LoteRpsService (SOAP operations of
// http://proces.wsnfe2.dsfnet.com.br with the request as text in mensagemXml) as far as ServiceNFSe
// calls it for the lot and the sequential query. enviar/enviarSincrono take a ReqEnvioLoteRPS and
// issue its RPS at once (RetornoEnvioLoteRPS with ChavesNFSeRPS); consultarSequencialRps answers
// ReqConsultaSequencialRps with the last RPS number received from that sender for the
// SeriePrestacao asked (0 when none). Errors: Erros/Erro {Codigo, Descricao}, Sucesso false.
using System.Xml.Linq;

partial class Servicos
{
    const string DsfWs = "http://proces.wsnfe2.dsfnet.com.br";

    // The reply document goes back as text in {operação}Return.
    XElement Dsf(string metodo, XElement req)
    {
        XNamespace ns = "http://localhost:8080/WsNFe2/lote";
        var erros = new List<(string, string)>();
        var cnpj = Digitos(V(req, "Cabecalho", "CPFCNPJRemetente"));
        XElement Retorno(string nome, params object[] c) => new(metodo + "Return", new XElement(ns + nome, new XAttribute(XNamespace.Xmlns + "ns1", ns),
            new XElement("Cabecalho", new XElement("Sucesso", erros.Count == 0 ? "true" : "false"), new XElement("CodCidade", V(req, "Cabecalho", "CodCidade")),
                new XElement("CPFCNPJRemetente", cnpj), erros.Count == 0 ? c : null),
            new XElement("Erros", erros.Select(e => new XElement("Erro", new XElement("Codigo", e.Item1), new XElement("Descricao", e.Item2))))).ToString(SaveOptions.DisableFormatting));
        if (!CnpjValido(cnpj)) erros.Add(("D01", $"CPF/CNPJ do remetente inválido: {cnpj}."));
        try
        {
            switch (metodo)
            {
                case "enviar":
                case "enviarSincrono":
                {
                    var rpsl = req.Descendants().Where(x => x.Name.LocalName == "RPS").ToList();
                    if (rpsl.Count == 0) erros.Add(("D02", "Lote sem RPS."));
                    else if (V(req, "Cabecalho", "QtdRPS") != rpsl.Count.ToString()) erros.Add(("D03", "QtdRPS difere do número de RPS do lote."));
                    if (Dec(V(req, "Cabecalho", "ValorTotalServicos")) <= 0) erros.Add(("D04", "ValorTotalServicos deve ser maior que zero."));
                    var notas = rpsl.Select(r => new Nota { Familia = "dsf", Cnpj = cnpj, Im = Filho(r, "InscricaoMunicipalPrestador"), RpsNumero = Filho(r, "NumeroRPS"),
                                                            RpsSerie = Filho(r, "SerieRPS"), Tomador = Filho(r, "RazaoSocialTomador"), Xml = SemAssinatura(r).ToString(SaveOptions.DisableFormatting) }).ToList();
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
                    return Retorno("RetornoEnvioLoteRPS", new XElement("NumeroLote", l.NumeroLote),
                        new XElement("ChavesNFSeRPS", notas.Select(n => new XElement("ChaveNFSeRPS",
                            new XElement("ChaveNFe", new XElement("InscricaoPrestador", n.Im), new XElement("NumeroNFe", n.Numero), new XElement("CodigoVerificacao", n.Codigo),
                                new XElement("DataEmissaoNFe", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss"))),
                            new XElement("ChaveRPS", new XElement("InscricaoPrestador", n.Im), new XElement("SerieRPS", n.RpsSerie), new XElement("NumeroRPS", n.RpsNumero))))));
                }
                case "consultarSequencialRps":
                {
                    var serie = V(req, "Cabecalho", "SeriePrestacao");
                    var im = V(req, "Cabecalho", "InscricaoMunicipalPrestador");
                    var ultima = db.Notas.LastOrDefault(n => n.Familia == "dsf" && n.Cnpj == cnpj && (im == "" || n.Im == im) && V(XElement.Parse(n.Xml), "SeriePrestacao") == serie);
                    return Retorno("RetornoConsultaSequencialRps", new XElement("InscricaoMunicipalPrestador", im), new XElement("SeriePrestacao", serie),
                        new XElement("NroUltimoRps", ultima?.RpsNumero ?? "0"));
                }
                default:
                    throw new InvalidOperationException($"Operação {metodo} não suportada por este stand-in.");
            }
        }
        finally { Gravar(); }
    }
}
