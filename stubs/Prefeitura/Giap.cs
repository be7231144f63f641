// STAND-IN, not the real service: GIAP's XML over REST, as Integracoes/GIAP.vb speaks it. The
// client posts ISO-8859-1 XML with "Authorization: IM-senha" (401 when missing or when the notes
// carry another registration) to {URL}v2/emissao (homologation: v2/emissao/simula, kept the
// same here), {URL}consulta and {URL}v2/cancela:
//  * <nfe><notaFiscal>… (dadosPrestador/im, numeroRps; dadosTomador/documento; detalheServico/item
//    {codigo, descricao, valor, aliquota}) → <nfe><notaFiscal>{numeroRps, numeroNota,
//    codigoVerificacao, link, statusEmissao 200}, one per note; a lot with a refused note issues
//    none: every note gets statusEmissao 400 and its messages {code, message};
//  * <consulta>{inscricaoMunicipal, codigoVerificacao} → <consultaResposta>{notaExiste Sim|Não,
//    numeroNota, dataEmissao dd/MM/yyyy, horaEmissao, codigoVerificacao};
//  * <nfe><cancelaNota>{codigoMotivo, numeroNota} → <nfe><notaFiscal>{numeroNota, statusEmissao}.
using System.Text.RegularExpressions;
using System.Xml.Linq;

partial class Servicos
{
    static bool EhGiap(string corpo) => Regex.IsMatch(corpo, @"^(<\?xml[^>]*\?>\s*)?<(nfe|consulta)>");

    Resposta Giap(string autorizacao, string corpo)
    {
        Resposta R(int status, XElement e) => new(status, "application/xml; charset=utf-8", e.ToString(SaveOptions.DisableFormatting));
        XElement Mensagem(string codigo, string texto) => new("messages", new XElement("code", codigo), new XElement("message", texto));
        var raiz = XDocument.Parse(corpo).Root;
        var im = autorizacao.Contains('-') ? autorizacao[..autorizacao.LastIndexOf('-')].Trim() : "";
        if (im == "" || autorizacao.EndsWith('-')) return R(401, new XElement("erro", "Autorização (inscrição municipal-senha) não informada."));
        try
        {
            if (raiz.Name.LocalName == "consulta")
            {
                var n = db.Notas.LastOrDefault(x => x.Familia == "giap" && x.Im == V(raiz, "inscricaoMunicipal") && x.Codigo == V(raiz, "codigoVerificacao"));
                return R(200, new XElement("consultaResposta", new XElement("notaExiste", n != null && n.Cancelamento == null ? "Sim" : "Não"),
                    n == null ? null : new object[] { new XElement("numeroNota", n.Numero), new XElement("dataEmissao", n.Emissao.ToString("dd/MM/yyyy")),
                                                      new XElement("horaEmissao", n.Emissao.ToString("HH:mm:ss")), new XElement("codigoVerificacao", n.Codigo) }));
            }
            var cancela = D(raiz, "cancelaNota");
            if (cancela != null)
            {
                long.TryParse(V(cancela, "numeroNota"), out var num);
                var n = db.Notas.FirstOrDefault(x => x.Familia == "giap" && x.Im == im && x.Numero == num);
                var erro = n == null ? Mensagem("404", $"Nota {V(cancela, "numeroNota")} não encontrada para a inscrição {im}.")
                    : n.Cancelamento != null ? Mensagem("409", $"Nota {num} já está cancelada.")
                    : V(cancela, "codigoMotivo") == "" ? Mensagem("400", "Motivo do cancelamento não informado.") : null;
                if (erro == null) { n.Cancelamento = DateTime.Now; n.CodigoCancelamento = V(cancela, "codigoMotivo"); }
                return R(200, new XElement("nfe", new XElement("notaFiscal", new XElement("numeroNota", V(cancela, "numeroNota")), new XElement("statusEmissao", erro == null ? "200" : "400"), erro)));
            }
            var notas = raiz.Elements("notaFiscal").ToList();
            var vistos = new HashSet<string>();
            var lidas = notas.Select(nf =>
            {
                var item = D(nf, "detalheServico", "item");
                var n = new Nota { Familia = "giap", Im = V(nf, "dadosPrestador", "im"), RpsNumero = V(nf, "dadosPrestador", "numeroRps"), Valor = Dec(V(item, "valor")),
                                   Aliquota = V(item, "aliquota"), Tomador = V(nf, "dadosTomador", "nomeTomador"), Xml = nf.ToString(SaveOptions.DisableFormatting) };
                var erros = new List<string>();
                if (n.Im != im[..Math.Min(im.Length, 9)]) erros.Add($"Inscrição municipal {n.Im} diferente da autorizada.");
                if (n.RpsNumero == "") erros.Add("Número do RPS não informado.");
                else if (!vistos.Add(n.RpsNumero) || db.Notas.Any(x => x.Familia == "giap" && x.Im == n.Im && x.RpsNumero == n.RpsNumero)) erros.Add($"RPS {n.RpsNumero} já convertido em nota.");
                if (Digitos(V(nf, "dadosTomador", "documento")).Length is not (11 or 14)) erros.Add("Documento do tomador inválido.");
                if (V(item, "codigo") == "") erros.Add("Código do serviço não informado.");
                if (V(item, "descricao") == "") erros.Add("Descrição do serviço não informada.");
                if (n.Valor <= 0) erros.Add("Valor do serviço deve ser maior que zero.");
                return (n, erros);
            }).ToList();
            if (lidas.Count == 0) return R(200, new XElement("nfe", new XElement("notaFiscal", new XElement("statusEmissao", "400"), Mensagem("400", "Nenhuma notaFiscal no documento."))));
            var recusado = lidas.Any(x => x.erros.Count > 0);
            if (!recusado)
                foreach (var (n, _) in lidas)
                {
                    n.Numero = ++db.UltimaNota; n.Codigo = CodigoVerificacao(); n.Emissao = DateTime.Now;
                    n.Iss = Math.Round(n.Valor * Dec(n.Aliquota) / 100, 2);
                    db.Notas.Add(n);
                }
            return R(200, new XElement("nfe", lidas.Select(x => new XElement("notaFiscal", new XElement("numeroRps", x.n.RpsNumero),
                recusado ? new object[] { new XElement("statusEmissao", "400"),
                                          Mensagem("400", x.erros.Count > 0 ? string.Join(" ", x.erros) : "Lote recusado: outra nota do documento tem erros.") }
                         : new object[] { new XElement("numeroNota", x.n.Numero), new XElement("codigoVerificacao", x.n.Codigo), new XElement("link", ""), new XElement("statusEmissao", "200") }))));
        }
        finally { Gravar(); }
    }
}
