// STAND-IN, not the real service: the Bauhaus REST/JSON operations that ServiceNFSe's Bauhaus class
// calls (any request with HTTP Basic authentication that is not XML). The Basic user is the provider:
// each user sees the notes its own sends issued.
//  * POST .../nfse with the lot's RPS (a list) issues one NFS-e per RPS, or, when any RPS is
//    refused, issues none and answers a Message for each refused RPS;
//  * GET .../nfse/rps/{RPS}?serie= and GET .../nfse/{NFS-e} read a note back;
//  * POST .../nfse/{NFS-e}/cancelamento|substituicao {NumeroNfse, Motivo, NumeroNfseSubstituta}
//    cancels it (substituicao: replaced by another of the user's notes).
// Replies: {DadosNfse: {NumeroNfse, CodigoValidacao, Numero (the RPS), DataEmissao, Competencia,
// SituacaoNfse, LinkNfse, MunicipioPrestacao, IssRetido, DataCancelamento}} or {Message: {Kind
// "Error", Code, axf, Detail}}; the send answers a list of them.
using System.Text;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;

partial class Servicos
{
    Resposta Bauhaus(string metodo, string caminho, IQueryCollection query, string autorizacao, string corpo)
    {
        JsonObject Mensagem(string codigo, string texto, string detalhe = "") =>
            new() { ["Message"] = new JsonObject { ["Kind"] = "Error", ["Code"] = codigo, ["axf"] = texto, ["Detail"] = detalhe } };
        JsonObject Dados(Nota n)
        {
            var rps = JsonNode.Parse(n.Xml);
            return new() { ["DadosNfse"] = new JsonObject {
                ["NumeroNfse"] = n.Numero.ToString(), ["CodigoValidacao"] = n.Codigo, ["Numero"] = n.RpsNumero, ["DataEmissao"] = n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss"),
                ["Competencia"] = n.Emissao.ToString("MM/yyyy"), ["SituacaoNfse"] = n.Cancelamento != null ? "Cancelada" : "Normal",
                ["LinkNfse"] = $"http://nfse.bauhaus.stand-in/nfse/{n.Numero}?codigo={n.Codigo}", ["MunicipioPrestacao"] = n.Municipio,
                ["IssRetido"] = rps?["IssRetido"]?.ToString(), ["DataCancelamento"] = n.Cancelamento?.ToString("yyyy-MM-ddTHH:mm:ss") } };
        }
        string usuario;
        // This stub reads only the user name from the Basic credentials and ignores the password,
        // so any user is accepted, whereas the real service authenticates the credentials.
        try { usuario = Encoding.UTF8.GetString(Convert.FromBase64String(autorizacao[6..].Trim())).Split(':')[0]; } catch { usuario = ""; }
        if (usuario == "") return Json(401, Mensagem("401", "Usuário não informado na autenticação."));
        // The user's notes, from the lots the user sent.
        var notas = db.Lotes.Where(l => l.Familia == "bauhaus" && l.Usuario == usuario).SelectMany(l => l.Notas)
            .Select(x => db.Notas.First(n => n.Familia == "bauhaus" && n.Numero == x)).ToList();
        Match m;
        try
        {
            if (metodo == "POST" && Regex.IsMatch(caminho, @"/nfse/?$", RegexOptions.IgnoreCase))
            {
                var lista = JsonNode.Parse(corpo) as JsonArray ?? new JsonArray();
                var erros = new JsonArray();
                if (lista.Count == 0) erros.Add(Mensagem("E01", "Nenhum RPS enviado."));
                foreach (var rps in lista)
                {
                    string C(string nome) => rps?[nome]?.ToString().Trim() ?? "";
                    var doc = Digitos(C("CpfCnpjTomador"));
                    var problema = C("NumeroRps") == "" ? "Número do RPS não informado."
                        : notas.FirstOrDefault(n => n.RpsNumero == C("NumeroRps") && n.RpsSerie == C("SerieRps")) is Nota anterior ? $"RPS já convertido na NFS-e {anterior.Numero}."
                        : lista.Count(x => x?["NumeroRps"]?.ToString() == C("NumeroRps") && x?["SerieRps"]?.ToString() == C("SerieRps")) > 1 ? "RPS repetido no lote."
                        : C("InscricaoMunicipal") == "" ? "Inscrição municipal não informada."
                        : Dec(C("ValorServicos")) <= 0 ? $"Valor dos serviços inválido: {C("ValorServicos")}."
                        : C("ItemListaServico") == "" ? "Item da lista de serviço não informado."
                        : C("Discriminacao") == "" ? "Discriminação não informada."
                        : doc.Length != 11 && doc.Length != 14 ? $"CPF/CNPJ do tomador inválido: {doc}."
                        : null;
                    if (problema != null) erros.Add(Mensagem("E02", problema, $"RPS {C("NumeroRps")}/{C("SerieRps")}"));
                }
                if (erros.Count > 0) return Json(422, erros);
                var lote = new Lote { Familia = "bauhaus", Usuario = usuario, Recebimento = DateTime.Now, Situacao = 4 };
                var emitidas = new JsonArray();
                foreach (var rps in lista)
                {
                    string C(string nome) => rps?[nome]?.ToString().Trim() ?? "";
                    var nota = new Nota { Familia = "bauhaus", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Im = C("InscricaoMunicipal"),
                                          RpsNumero = C("NumeroRps"), RpsSerie = C("SerieRps"), Valor = Dec(C("ValorServicos")), Aliquota = C("Aliquota"),
                                          Tomador = C("RazaoSocialTomador"), Municipio = C("MunicipioPrestacao"), Xml = rps.ToJsonString() };
                    db.Notas.Add(nota);
                    lote.Notas.Add(nota.Numero);
                    emitidas.Add(Dados(nota));
                }
                db.Lotes.Add(lote);
                return Json(200, emitidas);
            }
            if (metodo == "GET" && (m = Regex.Match(caminho, @"/nfse/rps/([^/]+)/?$", RegexOptions.IgnoreCase)).Success)
            {
                var n = notas.LastOrDefault(x => x.RpsNumero == m.Groups[1].Value && x.RpsSerie == (query["serie"].ToString() ?? ""));
                return n == null ? Json(404, Mensagem("E03", $"RPS {m.Groups[1].Value}/{query["serie"]} não encontrado.")) : Json(200, Dados(n));
            }
            if ((m = Regex.Match(caminho, @"/nfse/(\d+)(?:/(cancelamento|substituicao))?/?$", RegexOptions.IgnoreCase)).Success)
            {
                var n = notas.FirstOrDefault(x => x.Numero.ToString() == m.Groups[1].Value);
                if (n == null) return Json(404, Mensagem("E04", $"NFS-e {m.Groups[1].Value} não encontrada."));
                if (metodo == "GET") return Json(200, Dados(n));
                var pedido = JsonNode.Parse(corpo);
                var substituta = notas.FirstOrDefault(x => x.Numero.ToString() == pedido?["NumeroNfseSubstituta"]?.ToString());
                var substituicao = m.Groups[2].Value.Equals("substituicao", StringComparison.OrdinalIgnoreCase);
                var problema = n.Cancelamento != null ? $"NFS-e {n.Numero} já cancelada."
                    : string.IsNullOrWhiteSpace(pedido?["Motivo"]?.ToString()) ? "Motivo não informado."
                    : substituicao && (substituta == null || substituta == n || substituta.Cancelamento != null) ? "NFS-e substituta inexistente ou cancelada."
                    : null;
                if (problema != null) return Json(422, Mensagem("E05", problema));
                n.Cancelamento = DateTime.Now;
                n.CodigoCancelamento = pedido["Motivo"].ToString();
                if (substituicao) n.SubstituidaPor = substituta.Numero;
                return Json(200, Dados(n));
            }
            return Json(404, Mensagem("E00", $"Recurso {metodo} {caminho} não encontrado."));
        }
        finally { Gravar(); }
    }
}
