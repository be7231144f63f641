// STAND-IN, not the real service: Lençóis Paulista's invoice web service, as
// Integracoes/LencoisPaulista.vb speaks it (SOAP 1.2, ns http://apl2.lencoispaulista.sp.gov.br/).
// GerarNotaFiscal (inscricaoMunicipal, validacao, xml = <Nota xmlns="NotaFiscal-Geracao.xsd"> as CDATA)
// checks the note and issues it at once: GerarNotaFiscalResult/Retorno/Nota {Numero, CodigoValidacao,
// TributacaoISS, CidadeExecucao}, or Retorno/Erros/Erro {Codigo, AvisoTecnico, Descricao}.
using System.Xml.Linq;

partial class Servicos
{
    XElement LencoisPaulista(string metodo, XElement op)
    {
        var nota = XElement.Parse(V(op, "xml"));
        XElement R(params object[] c) => new(metodo + "Result", new XElement("Retorno", c));
        var erros = new List<(string, string)>();
        if (metodo != "GerarNotaFiscal") erros.Add(("001", $"Operação {metodo} não atendida."));
        if (V(op, "inscricaoMunicipal") == "" || V(op, "validacao") == "") erros.Add(("101", "Inscrição municipal ou chave de validação não informada."));
        if (V(nota, "RPS", "Numero") == "") erros.Add(("102", "Número do RPS não informado."));
        if (Digitos(V(nota, "Tomador", "CPF_CNPJ")).Length is not (11 or 14)) erros.Add(("103", "CPF/CNPJ do tomador inválido."));
        if (Dec(V(nota, "ValorTotal")) <= 0) erros.Add(("104", "Valor total da nota deve ser maior que zero."));
        if (V(nota, "Descricao") == "") erros.Add(("105", "Descrição do serviço não informada."));
        var im = V(op, "inscricaoMunicipal");
        if (db.Notas.Any(x => x.Familia == "lencois" && x.Im == im && x.RpsNumero == V(nota, "RPS", "Numero"))) erros.Add(("106", $"RPS {V(nota, "RPS", "Numero")} já convertido em nota fiscal."));
        if (erros.Count > 0)
            return R(new XElement("Erros", erros.Select(e => new XElement("Erro", new XElement("Codigo", e.Item1), new XElement("AvisoTecnico", ""), new XElement("Descricao", e.Item2)))));
        try
        {
            var n = new Nota { Familia = "lencois", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Im = im, RpsNumero = V(nota, "RPS", "Numero"),
                               Valor = Dec(V(nota, "ValorTotal")), Aliquota = V(nota, "Aliquota"), Tomador = V(nota, "Tomador", "Nome"), Municipio = V(nota, "CidadeExecucao") };
            db.Notas.Add(n);
            return R(new XElement("Nota", new XElement("Numero", n.Numero), new XElement("CodigoValidacao", n.Codigo),
                new XElement("TributacaoISS", V(nota, "TributacaoISS")), new XElement("CidadeExecucao", n.Municipio)));
        }
        finally { Gravar(); }
    }
}
