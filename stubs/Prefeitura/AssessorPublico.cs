// STAND-IN, not the real service: ISS Online / Assessor Público's Nfse.Execute (SOAP, namespace "nfse"),
// as Integracoes/IssOnline.vb (ISSONLINE) and AcessorPublico.vb (ACESSOR_PUBLICO) speak it: Usuario, Senha,
// Operacao and the NFSE document (IDENTIFICACAO with the taxpayer's INSCRICAO, NOTAS/NOTA) as CDATA in Webxml.
//  * Operacao 1: the lot's NOTAs (LOTE, SEQUENCIA the RPS, SERVICOS/SERVICO) are issued at once;
//  * Operacao 4: the notes of IDENTIFICACAO/LOTE; 3: the note of LOTE and SEQUENCIA;
//  * Operacao 2: cancels the notes of IDENTIFICACAO/LOTE (STATUS C).
// Reply (escaped text in Retorno): RETORNO/NOTAS/NOTA {LOTE, SEQUENCIA, NUMERO, COD, DATAEMISSAO, LINK[, STATUS C]}
// or RETORNO/MENSAGEM {CODIGO, ERRO} per refusal. The taxpayer is the login with its INSCRICAO.
using System.Xml.Linq;

partial class Servicos
{
    XElement AssessorPublico(XElement op, XElement nfse)
    {
        var usuario = V(op, "Usuario");
        var im = V(nfse, "IDENTIFICACAO", "INSCRICAO");
        var lote = V(nfse, "IDENTIFICACAO", "LOTE");
        var erros = new List<(string, string)>();
        XElement Nota(Nota n) => new("NOTA", new XElement("LOTE", n.Protocolo), new XElement("SEQUENCIA", n.RpsNumero), new XElement("NUMERO", n.Numero),
            new XElement("COD", n.Codigo), new XElement("DATAEMISSAO", n.Emissao.ToString("dd/MM/yyyy")),
            new XElement("LINK", $"http://nfse.issonline.stand-in/autenticidade?nota={n.Numero}&cod={n.Codigo}"), n.Cancelamento != null ? new XElement("STATUS", "C") : null);
        List<Nota> DoLote() => db.Notas.Where(n => n.Familia == "issonline" && n.Im == im && n.Cnpj == usuario && n.Protocolo == lote).ToList();
        XElement Retorno(IEnumerable<Nota> notas) => new("RETORNO", erros.Count > 0 ? erros.Select(e => new XElement("MENSAGEM", new XElement("CODIGO", e.Item1), new XElement("ERRO", e.Item2)))
            : new XElement("NOTAS", notas.Select(Nota)));
        var notas = new List<Nota>();
        // This stub only checks that Usuario and Senha are given and accepts any password, whereas
        // the real service authenticates the login before answering.
        if (usuario == "" || V(op, "Senha") == "") erros.Add(("001", "Usuário ou senha não informados."));
        if (im == "") erros.Add(("002", "Inscrição municipal (INSCRICAO) não informada."));
        try
        {
            switch (erros.Count > 0 ? "" : V(op, "Operacao"))
            {
                case "":
                    break;
                case "1":
                {
                    var lista = nfse.Descendants("NOTA").ToList();
                    if (lista.Count == 0) erros.Add(("010", "Nenhuma NOTA enviada."));
                    foreach (var x in lista)
                    {
                        var n = new Nota { Familia = "issonline", Cnpj = usuario, Im = im, Protocolo = V(x, "LOTE"), RpsNumero = V(x, "SEQUENCIA"), Tomador = V(x, "NOMERAZAO"),
                                           Valor = x.Descendants("SERVICO").Sum(s => Dec(V(s, "VALORUNIT")) * Math.Max(Dec(V(s, "QUANTIDADE")), 1)), Xml = x.ToString(SaveOptions.DisableFormatting) };
                        var rotulo = $"(SEQUENCIA {n.RpsNumero})";
                        if (n.Protocolo == "") erros.Add(("011", $"Lote da nota não informado {rotulo}."));
                        if (n.RpsNumero == "") erros.Add(("012", "Sequência (RPS) da nota não informada."));
                        else if (lista.Count(y => V(y, "SEQUENCIA") == n.RpsNumero) > 1 || db.Notas.Any(y => y.Familia == "issonline" && y.Cnpj == usuario && y.Im == im && y.RpsNumero == n.RpsNumero))
                            erros.Add(("013", $"Sequência já utilizada {rotulo}."));
                        if (Digitos(V(x, "CPFCNPJ")).Length is not (11 or 14)) erros.Add(("014", $"CPF/CNPJ do tomador inválido {rotulo}."));
                        if (n.Valor <= 0) erros.Add(("015", $"Valor do serviço inválido {rotulo}."));
                        if (x.Descendants("SERVICO").Any(s => V(s, "DESCRICAO") == "")) erros.Add(("016", $"Descrição do serviço não informada {rotulo}."));
                        notas.Add(n);
                    }
                    if (notas.Select(n => n.Protocolo).Distinct().Any(l => db.Lotes.Any(y => y.Familia == "issonline" && y.Cnpj == im && y.Usuario == usuario && y.NumeroLote == l)))
                        erros.Add(("017", "Lote já recebido."));
                    if (erros.Count > 0) break;
                    foreach (var g in notas.GroupBy(n => n.Protocolo))
                    {
                        var l = new Lote { Familia = "issonline", NumeroLote = g.Key, Protocolo = g.Key, Cnpj = im, Usuario = usuario, Recebimento = DateTime.Now, Situacao = 4 };
                        foreach (var n in g)
                        {
                            n.Numero = ++db.UltimaNota; n.Codigo = CodigoVerificacao(); n.Emissao = DateTime.Now;
                            db.Notas.Add(n); l.Notas.Add(n.Numero);
                        }
                        db.Lotes.Add(l);
                    }
                    break;
                }
                case "2":
                    notas = DoLote();
                    if (notas.Count == 0) erros.Add(("020", $"Lote {lote} não encontrado."));
                    else if (notas.All(n => n.Cancelamento != null)) erros.Add(("021", $"As notas do lote {lote} já estão canceladas."));
                    else notas.Where(n => n.Cancelamento == null).ToList().ForEach(n => n.Cancelamento = DateTime.Now);
                    break;
                case "3":
                case "4":
                    notas = DoLote().Where(n => V(nfse, "IDENTIFICACAO", "SEQUENCIA") is var s && (s == "" || s == n.RpsNumero)).ToList();
                    if (notas.Count == 0) erros.Add(("030", $"Nenhuma nota encontrada para o lote {lote}."));
                    break;
                default:
                    erros.Add(("099", $"Operação {V(op, "Operacao")} inválida."));
                    break;
            }
        }
        finally { Gravar(); }
        return new XElement(op.Name.Namespace + "Retorno", Retorno(notas).ToString(SaveOptions.DisableFormatting));
    }
}
