// STAND-IN, not the real service: Vitória's NFS-e web service (ABRASF 2.01, the document as CDATA in
// mensagemXML of the operation in http://www.abrasf.org.br/nfse.xsd). It is answered as the other
// ABRASF cities are, but names the cancellation's confirmation ConfirmacaoCancelamento (its DataHora
// and Pedido under it), as its reply reader expects.
using System.Xml.Linq;

partial class Servicos
{
    static void Vitoria(XElement resposta)
    {
        foreach (var c in resposta.Descendants().Where(x => x.Name.LocalName == "Confirmacao").ToList())
            c.Name = c.Name.Namespace + "ConfirmacaoCancelamento";
    }
}
