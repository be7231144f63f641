// STAND-IN, not the real service: ISSMap's RPS emission, as Integracoes/Gemmap.vb speaks it. A POST of
// <rps> to .../{novo|teste}/enviar/{city} carries every text but <key> as AES (ECB, PKCS7) Base64
// ciphertext; the stand-in decrypts it, checks and issues the NFS-e at once and answers encrypted
// with the same key: <nfse><resposta>100</resposta><numeroRPS/><numeroNFSE/><dataHoraEmissao/>
// <codigoVerifica/><servicoPrestado/></nfse>, or the error code alone. Homologation ("teste") answers
// as <resposta><codigo>...</codigo>...</resposta>, the names the program renames on receipt.
// The key the stand-in's "city" issued to a user (<key>, ParametrosNFSe.Usuario) is
// Base64(SHA-256(user)): that is what ParametrosNFSe.EIssNfeChaveAutenticacao must hold.
// The query by RPS, GET .../consulta/{city}/{provider CNPJ}/{customer CPF/CNPJ, may be empty}/{RPS}, answers
// <rps> {numero, numeroNfse, dataHoraEmissao, codigoVerifica, codigoServicoPrestado, cancelada} encrypted with
// the key of the user who sent that RPS (kept with the RPS as sent, but its pass), or <nfse><resposta>206</resposta></nfse>.
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;

partial class Servicos
{
    static readonly Regex GemmapConsulta = new("/consulta/([^/]*)/([^/]+)/([^/]*)/([^/]+)/?$");

    static bool EGemmap(string metodo, string caminho, string corpo) => corpo.StartsWith("<rps>") || metodo == "GET" && GemmapConsulta.IsMatch(caminho);

    Resposta Gemmap(string caminho, string corpo)
    {
        var teste = caminho.Contains("/teste/");
        var consulta = GemmapConsulta.Match(caminho);
        var rps = consulta.Success ? ConsultaGemmap(consulta) : XElement.Parse(corpo);
        if (rps == null) return new(200, "application/xml; charset=utf-8", "<nfse><resposta>206</resposta></nfse>");
        using var aes = Aes.Create();
        aes.Key = SHA256.HashData(Encoding.UTF8.GetBytes(Filho(rps, "key")));
        if (consulta.Success)
            return new(200, "application/xml; charset=utf-8", new XElement("rps", rps.Elements().Where(e => e.Name != "key")
                .Select(e => new XElement(e.Name, Convert.ToBase64String(aes.EncryptEcb(Encoding.UTF8.GetBytes(e.Value), PaddingMode.PKCS7))))).ToString(SaveOptions.DisableFormatting));
        string Abrir(string t) => t == "" ? "" : Encoding.UTF8.GetString(aes.DecryptEcb(Convert.FromBase64String(t), PaddingMode.PKCS7));
        XElement Fechado(string nome, object valor) => new(nome, Convert.ToBase64String(aes.EncryptEcb(Encoding.UTF8.GetBytes(valor.ToString()), PaddingMode.PKCS7)));
        Resposta R(string codigo, params XElement[] campos) =>
            new(200, "application/xml; charset=utf-8", new XElement(teste ? "resposta" : "nfse", new XElement(teste ? "codigo" : "resposta", codigo), campos).ToString(SaveOptions.DisableFormatting));
        Dictionary<string, string> c;
        try { c = rps.Elements().Where(e => e.Name != "key").ToDictionary(e => e.Name.LocalName, e => Abrir(e.Value.Trim())); }
        catch (Exception ex) when (ex is FormatException or CryptographicException) { return R("202"); }
        string C(string nome) => c.GetValueOrDefault(nome, "").Trim();
        var cnpj = Digitos(C("cpfCnpjPrestador"));
        var erro = C("numero") == "" || db.Notas.Any(x => x.Familia == "gemmap" && x.Cnpj == cnpj && x.RpsNumero == C("numero")) ? "221"
            : C("descServico") == "" ? "223"
            : Dec(C("valorNota")) <= 0 ? "230"
            : !CnpjValido(cnpj) ? "241"
            : Digitos(C("cpfCnpjTomador")).Length is not (11 or 14) ? "251"
            : null;
        try
        {
            if (erro != null) return R(erro);
            var n = new Nota { Familia = "gemmap", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Cnpj = cnpj, Im = C("imPrestador"),
                               RpsNumero = C("numero"), Valor = Dec(C("valorNota")), Aliquota = C("aliquota"), Tomador = C("nomeRazaoTomador"), Municipio = caminho.Split('/').Last(),
                               Xml = new XElement("rps", c.Where(x => x.Key != "pass").Select(x => new XElement(x.Key, x.Value)), new XElement("key", Filho(rps, "key"))).ToString(SaveOptions.DisableFormatting) };
            db.Notas.Add(n);
            return R("100", Fechado("numeroRPS", n.RpsNumero), Fechado("numeroNFSE", n.Numero), Fechado("dataHoraEmissao", n.Emissao.ToString("dd/MM/yyyy HH:mm:ss")),
                     Fechado("codigoVerifica", n.Codigo), Fechado("servicoPrestado", C("codigoServicoPrestado")));
        }
        finally { Gravar(); }
    }

    // The RPS of that city and provider (and customer, when the URL names one) as the query answers it, with the sender's key.
    XElement ConsultaGemmap(Match consulta)
    {
        var n = db.Notas.LastOrDefault(x => x.Familia == "gemmap" && x.Municipio == consulta.Groups[1].Value && x.Cnpj == Digitos(consulta.Groups[2].Value) && x.RpsNumero == consulta.Groups[4].Value);
        var enviado = n == null ? null : XElement.Parse(n.Xml);
        if (enviado == null || consulta.Groups[3].Value != "" && Digitos(Filho(enviado, "cpfCnpjTomador")) != Digitos(consulta.Groups[3].Value)) return null;
        return new XElement("rps", new XElement("numero", n.RpsNumero), new XElement("numeroNfse", n.Numero), new XElement("dataHoraEmissao", n.Emissao.ToString("dd/MM/yyyy HH:mm:ss")),
            new XElement("codigoVerifica", n.Codigo), new XElement("codigoServicoPrestado", Filho(enviado, "codigoServicoPrestado")),
            new XElement("cancelada", n.Cancelamento == null ? "ATIVA" : "CANCELADA"), new XElement("key", Filho(enviado, "key")));
    }
}
