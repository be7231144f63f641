// STAND-IN, not the real service: RLZ Informática's own ISSQN service (SOAP, namespace
// urn:server.issqn; Votuporanga), its XML as CDATA in "params", its reply as XML text in "return":
//  * gravaNotaXML (a Nota: provider cpfcnpj/inscricao/chave, servicos/servico, tomador): issues the
//    note -> retorno/nota {escdetanoexercicio, numero, codigoverificacao, data, valor, url}; a refusal
//    (provider CNPJ, access key, service value or description, customer document) is a nota
//    {Codigo, mensagem};
//  * listarNotasXML (notas: ano, mes, cpfcnpj, inscricao, chave): that provider's notes of that month,
//    each as above (cancelled ones with situacao "Cancelada"); none -> one nota {Codigo, mensagem}.
// (Its 2.03 cities, Cáceres and the others, speak ABRASF: see Tinus.cs for the lot they send.)
using System.Xml.Linq;

partial class Servicos
{
    const string RlzIssqnWs = "urn:server.issqn";

    XElement RlzIssqn(string metodo, XElement op)
    {
        var pedido = XDocument.Parse(op.Elements().First(e => e.Name.LocalName == "params").Value.Trim()).Root;
        var recusas = new List<XElement>();
        void Recusa(string codigo, string mensagem) => recusas.Add(new XElement("nota", new XElement("Codigo", codigo), new XElement("mensagem", mensagem)));
        XElement Nota(Nota n) => new("nota", new XElement("escdetanoexercicio", n.Emissao.Year), new XElement("numero", n.Numero),
            new XElement("codigoverificacao", n.Codigo), new XElement("data", n.Emissao.ToString("yyyy-MM-dd HH:mm:ss")), new XElement("valor", F2(n.Valor)),
            new XElement("situacao", n.Cancelamento == null ? "Emitida" : "Cancelada"), new XElement("url", $"{urlPedido}?nota={n.Numero}&codigo={n.Codigo}"));
        XElement Retorno(IEnumerable<XElement> notas) => new("return", new XElement("retorno", notas).ToString(SaveOptions.DisableFormatting));

        var cnpj = Digitos(Filho(pedido, "cpfcnpj"));
        if (!CnpjValido(cnpj)) Recusa("101", $"CPF/CNPJ do prestador {Filho(pedido, "cpfcnpj")} inválido.");
        if (Filho(pedido, "chave") == "") Recusa("102", "Chave de acesso do prestador não informada.");
        if (metodo == "listarNotasXML")
        {
            if (recusas.Count > 0) return Retorno(recusas);
            var notas = db.Notas.Where(n => n.Familia == "rlz" && n.Cnpj == cnpj && n.Emissao.Year.ToString() == Filho(pedido, "ano")
                                            && n.Emissao.Month.ToString("00") == Filho(pedido, "mes").PadLeft(2, '0')).ToList();
            if (notas.Count == 0) Recusa("110", $"Nenhuma nota do prestador {cnpj} em {Filho(pedido, "mes")}/{Filho(pedido, "ano")}.");
            return Retorno(notas.Count > 0 ? notas.Select(Nota) : recusas);
        }
        if (metodo != "gravaNotaXML") throw new InvalidOperationException($"Método {metodo} não suportado por este stand-in.");
        var servicos = pedido.Descendants("servico").ToList();
        var valor = servicos.Sum(s => Dec(Filho(s, "total")));
        if (servicos.Count == 0 || valor <= 0) Recusa("103", "Valor dos serviços inválido.");
        if (servicos.Any(s => Filho(s, "atividade") == "")) Recusa("104", "Descrição da atividade não informada.");
        if (!(Digitos(V(pedido, "tomador", "cpfcnpj")).Length is 11 or 14)) Recusa("105", "CPF/CNPJ do tomador inválido.");
        if (recusas.Count > 0) return Retorno(recusas);
        var nota = new Nota
        {
            Familia = "rlz", Cnpj = cnpj, Im = Filho(pedido, "inscricao"), Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Valor = valor,
            Aliquota = Filho(pedido, "aliquota"), Iss = Math.Round(valor * Math.Max(Dec(Filho(pedido, "aliquota")), 0), 2), Tomador = V(pedido, "tomador", "nome"),
            Xml = pedido.ToString(SaveOptions.DisableFormatting),
        };
        db.Notas.Add(nota);
        Gravar();
        return Retorno([Nota(nota)]);
    }
}
