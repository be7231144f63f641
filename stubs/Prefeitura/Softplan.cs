// STAND-IN, not the real service: the Softplan REST/JSON operations that ServiceNFSe's Softplan
// class posts (HTTP Basic: the login the city gave the provider; a JSON object naming
// cnpjPrestador and inscricaoMunicipal), answered from the notes this stand-in keeps for that
// login and CNPJ:
//  * POST .../rps with the RPS ("rps": one object or a list, "@numero"/"@serie" and their fields)
//    issues one NFS-e per RPS, or none when any RPS is refused;
//  * POST .../rps/consulta ("rps": the RPS asked) answers their notes, in the order asked;
//  * POST .../nfse/cancelamento {numeroNfse, serieRps, motivo} cancels one of the notes.
// Replies: {notas: [{numero, cdVerificacao, dataProcessamento, situacao, numeroRps, serieRps}]},
// the cancellation {numeroNfse, situacao, dataCancelamento}, or, refused, {erros: [{codigo,
// mensagem}]} (only refusals carry the text "erro": the program looks for it).
using System.Text;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;

partial class Servicos
{
    Resposta Softplan(string caminho, string autorizacao, string corpo)
    {
        JsonObject Erros(IEnumerable<(string, string)> erros) => new() { ["erros"] = new JsonArray(erros.Select(e => (JsonNode)new JsonObject { ["codigo"] = e.Item1, ["mensagem"] = e.Item2 }).ToArray()) };
        JsonObject Dados(Nota n) => new() { ["numero"] = n.Numero.ToString(), ["cdVerificacao"] = n.Codigo, ["dataProcessamento"] = n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss"),
                                            ["situacao"] = n.Cancelamento != null ? "CANCELADA" : "NORMAL", ["numeroRps"] = n.RpsNumero, ["serieRps"] = n.RpsSerie };
        string usuario;
        try { usuario = Encoding.UTF8.GetString(Convert.FromBase64String(autorizacao[6..].Trim())).Split(':')[0]; } catch { usuario = ""; }
        if (usuario == "") return Json(401, Erros([("401", "Usuário não informado na autenticação.")]));
        var pedido = JsonNode.Parse(corpo) as JsonObject ?? new JsonObject();
        string C(JsonNode no, string nome) => no?[nome]?.ToString().Trim() ?? "";
        var cnpj = Digitos(C(pedido, "cnpjPrestador"));
        if (!CnpjValido(cnpj)) return Json(422, Erros([("SP01", $"CNPJ do prestador inválido: {cnpj}.")]));
        if (C(pedido, "inscricaoMunicipal") == "") return Json(422, Erros([("SP02", "Inscrição municipal não informada.")]));
        // "rps" is an object when the request had one RPS, a list when it had more.
        var rpsl = pedido["rps"] is JsonArray lista ? lista.ToList() : pedido["rps"] is JsonObject um ? [um] : new List<JsonNode>();
        var notas = db.Lotes.Where(l => l.Familia == "softplan" && l.Usuario == usuario && l.Cnpj == cnpj).SelectMany(l => l.Notas)
            .Select(x => db.Notas.First(n => n.Familia == "softplan" && n.Numero == x)).ToList();
        try
        {
            if (Regex.IsMatch(caminho, @"/rps/consulta/?$", RegexOptions.IgnoreCase))
            {
                if (rpsl.Count == 0) return Json(422, Erros([("SP10", "Nenhum RPS informado na consulta.")]));
                var achadas = rpsl.Select(r => (r, n: notas.LastOrDefault(x => x.RpsNumero == C(r, "@numero") && x.RpsSerie == C(r, "@serie")))).ToList();
                var faltam = achadas.Where(a => a.n == null).Select(a => ("SP11", $"RPS {C(a.r, "@numero")} série {C(a.r, "@serie")} não encontrado.")).ToList();
                return faltam.Count > 0 ? Json(404, Erros(faltam)) : Json(200, new JsonObject { ["notas"] = new JsonArray(achadas.Select(a => (JsonNode)Dados(a.n)).ToArray()) });
            }
            if (Regex.IsMatch(caminho, @"/rps/?$", RegexOptions.IgnoreCase))
            {
                var problemas = new List<(string, string)>();
                if (rpsl.Count == 0) problemas.Add(("SP20", "Nenhum RPS enviado."));
                foreach (var r in rpsl)
                {
                    var doc = Digitos(C(r, "cpfCnpjTomador"));
                    var problema = C(r, "@numero") == "" ? "Número do RPS não informado."
                        : notas.FirstOrDefault(n => n.RpsNumero == C(r, "@numero") && n.RpsSerie == C(r, "@serie")) is Nota ja ? $"RPS já convertido na NFS-e {ja.Numero}."
                        : rpsl.Count(x => C(x, "@numero") == C(r, "@numero") && C(x, "@serie") == C(r, "@serie")) > 1 ? "RPS repetido no envio."
                        : Dec(C(r, "valorServicos")) <= 0 ? $"Valor dos serviços inválido: {C(r, "valorServicos")}."
                        : C(r, "itemListaServico") == "" ? "Item da lista de serviço não informado."
                        : C(r, "discriminacao") == "" ? "Discriminação não informada."
                        : doc.Length != 11 && doc.Length != 14 ? $"CPF/CNPJ do tomador inválido: {doc}."
                        : null;
                    if (problema != null) problemas.Add(("SP21", $"RPS {C(r, "@numero")}/{C(r, "@serie")}: {problema}"));
                }
                if (problemas.Count > 0) return Json(422, Erros(problemas));
                var lote = new Lote { Familia = "softplan", Usuario = usuario, Cnpj = cnpj, Recebimento = DateTime.Now, Situacao = 4 };
                var emitidas = new JsonArray();
                foreach (var r in rpsl)
                {
                    var nota = new Nota { Familia = "softplan", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Cnpj = cnpj, Im = C(pedido, "inscricaoMunicipal"),
                                          RpsNumero = C(r, "@numero"), RpsSerie = C(r, "@serie"), Valor = Dec(C(r, "valorServicos")), Iss = Dec(C(r, "valorIss")), Aliquota = C(r, "aliquota"),
                                          Tomador = C(r, "razaoSocialTomador"), Xml = r.ToJsonString() };
                    db.Notas.Add(nota);
                    lote.Notas.Add(nota.Numero);
                    emitidas.Add(Dados(nota));
                }
                db.Lotes.Add(lote);
                return Json(200, new JsonObject { ["notas"] = emitidas });
            }
            if (Regex.IsMatch(caminho, @"/nfse/cancelamento/?$", RegexOptions.IgnoreCase))
            {
                var n = notas.FirstOrDefault(x => x.Numero.ToString() == C(pedido, "numeroNfse"));
                var problema = n == null ? $"NFS-e {C(pedido, "numeroNfse")} não encontrada para o prestador."
                    : n.Cancelamento != null ? $"NFS-e {n.Numero} já cancelada."
                    : C(pedido, "motivo") == "" ? "Motivo do cancelamento não informado."
                    : null;
                if (problema != null) return Json(422, Erros([("SP30", problema)]));
                n.Cancelamento = DateTime.Now;
                n.CodigoCancelamento = C(pedido, "motivo");
                return Json(200, new JsonObject { ["numeroNfse"] = n.Numero.ToString(), ["situacao"] = "CANCELADA", ["dataCancelamento"] = n.Cancelamento.Value.ToString("yyyy-MM-ddTHH:mm:ss") });
            }
            return Json(404, Erros([("SP00", $"Recurso POST {caminho} não encontrado.")]));
        }
        finally { Gravar(); }
    }
}
