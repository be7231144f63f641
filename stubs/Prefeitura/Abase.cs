// STAND-IN, not the real service: the operations of ABASE's NFSeWS (http://nfse.abase.com.br/NFSeWS)
// that are not ABRASF documents (its lot, queries and cancellation are answered as ABRASF). From
// the ABASE lots and RPS kept: BuscaDadosContribuinte(usuario, senha, cidade, serie) gives the
// taxpayer whose CNPJ is the login, with the last RPS number of that series (as XML text, read by
// the caller as the result's text); retornaProtocoloco(cnpj, protocolo, lote) the lots of that
// CNPJ (filtered by protocol or lot number when given; as XML in the string result);
// TestSignature() the client certificate the connection presented (nested XML).
// Errors: ListaMensagemRetorno/MensagemRetorno {Codigo, Mensagem, Correcao}.
using System.Security.Cryptography.X509Certificates;
using System.Xml.Linq;

partial class Servicos
{
    const string AbaseWs = "http://nfse.abase.com.br/NFSeWS";
    X509Certificate2 certificadoCliente;

    XElement Abase(string metodo, string[] arg)
    {
        XNamespace ns = "http://nfse.abase.com.br/nfse.xsd";
        XElement E(string nome, params object[] c) => new(ns + nome, c);
        XElement Resultado(object c) => new(XNamespace.Get(AbaseWs) + (metodo + "Result"), c);
        string Falha(string codigo, string mensagem, string correcao) =>
            E("ListaMensagemRetorno", E("MensagemRetorno", E("Codigo", codigo), E("Mensagem", mensagem), E("Correcao", correcao))).ToString(SaveOptions.DisableFormatting);
        string A(int i) => i < arg.Length ? arg[i].Trim() : "";
        var cnpj = Digitos(A(0));
        switch (metodo)
        {
            case "BuscaDadosContribuinte":
            {
                var notas = db.Notas.Where(n => n.Familia == "abrasf" && n.Ns == "http://nfse.abase.com.br/nfse.xsd" && n.Cnpj == cnpj).ToList();
                if (cnpj == "" || A(1) == "") return Resultado(Falha("A01", "Usuário ou senha não informados.", "Informe o usuário (CNPJ do contribuinte) e a senha."));
                if (notas.Count == 0) return Resultado(Falha("A02", $"Contribuinte {cnpj} não encontrado.", "O contribuinte passa a existir com o primeiro lote recebido."));
                var daSerie = notas.Where(n => n.RpsSerie == A(3)).ToList();
                return Resultado(E("Contribuinte", E("Cnpj", cnpj), E("InscricaoMunicipal", notas[^1].Im), E("Cidade", A(2)), E("CodigoMunicipio", notas[^1].Municipio),
                    E("Serie", A(3)), E("UltimoRps", daSerie.Count == 0 ? 0 : daSerie.Max(n => long.TryParse(n.RpsNumero, out var r) ? r : 0))).ToString(SaveOptions.DisableFormatting));
            }
            case "retornaProtocoloco":
            {
                var lotes = db.Lotes.Where(l => l.Familia == "abrasf" && l.Cnpj == cnpj && (A(1) == "" || l.Protocolo == A(1)) && (A(2) is "" or "0" || l.NumeroLote == A(2))).ToList();
                if (lotes.Count == 0) return Resultado(Falha("A03", $"Nenhum lote recebido do CNPJ {cnpj}.", "Verifique o CNPJ, o protocolo e o lote."));
                return Resultado(E("ListaLotes", lotes.Select(l => E("Lote", E("NumeroLote", l.NumeroLote), E("Protocolo", l.Protocolo),
                    E("DataRecebimento", l.Recebimento.ToString("yyyy-MM-ddTHH:mm:ss")), E("Situacao", l.Situacao), E("QuantidadeNfse", l.Notas.Count)))).ToString(SaveOptions.DisableFormatting));
            }
            case "TestSignature":
            {
                var c = certificadoCliente;
                return Resultado(E("Assinatura", E("Certificado", c?.Subject ?? "nenhum"), c == null ? null : E("Validade", c.NotAfter.ToString("yyyy-MM-ddTHH:mm:ss")),
                    E("Situacao", c == null ? "Nenhum certificado digital apresentado na conexão." : c.NotAfter < DateTime.Now ? "Certificado vencido." : "Certificado válido.")));
            }
            default:
                throw new InvalidOperationException($"Operação {metodo} não suportada por este stand-in.");
        }
    }
}
