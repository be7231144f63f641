// STAND-IN, not the real services: the ABRASF lots (EnviarLoteRpsEnvio) that are answered at once,
// with their NFS-e, where the program reads the send's reply as the lot's result:
//  * Tinus (ABRASF 1.00; URLWebService with "/tinus" in its path): RecepcionarLoteRps answers the
//    protocol together with the lot's NFS-e (the program runs no lot query after a Tinus send);
//  * a lot sent to a ...Sincrono operation (RLZ Informática's Cáceres sends its EnviarLoteRpsEnvio
//    to RecepcionarLoteRpsSincrono): the operation called decides, and the lot is issued on receipt.
// The reply is EnviarLoteRpsResposta {NumeroLote, DataRecebimento, Protocolo, ListaNfse}, or the
// lot's refusals (ListaMensagemRetorno) when any RPS is refused (then nothing is issued).
// In every lot issued (these and the asynchronous ones), an RPS that names the one it replaces
// (RpsSubstituido, the substitution of Tinus, Abaco and the other 1.00-style lots) cancels that
// RPS's NFS-e, which is then substituted by the new one.
using System.Xml.Linq;

partial class Servicos
{
    string urlPedido = ""; // the URL the request came to (set by Atender)

    XElement LoteAtendidoNaHora(string operacao, XElement dados)
    {
        var naHora = dados.Name.LocalName == "EnviarLoteRpsEnvio" && (operacao.EndsWith("Sincrono") || urlPedido.Contains("/tinus", StringComparison.OrdinalIgnoreCase));
        var resposta = Abrasf(naHora ? new XElement(dados) { Name = dados.Name.Namespace + "EnviarLoteRpsSincronoEnvio" } : dados);
        if (naHora) resposta.Name = dados.Name.Namespace + "EnviarLoteRpsResposta";
        foreach (var rps in dados.Name.LocalName.StartsWith("EnviarLoteRps") ? dados.Descendants().Where(x => x.Name.LocalName == "RpsSubstituido").Select(x => x.Parent) : [])
        {
            var nova = db.Notas.LastOrDefault(n => n.Familia == "abrasf" && n.Protocolo == V(resposta, "Protocolo") && n.RpsNumero == V(rps, "IdentificacaoRps", "Numero") && n.RpsSerie == V(rps, "IdentificacaoRps", "Serie"));
            var antiga = nova == null ? null : db.Notas.LastOrDefault(n => n.Familia == "abrasf" && n.Cnpj == nova.Cnpj && n.Cancelamento == null && n.RpsNumero == V(rps, "RpsSubstituido", "Numero") && n.RpsSerie == V(rps, "RpsSubstituido", "Serie"));
            if (antiga == null) continue;
            (antiga.Cancelamento, antiga.CodigoCancelamento, antiga.SubstituidaPor) = (DateTime.Now, "4", nova.Numero);
            Gravar();
        }
        return resposta;
    }
}
