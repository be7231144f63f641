// STAND-IN, not the real service: Saturno (Pontes e Lacerda; URLWebService with "/saturno" in its
// path). Its GerarNfse carries the ABRASF 2.00 GerarNfseEnvio of one RPS, which is checked and
// issued as the ABRASF one; the reply is Saturno's own Nota (no namespace): numero of the NFS-e
// issued, or mensagem with the refusals ("Codigo - Mensagem", separated by "; ").
using System.Xml.Linq;

partial class Servicos
{
    XElement Saturno(XElement dados, XElement resultado)
    {
        if (!urlPedido.Contains("/saturno", StringComparison.OrdinalIgnoreCase) || dados.Name.LocalName != "GerarNfseEnvio") return resultado;
        var numero = V(resultado, "InfNfse", "Numero");
        return numero != "" ? new XElement("Nota", new XElement("numero", numero))
            : new XElement("Nota", new XElement("mensagem", string.Join("; ", resultado.Descendants().Where(x => x.Name.LocalName == "MensagemRetorno")
                .Select(m => $"{Filho(m, "Codigo")} - {Filho(m, "Mensagem")}"))));
    }
}
