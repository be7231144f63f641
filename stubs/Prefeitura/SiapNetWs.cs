// STAND-IN, not the real service: the NFS-e validation page of the SIAP cities (SiapNetWS reads it
// after each NFS-e to build the note's link: siapegov.pindamonhangaba.sp.gov.br, siap.lorena.sp.gov.br,
// egov.jacarei.sp.gov.br and pmguaratingueta.geosiap.net.br, .../issonline/validar/validar.nfse.php,
// reached through the hosts file as setup-hosts.sh maps them). POST form cpfcnpj_prestador, nr_nfse,
// cd_verificacao -> JSON {"hash"} of the NFS-e the stand-in issued to that provider with that number
// and code (the hash names that note: its CNPJ, number and code), or {"mensagem"} when there is none.
using System.Security.Cryptography;
using System.Text;
using System.Text.Json.Nodes;

partial class Servicos
{
    Resposta SiapNetValidar(IFormCollection form)
    {
        var cnpj = Digitos(form["cpfcnpj_prestador"]);
        var numero = form["nr_nfse"].ToString().Trim();
        var codigo = form["cd_verificacao"].ToString().Trim();
        var nota = db.Notas.FirstOrDefault(n => n.Familia == "abrasf" && n.Cnpj == cnpj && n.Numero.ToString() == numero && n.Codigo == codigo);
        if (nota == null)
            return Json(200, new JsonObject { ["mensagem"] = $"NFS-e {numero} com o código {codigo} não encontrada para o prestador {cnpj}." });
        var hash = Convert.ToHexString(SHA256.HashData(Encoding.UTF8.GetBytes($"{nota.Cnpj}|{nota.Numero}|{nota.Codigo}")))[..32].ToLowerInvariant();
        return Json(200, new JsonObject { ["hash"] = hash, ["nr_nfse"] = nota.Numero, ["situacao"] = nota.Cancelamento == null ? "Normal" : "Cancelada" });
    }
}
