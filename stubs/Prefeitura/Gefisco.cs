// STAND-IN, not the real service: the Gefisco web service (Camboriú's NFSePrefeituraCamboriu, SOAP in
// tempuri.org) as ServiceNFSe's GefiscoWs class calls it through its generated proxy, answered from the
// notes this stand-in keeps:
//  * LeRPSeGravaNota (tNotas: the RPS as Nota, keyed by sContribuinte and iRecibo) issues each NFS-e at
//    once and answers the notes with iNota, sCodigoVerificador, dDataEmissao and sRetorno;
//  * ConsultaNotaporRPS (iRecibo, sContribuinte) answers the note issued for that RPS;
//  * CancelarNota (tNotasCancelamento: sContribuinteCanc, iNotaCanc, sMotivoCanc) cancels the note.
// A refused RPS or note comes back with sRetorno / sRetornoCanc holding " ERRO " and the reason.
using System.Xml.Linq;

partial class Servicos
{
    const string Tempuri = "http://tempuri.org/";

    XElement Gefisco(string metodo, XElement op)
    {
        XNamespace t = Tempuri;
        IEnumerable<XElement> Itens(string nome) => op.Descendants(t + nome);
        XElement Emitida(Nota n, string retorno)
        {
            var e = XElement.Parse(n.Xml);
            e.SetElementValue(t + "iNota", n.Numero);
            e.SetElementValue(t + "sCodigoVerificador", n.Codigo);
            e.SetElementValue(t + "dDataEmissao", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss"));
            e.SetElementValue(t + "sSituacao", n.Cancelamento == null ? "N" : "C");
            e.SetElementValue(t + "sRetorno", retorno);
            return e;
        }
        var resultado = new XElement(t + (metodo + "Result"));
        try
        {
            if (metodo == "LeRPSeGravaNota")
                foreach (var rps in Itens("Nota"))
                {
                    var cnpj = Digitos(Filho(rps, "sContribuinte"));
                    var recibo = Filho(rps, "iRecibo");
                    var anterior = db.Notas.FirstOrDefault(n => n.Familia == "gefisco" && n.Cnpj == cnpj && n.RpsNumero == recibo);
                    var erro = !CnpjValido(cnpj) ? $"CNPJ do contribuinte invalido: {cnpj}"
                        : recibo is "" or "0" ? "Numero do recibo (RPS) nao informado"
                        : Dec(Filho(rps, "nValorTotal")) <= 0 ? $"Valor total invalido: {Filho(rps, "nValorTotal")}"
                        : anterior != null ? $"Recibo {recibo} ja gravado na nota {anterior.Numero}" : null;
                    if (erro != null) { rps.SetElementValue(t + "sRetorno", $"RPS {recibo} ERRO : {erro}"); resultado.Add(rps); continue; }
                    var nota = new Nota { Familia = "gefisco", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao(), Emissao = DateTime.Now, Cnpj = cnpj,
                                          Im = Filho(op, "sInscricaoMunicipal"), RpsNumero = recibo, Valor = Dec(Filho(rps, "nValorTotal")),
                                          Tomador = V(rps, "sNomeTomador"), Xml = rps.ToString(SaveOptions.DisableFormatting) };
                    db.Notas.Add(nota);
                    resultado.Add(Emitida(nota, $"RPS {recibo} gravado na nota {nota.Numero}"));
                }
            else if (metodo == "ConsultaNotaporRPS")
            {
                var nota = db.Notas.FirstOrDefault(n => n.Familia == "gefisco" && n.Cnpj == Digitos(Filho(op, "sContribuinte")) && n.RpsNumero == Filho(op, "iRecibo"));
                if (nota != null) resultado.Add(Emitida(nota, "Nota encontrada"));
            }
            else if (metodo == "CancelarNota")
                foreach (var c in Itens("CancelamentoNota"))
                {
                    long.TryParse(Filho(c, "iNotaCanc"), out var numero);
                    var alvo = db.Notas.FirstOrDefault(n => n.Familia == "gefisco" && n.Cnpj == Digitos(Filho(c, "sContribuinteCanc")) && n.Numero == numero);
                    var retorno = alvo == null ? $"Nota {numero} ERRO : nao encontrada para o contribuinte"
                        : alvo.Cancelamento != null ? $"Nota {numero} ERRO : ja cancelada em {alvo.Cancelamento:dd/MM/yyyy HH:mm}"
                        : Filho(c, "sMotivoCanc") == "" ? $"Nota {numero} ERRO : motivo do cancelamento nao informado" : null;
                    if (retorno == null)
                    {
                        (alvo.Cancelamento, alvo.CodigoCancelamento) = (DateTime.Now, Filho(c, "sMotivoCanc"));
                        retorno = $"Nota {numero} cancelada";
                    }
                    c.SetElementValue(t + "sRetornoCanc", retorno);
                    resultado.Add(c);
                }
        }
        finally { Gravar(); }
        return new XElement("Lista", resultado);
    }
}
