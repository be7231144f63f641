// STAND-IN, not the real service: WebFisco's PHP SOAP services, as Integracoes/WebFisco.vb speaks
// them (one envelope per RPS, the document's namespace naming the service):
//  * EnvNfe (wsnfeenvia / wsnfe_teste_homologacao): prf (the city hall's CNPJ), usr (the provider's
//    CNPJ), ctr (the RPS), cnpj (the customer), val, item1, txt… → the RPS issued at once;
//  * ConsultaNfe (wsnfeconsulta[xml]): usr, ctr → the note's link;
//  * CancelaNfe (wsnfecancela): usr, ctr, obs → the cancelled note's link.
// The reply is <return><item><okk>: "OK" for a note issued, the note's link on WebFisco's print
// host (the class takes a text holding "webfiscotecnologia.com.br" as the link) for a query or a
// cancellation, or the refusal's text.
using System.Xml.Linq;

partial class Servicos
{
    static bool EhWebFisco(XNamespace ns) => ns.NamespaceName.Contains("/issqn/wservice/");

    XElement WebFisco(string operacao, XElement doc)
    {
        XElement Okk(string texto) => new("return", new XElement("item", new XElement("okk", texto)));
        string C(string nome) => Filho(doc, nome);
        var cnpj = Digitos(C("usr"));
        string Link(Nota n) => $"https://www.webfiscotecnologia.com.br/issqn/nfe/nfe_imprime.php?prf={Digitos(C("prf"))}&usr={n.Cnpj}&nfe={n.Numero}&cod={n.Codigo}";
        try
        {
            if (C("prf") == "") return Okk("ERRO: Prefeitura (prf) não informada.");
            if (!CnpjValido(cnpj)) return Okk($"ERRO: CNPJ do prestador (usr) {C("usr")} inválido.");
            if (C("ctr") == "") return Okk("ERRO: Controle (ctr) da nota não informado.");
            var nota = db.Notas.LastOrDefault(x => x.Familia == "webfisco" && x.Cnpj == cnpj && x.RpsNumero == C("ctr"));
            switch (operacao)
            {
                case "EnvNfe":
                    var valor = Dec(C("val"));
                    var erro = nota != null ? $"ERRO: Controle {C("ctr")} já utilizado na nota {nota.Numero}."
                        : Digitos(C("cnpj")).Length is not (11 or 14) ? "ERRO: CPF/CNPJ do tomador inválido."
                        : valor <= 0 ? "ERRO: Valor da nota deve ser maior que zero."
                        : C("item1") == "" ? "ERRO: Item de serviço (item1) não informado."
                        : C("txt").Trim() == "" ? "ERRO: Discriminação do serviço (txt) não informada." : null;
                    if (erro != null) return Okk(erro);
                    db.Notas.Add(new Nota { Familia = "webfisco", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Cnpj = cnpj, RpsNumero = C("ctr"),
                                            Valor = valor, Iss = Dec(C("iss")), Aliquota = C("aliq1"), Tomador = C("cnpjn"), Xml = doc.ToString(SaveOptions.DisableFormatting) });
                    return Okk("OK");
                case "ConsultaNfe":
                    return Okk(nota == null ? $"ERRO: Nota do controle {C("ctr")} não encontrada." : Link(nota));
                case "CancelaNfe":
                    if (nota == null) return Okk($"ERRO: Nota do controle {C("ctr")} não encontrada.");
                    if (nota.Cancelamento != null) return Okk($"ERRO: Nota {nota.Numero} já está cancelada.");
                    if (C("obs").Trim() == "") return Okk("ERRO: Motivo do cancelamento (obs) não informado.");
                    nota.Cancelamento = DateTime.Now;
                    nota.CodigoCancelamento = C("obs");
                    return Okk(Link(nota));
                default:
                    return Okk($"ERRO: Operação {operacao} não suportada.");
            }
        }
        finally { Gravar(); }
    }
}
