// STAND-IN, not the real service: Infisc's web service (SOAP, namespace http://ws.pc.gif.com.br/, the document
// as CDATA in "xml"), as Integracoes/Infisc.vb speaks it. The taxpayer numbers its own NFS-e (nNFS-e); the city
// authorises them and gives each its access key (chvAcessoNFS-e).
//  * enviarLoteNotas (envioLote): checks and authorises the lot's NFS-e; confirmaLote {sit 100, cLote, dhRecbto};
//  * obterCriticaLote (pedidoStatusLote, cLote): resPedidoStatusLote {sit 100, sitLote, the lot's NFS-e};
//  * obterLoteNotaEletronica (pedidoLoteNFSe): resPedidoLoteNFSe, the CNPJ's NFS-e numbered notaInicial..notaFinal;
//  * cancelarNotaEletronica (pedCancelaNFSe: chvAcessoNFS-e, the key or the number, and motivo): resCancelaNFSe sit 100.
// Each NFS-e: NFS-e {nNFS-e, chvAcessoNFS-e, dEmi, hEmi, sit}. A refusal: sit 2xx with one mot per reason.
using System.Security.Cryptography;
using System.Xml.Linq;

partial class Servicos
{
    XElement Infisc(XElement op, XElement doc)
    {
        var cnpj = Digitos(Filho(doc, "CNPJ"));
        var mots = new List<string>();
        var sit = "100";
        object[] conteudo = [];
        XElement Nfse(Nota n) => new("NFS-e", new XElement("nNFS-e", n.Numero), new XElement("chvAcessoNFS-e", n.Codigo), new XElement("dEmi", n.Emissao.ToString("yyyy-MM-dd")),
            new XElement("hEmi", n.Emissao.ToString("HH:mm")), new XElement("sit", n.Cancelamento != null ? "2" : "1"));
        if (!CnpjValido(cnpj)) (sit, mots) = ("201", [$"CNPJ do emitente inválido: {cnpj}."]);
        try
        {
            switch (sit == "100" ? doc.Name.LocalName : "")
            {
                case "envioLote":
                {
                    var notas = new List<Nota>();
                    foreach (var inf in doc.Descendants("infNFSe"))
                    {
                        long.TryParse(V(inf, "Id", "nNFS-e"), out var numero);
                        var n = new Nota { Familia = "infisc", Cnpj = cnpj, Numero = numero, RpsNumero = numero.ToString(), RpsSerie = V(inf, "Id", "serie"), Emissao = DateTime.Now,
                                           Valor = Dec(V(inf, "total", "vtNF")), Tomador = V(inf, "TomS", "xNome"), Im = V(inf, "prest", "IM"), Xml = inf.ToString(SaveOptions.DisableFormatting) };
                        if (numero <= 0) mots.Add("Número da NFS-e (nNFS-e) não informado.");
                        else if (notas.Any(x => x.Numero == numero) || db.Notas.Any(x => x.Familia == "infisc" && x.Cnpj == cnpj && x.Numero == numero)) mots.Add($"NFS-e {numero} já autorizada para o emitente.");
                        if (Digitos(V(inf, "prest", "CNPJ")) != cnpj) mots.Add($"NFS-e {numero}: prestador diferente do emitente do lote.");
                        if (Digitos(V(inf, "TomS", "CNPJ") + V(inf, "TomS", "CPF")).Length is not (11 or 14)) mots.Add($"NFS-e {numero}: CNPJ/CPF do tomador inválido.");
                        if (n.Valor <= 0) mots.Add($"NFS-e {numero}: valor total inválido.");
                        if (V(inf, "det", "serv", "xServ") == "") mots.Add($"NFS-e {numero}: discriminação do serviço não informada.");
                        notas.Add(n);
                    }
                    if (notas.Count == 0) mots.Add("Lote sem NFS-e.");
                    if (mots.Count > 0) { sit = "202"; break; }
                    var l = new Lote { Familia = "infisc", Protocolo = NovoProtocolo(), Cnpj = cnpj, Recebimento = DateTime.Now, Situacao = 4 };
                    foreach (var n in notas)
                    {
                        n.Protocolo = l.Protocolo;
                        n.Codigo = $"{cnpj}98S{n.Numero:D9}{RandomNumberGenerator.GetString("0123456789", 8)}";
                        db.Notas.Add(n); l.Notas.Add(n.Numero);
                    }
                    db.Lotes.Add(l);
                    conteudo = [new XElement("cLote", l.Protocolo), new XElement("dhRecbto", l.Recebimento.ToString("yyyy-MM-dd HH:mm:ss"))];
                    break;
                }
                case "pedidoStatusLote":
                {
                    var l = db.Lotes.FirstOrDefault(x => x.Familia == "infisc" && x.Cnpj == cnpj && x.Protocolo == Filho(doc, "cLote"));
                    if (l == null) { (sit, mots) = ("203", [$"Lote {Filho(doc, "cLote")} não encontrado para o emitente."]); break; }
                    conteudo = [new XElement("cLote", l.Protocolo), new XElement("sitLote", "Processado"),
                                l.Notas.Select(x => Nfse(db.Notas.First(n => n.Familia == "infisc" && n.Cnpj == cnpj && n.Numero == x)))];
                    break;
                }
                case "pedidoLoteNFSe":
                {
                    long.TryParse(Filho(doc, "notaInicial"), out var ini);
                    long.TryParse(Filho(doc, "notaFinal"), out var fim);
                    var achadas = db.Notas.Where(n => n.Familia == "infisc" && n.Cnpj == cnpj && n.Numero >= ini && n.Numero <= (fim == 0 ? long.MaxValue : fim)).ToList();
                    if (achadas.Count == 0) { (sit, mots) = ("204", [$"Nenhuma NFS-e entre {ini} e {fim}."]); break; }
                    conteudo = [achadas.Select(Nfse)];
                    break;
                }
                case "pedCancelaNFSe":
                {
                    var chave = Filho(doc, "chvAcessoNFS-e");
                    var n = db.Notas.FirstOrDefault(x => x.Familia == "infisc" && x.Cnpj == cnpj && (x.Codigo == chave || x.Numero.ToString() == chave));
                    if (n == null) (sit, mots) = ("205", [$"NFS-e {chave} não encontrada para o emitente."]);
                    else if (n.Cancelamento != null) (sit, mots) = ("206", [$"NFS-e {n.Numero} já cancelada em {n.Cancelamento:dd/MM/yyyy HH:mm}."]);
                    else if (Filho(doc, "motivo") == "") (sit, mots) = ("207", ["Motivo do cancelamento não informado."]);
                    else { n.Cancelamento = DateTime.Now; n.CodigoCancelamento = Filho(doc, "motivo"); conteudo = [Nfse(n)]; }
                    break;
                }
                case "":
                    break;
                default:
                    (sit, mots) = ("299", [$"Documento {doc.Name.LocalName} não atendido."]);
                    break;
            }
        }
        finally { Gravar(); }
        var nome = doc.Name.LocalName switch { "envioLote" => "confirmaLote", "pedidoStatusLote" => "resPedidoStatusLote", "pedidoLoteNFSe" => "resPedidoLoteNFSe", _ => "resCancelaNFSe" };
        var res = new XElement(nome, new XAttribute("versao", "1.0"), new XElement("CNPJ", cnpj), new XElement("sit", sit), mots.Select(m => new XElement("mot", m)), conteudo);
        return new XElement("return", res.ToString(SaveOptions.DisableFormatting));
    }
}
