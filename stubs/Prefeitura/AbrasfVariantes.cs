// STAND-IN, not the real services: how some ABRASF clients wrap or name their documents, read by
// the ABRASF code of Program.cs (each the hook it names):
//  * a SOAP wrapper named like a document (NFSd's ws:enviarLoteRpsSincronoEnvio holding the
//    document as text in <xml>, Sintese's EnviarLoteRpsSincronoEnvio holding nfseCabecMsg and
//    nfseDadosMsg) is a wrapper, not the document (AcharDados);
//  * a document renamed to the WSDL's request element (Isaneto's nfse:RecepcionarLoteRpsRequest
//    holding LoteRps, nfse:ConsultarLoteRpsRequest, nfse:ConsultarNfsePorRpsRequest,
//    nfse:CancelarNfseRequest) is read as the ABRASF document it is (EnviarLoteRpsEnvio,
//    ConsultarLoteRpsEnvio, ConsultarNfseRpsEnvio, CancelarNfseEnvio), and answered the same way:
//    the reply's content straight in {Op}Response (RecepcionarLoteRpsResponse...) (Soap);
//  * Goiânia's asmx (nfse.goiania.go.gov.br/ws) answers in {Op}Result, and its layout names the
//    service by CodigoTributacaoMunicipio, with no ItemListaServico (Soap, LerRps).
// And one operation of the 2.0x layouts: ConsultarNfseServicoTomadoEnvio (the notes taken by the
// Tomador, or by the Consulente when no Tomador is given; of the Prestador when given; by NumeroNfse
// or in PeriodoEmissao/PeriodoCompetencia), answered as ConsultarNfseServicoPrestado is (Abrasf).
using System.Globalization;
using System.Xml.Linq;

partial class Servicos
{
    const string GoianiaXsd = "http://nfse.goiania.go.gov.br/xsd/nfse_gyn_v02.xsd";

    // The element carries the document as the text of a child, so it wraps it.
    static bool Envoltorio(XElement e) => e.Elements().Any(c => !c.HasElements && c.Value.TrimStart().StartsWith('<'));

    // {Op}Request in http://nfse.abrasf.org.br holding the document's content (not nfseCabecMsg/nfseDadosMsg):
    // the ABRASF document of that operation (RecepcionarLoteRps: EnviarLoteRpsEnvio, ConsultarNfsePorRps: ConsultarNfseRpsEnvio...).
    static XElement DocumentoRenomeado(XElement op) =>
        op.Name.NamespaceName == "http://nfse.abrasf.org.br" && op.Name.LocalName.EndsWith("Request") && op.HasElements && !Envoltorio(op)
            ? new XElement(op.Elements().First().Name.Namespace + (op.Name.LocalName[..^"Request".Length].Replace("Recepcionar", "Enviar").Replace("NfsePor", "Nfse") + "Envio"), op.Elements())
            : null;

    static bool RespondeResult(XNamespace ns) => ns.NamespaceName == "http://nfse.goiania.go.gov.br/ws/";

    static bool ServicoInformado(XElement inf) =>
        V(inf, "ItemListaServico") != "" || inf.Name.NamespaceName == GoianiaXsd && V(inf, "CodigoTributacaoMunicipio") != "";

    partial class Abr
    {
        static string TomadorDe(Nota n) =>
            Digitos(CnpjDe(XElement.Parse(n.Xml).Elements().FirstOrDefault(e => e.Name.LocalName is "Tomador" or "TomadorServico")));

        public XElement ConsultarTomado(XElement req, string resp)
        {
            var tomador = Digitos(CnpjDe(D(req, "Tomador")) is var t && t != "" ? t : CnpjDe(D(req, "Consulente")));
            var prestador = Digitos(CnpjDe(D(req, "Prestador")));
            long.TryParse(V(req, "NumeroNfse"), out var numero);
            var periodo = D(req, "PeriodoEmissao") ?? D(req, "PeriodoCompetencia");
            DateTime.TryParse(V(periodo, "DataInicial"), Inv, DateTimeStyles.None, out var di);
            DateTime.TryParse(V(periodo, "DataFinal"), Inv, DateTimeStyles.None, out var df);
            DateTime Data(Nota n) => periodo?.Name.LocalName == "PeriodoCompetencia" && DateTime.TryParse(V(XElement.Parse(n.Xml), "Competencia"), Inv, DateTimeStyles.None, out var c) ? c : n.Emissao;
            var notas = s.db.Notas.Where(x => x.Familia == "abrasf" && x.Xml != null && tomador != "" && TomadorDe(x) == tomador && (prestador == "" || x.Cnpj == prestador)
                                              && (numero == 0 || x.Numero == numero) && (periodo == null || (Data(x).Date >= di.Date && Data(x).Date <= df.Date))).ToList();
            return notas.Count == 0 ? Falha(resp, [Erro("E90")]) : E(resp, E("ListaNfse", notas.Select(n => CompNfse(n))));
        }
    }
}
