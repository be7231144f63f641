// STAND-IN, not the real service: the D2TI (ctaconsult "http://www.ctaconsult.com/nfse") emission as
// ServiceNFSe's D2ti class speaks it: a POST of the XML document itself, authenticated by the token in
// autenticacao, answered with a bare XML document from the notes this stand-in keeps:
//  * nfseLote (one note: prestador, tomador, totais) issues the NFS-e at once:
//    retornoNfseLote {protocolo, codigoStatus, numeroNota, chaveSeguranca, linkPdfNota};
//  * cancelamentoNfseLote (numeroNota, chaveSeguranca) cancels it: retornoCancelamentoNfseLote.
// Refusals: erros/erro {codigo, descricao} under the operation's retorno element.
using System.Xml.Linq;

partial class Servicos
{
    XElement D2ti(XElement doc)
    {
        XNamespace ns = "http://www.ctaconsult.com/nfse";
        var cancelar = doc.Name.LocalName == "cancelamentoNfseLote";
        var erros = new List<string>();
        Nota nota = null;
        var cnpj = Digitos(V(doc, "prestador", "cnpj"));
        try
        {
            if (V(doc, "autenticacao", "token") == "") erros.Add("Token de autenticacao nao informado");
            else if (cancelar)
            {
                long.TryParse(V(doc, "numeroNota"), out var numero);
                nota = db.Notas.FirstOrDefault(n => n.Familia == "d2ti" && n.Numero == numero && n.Codigo == V(doc, "chaveSeguranca"));
                if (nota == null) erros.Add($"Nota {numero} nao encontrada para a chave de seguranca informada");
                else if (nota.Cancelamento != null) erros.Add($"Nota {numero} ja cancelada em {nota.Cancelamento:dd/MM/yyyy HH:mm}");
                else nota.Cancelamento = DateTime.Now;
            }
            else
            {
                if (!CnpjValido(cnpj)) erros.Add($"CNPJ do prestador invalido: {cnpj}");
                if (V(doc, "tomador", "razaoSocial") == "") erros.Add("Razao social do tomador nao informada");
                if (Dec(V(doc, "totais", "valorTotalServico")) <= 0) erros.Add($"Valor total dos servicos invalido: {V(doc, "totais", "valorTotalServico")}");
                if (erros.Count == 0)
                {
                    nota = new Nota { Familia = "d2ti", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Cnpj = cnpj,
                                      Im = V(doc, "prestador", "inscricaoMunicipal"), Protocolo = NovoProtocolo(), Valor = Dec(V(doc, "totais", "valorTotalServico")),
                                      Tomador = V(doc, "tomador", "razaoSocial"), Xml = new XElement(doc).ToString(SaveOptions.DisableFormatting) };
                    db.Notas.Add(nota);
                }
            }
        }
        finally { Gravar(); }
        var retorno = new XElement(ns + (cancelar ? "retornoCancelamentoNfseLote" : "retornoNfseLote"));
        if (erros.Count > 0)
            retorno.Add(new XElement(ns + "erros", erros.Select((e, i) => new XElement(ns + "erro", new XElement(ns + "codigo", i + 1), new XElement(ns + "descricao", e)))));
        else
            retorno.Add(new XElement(ns + "protocolo", nota.Protocolo), new XElement(ns + "codigoStatus", cancelar ? "200" : "100"),
                new XElement(ns + "numeroNota", nota.Numero), new XElement(ns + "chaveSeguranca", nota.Codigo),
                new XElement(ns + "linkPdfNota", $"nfse.d2ti.stand-in/pdf?nota={nota.Numero}&chave={nota.Codigo}"));
        return retorno;
    }
}
