// STAND-IN, not the real service: Aspec's JSON emission, as Integracoes/Aspec.vb speaks it. A POST of a
// one-element array holding the RPS (.../emitir) is checked and issued at once from what the stand-in
// keeps; the reply is a one-element array: {msg "NFS-e emitida com sucesso!", RPS_NUM, NumeroNfse,
// Competencia, codigoVerificacao}, or {msg, RPS_NUM} with the refusal.
using System.Text.Json.Nodes;

partial class Servicos
{
    Resposta Aspec(string corpo)
    {
        try
        {
            var rps = JsonNode.Parse(corpo).AsArray().Single().AsObject();
            string C(string nome) => rps[nome]?.ToString().Trim() ?? "";
            var cnpj = Digitos(C("cnpjPessoaPrestador"));
            var numero = C("rpsNumero");
            var erro = !CnpjValido(cnpj) ? "CNPJ do prestador inválido."
                : Digitos(C("cnpjPessoaTomador") + C("cpfPessoaTomador")).Length is not (11 or 14) ? "CPF/CNPJ do tomador inválido."
                : Dec(C("valorTotal")) <= 0 ? "Valor total do serviço deve ser maior que zero."
                : numero == "" ? "Número do RPS não informado."
                : db.Notas.Any(x => x.Familia == "aspec" && x.Cnpj == cnpj && x.RpsSerie == C("rpsSerie") && x.RpsNumero == numero) ? $"RPS {numero} série {C("rpsSerie")} já convertido em NFS-e."
                : null;
            JsonObject r;
            if (erro != null)
                r = new JsonObject { ["msg"] = erro, ["RPS_NUM"] = numero };
            else
            {
                var n = new Nota { Familia = "aspec", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Cnpj = cnpj, RpsNumero = numero,
                                   RpsSerie = C("rpsSerie"), Valor = Dec(C("valorTotal")), Tomador = C("razaoSocialPessoaTomador") + C("nomePessoaTomador") };
                db.Notas.Add(n);
                r = new JsonObject { ["msg"] = "NFS-e emitida com sucesso!", ["RPS_NUM"] = numero, ["NumeroNfse"] = n.Numero.ToString(),
                                     ["Competencia"] = n.Emissao.ToString("MM/yyyy"), ["codigoVerificacao"] = n.Codigo };
            }
            return Json(200, new JsonArray(r));
        }
        catch (Exception ex) when (ex is System.Text.Json.JsonException or InvalidOperationException)
        {
            return Json(400, new JsonArray(new JsonObject { ["msg"] = "Requisição inválida: " + ex.Message, ["RPS_NUM"] = "" }));
        }
        finally { Gravar(); }
    }
}
