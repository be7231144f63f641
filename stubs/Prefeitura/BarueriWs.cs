// STAND-IN, not the real service: Barueri's RPS-file web service, as Integracoes/BarueriWs.vb speaks it
// (SOAP 1.2, ns http://www.barueri.sp.gov.br/nfe, the request XML as CDATA in MensagemXML).
//  * NFeLoteEnviarArquivo: the fixed-width RPS file (ArquivoRPSBase64: header "1"+IM+"PMB002"+lot,
//    "2" records with series at 7-10 and number at 16-25, "3" withholdings, trailer "9"+line count)
//    is read and its RPS issued at once; the reply is ProtocoloRemessa "ENV...".
//  * NFeLoteStatusArquivo (ProtocoloRemessa): ListaNfeArquivosRPS/SituacaoArq, 1 imported, 2 with errors.
//  * NFeLoteBaixarArquivo (NomeArqRetorno "RET....TXT" of protocol "ENV..."): the return file in
//    ArquivoRPSBase64, one line per RPS: the first 40 characters of its "2" record, padded to 49, then
//    the NFS-e number (6), its emission yyyyMMddHHmmss (14) and verification code (24).
// Refusals come as <nfse><resposta>code</resposta></nfse> (R0001 no IM, R0002 invalid CNPJ, R0003
// unreadable file, R0404 nothing found), where the program looks for them.
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;

partial class Servicos
{
    XElement BarueriWs(string metodo, XElement op)
    {
        var msg = XElement.Parse(V(op, "MensagemXML"));
        var cnpj = Digitos(V(msg, "CPFCNPJContrib"));
        XElement R(params object[] c) => new(metodo + "Result", c);
        XElement Recusa(string codigo) => R(new XElement("nfse", new XElement("resposta", codigo)));
        if (V(msg, "InscricaoMunicipal") == "") return Recusa("R0001");
        if (!CnpjValido(cnpj)) return Recusa("R0002");
        try
        {
            if (metodo == "NFeLoteEnviarArquivo")
            {
                string[] linhas;
                try { linhas = Encoding.UTF8.GetString(Convert.FromBase64String(V(msg, "ArquivoRPSBase64"))).Split('\n').Select(x => x.TrimEnd('\r')).Where(x => x != "").ToArray(); }
                catch (FormatException) { return Recusa("R0003"); }
                var registros = linhas.Where(x => x.StartsWith('2') && x.Length >= 40).ToList();
                if (linhas.Length < 3 || !linhas[0].StartsWith('1') || linhas[0].Length < 25 || linhas[0][8..14] != "PMB002" || !linhas[^1].StartsWith('9')
                    || linhas[^1].Length < 8 || linhas[^1][1..8] != linhas.Length.ToString("D7") || registros.Count == 0)
                    return Recusa("R0003");
                var l = new Lote { Familia = "barueri", Protocolo = "ENV" + NovoProtocolo(), NumeroLote = linhas[0][14..25].TrimStart('0'), Cnpj = cnpj, Recebimento = DateTime.Now, Situacao = 1 };
                var notas = registros.Select(x => new Nota { Familia = "barueri", Cnpj = cnpj, Im = V(msg, "InscricaoMunicipal"), RpsSerie = x[6..10].Trim(), RpsNumero = x[15..25].TrimStart('0'),
                                                             Protocolo = l.Protocolo, Xml = x }).ToList();
                if (notas.Any(n => db.Notas.Any(x => x.Familia == "barueri" && x.Cnpj == cnpj && x.RpsSerie == n.RpsSerie && x.RpsNumero == n.RpsNumero))
                    || notas.Select(n => n.RpsSerie + "|" + n.RpsNumero).Distinct().Count() < notas.Count)
                    l.Situacao = 2;
                else
                    foreach (var n in notas)
                    {
                        n.Numero = ++db.UltimaNota; n.Codigo = RandomNumberGenerator.GetString("ABCDEFGHJKLMNPQRSTUVWXYZ23456789", 24); n.Emissao = DateTime.Now;
                        db.Notas.Add(n); l.Notas.Add(n.Numero);
                    }
                db.Lotes.Add(l);
                return R(new XElement("ProtocoloRemessa", l.Protocolo));
            }
            var protocolo = metodo == "NFeLoteStatusArquivo" ? V(msg, "ProtocoloRemessa") : "ENV" + V(msg, "NomeArqRetorno").Replace("RET", "").Replace(".TXT", "");
            var lote = db.Lotes.FirstOrDefault(x => x.Familia == "barueri" && x.Cnpj == cnpj && x.Protocolo == protocolo);
            if (lote == null || (metodo == "NFeLoteBaixarArquivo" && lote.Notas.Count == 0)) return Recusa("R0404");
            if (metodo == "NFeLoteStatusArquivo")
                return R(new XElement("ListaNfeArquivosRPS", new XElement("ProtocoloRemessa", lote.Protocolo), new XElement("SituacaoArq", lote.Situacao)));
            var retorno = string.Concat(lote.Notas.Select(x => db.Notas.First(n => n.Familia == "barueri" && n.Numero == x))
                .Select(n => n.Xml[..40].PadRight(49) + n.Numero.ToString("D6") + n.Emissao.ToString("yyyyMMddHHmmss") + n.Codigo + "\r\n"));
            return R(new XElement("ArquivoRPSBase64", Convert.ToBase64String(Encoding.UTF8.GetBytes(retorno))));
        }
        finally { Gravar(); }
    }
}
