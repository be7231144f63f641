// STAND-IN, not the real service: Lençóis Paulista's invoice web service, as
// Integracoes/LencoisPaulista.vb speaks it (SOAP 1.2, ns http://apl2.lencoispaulista.sp.gov.br/).
// GerarNotaFiscal (inscricaoMunicipal, validacao, xml = <Nota xmlns="NotaFiscal-Geracao.xsd"> as CDATA)
// checks the note and issues it at once: GerarNotaFiscalResult/Retorno/Nota {Numero, CodigoValidacao,
// TributacaoISS, CidadeExecucao}, or Retorno/Erros/Erro {Codigo, AvisoTecnico, Descricao}.
// CancelarNotaFiscal (inscricao, validacao, xml = <Nota xmlns="NotaFiscal-Cancelamento.xsd"> with NotaNumero,
// CodigoValidacao, CodigoCancelamento) cancels that registration's note when its verification code matches:
// Retorno/Nota {Numero, CodigoValidacao, Cancelamento/DataCancelamento}, or the errors as above.
using System.Xml.Linq;

partial class Servicos
{
    XElement LencoisPaulista(string metodo, XElement op)
    {
        var nota = XElement.Parse(V(op, "xml"));
        XElement R(params object[] c) => new(metodo + "Result", new XElement("Retorno", c));
        XElement Falha(List<(string, string)> erros) =>
            R(new XElement("Erros", erros.Select(e => new XElement("Erro", new XElement("Codigo", e.Item1), new XElement("AvisoTecnico", ""), new XElement("Descricao", e.Item2)))));
        var erros = new List<(string, string)>();
        if (metodo is not ("GerarNotaFiscal" or "CancelarNotaFiscal")) erros.Add(("001", $"Operação {metodo} não atendida."));
        if (V(op, metodo == "CancelarNotaFiscal" ? "inscricao" : "inscricaoMunicipal") == "" || V(op, "validacao") == "") erros.Add(("101", "Inscrição municipal ou chave de validação não informada."));
        if (metodo == "CancelarNotaFiscal")
        {
            long.TryParse(V(nota, "NotaNumero"), out var numero);
            var alvo = db.Notas.FirstOrDefault(x => x.Familia == "lencois" && x.Im == V(op, "inscricao") && x.Numero == numero);
            if (alvo == null) erros.Add(("107", $"Nota fiscal {V(nota, "NotaNumero")} não encontrada para a inscrição {V(op, "inscricao")}."));
            else if (alvo.Codigo != V(nota, "CodigoValidacao")) erros.Add(("108", $"Código de validação {V(nota, "CodigoValidacao")} não confere com o da nota {numero}."));
            else if (alvo.Cancelamento != null) erros.Add(("109", $"Nota fiscal {numero} já está cancelada."));
            if (V(nota, "CodigoCancelamento") == "") erros.Add(("110", "Motivo do cancelamento não informado."));
            if (erros.Count > 0) return Falha(erros);
            alvo.Cancelamento = DateTime.Now;
            alvo.CodigoCancelamento = V(nota, "CodigoCancelamento");
            Gravar();
            return R(new XElement("Nota", new XElement("Numero", alvo.Numero), new XElement("CodigoValidacao", alvo.Codigo),
                new XElement("Cancelamento", new XElement("DataCancelamento", alvo.Cancelamento.Value.ToString("yyyy-MM-ddTHH:mm:ss")))));
        }
        if (V(nota, "RPS", "Numero") == "") erros.Add(("102", "Número do RPS não informado."));
        if (Digitos(V(nota, "Tomador", "CPF_CNPJ")).Length is not (11 or 14)) erros.Add(("103", "CPF/CNPJ do tomador inválido."));
        if (Dec(V(nota, "ValorTotal")) <= 0) erros.Add(("104", "Valor total da nota deve ser maior que zero."));
        if (V(nota, "Descricao") == "") erros.Add(("105", "Descrição do serviço não informada."));
        var im = V(op, "inscricaoMunicipal");
        if (db.Notas.Any(x => x.Familia == "lencois" && x.Im == im && x.RpsNumero == V(nota, "RPS", "Numero"))) erros.Add(("106", $"RPS {V(nota, "RPS", "Numero")} já convertido em nota fiscal."));
        if (erros.Count > 0) return Falha(erros);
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
