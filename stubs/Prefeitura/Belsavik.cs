// STAND-IN, not the real service: the Belsavik Informatica operations that ServiceNFSe's
// BelsavikInformatica class calls (SOAP in tempuri.org, each with login, senha and a JSON document
// in "json"), answered from the notes this stand-in keeps:
//  * SetInvoice (one note; NumeroNota is the RPS, unique per "im") issues the NFS-e at once;
//  * SetCancelNfeOnly (im, numeroNota = the NFS-e, motivoCancelamento) cancels it.
// Reply: {Op}Result holding the JSON {status "ok"|"erro", mensagem[, numeroNfse, codigoVerificacao,
// dataEmissao, link]}.
using System.Text.Json.Nodes;
using System.Xml.Linq;

partial class Servicos
{
    XElement Belsavik(string metodo, XElement op)
    {
        var resposta = new JsonObject { ["status"] = "erro" };
        string C(JsonNode j, string nome) => j?[nome]?.ToString().Trim() ?? "";
        try
        {
            var json = JsonNode.Parse(Filho(op, "json"));
            var im = C(json, "im");
            // Login and senha only have to be non-empty in this stub, so any pair is accepted,
            // while the real service authenticates them and refuses wrong ones.
            if (Filho(op, "login") == "" || Filho(op, "senha") == "") resposta["mensagem"] = "Login ou senha não informados.";
            else if (im == "") resposta["mensagem"] = "Inscrição municipal (im) não informada.";
            else if (metodo == "SetInvoice")
            {
                var rps = C(json, "NumeroNota");
                var doc = Digitos(C(json, "documentoTomador"));
                var anterior = db.Notas.FirstOrDefault(n => n.Familia == "belsavik" && n.Im == im && n.RpsNumero == rps);
                resposta["mensagem"] = rps == "" ? "Número da nota (NumeroNota) não informado."
                    : anterior != null ? $"Nota {rps} já enviada: NFS-e {anterior.Numero}."
                    : Dec(C(json, "valor")) <= 0 ? $"Valor inválido: {C(json, "valor")}."
                    : doc.Length != 11 && doc.Length != 14 ? $"Documento do tomador inválido: {doc}."
                    : C(json, "descricao") == "" ? "Descrição do serviço não informada."
                    : C(json, "atividade") == "" ? "Atividade não informada."
                    : null;
                if (resposta["mensagem"] == null)
                {
                    var nota = new Nota { Familia = "belsavik", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Im = im, RpsNumero = rps,
                                          Valor = Dec(C(json, "valor")), Aliquota = C(json, "aliquota"), Iss = Dec(C(json, "valorIss")), Tomador = C(json, "NomeTomador"),
                                          Xml = json.ToJsonString() };
                    db.Notas.Add(nota);
                    resposta["status"] = "ok";
                    resposta["mensagem"] = $"NFS-e {nota.Numero} gerada.";
                    resposta["numeroNfse"] = nota.Numero.ToString();
                    resposta["codigoVerificacao"] = nota.Codigo;
                    resposta["dataEmissao"] = nota.Emissao.ToString("yyyy-MM-ddTHH:mm:ss");
                    // The link points to a host of this stub, so unlike the real service's link it
                    // opens no real note.
                    resposta["link"] = $"http://nfse.belsavik.stand-in/nfse?numero={nota.Numero}&codigo={nota.Codigo}";
                }
            }
            else if (metodo == "SetCancelNfeOnly")
            {
                long.TryParse(C(json, "numeroNota"), out var numero);
                var nota = db.Notas.FirstOrDefault(n => n.Familia == "belsavik" && n.Im == im && n.Numero == numero);
                resposta["mensagem"] = nota == null ? $"NFS-e {numero} não encontrada para a inscrição {im}."
                    : nota.Cancelamento != null ? $"NFS-e {numero} já cancelada em {nota.Cancelamento:dd/MM/yyyy HH:mm}."
                    : C(json, "motivoCancelamento") == "" ? "Motivo do cancelamento não informado."
                    : null;
                if (resposta["mensagem"] == null)
                {
                    nota.Cancelamento = DateTime.Now;
                    nota.CodigoCancelamento = C(json, "motivoCancelamento");
                    resposta["status"] = "ok";
                    resposta["mensagem"] = $"NFS-e {numero} cancelada.";
                }
            }
            else resposta["mensagem"] = $"Operação {metodo} não suportada.";
        }
        catch (Exception ex) { resposta["mensagem"] = "JSON inválido: " + ex.Message; }
        finally { Gravar(); }
        return new XElement(op.Name.Namespace + (metodo + "Result"), resposta.ToJsonString(JsonOpc));
    }
}
