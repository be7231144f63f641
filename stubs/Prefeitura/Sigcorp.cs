// STAND-IN, not the real service: the Sigcorp (SIGISS, "urn:sigiss_ws", rpc/encoded SOAP) operations
// that ServiceNFSe's Sigcorp class calls, answered from the notes this stand-in keeps:
//  * GerarNota (DescricaoRps: one RPS, id_sis_legado its key) issues the NFS-e at once;
//  * CancelarNota (DadosCancelaNota: cnpj, nota, motivo) cancels one of the provider's notes;
//  * ConsultarNotaPrestador (DadosPrestador: ccm, cnpj; Nota: its number) answers that note of the provider
//    as DadosNota {nota, serie, autenticidade, dt_conversao, LinkImpressao, valor, tomador_razao, situacao}.
// Reply: RetornoNota {Resultado 1|0, Nota, autenticidade, LinkImpressao, dt_conversao} and
// DescricaoErros/item {id, DescricaoProcesso, DescricaoErro}, the process's messages (texts
// without accents: the program reads the reply as ISO-8859-1).
using System.Xml.Linq;

partial class Servicos
{
    XElement Sigcorp(string metodo, XElement op)
    {
        var cnpj = Digitos(V(op, "cnpj"));
        var mensagens = new List<string>();
        Nota nota = null;
        var processo = metodo == "CancelarNota" ? "Cancelamento de nota" : metodo == "ConsultarNotaPrestador" ? "Consulta de nota" : "Conversao de RPS";
        try
        {
            if (metodo == "GerarNota")
            {
                var id = V(op, "id_sis_legado");
                var toma = Digitos(V(op, "tomador_cnpj"));
                if (!CnpjValido(cnpj)) mensagens.Add($"CNPJ do prestador invalido: {cnpj}");
                if (V(op, "ccm") == "") mensagens.Add("Inscricao municipal (ccm) nao informada");
                if (id == "") mensagens.Add("Identificacao do RPS (id_sis_legado) nao informada");
                if (Dec(V(op, "valor")) <= 0) mensagens.Add($"Valor do servico invalido: {V(op, "valor")}");
                if (V(op, "servico") == "") mensagens.Add("Codigo do servico nao informado");
                if (V(op, "descricaoNF") == "") mensagens.Add("Descricao da nota nao informada");
                if (toma != "" && toma.Length != 11 && toma.Length != 14) mensagens.Add($"CPF/CNPJ do tomador invalido: {toma}");
                var anterior = db.Notas.FirstOrDefault(n => n.Familia == "sigcorp" && n.Cnpj == cnpj && n.RpsNumero == id);
                if (id != "" && anterior != null) mensagens.Add($"RPS {id} ja convertido na nota {anterior.Numero}");
                if (mensagens.Count == 0)
                {
                    var doc = new XElement(D(op, "DescricaoRps"));
                    doc.Descendants().Where(x => x.Name.LocalName == "senha").Remove();
                    nota = new Nota { Familia = "sigcorp", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Cnpj = cnpj, Im = V(op, "ccm"),
                                      RpsNumero = id, RpsSerie = V(op, "rps_serie"), Valor = Dec(V(op, "valor")), Aliquota = V(op, "aliquota_simples"),
                                      Tomador = V(op, "tomador_razao"), Xml = doc.ToString(SaveOptions.DisableFormatting) };
                    db.Notas.Add(nota);
                }
            }
            else if (metodo == "CancelarNota")
            {
                long.TryParse(V(op, "nota"), out var numero);
                var alvo = db.Notas.FirstOrDefault(n => n.Familia == "sigcorp" && n.Cnpj == cnpj && n.Numero == numero);
                if (alvo == null) mensagens.Add($"Nota {numero} nao encontrada para o prestador {cnpj}");
                else if (alvo.Cancelamento != null) mensagens.Add($"A nota fiscal {numero} se encontra cancelada desde {alvo.Cancelamento:dd/MM/yyyy HH:mm}");
                else if (V(op, "motivo") == "") mensagens.Add("Motivo do cancelamento nao informado");
                else
                {
                    alvo.Cancelamento = DateTime.Now;
                    alvo.CodigoCancelamento = V(op, "motivo");
                    nota = alvo;
                    mensagens.Add($"Nota {numero} cancelada em {alvo.Cancelamento:dd/MM/yyyy HH:mm}");
                }
            }
            else if (metodo == "ConsultarNotaPrestador")
            {
                long.TryParse(Filho(op, "Nota"), out var numero);
                var achada = db.Notas.FirstOrDefault(n => n.Familia == "sigcorp" && n.Cnpj == cnpj && n.Im == V(op, "ccm") && n.Numero == numero);
                if (achada == null) mensagens.Add($"Nota {numero} nao encontrada para o prestador {cnpj}");
                else
                    return new XElement("Lista", new XElement("DadosNota", new XElement("nota", achada.Numero), new XElement("serie", achada.RpsSerie),
                        new XElement("autenticidade", achada.Codigo), new XElement("dt_conversao", achada.Emissao.ToString("yyyy-MM-dd HH:mm:ss")), Link(achada),
                        new XElement("valor", F2(achada.Valor)), new XElement("tomador_razao", achada.Tomador), new XElement("situacao", achada.Cancelamento == null ? "Ativa" : "Cancelada")),
                        new XElement("DescricaoErros"));
            }
            else
                mensagens.Add($"Operacao {metodo} nao suportada");
        }
        finally { Gravar(); }
        return new XElement("Lista",
            new XElement("RetornoNota", new XElement("Resultado", nota != null ? 1 : 0), new XElement("Nota", nota?.Numero),
                new XElement("autenticidade", nota?.Codigo), new XElement("dt_conversao", nota?.Emissao.ToString("yyyy-MM-dd HH:mm:ss")),
                nota == null ? new XElement("LinkImpressao", "") : Link(nota)),
            new XElement("DescricaoErros", mensagens.Select((m, i) => new XElement("item", new XElement("id", i + 1),
                new XElement("DescricaoProcesso", processo), new XElement("DescricaoErro", m)))));
    }

    static XElement Link(Nota nota) => new("LinkImpressao", $"http://nfse.sigiss.stand-in/imprimir?nota={nota.Numero}&autenticidade={nota.Codigo}");
}
