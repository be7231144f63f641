// STAND-IN, not the real service: ISS Eletrônico's wsISSEletronico (asmx, http://tempuri.org/), as
// Integracoes/IssEletronico.vb calls it through its generated client (CNPJ, XML as text, CodigoServico).
// The document says what to do, whichever operation carries it (the program sends everything to
// EnviarLoteNotaFiscalDeTeste outside production):
//  * NFEEletronica (Header {CNPJCPFPrestador, Chave}, DadosNotaFiscal per RPS, ID its number): issued at once;
//  * ISSECancelaNFe (Filtro {NumeroNF, ChaveValidacao, MotivoCancelamento}): cancels the provider's note.
// {Op}Result holds, as text, NFEEletronicaRetorno with NotaFiscal {ID, NumeroNF, ChaveValidacao, DataEmissao}
// (cancellation: NumeroNF, ChaveValidacao, CodigoResultado 1) or Erro {ID, Erro} per refusal.
using System.Xml.Linq;

partial class Servicos
{
    XElement IssEletronico(string metodo, XElement op, XElement doc)
    {
        var cnpj = Digitos(V(doc, "Header", "CNPJCPFPrestador"));
        var erros = new List<(string, string)>();
        var notas = new List<XElement>();
        if (!CnpjValido(cnpj) || Digitos(Filho(op, "CNPJ")) != cnpj) erros.Add(("0", $"CNPJ do prestador inválido ou diferente do informado: {cnpj}."));
        if (V(doc, "Header", "Chave") == "") erros.Add(("0", "Chave de acesso do prestador não informada."));
        try
        {
            if (erros.Count > 0) { }
            else if (doc.Name.LocalName == "NFEEletronica")
            {
                var novas = new List<Nota>();
                foreach (var d in doc.Elements("DadosNotaFiscal"))
                {
                    var n = new Nota { Familia = "isseletronico", Cnpj = cnpj, RpsNumero = Filho(d, "ID"), Tomador = Filho(d, "NomeTomador"),
                                       Valor = d.Elements("DadosItensNotaFiscal").Sum(i => Dec(Filho(i, "ValorItem"))), Xml = d.ToString(SaveOptions.DisableFormatting) };
                    var id = n.RpsNumero;
                    if (id == "") erros.Add((id, "ID (número do RPS) não informado."));
                    else if (novas.Any(x => x.RpsNumero == id) || db.Notas.Any(x => x.Familia == "isseletronico" && x.Cnpj == cnpj && x.RpsNumero == id)) erros.Add((id, $"RPS {id} já convertido em nota fiscal."));
                    if (Digitos(Filho(d, "CNPJCPFTomador")).Length is not (11 or 14)) erros.Add((id, "CNPJ/CPF do tomador inválido."));
                    if (n.Valor <= 0) erros.Add((id, "Valor dos itens inválido."));
                    if (d.Elements("DadosItensNotaFiscal").Any(i => Filho(i, "TextoItem") == "" || Filho(i, "ItemAtividade") == "")) erros.Add((id, "Atividade ou texto do item não informado."));
                    novas.Add(n);
                }
                if (novas.Count == 0) erros.Add(("0", "Nenhuma nota (DadosNotaFiscal) no lote."));
                if (erros.Count == 0)
                    foreach (var n in novas)
                    {
                        n.Numero = ++db.UltimaNota; n.Codigo = CodigoVerificacao(); n.Emissao = DateTime.Now;
                        db.Notas.Add(n);
                        notas.Add(new XElement("NotaFiscal", new XElement("ID", n.RpsNumero), new XElement("NumeroNF", n.Numero.ToString("D10")),
                            new XElement("ChaveValidacao", n.Codigo), new XElement("DataEmissao", n.Emissao.ToString("yyyy-MM-dd"))));
                    }
            }
            else if (doc.Name.LocalName == "ISSECancelaNFe")
            {
                long.TryParse(V(doc, "Filtro", "NumeroNF"), out var numero);
                var n = db.Notas.FirstOrDefault(x => x.Familia == "isseletronico" && x.Cnpj == cnpj && x.Numero == numero);
                if (n == null) erros.Add((numero.ToString(), $"Nota fiscal {numero} não encontrada para o prestador."));
                else if (n.Cancelamento != null) erros.Add((numero.ToString(), $"Nota fiscal {numero} já cancelada."));
                else if (V(doc, "Filtro", "MotivoCancelamento") == "") erros.Add((numero.ToString(), "Motivo do cancelamento não informado."));
                else
                {
                    n.Cancelamento = DateTime.Now; n.CodigoCancelamento = V(doc, "Filtro", "MotivoCancelamento");
                    notas.Add(new XElement("NotaFiscal", new XElement("NumeroNF", n.Numero.ToString("D10")), new XElement("ChaveValidacao", n.Codigo), new XElement("CodigoResultado", 1)));
                }
            }
            else erros.Add(("0", $"Documento {doc.Name.LocalName} não atendido por {metodo}."));
        }
        finally { Gravar(); }
        var retorno = new XElement("NFEEletronicaRetorno", erros.Count > 0 ? erros.Select(e => new XElement("Erro", new XElement("ID", e.Item1), new XElement("Erro", e.Item2))) : notas);
        return new XElement(op.Name.Namespace + (metodo + "Result"), retorno.ToString(SaveOptions.DisableFormatting));
    }
}
