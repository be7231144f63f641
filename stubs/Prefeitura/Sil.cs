// STAND-IN, not the real service: SIL Tecnologia's "ConsultarAtividades" (an ABRASF 1.00-style
// ConsultarAtividadesEnvio with the Prestador's Cnpj and InscricaoMunicipal, in the ABRASF SOAP
// envelope). The stand-in keeps no register of activities: a provider's activities are those its
// RPS received declared (one per ItemListaServico/CodigoCnae/CodigoTributacaoMunicipio, with the
// Aliquota of the last RPS that used it). ConsultarAtividadesResposta/ListaAtividades/Atividade,
// or ListaMensagemRetorno when no RPS of that provider was received.
using System.Xml.Linq;

partial class Servicos
{
    XElement Atividades(XElement req, string resp)
    {
        XNamespace ns = req.Name.Namespace;
        XElement E(string nome, params object[] c) => new(ns + nome, c);
        var cnpj = Digitos(V(req, "Prestador", "Cnpj"));
        var servicos = db.Notas.Where(n => n.Familia == "abrasf" && n.Cnpj == cnpj && n.Xml != null).Select(n => D(XElement.Parse(n.Xml), "Servico")).Where(s => s != null).ToList();
        if (servicos.Count == 0)
            return E(resp, E("ListaMensagemRetorno", E("MensagemRetorno", E("Codigo", "E160"), E("Mensagem", $"Nenhuma atividade do prestador {cnpj}."),
                E("Correcao", "As atividades do prestador são as dos RPS que ele enviou."))));
        return E(resp, E("ListaAtividades", servicos.GroupBy(s => (Filho(s, "ItemListaServico"), Filho(s, "CodigoCnae"), Filho(s, "CodigoTributacaoMunicipio")))
            .Select(g => E("Atividade", E("ItemListaServico", g.Key.Item1), E("CodigoCnae", g.Key.Item2), E("CodigoTributacaoMunicipio", g.Key.Item3),
                E("Aliquota", V(g.Last(), "Valores", "Aliquota"))))));
    }
}
