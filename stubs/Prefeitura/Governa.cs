// STAND-IN, not the real service: Governa's web service (SOAP, http://tempuri.org/, the tc* document as CDATA
// in "xml"), as Integracoes/Governa.vb speaks it. Each RPS comes under the city's own RPS number and
// verification code (the AIDF the city handed the taxpayer); tcInfContribuinte {cod_cadastro, num_cnpj, login,
// senha} says who sends.
//  * RecepcionarLoteNotas (tcLoteNota, tcInfNota per RPS): issued at once;
//  * ConsultarNotaPorRps (tcConsultaRPS: num_rps, cod_verificacao_rps): that RPS's note;
//  * CancelarNota (tcCancelamentoNota: num_nota, des_motivo): cancels the taxpayer's note.
// {Op}Result holds, as text, tcRetorno {des_situacao, tcInfNota {num_nota, cod_verificacao, num_rps,
// dat_emissao, link_nota}} or tcErro {cod_erro, des_erro} per refusal.
using System.Xml.Linq;

partial class Servicos
{
    XElement Governa(string metodo, XElement op, XElement doc)
    {
        var contrib = D(doc, "tcInfContribuinte");
        var cnpj = Digitos(Filho(contrib, "num_cnpj"));
        var im = Filho(contrib, "cod_cadastro");
        var erros = new List<(string, string)>();
        var notas = new List<Nota>();
        var situacao = "";
        if (!CnpjValido(cnpj)) erros.Add(("01", $"CNPJ do contribuinte inválido: {cnpj}."));
        if (im == "" || Filho(contrib, "login") == "" || Filho(contrib, "senha") == "") erros.Add(("02", "Cadastro, login ou senha do contribuinte não informados."));
        Nota DoRps(string numRps) => db.Notas.LastOrDefault(n => n.Familia == "governa" && n.Cnpj == cnpj && n.RpsNumero == numRps);
        try
        {
            if (erros.Count > 0) { }
            else if (doc.Name.LocalName == "tcLoteNota")
            {
                // The city's RPS number and its verification code are kept as the note's RPS number and series.
                foreach (var x in doc.Elements("tcInfNota"))
                {
                    var n = new Nota { Familia = "governa", Cnpj = cnpj, Im = im, RpsNumero = Filho(x, "num_rps"), RpsSerie = Filho(x, "cod_verificacao_rps"), Tomador = Filho(x, "des_tomador"),
                                       Valor = Dec(Filho(x, "vlr_servico")), Aliquota = Filho(x, "vlr_aliquota"), Xml = x.ToString(SaveOptions.DisableFormatting) };
                    var rps = n.RpsNumero;
                    if (rps == "" || n.RpsSerie == "") erros.Add(("10", "Número ou código de verificação do RPS (AIDF) não informado."));
                    else if (notas.Any(y => y.RpsNumero == rps) || DoRps(rps) != null) erros.Add(("11", $"RPS {rps} já utilizado."));
                    if (Digitos(Filho(x, "num_cpf_cnpj_tomador")).Length is not (11 or 14)) erros.Add(("12", $"RPS {rps}: CPF/CNPJ do tomador inválido."));
                    if (n.Valor <= 0) erros.Add(("13", $"RPS {rps}: valor do serviço inválido."));
                    if (Filho(x, "des_servico") == "" || Filho(x, "cod_atividade") == "") erros.Add(("14", $"RPS {rps}: atividade ou descrição do serviço não informada."));
                    notas.Add(n);
                }
                if (notas.Count == 0) erros.Add(("15", "Lote sem notas (tcInfNota)."));
                if (erros.Count == 0)
                {
                    notas.ForEach(n => { n.Numero = ++db.UltimaNota; n.Codigo = CodigoVerificacao(); n.Emissao = DateTime.Now; db.Notas.Add(n); });
                    situacao = $"{notas.Count} nota(s) gerada(s)";
                }
            }
            else if (doc.Name.LocalName == "tcConsultaRPS")
            {
                var n = DoRps(Filho(doc, "num_rps"));
                if (n == null || n.RpsSerie != Filho(doc, "cod_verificacao_rps")) erros.Add(("20", $"RPS {Filho(doc, "num_rps")} não encontrado."));
                else { notas.Add(n); situacao = n.Cancelamento != null ? "Cancelada" : "Normal"; }
            }
            else if (doc.Name.LocalName == "tcCancelamentoNota")
            {
                long.TryParse(Filho(doc, "num_nota"), out var numero);
                var n = db.Notas.FirstOrDefault(x => x.Familia == "governa" && x.Cnpj == cnpj && x.Numero == numero);
                if (n == null) erros.Add(("30", $"Nota {numero} não encontrada para o contribuinte."));
                else if (n.Cancelamento != null) erros.Add(("31", $"Nota {numero} já cancelada."));
                else if (Filho(doc, "des_motivo") == "") erros.Add(("32", "Motivo do cancelamento não informado."));
                else { n.Cancelamento = DateTime.Now; n.CodigoCancelamento = Filho(doc, "des_motivo"); situacao = $"Nota {numero} cancelada"; }
            }
            else erros.Add(("99", $"Documento {doc.Name.LocalName} não atendido."));
        }
        finally { Gravar(); }
        var retorno = new XElement("tcRetorno", erros.Count > 0 ? erros.Select(e => new XElement("tcErro", new XElement("cod_erro", e.Item1), new XElement("des_erro", e.Item2)))
            : new object[] { new XElement("des_situacao", situacao), notas.Select(n => new XElement("tcInfNota", new XElement("num_nota", n.Numero), new XElement("cod_verificacao", n.Codigo),
                new XElement("num_rps", n.RpsNumero), new XElement("dat_emissao", n.Emissao.ToString("dd/MM/yyyy")),
                new XElement("link_nota", $"http://nfse.governa.stand-in/nota?num={n.Numero}&cod={n.Codigo}"))) });
        return new XElement(op.Name.Namespace + (metodo + "Result"), retorno.ToString(SaveOptions.DisableFormatting));
    }
}
