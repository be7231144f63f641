// STAND-IN, not the real service: Abaco's e-nfs GeneXus services (namespace http://www.e-nfs.com.br,
// Manaus and the other e-nfs cities). Each operation has its own URL, named by its token
// (.../arecepcionarloterps, aconsultarsituacaoloterps, aconsultarloterps, aconsultarnfseporrps,
// aconsultarnfse, acancelarnfse: the program derives each from the reception URL): a request whose
// URL names another operation's token gets the SOAP fault of a service that does not have that
// operation. The ABRASF document in Nfsedadosmsg (escaped text) is answered as ABRASF, escaped in
// Outputxml of {Op}.ExecuteResponse. A URL with no token serves every operation.
using System.Text.RegularExpressions;
using System.Xml.Linq;

partial class Servicos
{
    const string AbacoWs = "http://www.e-nfs.com.br";

    XElement Abaco(string operacao, XElement op)
    {
        var nome = operacao.Replace(".Execute", "");
        var token = Regex.Match(urlPedido, "/(a(?:recepcionarloterps|consultarsituacaoloterps|consultarloterps|consultarnfseporrps|consultarnfse|cancelarnfse))(?=[/?]|$)", RegexOptions.IgnoreCase);
        if (token.Success && !token.Groups[1].Value.Equals("a" + nome, StringComparison.OrdinalIgnoreCase))
            throw new InvalidOperationException($"O serviço {token.Groups[1].Value} não tem a operação {operacao}.");
        var (dados, _) = AcharDados(op);
        if (dados == null) throw new InvalidOperationException("Nenhum XML de dados encontrado em Nfsedadosmsg.");
        return new XElement(XNamespace.Get(AbacoWs) + "Outputxml", LoteAtendidoNaHora(nome, dados).ToString(SaveOptions.DisableFormatting)); // Tinus.cs: its substitution lots
    }
}
